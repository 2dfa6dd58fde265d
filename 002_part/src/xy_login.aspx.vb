''' <summary>
''' Handles the admin login post. It checks that both boxes are filled and the captcha matches,
''' reads the named user's row from SysAdmin, and compares the typed password, passed through
''' opendb.EDcode and then opendb.repdyh, with the stored AdminPass. Each failed check writes an
''' alert script and returns before any cookie is set. On success it sets the lguser, QuanXian and
''' bm cookies and copies their encoded values into the session under the same names, so that
''' LoginCookies.Check keeps them on later requests. It then redirects to the news list.
''' </summary>
Public Class xy_login
    Inherits System.Web.UI.Page

    Protected WithEvents Head1 As System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents TextBox1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents TextBox2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents AuthCode1 As melnotix.AutoAuthCode.AuthCode
    Protected WithEvents Button1 As System.Web.UI.WebControls.Button
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm

    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        If Trim(TextBox1.Text) = "" Or Trim(TextBox2.Text) = "" Then
            Response.Write("<script>alert('用户名和密码不能为空！');</script>")
            TextBox1.Focus()
            Exit Sub
        End If

        If AuthCode1.IsMatch = False Then
            Response.Write("<script>alert('验证码错误！');</script>")
            Exit Sub
        End If

        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If

        Dim found As Boolean = False
        Dim adminpass As String = ""
        Dim quanxian As String = ""
        Dim bm As String = ""
        ' The user name goes in as an OleDb positional parameter, and only the first row the
        ' reader returns is used.
        Dim cmd As New System.Data.OleDb.OleDbCommand("select AdminPass,QuanXian,bm from SysAdmin where AdminName=?", opendb.Conn)
        cmd.Parameters.AddWithValue("?", Trim(TextBox1.Text))
        cmd.CommandTimeout = 120
        Dim rd As System.Data.OleDb.OleDbDataReader = cmd.ExecuteReader()
        Try
            If rd.Read() Then
                found = True
                If Not IsDBNull(rd.Item("AdminPass")) Then adminpass = rd.Item("AdminPass").ToString
                If Not IsDBNull(rd.Item("QuanXian")) Then quanxian = rd.Item("QuanXian").ToString
                If Not IsDBNull(rd.Item("bm")) Then bm = rd.Item("bm").ToString
            End If
        Finally
            ' The reader, command and connection are closed whether or not reading throws, and
            ' before the password is checked.
            rd.Close()
            rd = Nothing
            cmd.Dispose()
            cmd = Nothing
            opendb.endconn()
        End Try

        ' An unknown user and a wrong password give the same message; a row whose AdminPass is
        ' null leaves adminpass empty for the comparison.
        If found = False OrElse opendb.repdyh(opendb.EDcode(Trim(TextBox2.Text), 2)) <> adminpass Then
            Response.Write("<script>alert('用户名或密码错误！');</script>")
            Exit Sub
        End If

        Response.Cookies("lguser").Value = HttpUtility.UrlEncode(Trim(TextBox1.Text))
        Response.Cookies("QuanXian").Value = HttpUtility.UrlEncode(quanxian)
        Response.Cookies("bm").Value = HttpUtility.UrlEncode(bm)
        ' The session gets the same URL-encoded strings the cookies carry, because Check compares
        ' the request cookie's raw Value with CStr of the session entry.
        For Each name As String In LoginCookies.Names
            Session(name) = Response.Cookies(name).Value
        Next
        Response.Redirect("sysgl/del_info.aspx")
    End Sub
End Class
