Imports melnotix.AutoAuthCode

' The login page and its captcha control.
Public Class LoginTests
    Private Const Field As String = "AuthCode1$codeText"

    ' A post of the login form: user name, password and the typed captcha, on the session the image set.
    Private Shared Function Login(ByVal user As String, ByVal password As String, ByVal typed As String, Optional ByVal matchCase As Boolean = False) As Page
        Dim page = Site.Open("xy_login.aspx", cookies:="", body:=Encoding.UTF8.GetBytes(HttpUtility.UrlEncode(Field) & "=" & typed))
        CType(page.FindControl("AuthCode1"), AuthCode).IsMatchCase = matchCase
        Site.Fill(page, "TextBox1", user, "TextBox2", password)
        Site.Click(page, "Button1")
        Return page
    End Function

    <Fact>
    Public Sub AdministratorLogsIn()
        Site.Run(Sub()
                     Dim image = Site.Get("xy_login.aspx", HttpUtility.UrlEncode(Field) & "=c123")
                     Assert.Equal("GIF8", Encoding.ASCII.GetString(image, 0, 4))
                     Dim code = CStr(Site.Session(Field))
                     Assert.Matches("^[0-9]{4}$", code)
                     Dim page = Login("admin", "admin", code)
                     Assert.EndsWith("sysgl/del_info.aspx", page.Response.RedirectLocation)
                     Assert.Equal({"admin", "admin", HttpUtility.UrlEncode("管理员"), HttpUtility.UrlEncode("办公室")},
                                  {"lguser", "lgpass", "QuanXian", "bm"}.Select(Function(c) page.Response.Cookies(c).Value))
                 End Sub)
    End Sub

    <Fact>
    Public Sub WrongPasswordEmptyFieldOrWrongCaptchaIsRefused()
        Site.Run(Sub()
                     Site.Session(Field) = "K7QZ"
                     For Each attempt In {({"admin", "nimda", "k7qz"}, "用户名或密码错误"), ({"nobody", "admin", "k7qz"}, "用户名或密码错误"),
                                          ({"admin", "", "k7qz"}, "不能为空"), ({"admin", "admin", "K7QX"}, "验证码错误")}
                         Dim page = Login(attempt.Item1(0), attempt.Item1(1), attempt.Item1(2))
                         Assert.Contains(attempt.Item2, Site.Output(page))
                         Assert.Null(page.Response.RedirectLocation)
                         Assert.Equal(0, page.Response.Cookies.Count)
                     Next
                 End Sub)
    End Sub

    <Fact>
    Public Sub CaptchaCodeTakesItsCharacterSetsAndLeastLength()
        Site.Run(Sub()
                     Dim page = Site.Open("xy_login.aspx", cookies:="")
                     Dim control = CType(page.FindControl("AuthCode1"), AuthCode)
                     For Each kind In {(CodeStringTypes.UpperLetter, 2, "^[A-Z]{4}$"), (CodeStringTypes.LowerLetter Or CodeStringTypes.Number, 6, "^[a-z0-9]{6}$")}
                         control.CodeStringType = kind.Item1
                         control.CodeStringLength = kind.Item2
                         Site.Raise(control, "OnPreRender")
                         Assert.Matches(kind.Item3, CStr(Site.Session(Field)))
                     Next
                     Site.Session(Field) = "Ab12"
                     Assert.Contains("验证码错误", Site.Output(Login("admin", "admin", "ab12", matchCase:=True)))
                     Assert.NotNull(Login("admin", "admin", "Ab12", matchCase:=True).Response.RedirectLocation)
                 End Sub)
    End Sub
End Class
