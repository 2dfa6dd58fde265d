Imports melnotix.AutoAuthCode

' The login page and its captcha control.
Public Class LoginTests
    ''' <summary>
    ''' The form field under which the captcha control posts the typed code is also the session key
    ''' that holds the expected code.
    ''' </summary>
    Private Const Field As String = "AuthCode1$codeText"

    ' A post of the login form: user name, password and the typed captcha, on the session the image set.
    Private Shared Function Login(ByVal user As String, ByVal password As String, ByVal typed As String, Optional ByVal matchCase As Boolean = False) As Page
        ' An empty cookie string sends no cookie, and the body carries only the typed captcha; the
        ' user name and password are set on the boxes directly.
        Dim page = Site.Open("xy_login.aspx", cookies:="", body:=Encoding.UTF8.GetBytes(HttpUtility.UrlEncode(Field) & "=" & typed))
        CType(page.FindControl("AuthCode1"), AuthCode).IsMatchCase = matchCase
        Site.Fill(page, "TextBox1", user, "TextBox2", password)
        Site.Click(page, "Button1")
        Return page
    End Function

    <Fact>
    Public Sub AdministratorLogsIn()
        Site.Run(Sub()
                     ' A GET with the field set must return a GIF image, judged by its first four
                     ' bytes, and leave the expected code in the session.
                     Dim image = Site.Get("xy_login.aspx", HttpUtility.UrlEncode(Field) & "=c123")
                     Assert.Equal("GIF8", Encoding.ASCII.GetString(image, 0, 4))
                     Dim code = CStr(Site.Session(Field))
                     Assert.Matches("^[0-9]{4}$", code)
                     Dim page = Login("admin", "admin", code)
                     Assert.EndsWith("sysgl/del_info.aspx", page.Response.RedirectLocation)
                     Assert.Equal({"admin", HttpUtility.UrlEncode("管理员"), HttpUtility.UrlEncode("办公室")},
                                  {"lguser", "QuanXian", "bm"}.Select(Function(c) page.Response.Cookies(c).Value))
                     ' No password cookie may be set.
                     Assert.DoesNotContain("lgpass", page.Response.Cookies.AllKeys)
                     ' The login cookies count on the session that logged in, as sent; changed, none of them counts.
                     For Each sent In {(Site.Admin, True), (Site.Admin.Replace("lguser=admin", "lguser=teacher"), False)}
                         Dim request = Site.Open("sysgl/del_info.aspx", cookies:=sent.Item1).Request
                         ' Check runs by hand on the current context, as the module does after the
                         ' session is acquired.
                         LoginCookies.Check(HttpContext.Current)
                         Assert.Equal(sent.Item2, {"lguser", "QuanXian", "bm"}.All(Function(c) request.Cookies(c) IsNot Nothing))
                         Assert.Equal(sent.Item2, request.Cookies("QuanXian") IsNot Nothing)
                     Next
                 End Sub)
    End Sub

    <Fact>
    Public Sub WrongPasswordEmptyFieldOrWrongCaptchaIsRefused()
        Site.Run(Sub()
                     ' The expected code is upper case while the typed ones are lower case, so the
                     ' default comparison ignores case. Each refused attempt must leave no
                     ' redirect and no cookie.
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
                     ' Upper letters with a length of 2 still give four letters, so four acts as
                     ' the least length. Lower letters and digits with a length of 6 give six
                     ' characters.
                     For Each kind In {(CodeStringTypes.UpperLetter, 2, "^[A-Z]{4}$"), (CodeStringTypes.LowerLetter Or CodeStringTypes.Number, 6, "^[a-z0-9]{6}$")}
                         control.CodeStringType = kind.Item1
                         control.CodeStringLength = kind.Item2
                         ' OnPreRender makes a new code and stores it in the session.
                         Site.Raise(control, "OnPreRender")
                         Assert.Matches(kind.Item3, CStr(Site.Session(Field)))
                     Next
                     Site.Session(Field) = "Ab12"
                     ' With IsMatchCase on, ab12 no longer matches Ab12; only the exact case logs
                     ' in.
                     Assert.Contains("验证码错误", Site.Output(Login("admin", "admin", "ab12", matchCase:=True)))
                     Assert.NotNull(Login("admin", "admin", "Ab12", matchCase:=True).Response.RedirectLocation)
                 End Sub)
    End Sub

    ' The check the client script asks for while the code is typed: in the control's case rule, and a code
    ' guessed wrong in full three times is renewed, while shorter input counts for nothing.
    <Fact>
    Public Sub CaptchaCheckWhileTyping()
        Site.Run(Sub()
                     ' The client's check is a GET with ___command=GetIsValidate and the typed
                     ' text in ___param, answered with the text True or False.
                     Dim check = Function(typed As String) Encoding.UTF8.GetString(Site.Get("xy_login.aspx", "___command=GetIsValidate&___param=" & typed))
                     Site.Session(Field) = "AB12"
                     ' Input shorter than the code answers False without counting as a guess. The
                     ' full code in another case answers True.
                     Assert.Equal({"False", "False", "False", "True"}, {"A", "AB", "AB1", "ab12"}.Select(check))
                     ' Three wrong full-length guesses renew the code. The old code typed fourth
                     ' is then False, and the session holds a different one.
                     Assert.Equal({"False", "False", "False", "False"}, {"0000", "0000", "0000", "AB12"}.Select(check))
                     Assert.NotEqual("AB12", Site.Session(Field))
                 End Sub)
    End Sub

    ' After a post the control shows the error icon and alert only when the posted code was wrong.
    <Fact>
    Public Sub CaptchaErrorShownForAWrongPostOnly()
        Site.Run(Sub()
                     ' Each case gives the typed code, the expected style of the error image and
                     ' whether the alert script is registered. A right code hides the image with
                     ' display:none, while a wrong one leaves the style empty and registers
                     ' ___authScript.
                     For Each typed In {("k7qz", "display:none;", False), ("k7qx", "", True)}
                         Site.Session(Field) = "K7QZ"
                         Dim page = Site.Open("xy_login.aspx", cookies:="", body:=Encoding.UTF8.GetBytes(HttpUtility.UrlEncode(Field) & "=" & typed.Item1))
                         Dim control = CType(page.FindControl("AuthCode1"), AuthCode)
                         control.ErrorShowType = ErrorShowTypes.ImageAndAlert
                         Site.Raise(control, "OnPreRender")
                         Dim html As New IO.StringWriter
                         control.RenderControl(New HtmlTextWriter(html))
                         Assert.Contains("title=""验证码错误!"" style=""" & typed.Item2 & """", html.ToString())
                         Assert.Equal(typed.Item3, page.ClientScript.IsStartupScriptRegistered(page.GetType(), "___authScript"))
                     Next
                 End Sub)
    End Sub

    ' The image style's converter gives back a custom colour as it was.
    <Fact>
    Public Sub CaptchaStyleKeepsACustomColour()
        ' This test runs without a site. The property's TypeConverter turns the style into a
        ' string and back, and the custom colour's ARGB must survive unchanged.
        Dim control As New AuthCode
        control.ImageStyle.ImgBgColor = Drawing.Color.FromArgb(255, 18, 52, 86)
        Dim converter = ComponentModel.TypeDescriptor.GetProperties(control)("ImageStyle").Converter
        Dim back = CType(converter.ConvertFrom(converter.ConvertToString(control.ImageStyle)), ImageStyle)
        Assert.Equal(control.ImageStyle.ImgBgColor.ToArgb(), back.ImgBgColor.ToArgb())
    End Sub
End Class
