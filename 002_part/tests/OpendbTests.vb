' opendb's helpers for the site's front pages, on the run's database.
Public Class OpendbTests
    <Fact>
    Public Sub OutbottinfoReadsTheBaseInfoRow()
        Site.Run(Sub()
                     Site.Query("update baseinfo set bottinfo='版权所有', rightpicd5='d5.aspx', menudh='<li>导航</li>'")
                     Assert.True(opendb.Open("gwyks"))
                     Assert.Equal("版权所有", opendb.outbottinfo())
                     opendb.endconn()
                     ' infox is read after endconn, so the test expects the baseinfo values set
                     ' above to stay available at indices 45 and 57 once the connection is closed.
                     Assert.Equal({"d5.aspx", "<li>导航</li>"}, {opendb.infox(45), opendb.infox(57)})
                 End Sub)
    End Sub

    <Fact>
    Public Sub FindrsTellsWhetherARowIsFound()
        Site.Run(Sub()
                     Assert.True(opendb.Open("gwyks"))
                     Assert.True(opendb.findrs("select * from SysAdmin where AdminName='admin'"))
                     Assert.False(opendb.findrs("select * from SysAdmin where AdminName='nobody'"))
                     opendb.endconn()
                 End Sub)
    End Sub

    <Fact>
    Public Sub UpdateDSWritesTheChangedRows()
        Site.Run(Sub()
                     Site.Query("insert into jtlink(linkname,linkorder,linkurl,linkpic) values ('教育局',1,'http://jyj.example/','')")
                     Assert.True(opendb.Open("gwyks"))
                     Dim ds = opendb.GetDS("select * from jtlink where linkname='教育局'", "jtlink")
                     ' The change is made only in the DataSet. Site.Query opens its own SQLite
                     ' connection, so it sees the new URL only if updateDS wrote the row to the
                     ' file.
                     ds.Tables("jtlink").Rows(0)("linkurl") = "http://edu.example/"
                     Assert.True(opendb.Open("gwyks"))
                     Assert.True(opendb.updateDS(ds, "select * from jtlink", "jtlink"))
                     Assert.Equal("http://edu.example/", Site.Query("select linkurl from jtlink where linkname='教育局'"))
                     Assert.True(opendb.Open("gwyks"))
                     ' A statement on a table that does not exist is expected to make GetDS give
                     ' Nothing and Exec_Comm give False, rather than throw out of the test.
                     Assert.Null(opendb.GetDS("select * from nosuchtable", "x"))
                     Assert.True(opendb.Open("gwyks"))
                     Assert.False(opendb.Exec_Comm("update nosuchtable set x=1"))
                     opendb.endconn()
                 End Sub)
    End Sub

    <Fact>
    Public Sub GetexceldsRunsTheQueryOnASheet()
        Site.Run(Sub()
                     ' AppDomainAppPath is the site copy under the test's base directory, so ".."
                     ' leads back to that base directory and then to data/scores.xls.
                     Dim ds = opendb.getexcelds("select name from [Sheet1$] where score > 80", "scores", IO.Path.Combine(HttpRuntime.AppDomainAppPath, "..", "data", "scores.xls"))
                     Assert.Equal({"张三"}, ds.Tables("scores").Rows.Cast(Of Data.DataRow).Select(Function(r) r(0)))
                     ' The stub's Open throws FileNotFoundException for the missing workbook, and
                     ' getexcelds is expected to return Nothing in its place.
                     Assert.Null(opendb.getexcelds("select * from [Sheet1$]", "scores", "missing.xls"))
                 End Sub)
    End Sub

    <Fact>
    Public Sub QxokLooksUpTheUsersGroup()
        Site.Run(Sub()
                     Assert.True(opendb.Open("gwyks"))
                     ' In order, the expected results are: 1 for a right the admin's group holds,
                     ' and 0 for an unknown right, an unknown user, and 管理, which is only the end
                     ' of 导航管理. So part of a name does not match.
                     Assert.Equal({1, 0, 0, 0}, {opendb.qxok("admin", "导航管理"), opendb.qxok("admin", "无此权限"), opendb.qxok("nobody", "导航管理"), opendb.qxok("admin", "管理")})
                     opendb.endconn()
                 End Sub)
    End Sub

    ' One request's Open and endconn on another thread leave this request's connection open.
    <Fact>
    Public Sub EachRequestKeepsItsConnection()
        Site.Run(Sub()
                     Assert.True(opendb.Open("gwyks"))
                     Dim other As New Threading.Thread(Sub()
                                                           opendb.Open("gwyks")
                                                           opendb.endconn()
                                                       End Sub)
                     other.Start()
                     ' Join makes sure the other thread's endconn has finished before this thread
                     ' runs its command.
                     other.Join()
                     Assert.True(opendb.Exec_Comm("update tp set xmsum=xmsum where id=1"))
                     opendb.endconn()
                 End Sub)
    End Sub

    <Fact>
    Public Sub TextHelpers()
        ' Of this input only the three digits survive; the spaces, quote, letters, equals sign and
        ' dashes are all dropped.
        Assert.Equal("111", opendb.cutsql(" 1' OR 1=1--"))
        Assert.Equal("a&#34;b&#44;c", opendb.repdyh("a'b,c"))
        Assert.Equal("a'b,c", opendb.repdyh2("a&#34;b&#44;c"))
        ' dateok pads month and day to two digits each and joins them with a dot, so March 5 gives
        ' 03.05.
        Assert.Equal({"03.05", "12.25"}, {opendb.dateok(#3/5/2024#), opendb.dateok(#12/25/2024#)})
        Assert.Equal({"abc...", "abc"}, {opendb.mid_str("abcdef", 3), opendb.mid_str("abc", 3)})
        Assert.Equal({"366310", ""}, {opendb.md6("2"), opendb.md6("")})
        Assert.Equal({72, 88, 92, 19, 123}, opendb.EDcode("admin", 2).Select(Function(c) AscW(c)))
        ' Encoding again with the same key gives back the input, and empty input gives 1.
        Assert.Equal({"admin", "1"}, {opendb.EDcode(opendb.EDcode("admin", 2), 2), opendb.EDcode("", 2)})
    End Sub
End Class
