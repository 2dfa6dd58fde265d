' The admin pages that keep a list: add, edit (the row's values back in the boxes), update and delete.
Public Class ListPageTests
    ' Another user's page picks the row with this key for editing meanwhile; then the first page's request goes on.
    Private Shared Sub OtherUserEdits(ByVal path As String, ByVal grid As String, ByVal key As Object)
        ' The caller's context is kept and put back at the end, so the first page's later clicks
        ' run in its own request again.
        Dim context = HttpContext.Current
        Dim other = Site.Open(path)
        ' mypage is called with page index 0 through CallByName so the other grid is bound before
        ' its Edit command picks the row by key.
        CallByName(other, "mypage", CallType.Method, Nothing, New DataGridPageChangedEventArgs(Nothing, 0))
        Site.Command(other, grid, key, "Edit")
        HttpContext.Current = context
    End Sub

    <Theory>
    <InlineData("sysgl/anclass.aspx", "gd_anclass", "anclass", "anclassid", "classname", "TextBox2", "7", "TextBox3", "#", "TextBox4", "")>
    <InlineData("sysgl/mglink.aspx", "gd_anclass", "jtlink", "id", "linkname", "TextBox2", "3", "TextBox3", "http://example.org/", "TextBox4", "")>
    <InlineData("sysgl/xmtp.aspx", "gd_tp", "tp", "id", "xmname")>
    Public Sub ListAddEditUpdateDelete(ByVal path As String, ByVal grid As String, ByVal table As String, ByVal key As String, ByVal column As String, ParamArray ByVal others As String())
        ' The test receives its arguments in a: path, grid, table, key column and name column,
        ' followed from index 5 on by box name and value pairs that fill the page's other boxes.
        Site.Run(Sub(a)
                     Dim page = Site.Open(a(0))
                     Site.Fill(page, a.Skip(5).ToArray())
                     ' An empty name must be refused before anything is inserted.
                     Site.Fill(page, "TextBox1", "")
                     Site.Click(page, "Button2")
                     Assert.Contains("不为空值", Site.Output(page))
                     Site.Fill(page, "TextBox1", "名称甲")
                     Site.Click(page, "Button2")
                     Assert.Contains("增加成功", Site.Output(page))
                     ' The new row's key is found by its name, so the name has to be unique in the
                     ' table. 名称丙 is added as a second row for the other user to pick.
                     Dim id = Site.Query("select " & a(3) & " from " & a(2) & " where " & a(4) & "='名称甲'")
                     Site.Fill(page, "TextBox1", "名称丙")
                     Site.Click(page, "Button2")
                     Dim another = Site.Query("select " & a(3) & " from " & a(2) & " where " & a(4) & "='名称丙'")
                     Site.Fill(page, "TextBox1", "")
                     ' TextBox1 was emptied just before, so the assertion shows that Edit put the
                     ' row's name back.
                     Site.Command(page, a(1), id, "Edit")
                     Assert.Equal("名称甲", Site.Box(page, "TextBox1").Text)
                     ' Another page picks the second row meanwhile, yet this page's update must
                     ' still go to the row it picked. For that reason both names are checked
                     ' afterwards.
                     OtherUserEdits(a(0), a(1), another)
                     Site.Fill(page, "TextBox1", "名称乙")
                     Site.Click(page, "Button1")
                     Assert.Contains("修改成功", Site.Output(page))
                     Assert.Equal("名称乙", Site.Query("select " & a(4) & " from " & a(2) & " where " & a(3) & "=" & id))
                     Assert.Equal("名称丙", Site.Query("select " & a(4) & " from " & a(2) & " where " & a(3) & "=" & another))
                     Site.Command(page, a(1), id, "Delete")
                     Assert.Equal(0L, Site.Query("select count(*) from " & a(2) & " where " & a(3) & "=" & id))
                     ' Deleting the second row too leaves no row from this test in the table.
                     Site.Command(page, a(1), another, "Delete")
                 End Sub, {path, grid, table, key, column}.Concat(others).ToArray())
    End Sub

    <Fact>
    Public Sub NclassOfTheChosenClass()
        Site.Run(Sub()
                     Site.Query("insert into anclass(classname,anclassidorder,anweb,showorder) values ('专业设置',1,'#',0)")
                     Dim page = Site.Open("sysgl/nclass.aspx")
                     Dim list = CType(page.FindControl("dlist1"), DropDownList)
                     ' The test fills the page's nclass array and the drop-down itself, both in
                     ' anclassidorder. This makes a list index map to the anclassid at the same
                     ' index.
                     Dim ids = Site.Table("select classname,anclassid from anclass order by anclassidorder")
                     CType(page, sysgl_nclass).nclass = ids.Select(Function(r) r(1)).ToArray()
                     list.Items.AddRange(ids.Select(Function(r) New ListItem(r(0))).ToArray())
                     ' 专业设置 is selected by the index of its anclassid in that array.
                     list.SelectedIndex = Array.IndexOf(CType(page, sysgl_nclass).nclass, Site.Query("select anclassid from anclass where classname='专业设置'").ToString())
                     ' Changing the list must show Label6, and a successful add hides it again.
                     Site.Change(page, "dlist1")
                     Assert.True(page.FindControl("Label6").Visible)
                     Site.Fill(page, "TextBox1", "计算机", "TextBox2", "2", "TextBox3", "#")
                     Site.Click(page, "Button2")
                     ' The sub-class must be saved under the anclassid at the selected index.
                     Dim id = Site.Query("select nclassid from nclass where classname='计算机' and anclassid=" & CType(page, sysgl_nclass).nclass(list.SelectedIndex))
                     Assert.NotNull(id)
                     Assert.False(page.FindControl("Label6").Visible)
                     ' A sub-class under anclassid 0 belongs to no listed class. After the grid is
                     ' rebound it must not be among the grid's rows, so Row gives -1.
                     Site.Query("insert into nclass(anclassid,classname,nclassidorder,nweb) values (0,'别类',1,'#')")
                     CType(page, sysgl_nclass).mypage(Nothing, New DataGridPageChangedEventArgs(Nothing, 0))
                     Assert.Equal(-1, Site.Row(page, "gd_nclass", Site.Query("select nclassid from nclass where classname='别类'")))
                     ' The boxes are emptied first so Edit is seen to refill name, order and
                     ' address.
                     Site.Fill(page, "TextBox1", "", "TextBox2", "", "TextBox3", "")
                     Site.Command(page, "gd_nclass", id, "Edit")
                     Assert.Equal({"计算机", "2", "#"}, {Site.Box(page, "TextBox1").Text, Site.Box(page, "TextBox2").Text, Site.Box(page, "TextBox3").Text})
                     Site.Fill(page, "TextBox2", "5")
                     Site.Click(page, "Button1")
                     ' Only the order box was changed, and the update must store 5 as a number.
                     Assert.Equal(5L, Site.Query("select nclassidorder from nclass where nclassid=" & id))
                     Site.Command(page, "gd_nclass", id, "Delete")
                     Assert.Equal(0L, Site.Query("select count(*) from nclass where nclassid=" & id))
                 End Sub)
    End Sub

    ' Page_Load puts one radio button a group into php, as here.
    Private Shared Sub AddGroups(ByVal page As Page)
        ' Each button's ID is checkclass plus its index in zbtype id order, and classnum gets the
        ' number of groups.
        Dim groups = Site.Table("select zbname from zbtype order by id")
        For i As Integer = 0 To groups.Count - 1
            page.FindControl("php").Controls.Add(New RadioButton With {.ID = "checkclass" & i, .Text = groups(i)(0), .GroupName = "butck1"})
        Next
        CType(page, sysgl_mageuser).classnum = groups.Count
    End Sub

    <Fact>
    Public Sub MageuserInAGroupWithAnEncodedPassword()
        Site.Run(Sub()
                     Site.Query("insert into zbtype(zbname,zbqx) values ('管理','')")
                     Dim page = Site.Open("sysgl/mageuser.aspx")
                     AddGroups(page)
                     ' checkclass0 is the first group by id, not the 管理 group just added. The
                     ' saved QuanXian is expected to be 管理员.
                     CType(page.FindControl("checkclass0"), RadioButton).Checked = True
                     Site.Fill(page, "TextBox1", "teacher", "TextBox2", "教务处", "TextBox3", "pass,1")
                     Site.Click(page, "Button2")
                     Assert.Contains("增加成功", Site.Output(page))
                     ' The password must be stored through the same EDcode and repdyh chain the
                     ' login uses, comma included.
                     Dim id = Site.Query("select id from SysAdmin where AdminName='teacher' and QuanXian='管理员' and AdminPass='" & opendb.repdyh(opendb.EDcode("pass,1", 2)) & "'")
                     Assert.NotNull(id)
                     Site.Fill(page, "TextBox1", "", "TextBox3", "")
                     CType(page.FindControl("checkclass0"), RadioButton).Checked = False
                     ' The boxes are cleared and the button unticked first, so Edit is seen to
                     ' restore name, password and group.
                     Site.Command(page, "gd_SysAdmin", id, "Edit")
                     Assert.Equal({"teacher", "pass,1"}, {Site.Box(page, "TextBox1").Text, Site.Box(page, "TextBox3").Text})
                     Assert.True(CType(page.FindControl("checkclass0"), RadioButton).Checked)
                     ' Only 管理员's button is ticked again, not 管理's, even though 管理 is a prefix of
                     ' 管理员.
                     Assert.False(CType(page.FindControl("checkclass" & Site.Table("select zbname from zbtype order by id").FindIndex(Function(r) r(0) = "管理")), RadioButton).Checked)
                     ' Another page picks the row with id 1 meanwhile. The update must still
                     ' change only this row, so row 1 keeps the encoded password admin.
                     OtherUserEdits("sysgl/mageuser.aspx", "gd_SysAdmin", 1)
                     ' A single quote in the new password must be stored as well.
                     Site.Fill(page, "TextBox3", "new'2")
                     Site.Click(page, "Button1")
                     Assert.Equal({opendb.repdyh(opendb.EDcode("new'2", 2)), "管理员"}, Site.Table("select AdminPass,QuanXian from SysAdmin where id=" & id)(0))
                     Assert.Equal(opendb.repdyh(opendb.EDcode("admin", 2)), Site.Query("select AdminPass from SysAdmin where id=1"))
                     Site.Command(page, "gd_SysAdmin", id, "Delete")
                     Assert.Equal(0L, Site.Query("select count(*) from SysAdmin where id=" & id))
                     ' The group added at the start is removed again.
                     Site.Query("delete from zbtype where zbname='管理'")
                 End Sub)
    End Sub

    ' Page_Load puts one check box a class into php, as here.
    Private Shared Sub AddClasses(ByVal page As Page)
        ' The check boxes checkclass0 onward follow anclassidorder, and classnum gets the number
        ' of classes.
        Dim classes = Site.Table("select classname from anclass order by anclassidorder")
        For i As Integer = 0 To classes.Count - 1
            page.FindControl("php").Controls.Add(New CheckBox With {.ID = "checkclass" & i, .Text = classes(i)(0)})
        Next
        CType(page, sysgl_moditype).classnum = classes.Count
    End Sub

    <Fact>
    Public Sub ModitypeSavesTheTickedPermissions()
        Site.Run(Sub()
                     ' Two classes share order 2, and 德育 is a prefix of 德育园地, so the permissions
                     ' must be matched by whole names.
                     Site.Query("insert into anclass(classname,anclassidorder,anweb,showorder) values ('德育园地',2,'#',0),('德育',2,'#',0)")
                     Dim page = Site.Open("sysgl/moditype.aspx")
                     AddClasses(page)
                     Dim box = Function(name As String) CType(page.FindControl(name), CheckBox)
                     ' Each box is found by its class name, because classes with equal order can
                     ' come back in either order.
                     Dim classBox = box("checkclass" & Site.Table("select classname from anclass order by anclassidorder").FindIndex(Function(r) r(0) = "德育园地"))
                     Dim partBox = box("checkclass" & Site.Table("select classname from anclass order by anclassidorder").FindIndex(Function(r) r(0) = "德育"))
                     classBox.Checked = True
                     box("CheckBox1").Checked = True
                     box("CheckBox6").Checked = True
                     Site.Fill(page, "TextBox1", "教师组")
                     Site.Click(page, "Button2")
                     Dim id = Site.Query("select id from zbtype where zbname='教师组'")
                     ' zbqx lists each ticked name followed by a comma. The class name comes
                     ' first, then CheckBox1 adds 导航管理 and CheckBox6 adds 信息管理.
                     Assert.Equal("德育园地,导航管理,信息管理,", Site.Query("select zbqx from zbtype where id=" & id))
                     For Each b In {classBox, box("CheckBox1"), box("CheckBox6")}
                         b.Checked = False
                     Next
                     box("CheckBox2").Checked = True
                     ' Before Edit, all three boxes are cleared and CheckBox2 is ticked. The
                     ' assertion then shows that Edit sets every box from zbqx: CheckBox2 is
                     ' cleared and 德育 stays unticked even though its name is inside 德育园地.
                     Site.Command(page, "gd_zbtype", id, "Edit")
                     Assert.Equal({True, True, True, False, False}, {classBox.Checked, box("CheckBox1").Checked, box("CheckBox6").Checked, box("CheckBox2").Checked, partBox.Checked})
                     OtherUserEdits("sysgl/moditype.aspx", "gd_zbtype", 1)
                     box("CheckBox8").Checked = True
                     Site.Click(page, "Button1")
                     ' CheckBox8 appends 右栏管理 after the earlier entries.
                     Assert.Equal("德育园地,导航管理,信息管理,右栏管理,", Site.Query("select zbqx from zbtype where id=" & id))
                     Site.Command(page, "gd_zbtype", id, "Delete")
                     Assert.Equal(0L, Site.Query("select count(*) from zbtype where id=" & id))
                 End Sub)
    End Sub
End Class
