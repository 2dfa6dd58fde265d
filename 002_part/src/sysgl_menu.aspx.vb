Imports System.Data.OleDb

Partial Class sysgl_menu
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Shared state filled by outmenu and outnclass: row 0 of anclass holds three generated strings
    ''' (column 0 the top-level links, 1 the linkset entries, 2 the linkset array declarations),
    ''' rows 1 to 5 hold one top-level class per column from 1 up, tempo collects the list items and
    ''' anclassi(0) the class count.
    ''' </summary>
    Public tempo, anclassi(2), anclass(6, 30) As String

    ''' <summary>
    ''' Regenerates the navigation markup and stores it in baseinfo, keeping one open connection for
    ''' both outmenu's reads and the update.
    ''' </summary>
    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
        Else
            Call outmenu()
            ' outmenu must have run first on the open connection, because the update writes the
            ' strings it leaves in anclass row 0 and tempo.
            opendb.Exec_Comm("update  baseinfo  set menu1='" & opendb.repdyh(anclass(0, 0)) & "',menu2='" & opendb.repdyh(anclass(0, 1)) & "',menu3='" & opendb.repdyh(anclass(0, 2)) & "',menudh='" & opendb.repdyh(tempo) & "'")
            opendb.endconn()
            Response.Write("<script>alert('生成完毕！');</script>")
        End If
    End Sub

   
    ''' <summary>
    ''' Only a non-empty lguser cookie lets the page render; without it the browser is redirected to
    ''' the login page, and a zero from qxok for this user ends the response.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Request.Cookies("lguser") IsNot Nothing AndAlso HttpUtility.UrlDecode(Request.Cookies("lguser").Value) <> "" Then
            If opendb.outsn = False Then Response.Write("请联系开发商：www.software-vendor.example") : Response.End()
            If opendb.Open("gwyks") = False Then
                Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Else
                If opendb.qxok(HttpUtility.UrlDecode(Request.Cookies("lguser").Value), "导航管理") = 0 Then
                    opendb.endconn()
                    Response.Write("<script>alert('权限不足！');</script>")
                    Response.End()
                Else
                    opendb.endconn()
                End If
            End If
        Else
            Response.Redirect("../xy_login.aspx")
        End If
    End Sub

    Public Sub outmenu()
        Dim sqlstr As String
        sqlstr = "select * from anclass where classname<>'特殊内容' order by anclassidorder"
        Dim anclass_cmd As OleDbCommand = New OleDbCommand(sqlstr, opendb.Conn)
        anclass_cmd.CommandTimeout = 120
        Dim anclass_read As OleDbDataReader = anclass_cmd.ExecuteReader()
        Try
            ' Column 0 is reserved for the generated strings, so classes start at column 1 and
            ' client-side indexes use j - 1, making the first class linkset[0].
            Dim j As Integer = 1
            ' Clears the accumulators so each run starts fresh before appending.
            anclass(0, 0) = "" : anclass(0, 1) = "" : anclass(0, 2) = ""
            tempo = ""
            Do While anclass_read.Read()
                ' The array starts with columns 0 to 30; a 31st class (j = 31) grows the last
                ' dimension by one each time.
                If j > UBound(anclass, 2) Then ReDim Preserve anclass(6, j)
                anclass(1, j) = anclass_read("anclassid")
                anclass(2, j) = anclass_read("classname")
                anclass(3, j) = anclass_read("anweb")
                ' Called after the name is stored in anclass(2, j), which outnclass uses as the
                ' list item heading.
                Call outnclass(anclass(1, j), j)
                tempo = tempo & anclass(5, j)
                If anclass(3, j) = "#" Then anclass(3, j) = "class.aspx?id=" & anclass_read("anclassid")
                If anclass_read("anweb") <> "#" Then
                    anclass(0, 0) = anclass(0, 0) & "<a href='" & anclass_read("anweb") & "' target='_blank'>" & anclass_read("classname") & "</a> "
                Else
                    ' The showmenu index j - 1 matches the linkset index written below and in
                    ' outnclass, so hovering shows that class's submenu.
                    anclass(0, 0) = anclass(0, 0) & "<a onmouseover='showmenu(event," & (j - 1).ToString() & ",1,false)' onmouseout='delayhidemenu()' href='" & "class.aspx?id=" & anclass_read("anclassid") & "' target='_blank'>" & anclass_read("classname") & "</a> "
                End If
                anclass(0, 2) = anclass(0, 2) & "linkset[" & (j - 1).ToString() & "]=new Array();"
                j = j + 1
            Loop
            ' Drops the trailing space left after the last link.
            If Len(anclass(0, 0)) > 0 Then anclass(0, 0) = Mid(anclass(0, 0), 1, Len(anclass(0, 0)) - 1)
            ' Stores how many classes were read, "0" when none.
            If j <= 1 Then anclassi(0) = "0" Else anclassi(0) = (j - 1).ToString
        Finally
            anclass_read.Close()
            anclass_read = Nothing
            anclass_cmd.Dispose()
            anclass_cmd = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Builds the submenu for the class whose id is temp and stores it in column i, appending its
    ''' linkset entries to the shared anclass(0, 1).
    ''' </summary>
    Public Sub outnclass(ByVal temp As String, ByVal i As Integer)
        anclass(4, i) = "" : anclass(5, i) = ""
        Dim sqlstr As String
        sqlstr = "select * from nclass where anclassid=? order by nclassidorder"
        Dim nclass_cmd As OleDbCommand = New OleDbCommand(sqlstr, opendb.Conn)
        nclass_cmd.Parameters.AddWithValue("anclassid", temp)
        nclass_cmd.CommandTimeout = 120
        Dim nclass_read As OleDbDataReader = nclass_cmd.ExecuteReader()
        Try
            Dim j As Integer = 0
            Do While nclass_read.Read()
                If nclass_read("nweb") <> "#" Then
                    anclass(4, i) = anclass(4, i) & "<div class=menuitems>" & "<a href=" & nclass_read("nweb") & ">" & nclass_read("classname") & "</a></div>"
                    ' Entries are numbered from zero per class, so the third item of the second
                    ' class becomes linkset[1][2].
                    anclass(0, 1) = anclass(0, 1) & "linkset[" & (i - 1).ToString() & "][" & j.ToString() & "]=" & "'<div class=menuitems align=left>" & "<a href=" & nclass_read("nweb") & ">" & nclass_read("classname") & "</a></div>'; "
                    anclass(5, i) = anclass(5, i) & "<a href=" & nclass_read("nweb") & ">" & nclass_read("classname") & "</a>、"
                Else
                    anclass(4, i) = anclass(4, i) & "<div class=menuitems>" & "<a href=" & "subclass.aspx?id=" & nclass_read("nclassid") & ">" & nclass_read("classname") & "</a></div>"
                    anclass(0, 1) = anclass(0, 1) & "linkset[" & (i - 1).ToString() & "][" & j.ToString() & "]=" & "'<div class=menuitems align=left>" & "<a href=" & "subclass.aspx?id=" & nclass_read("nclassid") & ">" & nclass_read("classname") & "</a></div>'; "
                    anclass(5, i) = anclass(5, i) & "<a href=" & "subclass.aspx?id=" & nclass_read("nclassid") & ">" & nclass_read("classname") & "</a>、"
                End If
                j = j + 1
            Loop
            ' Each sub-item link ends with the separator 、, and Mid with length - 1 removes the
            ' last one; a class with no sub-items gets only its bracketed name.
            If anclass(5, i) <> "" Then
                anclass(5, i) = "<li>" & "【" & anclass(2, i) & "】" & "：" & Mid(anclass(5, i), 1, Len(anclass(5, i)) - 1) & "</li>"
            Else
                anclass(5, i) = "<li>" & "【" & anclass(2, i) & "】</li>"
            End If
        Finally
            nclass_read.Close()
            nclass_read = Nothing
            nclass_cmd.Dispose()
            nclass_cmd = Nothing
        End Try
    End Sub

End Class
