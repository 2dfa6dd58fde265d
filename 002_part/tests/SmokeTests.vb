Public Class SmokeTests
    <Fact>
    Public Sub Menu()
        Site.Run(Sub()
                     Dim page = Site.Open("sysgl/menu.aspx")
                     Site.Click(page, "Button1")
                     Assert.Contains("生成完毕", Site.Output(page))
                 End Sub)
    End Sub
End Class
