Imports System
Imports System.Web

Partial Class sysgl_modiuser
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If opendb.outsn() = False Then
            Response.Write("请联系开发商：www.belritor.com")
            Response.End()
        End If

        If Request.Cookies("lguser") Is Nothing OrElse HttpUtility.UrlDecode(Request.Cookies("lguser").Value) = "" Then
            Response.Redirect("../xy_login.aspx")
            Exit Sub
        End If

    End Sub

    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click

        If Trim(TextBox1.Text) = "" Or Trim(TextBox1.Text) <> HttpUtility.UrlDecode(Request.Cookies("lgpass").Value) Then
            Response.Write("<script>alert('旧密码不能为空或有误！');</script>")
            TextBox1.Focus()
            Exit Sub
        End If

        If Trim(TextBox2.Text) = "" Then
            Response.Write("<script>alert('新密码不能为空！');</script>")
            TextBox2.Focus()
            Exit Sub
        End If

        If Trim(TextBox2.Text) <> Trim(TextBox3.Text) Then
            Response.Write("<script>alert('再次密码不符！');</script>")
            TextBox3.Focus()
            Exit Sub
        End If

        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If

        opendb.Exec_Comm("update  SysAdmin  set AdminPass='" + opendb.repdyh(opendb.EDcode(Trim(TextBox2.Text), 2)) + "' where AdminName='" + Replace(HttpUtility.UrlDecode(Request.Cookies("lguser").Value), "'", "''") + "'")
        opendb.endconn()

        Response.Write("<script>alert('修改成功！');</script>")
    End Sub
End Class
