Imports System
Imports System.Data.OleDb
Imports System.Web

''' <summary>
''' Each request passes these gates in order: the outsn check, a non-empty lguser cookie, a database
''' open, and a qxok check for the vote-management right. Only a first, non-postback visit then
''' loads the stored settings into the form.
''' </summary>
Public Class sysgl_bttp
    Inherits System.Web.UI.Page

    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents TextBox1 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents RadioButton1 As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents RadioButton2 As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents RadioButton3 As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents Button1 As Global.System.Web.UI.WebControls.Button
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If outsn() = False Then
            Response.Write("请联系开发商：www.vendor.example")
            ' Response.End stops the page here, so nothing below runs when outsn fails.
            Response.End()
        End If
        Dim lguser As String = ""
        If Request.Cookies("lguser") IsNot Nothing Then
            lguser = HttpUtility.UrlDecode(Request.Cookies("lguser").Value)
        End If
        ' A missing cookie and a cookie that decodes to an empty string both send the user to the
        ' login page.
        If lguser = "" Then
            Response.Redirect("../xy_login.aspx")
            Exit Sub
        End If
        ' The alert is written in both cases, but a postback is ended so Button1_Click never runs
        ' without a database. A first visit just returns with an unfilled form.
        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            If Page.IsPostBack Then
                Response.End()
            End If
            Exit Sub
        End If
        If qxok(HttpUtility.UrlDecode(Request.Cookies("lguser").Value), "投票管理") = False Then
            opendb.endconn()
            Response.Write("<script>alert('权限不足！');</script>")
            Response.End()
        End If
        ' The connection is closed after the permission check and reopened below, so each step
        ' owns its own open and close pair.
        opendb.endconn()
        If Page.IsPostBack = False Then
            If opendb.Open("gwyks") = False Then
                Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
                Exit Sub
            End If
            ' Only the row with id 1 is read; if it is missing, the text box and radio buttons
            ' keep their markup defaults.
            Dim sqlstring As String = "select xmname,xmsum from tp where id=1"
            Dim cmd1 As New OleDbCommand(sqlstring, Conn)
            cmd1.CommandTimeout = 120
            Dim odr As OleDbDataReader = Nothing
            Try
                odr = cmd1.ExecuteReader
                If odr.Read() Then
                    If IsDBNull(odr.Item("xmname")) = False Then TextBox1.Text = odr.Item("xmname")
                    If IsDBNull(odr.Item("xmsum")) = False Then
                        ' A stored xmsum of 1, 2 or 3 checks RadioButton1, 2 or 3; any other value
                        ' leaves the buttons as declared.
                        If odr.Item("xmsum") = 1 Then
                            RadioButton1.Checked = True
                        End If
                        If odr.Item("xmsum") = 2 Then
                            RadioButton2.Checked = True
                        End If
                        If odr.Item("xmsum") = 3 Then
                            RadioButton3.Checked = True
                        End If
                    End If
                End If
            Finally
                ' Finally runs whether or not the read throws, so the reader, the command and the
                ' connection are released on every path.
                If odr IsNot Nothing Then odr.Close()
                odr = Nothing
                cmd1.Dispose()
                cmd1 = Nothing
                opendb.endconn()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Page_Load runs before this handler on the postback, so the login and permission gates have
    ''' already passed when the title and count are saved back to row id 1.
    ''' </summary>
    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        If Trim(TextBox1.Text) = "" Then
            Response.Write("<script>alert('标题不能为空！');</script>")
            TextBox1.Focus()
            Exit Sub
        End If
        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If
        ' Starting at "1" means that with no radio button checked the saved value is 1. If several
        ' are checked, the last test wins: 2 and 3 checked saves 3.
        Dim xmsum As String = "1"
        If RadioButton1.Checked = True Then
            xmsum = "1"
        End If
        If RadioButton2.Checked = True Then
            xmsum = "2"
        End If
        If RadioButton3.Checked = True Then
            xmsum = "3"
        End If
        ' Single quotes in the title are doubled so it stays inside its SQL literal. xmsum can
        ' only be "1", "2" or "3", so it is inserted unquoted.
        opendb.Exec_Comm("update  tp set xmname='" & Replace(Trim(TextBox1.Text), "'", "''") & "',xmsum=" & xmsum & "  where id=1")
        opendb.endconn()
        Response.Write("<script>alert('保存成功！');</script>")
    End Sub
End Class
