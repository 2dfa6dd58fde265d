Imports System
Imports System.Web

Partial Class sysgl_modiuser
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Only the login cookie is checked here, with no qxok permission call. Any logged-in user can
    ''' reach the page, and it changes only the record named by that user's cookie.
    ''' </summary>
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

        ' OrElse keeps oldpassok, which opens its own connection, from running on a blank entry.
        ' Inputs are trimmed, so leading and trailing spaces are never part of a compared
        ' password.
        If Trim(TextBox1.Text) = "" OrElse Not oldpassok(Trim(TextBox1.Text)) Then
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

        ' The new password goes through the same EDcode(..., 2) and repdyh steps that oldpassok
        ' applies. This keeps a later old-password check matching what is stored here.
        If opendb.Exec_Comm("update  SysAdmin  set AdminPass='" + opendb.repdyh(opendb.EDcode(Trim(TextBox2.Text), 2)) + "' where AdminName='" + Replace(HttpUtility.UrlDecode(Request.Cookies("lguser").Value), "'", "''") + "'") Then
            Response.Write("<script>alert('修改成功！');</script>")
        Else
            Response.Write("<script>alert('修改失败！');</script>")
        End If
        opendb.endconn()
    End Sub

    ' Whether temp is the logged-in user's password as SysAdmin holds it.
    Private Function oldpassok(ByVal temp As String) As Boolean
        If opendb.Open("gwyks") = False Then Return False
        ' OLE DB placeholders are positional, so the parameters must be added in the order of the
        ' question marks: name first, then the transformed password.
        Dim cmd As New System.Data.OleDb.OleDbCommand("select AdminPass from SysAdmin where AdminName=? and AdminPass=?", opendb.Conn)
        cmd.Parameters.AddWithValue("?", HttpUtility.UrlDecode(Request.Cookies("lguser").Value))
        cmd.Parameters.AddWithValue("?", opendb.repdyh(opendb.EDcode(temp, 2)))
        Dim rd As System.Data.OleDb.OleDbDataReader = cmd.ExecuteReader()
        ' True when at least one row matches both the name and the stored password form.
        oldpassok = rd.Read()
        rd.Close()
        opendb.endconn()
    End Function
End Class
