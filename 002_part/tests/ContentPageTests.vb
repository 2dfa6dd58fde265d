' The admin pages that write the site's fixed content: menu, password, text blocks, vote, right column.
Public Class ContentPageTests
    <Fact>
    Public Sub MenuIsGeneratedFromTheClasses()
        ' This test adds one class with one sub-class, runs the menu generator and then checks all
        ' four baseinfo menu columns.
        Site.Run(Sub()
                     Site.Query("insert into anclass(classname,anclassidorder,anweb,showorder) values ('招生信息',3,'#',0)")
                     Dim id = Site.Query("select anclassid from anclass where classname='招生信息'")
                     Site.Query("insert into nclass(anclassid,classname,nclassidorder,nweb) values (" & id & ",'招生简章',1,'#')")
                     Dim sub_id = Site.Query("select nclassid from nclass where classname='招生简章'")
                     Dim page = Site.Open("sysgl/menu.aspx")
                     Site.Click(page, "Button1")
                     Assert.Contains("生成完毕", Site.Output(page))
                     Dim menu = Site.Table("select menu1,menu2,menu3,menudh from baseinfo")(0)
                     ' In menu1 the class link's quotes are stored as &#34;. Below it, menu2 links
                     ' the sub-class by its nclassid, menu3 holds script array code, and menudh
                     ' lists each class in brackets followed by its sub-classes.
                     Assert.Contains("class.aspx?id=" & id & "&#34; target=&#34;_blank&#34;>招生信息</a>", menu(0))
                     Assert.Contains("subclass.aspx?id=" & sub_id & ">招生简章</a>", menu(1))
                     Assert.Contains("]=new Array();", menu(2))
                     Assert.Contains("<li>【招生信息】：<a href=subclass.aspx?id=" & sub_id & ">招生简章</a></li>", menu(3))
                 End Sub)
    End Sub

    <Fact>
    Public Sub ModiuserNeedsTheOldPassword()
        Site.Run(Sub()
                     Site.Query("insert into SysAdmin(AdminName,AdminPass,bm,QuanXian) values ('clerk','" & opendb.repdyh(opendb.EDcode("old", 2)) & "','总务处','管理员')")
                     ' The cookie string claims the user clerk, so the page checks the old
                     ' password against that user's row.
                     Dim page = Site.Open("sysgl/modiuser.aspx", cookies:="lguser=clerk; lgpass=wrong")
                     Site.Fill(page, "TextBox1", "wrong", "TextBox2", "new", "TextBox3", "new")
                     Site.Click(page, "Button1")
                     Assert.Contains("旧密码不能为空或有误", Site.Output(page))
                     ' A wrong old password must leave the stored encoded password unchanged.
                     Assert.Equal(opendb.repdyh(opendb.EDcode("old", 2)), Site.Query("select AdminPass from SysAdmin where AdminName='clerk'"))
                     ' The same page is posted again with only the old password corrected, and
                     ' this time the new password must be stored encoded.
                     Site.Fill(page, "TextBox1", "old")
                     Site.Click(page, "Button1")
                     Assert.Contains("修改成功", Site.Output(page))
                     Assert.Equal(opendb.repdyh(opendb.EDcode("new", 2)), Site.Query("select AdminPass from SysAdmin where AdminName='clerk'"))
                 End Sub)
    End Sub

    <Fact>
    Public Sub BottinfoSavesIdIntoItsOwnColumn()
        Site.Run(Sub()
                     Dim page = Site.Open("sysgl/bottinfo.aspx", "ID=3")
                     CType(page.FindControl("FCKeditor1"), FredCK.FCKeditorV2.FCKeditor).Value = "<p>电话：'1234', 5678</p>"
                     Site.Click(page, "Button1")
                     Assert.Contains("保存完毕", Site.Output(page))
                     ' With ID=3 the editor text goes into onlinetel while ztzl stays null. Single
                     ' quotes are stored as &#34; and commas as &#44;.
                     Assert.Equal({"<p>电话：&#34;1234&#34;&#44; 5678</p>", ""}, Site.Table("select onlinetel,ifnull(ztzl,'') from baseinfo")(0))
                 End Sub)
    End Sub

    <Fact>
    Public Sub BttpSavesTitleAndChoiceIntoTpOne()
        Site.Run(Sub()
                     Dim page = Site.Open("sysgl/bttp.aspx")
                     Site.Click(page, "Button1")
                     ' A post with no title is refused before tp is written.
                     Assert.Contains("标题不能为空", Site.Output(page))
                     Site.Fill(page, "TextBox1", "最喜爱的课程")
                     CType(page.FindControl("RadioButton3"), RadioButton).Checked = True
                     Site.Click(page, "Button1")
                     ' With a title and the third radio button, the row of tp with id 1 gets the
                     ' title in xmname and 3 in xmsum.
                     Assert.Equal({"最喜爱的课程", "3"}, Site.Table("select xmname,xmsum from tp where id=1")(0))
                 End Sub)
    End Sub

    <Fact>
    Public Sub RightpicSavesASetAndShowsItAgain()
        Site.Run(Sub()
                     Dim page = Site.Open("sysgl/rightpic.aspx")
                     ' Index 2 saves into the rightpic3x and rightpiccx columns, while rightpic11
                     ' of another set stays null.
                     CType(page.FindControl("DropDownList1"), DropDownList).SelectedIndex = 2
                     Site.Fill(page, "TextBox11", "uploadfile\a.jpg", "TextBox15", "uploadfile/e.gif", "TextBoxa1", "http://a.example/", "TextBoxa5", "e.aspx")
                     Site.Click(page, "Button0")
                     Assert.Equal({"uploadfile\a.jpg", "uploadfile/e.gif", "http://a.example/", "e.aspx", ""}, Site.Table("select rightpic31,rightpic35,rightpicc1,rightpicc5,ifnull(rightpic11,'') from baseinfo")(0))
                     ' A fresh page changed to the same index must load the saved values back into
                     ' the boxes.
                     page = Site.Open("sysgl/rightpic.aspx")
                     CType(page.FindControl("DropDownList1"), DropDownList).SelectedIndex = 2
                     Site.Change(page, "DropDownList1")
                     Assert.Equal({"uploadfile\a.jpg", "uploadfile/e.gif", "http://a.example/"}, {Site.Box(page, "TextBox11").Text, Site.Box(page, "TextBox15").Text, Site.Box(page, "TextBoxa1").Text})
                 End Sub)
    End Sub

    <Theory>
    <InlineData("sysgl/rightpic.aspx", "b.gif", "TextBox11")>
    <InlineData("sysgl/rightwav.aspx", "b.flv", "TextBox11")>
    <InlineData("sysgl/info.aspx", "b.flv", "TextBox11")>
    <InlineData("sysgl/modiinfo.aspx", "b.flv", "TextBox11")>
    Public Sub UploadSavesTheAllowedKindOnly(ByVal path As String, ByVal name As String, ByVal box As String)
        Site.Run(Sub(a)
                     ' The file is expected under the bare file name in uploadfile below the site
                     ' root, whatever folder the client sent. So a Windows path and a relative ../
                     ' path both land in the same place.
                     Dim file = IO.Path.Combine(HttpRuntime.AppDomainAppPath, "uploadfile", a(1))
                     For Each folder In {"C:\clips\", "../"}
                         IO.File.Delete(file)
                         Dim page = Site.Open(a(0), body:=Site.Upload("UploadFile1", folder & a(1), "data"), contentType:="multipart/form-data; boundary=b")
                         Site.Click(page, "Buttona1")
                         Assert.Equal("data", IO.File.ReadAllText(file))
                         ' The box named by the third argument must then hold the saved path
                         ' relative to the site, written with a backslash.
                         Assert.Equal("uploadfile\" & a(1), Site.Box(page, a(2)).Text)
                     Next
                     ' An exe and a name ending in a dot are both refused and no file is written.
                     ' For "b." GetExtension gives an empty string, so the expected message starts
                     ' with the space.
                     For Each refused In {"b.exe", "b."}
                         IO.File.Delete(IO.Path.Combine(HttpRuntime.AppDomainAppPath, "uploadfile", refused))
                         Dim page = Site.Open(a(0), body:=Site.Upload("UploadFile1", refused, "data"), contentType:="multipart/form-data; boundary=b")
                         Site.Click(page, "Buttona1")
                         Assert.Contains(IO.Path.GetExtension(refused) & " 类型的文件不能提交", Site.Output(page))
                         Assert.False(IO.File.Exists(IO.Path.Combine(HttpRuntime.AppDomainAppPath, "uploadfile", refused)))
                     Next
                 End Sub, path, name, box)
    End Sub

    <Fact>
    Public Sub RightwavSavesTheVideosAndShowsThemAgain()
        Site.Run(Sub()
                     Dim page = Site.Open("sysgl/rightwav.aspx")
                     ' TextBox13 is saved empty and must come back empty, so each box keeps its
                     ' own position.
                     Site.Fill(page, "TextBox11", "uploadfile\1.flv", "TextBox12", "uploadfile\2.flv", "TextBox13", "", "TextBox14", "uploadfile\4.flv")
                     Site.Click(page, "Button0")
                     page = Site.Open("sysgl/rightwav.aspx")
                     ' showdata is called directly to fill the boxes, since raising OnLoad would
                     ' stop at the vendor's notice, as the last test shows.
                     CType(page, sysgl_rightwav).showdata()
                     Assert.Equal({"uploadfile\1.flv", "uploadfile\2.flv", "", "uploadfile\4.flv"}, {"TextBox11", "TextBox12", "TextBox13", "TextBox14"}.Select(Function(b) Site.Box(page, b).Text))
                 End Sub)
    End Sub

    ' No key is made: every admin page's Page_Load writes the vendor's notice and stops.
    <Theory>
    <InlineData("sysgl/anclass.aspx")>
    <InlineData("sysgl/nclass.aspx")>
    <InlineData("sysgl/menu.aspx")>
    <InlineData("sysgl/mageuser.aspx")>
    <InlineData("sysgl/moditype.aspx")>
    <InlineData("sysgl/modiuser.aspx")>
    <InlineData("sysgl/mglink.aspx")>
    <InlineData("sysgl/bottinfo.aspx")>
    <InlineData("sysgl/bttp.aspx")>
    <InlineData("sysgl/xmtp.aspx")>
    <InlineData("sysgl/info.aspx")>
    <InlineData("sysgl/del_info.aspx")>
    <InlineData("sysgl/modiinfo.aspx")>
    <InlineData("sysgl/rightpic.aspx")>
    <InlineData("sysgl/rightwav.aspx")>
    Public Sub LicenceCheckStopsPageLoad(ByVal path As String)
        Site.Run(Sub(a)
                     Dim page = Site.Open(a(0))
                     ' Site.Raise runs the page's OnLoad.
                     Site.Raise(page, "OnLoad")
                     ' The whole output must be the notice with no tag in it, and no redirect may
                     ' be set.
                     Assert.Matches("^请联系开发商：[^<]*$", Site.Output(page))
                     Assert.Null(page.Response.RedirectLocation)
                 End Sub, path)
    End Sub
End Class
