' The news pages: publish, the list by role, edit.
Public Class NewsTests
    ' Page_Load lists the sub-classes the user may publish in, with their ids in the page's nclass and anclass; the test
    ' lists the one it uses, made here under a class that the administrators' group may publish in.
    Private Shared Function SubClass(ByVal page As Page, ByVal name As String) As String()
        ' The class is named after the sub-class plus 类. The sub-class is then inserted under that
        ' class's id, found by name.
        Site.Query("insert into anclass(classname,anclassidorder,anweb,showorder) values ('" & name & "类',9,'#',0)")
        Site.Query("insert into nclass(anclassid,classname,nclassidorder,nweb) select anclassid,'" & name & "',1,'#' from anclass where classname='" & name & "类'")
        ' The administrators' group gets the class name with a trailing comma appended to zbqx,
        ' the list form moditype writes; here || concatenates strings.
        Site.Query("update zbtype set zbqx=zbqx||'" & name & "类,' where zbname='管理员'")
        CType(page.FindControl("dList1"), DropDownList).Items.Add(name)
        ' Returns the new sub-class's nclassid and anclassid in that order, which the tests put
        ' into the page's nclass and anclass arrays.
        Return Site.Table("select nclassid,anclassid from nclass where classname='" & name & "'")(0)
    End Function

    ' Another user's page meanwhile lists other sub-classes (none of this test's); then this request goes on.
    Private Shared Sub OtherUserOpens(ByVal path As String)
        Dim context = HttpContext.Current
        ' Setting the other page's nclass to a single id 0 must not change the first page, which
        ' still has to publish into its own sub-class.
        CallByName(Site.Open(path), "nclass", CallType.Let, New Object() {New String() {"0"}})
        HttpContext.Current = context
    End Sub

    Private Shared Function Editor(ByVal page As Page) As FredCK.FCKeditorV2.FCKeditor
        Return CType(page.FindControl("FCKeditor1"), FredCK.FCKeditorV2.FCKeditor)
    End Function

    <Fact>
    Public Sub InfoPublishesIntoTheChosenClass()
        Site.Run(Sub()
                     Dim page = Site.Open("sysgl/info.aspx")
                     Dim ids = SubClass(page, "通知公告")
                     ' dList1 holds only the one added item, so its index 0 maps to ids(0) and
                     ' ids(1).
                     CType(page, sysgl_info).nclass = {ids(0)}
                     CType(page, sysgl_info).anclass = {ids(1)}
                     OtherUserOpens("sysgl/info.aspx")
                     Site.Fill(page, "TextBox4", "开学典礼", "TextBox5", "pic.jpg", "TextBox6", "", "TextBox11", "uploadfile\b.flv")
                     Editor(page).Value = "<p>典礼</p>"
                     ' Ticking CheckBox2 must set newsflag to 1 while the other flags are stored
                     ' as 0, and infofrom is expected as 本站.
                     CType(page.FindControl("CheckBox2"), CheckBox).Checked = True
                     Site.Click(page, "Button2")
                     Assert.Contains("发布成功", Site.Output(page))
                     Assert.Equal({ids(0), ids(1), "<p>典礼</p>", "pic.jpg", "本站", "0", "1", "0", "0", "uploadfile\b.flv"},
                                  Site.Table("select ClassID,anClassID,Content,smallPic,infofrom,xyflag,newsflag,ggflag,floatflag,flvfile from Product where ProductName='开学典礼'")(0))
                     ' ChangeDate must be filled with a value that parses as a date.
                     Assert.True(Date.TryParse(Site.Query("select ChangeDate from Product where ProductName='开学典礼'"), Nothing))
                 End Sub)
    End Sub

    <Fact>
    Public Sub DelInfoListsByRoleDeletesTheTickedAndSendsToEdit()
        Site.Run(Sub()
                     Site.Query("insert into Product(ProductName,infofrom,ChangeDate) values ('教务通知','教务处','2026-1-1'),('总务通知','总务处','2026-1-2')")
                     Dim mine = Site.Query("select ProductID from Product where ProductName='总务通知'")
                     Dim other = Site.Query("select ProductID from Product where ProductName='教务通知'")
                     ' A user with QuanXian 教师 and bm 总务处 must see only the rows whose infofrom is
                     ' that department.
                     Dim page = Site.Open("sysgl/del_info.aspx", cookies:="lguser=clerk; QuanXian=" & HttpUtility.UrlEncode("教师") & "; bm=" & HttpUtility.UrlEncode("总务处"))
                     CType(page, sysgl_del_info).mypage(Nothing, New DataGridPageChangedEventArgs(Nothing, 0))
                     Assert.True(Site.Row(page, "del_info", mine) >= 0)
                     Assert.Equal(-1, Site.Row(page, "del_info", other))
                     ' Opened without the cookies argument, the grid must list the other
                     ' department's row too, and Label4 shows the total count.
                     page = Site.Open("sysgl/del_info.aspx")
                     CType(page, sysgl_del_info).mypage(Nothing, New DataGridPageChangedEventArgs(Nothing, 0))
                     Assert.Equal("合计：" & Site.Query("select count(*) from Product").ToString() & " 条记录", CType(page.FindControl("Label4"), Label).Text)
                     Assert.True(Site.Row(page, "del_info", other) >= 0)
                     Dim grid = CType(page.FindControl("del_info"), DataGrid)
                     ' Deleting with no box ticked only sets Label5's message.
                     Site.Click(page, "Butaddall")
                     Assert.Equal("删除项未选择！", CType(page.FindControl("Label5"), Label).Text)
                     CType(grid.Items(Site.Row(page, "del_info", other)).FindControl("chkdel"), CheckBox).Checked = True
                     Site.Click(page, "Butaddall")
                     Assert.Equal("删除成功！", CType(page.FindControl("Label5"), Label).Text)
                     Assert.Equal(0L, Site.Query("select count(*) from Product where ProductID=" & other))
                     Assert.Equal(1L, Site.Query("select count(*) from Product where ProductID=" & mine))
                     Site.Command(page, "del_info", mine, "Edit")
                     ' Edit redirects to modiinfo.aspx with the id and a t parameter, so the
                     ' redirect is compared from modiinfo on.
                     Assert.StartsWith("modiinfo.aspx?id=" & mine & "&t=", page.Response.RedirectLocation.Substring(page.Response.RedirectLocation.IndexOf("modiinfo")))
                     ' Deleting the only row of the last grid page shows the page before it.
                     While CLng(Site.Query("select count(*) from Product")) Mod 10 <> 1 OrElse CLng(Site.Query("select count(*) from Product")) < 11
                         Site.Query("insert into Product(ProductName,infofrom,ChangeDate) values ('通知','总务处','2026-1-3')")
                     End While
                     page = Site.Open("sysgl/del_info.aspx")
                     ' count / 10 is the zero-based index of that last page; for example, 21 / 10
                     ' gives 2.
                     CType(page, sysgl_del_info).mypage(Nothing, New DataGridPageChangedEventArgs(Nothing, CInt(Site.Query("select count(*) / 10 from Product"))))
                     grid = CType(page.FindControl("del_info"), DataGrid)
                     Dim last = grid.DataKeys(0)
                     Site.Command(page, "del_info", last, "Delete")
                     Assert.Equal(0L, Site.Query("select count(*) from Product where ProductID=" & last))
                     ' After the delete, the grid shows the page before it, full with ten rows.
                     Assert.Equal(10, grid.Items.Count)
                 End Sub)
    End Sub

    <Fact>
    Public Sub ModiinfoSavesTheChangesAndGoesBackToTheList()
        Site.Run(Sub()
                     Site.Query("insert into Product(ProductName,Content,infofrom,xyflag) values ('旧标题','旧内容','教务处',0)")
                     Dim id = Site.Query("select ProductID from Product where ProductName='旧标题'")
                     ' ID in the query string picks the row to edit.
                     Dim page = Site.Open("sysgl/modiinfo.aspx", "ID=" & id)
                     Dim ids = SubClass(page, "校园动态")
                     CType(page, sysgl_modiinfo).nclass = {ids(0)}
                     CType(page, sysgl_modiinfo).anclass = {ids(1)}
                     OtherUserOpens("sysgl/modiinfo.aspx")
                     Site.Fill(page, "TextBox4", "新标题", "TextBox5", "", "TextBox6", "", "TextBox11", "")
                     ' As in bottinfo, the comma and quotes must be stored as &#44; and &#34;.
                     Editor(page).Value = "<p>新内容, 'x'</p>"
                     ' Ticking CheckBox1 must set xyflag to 1 and leave newsflag at 0.
                     CType(page.FindControl("CheckBox1"), CheckBox).Checked = True
                     Site.Click(page, "Button2")
                     Assert.Contains("修改成功", Site.Output(page))
                     Assert.Equal({ids(0), ids(1), "新标题", "<p>新内容&#44; &#34;x&#34;</p>", "本站", "1", "0"},
                                  Site.Table("select ClassID,anClassID,ProductName,Content,infofrom,xyflag,newsflag from Product where ProductID=" & id)(0))
                     ' Button3 writes a script that sends the browser back to del_info.aspx.
                     Site.Click(page, "Button3")
                     Assert.Contains("window.location.href='del_info.aspx'", Site.Output(page))
                 End Sub)
    End Sub
End Class
