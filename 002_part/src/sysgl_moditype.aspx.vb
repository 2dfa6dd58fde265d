Imports System.Web.UI.WebControls
Imports System.Data.OleDb


''' <summary>
''' Edits the zbtype table of groups. Each group has a name (zbname) and a comma-terminated list of
''' checkbox captions (zbqx). The captions come from checkboxes built at run time, one per row of
''' anclass, plus eight fixed checkboxes.
''' </summary>
Public Class sysgl_moditype
    Inherits System.Web.UI.Page

    Protected WithEvents Head1 As System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents gd_zbtype As System.Web.UI.WebControls.DataGrid
    Protected WithEvents TextBox1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents CheckBox1 As System.Web.UI.WebControls.CheckBox
    Protected WithEvents CheckBox2 As System.Web.UI.WebControls.CheckBox
    Protected WithEvents CheckBox3 As System.Web.UI.WebControls.CheckBox
    Protected WithEvents CheckBox4 As System.Web.UI.WebControls.CheckBox
    Protected WithEvents CheckBox5 As System.Web.UI.WebControls.CheckBox
    Protected WithEvents CheckBox6 As System.Web.UI.WebControls.CheckBox
    Protected WithEvents CheckBox7 As System.Web.UI.WebControls.CheckBox
    Protected WithEvents CheckBox8 As System.Web.UI.WebControls.CheckBox
    Protected WithEvents php As System.Web.UI.WebControls.Label
    Protected WithEvents Button1 As System.Web.UI.WebControls.Button
    Protected WithEvents Button2 As System.Web.UI.WebControls.Button
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents MyDataGrid As System.Web.UI.WebControls.DataGrid

    ' Kept in the page's view state: each user's page has its own, not one for all requests.
    Public Property okid As String
        Get
            Return ViewState("okid")
        End Get
        Set(ByVal value As String)
            ViewState("okid") = value
        End Set
    End Property
    ''' <summary>
    ''' Count of the run-time checkboxes, named checkclass0 to checkclass(classnum-1). It is not
    ''' kept between requests, so Page_Load counts it again each time. The loops in gd_edit and the
    ''' button handlers depend on that count.
    ''' </summary>
    Public classnum As Integer
    ''' <summary>
    ''' Paging handler. It moves the grid to the requested page and sets EditItemIndex to -1 so no
    ''' row stays in edit mode. Then it reloads all rows, because the grid keeps no data between
    ''' requests.
    ''' </summary>
    Public Sub mypage(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs)
        gd_zbtype.CurrentPageIndex = e.NewPageIndex
        gd_zbtype.EditItemIndex = -1
        Call data_show("select * from zbtype order by id")
    End Sub
    ''' <summary>
    ''' Opens the connection, fills a DataSet table named "zbtype" and closes the connection on both
    ''' the success and failure paths. Then it binds the grid.
    ''' </summary>
    Public Sub data_show(ByVal sqlstr As String)
        Dim dspage As New DataSet
        If Not opendb.Open("gwyks") Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If
        dspage = opendb.GetDS(sqlstr, "zbtype")
        If dspage Is Nothing Then
            opendb.endconn()
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If
        opendb.endconn()
        ' Keeps the page index in range, for example after a delete empties the last page. With
        ' PageSize 10, 25 rows and CurrentPageIndex 3, 30 >= 25, so the index becomes (25-1)\10 =
        ' 2. With 0 rows, Max(-1,0) gives page 0.
        If gd_zbtype.CurrentPageIndex * gd_zbtype.PageSize >= dspage.Tables("zbtype").Rows.Count Then gd_zbtype.CurrentPageIndex = Math.Max(dspage.Tables("zbtype").Rows.Count - 1, 0) \ gd_zbtype.PageSize
        gd_zbtype.DataSource = dspage.Tables("zbtype").DefaultView
        gd_zbtype.DataBind()
        dspage.Dispose()
        dspage = Nothing
    End Sub
    ''' <summary>
    ''' Delete command handler. It deletes the row whose key sits at the clicked item's position in
    ''' the current page, leaves edit mode and rebinds the grid.
    ''' </summary>
    Public Sub gd_dele(ByVal sender As Object, ByVal e As DataGridCommandEventArgs)
        If Not opendb.Open("gwyks") Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If
        opendb.Exec_Comm("delete from zbtype  where id=" & gd_zbtype.DataKeys(e.Item.ItemIndex))
        opendb.endconn()
        gd_zbtype.EditItemIndex = -1
        Call data_show("select * from zbtype order by id")
    End Sub
    ''' <summary>
    ''' Loads one group into the edit controls. okid keeps its key so that Button1 can update the
    ''' same row on a later postback.
    ''' </summary>
    Public Sub gd_edit(ByVal Sender As Object, ByVal e As DataGridCommandEventArgs)
        Dim dspage As DataSet
        Dim sqlstr As String
        Dim zbqx As String
        Dim i As Integer
        Dim box As CheckBox

        okid = gd_zbtype.DataKeys(e.Item.ItemIndex)
        sqlstr = "select * from zbtype where id=" & okid
        dspage = New DataSet
        If Not opendb.Open("gwyks") Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If
        dspage = opendb.GetDS(sqlstr, "zbtype")
        If dspage Is Nothing Then
            opendb.endconn()
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If
        opendb.endconn()

        zbqx = ""
        ' If the row no longer exists, only the name is cleared. The run-time checkboxes keep
        ' their previous state. zbqx stays "", so every fixed checkbox below comes out unchecked.
        If dspage.Tables("zbtype").Rows.Count > 0 Then
            TextBox1.Text = dspage.Tables("zbtype").Rows(0).Item("zbname")
            zbqx = dspage.Tables("zbtype").Rows(0).Item("zbqx")
            For i = 0 To classnum - 1
                box = CType(php.FindControl("checkclass" + i.ToString), CheckBox)
                ' A leading comma is added to the stored list so that only whole entries match.
                ' With zbqx "math,art,", the text ",math,art," contains ",art," but not ",ar,".
                ' CompareMethod.Text makes the match ignore case.
                If InStr("," & zbqx, "," & box.Text & ",", CompareMethod.Text) > 0 Then
                    box.Checked = True
                Else
                    box.Checked = False
                End If
            Next
            TextBox1.Focus()
        Else
            TextBox1.Text = ""
        End If
        dspage.Dispose()
        dspage = Nothing
        ' The fixed checkboxes use the same whole-entry test against the same list. They run after
        ' the run-time boxes, matching the order Button1 and Button2 write them in.
        If InStr("," & zbqx, "," & CheckBox1.Text & ",", CompareMethod.Text) > 0 Then
            CheckBox1.Checked = True
        Else
            CheckBox1.Checked = False
        End If
        If InStr("," & zbqx, "," & CheckBox2.Text & ",", CompareMethod.Text) > 0 Then
            CheckBox2.Checked = True
        Else
            CheckBox2.Checked = False
        End If
        If InStr("," & zbqx, "," & CheckBox3.Text & ",", CompareMethod.Text) > 0 Then
            CheckBox3.Checked = True
        Else
            CheckBox3.Checked = False
        End If
        If InStr("," & zbqx, "," & CheckBox4.Text & ",", CompareMethod.Text) > 0 Then
            CheckBox4.Checked = True
        Else
            CheckBox4.Checked = False
        End If
        If InStr("," & zbqx, "," & CheckBox5.Text & ",", CompareMethod.Text) > 0 Then
            CheckBox5.Checked = True
        Else
            CheckBox5.Checked = False
        End If
        If InStr("," & zbqx, "," & CheckBox6.Text & ",", CompareMethod.Text) > 0 Then
            CheckBox6.Checked = True
        Else
            CheckBox6.Checked = False
        End If
        If InStr("," & zbqx, "," & CheckBox7.Text & ",", CompareMethod.Text) > 0 Then
            CheckBox7.Checked = True
        Else
            CheckBox7.Checked = False
        End If
        If InStr("," & zbqx, "," & CheckBox8.Text & ",", CompareMethod.Text) > 0 Then
            CheckBox8.Checked = True
        Else
            CheckBox8.Checked = False
        End If

    End Sub
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Ends the response when opendb.outsn returns False, before any login or database work.
        If Not opendb.outsn() Then
            Response.Write("请联系开发商：www.vendor.example")
            Response.End()
        End If
        Dim lguser As String = ""

        ' The login name is read from the URL-decoded "lguser" cookie. A missing or empty cookie
        ' sends the user to the login page.
        If Request.Cookies("lguser") IsNot Nothing Then lguser = System.Web.HttpUtility.UrlDecode(Request.Cookies("lguser").Value)
        If lguser <> "" Then
            Dim sqlstr As String
            Dim command As System.Data.OleDb.OleDbCommand
            Dim oleReader As System.Data.OleDb.OleDbDataReader
            Dim k As Integer

            If Not opendb.Open("gwyks") Then
                Exit Sub
            End If
            ' Rebuilds one checkbox per anclass row, in anclassidorder, on every request,
            ' postbacks included. This lets the later click handlers find them with FindControl by
            ' their index-based IDs. If the table's rows or order change between requests, index i
            ' can point to a different caption.
            sqlstr = "select classname from anclass order by anclassidorder"
            command = New OleDbCommand(sqlstr, opendb.Conn)
            command.CommandTimeout = 120
            oleReader = command.ExecuteReader
            Dim box As CheckBox
            ' Reset before counting so the field matches exactly the checkboxes added on this
            ' request.
            classnum = 0
            k = 0
            While oleReader.Read()
                box = New CheckBox
                box.ID = "checkclass" + k.ToString
                box.Text = oleReader("classname")
                php.Controls.Add(box)
                classnum = classnum + 1
                k = k + 1
            End While
            oleReader.Close()
            oleReader = Nothing
            command.Dispose()
            command = Nothing
            opendb.endconn()
            ' The connection was closed after the class query, so it is opened again for the
            ' permission check.
            If Not opendb.Open("gwyks") Then
                Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
                Exit Sub
            End If

            ' A result of 0 from qxok for this user and the "组别管理" right means no access. The
            ' response ends after an alert.
            If opendb.qxok(System.Web.HttpUtility.UrlDecode(Request.Cookies("lguser").Value), "组别管理") = 0 Then
                opendb.endconn()
                Response.Write("<script>alert('权限不足！');</script>")
                Response.End()
                Exit Sub
            End If
            opendb.endconn()
            ' The grid is bound only on the first load. On postbacks the paging, delete and button
            ' handlers rebind it themselves after changing data.
            If Not Page.IsPostBack Then
                '窗体首次加载
                '创建dataset对象并填充'
                Call data_show("select * from zbtype order by id")
            End If

        Else
            Response.Redirect("../xy_login.aspx")
        End If

    End Sub


    ''' <summary>
    ''' Saves the edit controls to the row whose key gd_edit stored in okid.
    ''' </summary>
    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim okstr As String
        Dim i As Integer
        Dim box As CheckBox

        ' A name that is empty or only spaces is refused before any database work.
        If Trim(TextBox1.Text) = "" Then
            TextBox1.Focus()
            Response.Write("<script>alert('不为空值！');</script>")
            Exit Sub
        End If
        okstr = ""
        ' Builds the list in the format gd_edit parses: each checked caption followed by a comma,
        ' run-time boxes first, then CheckBox1 to CheckBox8. For example, "math,art," results, or
        ' "" if nothing is checked.
        For i = 0 To classnum - 1
            box = CType(php.FindControl("checkclass" + i.ToString), CheckBox)
            If box.Checked Then
                okstr = okstr & box.Text & ","
            End If
        Next
        If CheckBox1.Checked Then
            okstr = okstr & CheckBox1.Text & ","
        End If
        If CheckBox2.Checked Then
            okstr = okstr & CheckBox2.Text & ","
        End If
        If CheckBox3.Checked Then
            okstr = okstr & CheckBox3.Text & ","
        End If
        If CheckBox4.Checked Then
            okstr = okstr & CheckBox4.Text & ","
        End If
        If CheckBox5.Checked Then
            okstr = okstr & CheckBox5.Text & ","
        End If
        If CheckBox6.Checked Then
            okstr = okstr & CheckBox6.Text & ","
        End If
        If CheckBox7.Checked Then
            okstr = okstr & CheckBox7.Text & ","
        End If
        If CheckBox8.Checked Then
            okstr = okstr & CheckBox8.Text & ","
        End If


        If Not opendb.Open("gwyks") Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If
        ' Single quotes in the name and the list are doubled so they stay inside the SQL string
        ' literals. The alert reports the Boolean returned by Exec_Comm.
        If opendb.Exec_Comm("update zbtype set zbname='" & Replace(Trim(TextBox1.Text), "'", "''") & "',zbqx='" & Replace(okstr, "'", "''") & "' where id=" & okid) Then
            Response.Write("<script>alert('修改成功！');</script>")
        Else
            Response.Write("<script>alert('修改失败！');</script>")
        End If
        opendb.endconn()
        ' Rebinds the grid so that the changed row is shown.
        Call data_show("select * from zbtype order by id")

    End Sub

    ''' <summary>
    ''' Adds a new group from the same controls. It uses the same validation and list format as
    ''' Button1 but inserts a row instead of updating okid's row.
    ''' </summary>
    Protected Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim okstr As String
        Dim i As Integer
        Dim box As CheckBox

        If Trim(TextBox1.Text) = "" Then
            TextBox1.Focus()
            Response.Write("<script>alert('不为空值！');</script>")
            Exit Sub
        End If
        ' Unlike Button1, the connection is opened before the list is built. Every path after this
        ' point reaches endconn.
        If Not opendb.Open("gwyks") Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If
        okstr = ""
        For i = 0 To classnum - 1
            box = CType(php.FindControl("checkclass" + i.ToString), CheckBox)
            If box.Checked Then
                okstr = okstr & box.Text & ","
            End If
        Next
        If CheckBox1.Checked Then
            okstr = okstr & CheckBox1.Text & ","
        End If
        If CheckBox2.Checked Then
            okstr = okstr & CheckBox2.Text & ","
        End If
        If CheckBox3.Checked Then
            okstr = okstr & CheckBox3.Text & ","
        End If
        If CheckBox4.Checked Then
            okstr = okstr & CheckBox4.Text & ","
        End If
        If CheckBox5.Checked Then
            okstr = okstr & CheckBox5.Text & ","
        End If
        If CheckBox6.Checked Then
            okstr = okstr & CheckBox6.Text & ","
        End If
        If CheckBox7.Checked Then
            okstr = okstr & CheckBox7.Text & ","
        End If
        If CheckBox8.Checked Then
            okstr = okstr & CheckBox8.Text & ","
        End If


        ' Only zbname and zbqx are supplied in the insert. After the alert, the grid is rebound so
        ' the new row appears.
        If opendb.Exec_Comm("insert into zbtype(zbname,zbqx) values ('" & Replace(Trim(TextBox1.Text), "'", "''") & "','" & Replace(okstr, "'", "''") & "')") Then
            Response.Write("<script>alert('增加成功！');</script>")
        Else
            Response.Write("<script>alert('增加失败！');</script>")
        End If
        opendb.endconn()
        Call data_show("select * from zbtype order by id")

    End Sub


End Class
