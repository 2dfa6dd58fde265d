Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI.WebControls

Partial Public Class anclass

    Inherits System.Web.UI.Page
    ' Kept in the page's view state: each user's page has its own, not one for all requests.
    Public Property okid As String
        Get
            ' The getter converts the view-state object to String, so okid is Nothing until
            ' gd_edit stores a key. Button1_Click relies on that stored key, on a later postback,
            ' to know which row to update.
            Return ViewState("okid")
        End Get
        Set(ByVal value As String)
            ViewState("okid") = value
        End Set
    End Property

    ''' <summary>
    ''' Paging handler for the grid. It moves to the requested page, drops any edit row and
    ''' re-queries the table, so the grid is rebound from the database on every page change.
    ''' </summary>
    Public Sub mypage(ByVal sender As Object, ByVal e As DataGridPageChangedEventArgs)
        gd_anclass.CurrentPageIndex = e.NewPageIndex
        gd_anclass.EditItemIndex = -1
        data_show("select * from anclass order by anclassidorder")
    End Sub

    ''' <summary>
    ''' Opens the connection, loads the query result into a table named anclass and closes the
    ''' connection before binding. If opening or reading fails, it shows an alert and leaves the
    ''' grid unbound.
    ''' </summary>
    Public Sub data_show(ByVal sqlstr As String)
        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If

        Dim ds As New DataSet
        ds = opendb.GetDS(sqlstr, "anclass")

        If ds Is Nothing Then
            opendb.endconn()
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If

        opendb.endconn()

        ' Pulls the page index back when it points past the data, such as after deleting the only
        ' row of the last page. With PageSize 10 and 25 rows, index 3 gives 30 >= 25, so the index
        ' becomes Max(24,0)\10 = 2, the last page. With 0 rows it becomes Max(-1,0)\10 = 0. The
        ' DataGrid can reject an out-of-range CurrentPageIndex when binding.
        If gd_anclass.CurrentPageIndex * gd_anclass.PageSize >= ds.Tables("anclass").Rows.Count Then gd_anclass.CurrentPageIndex = Math.Max(ds.Tables("anclass").Rows.Count - 1, 0) \ gd_anclass.PageSize
        gd_anclass.DataSource = ds.Tables("anclass").DefaultView
        gd_anclass.DataBind()
        ds.Dispose()
        ds = Nothing

    End Sub

    ''' <summary>
    ''' Delete handler. The clicked row's ItemIndex is its position within the bound page, and
    ''' DataKeys at that position gives the row's anclassid. Exec_Comm's result is not checked, so
    ''' the grid is reloaded with edit mode cleared whether or not the delete took effect.
    ''' </summary>
    Public Sub gd_dele(ByVal sender As Object, ByVal e As DataGridCommandEventArgs)
        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If

        opendb.Exec_Comm("delete from anclass  where anclassid=" & gd_anclass.DataKeys(e.Item.ItemIndex))
        opendb.endconn()

        gd_anclass.EditItemIndex = -1
        data_show("select * from anclass order by anclassidorder")
    End Sub

    ''' <summary>
    ''' Edit handler. It never puts the grid into edit mode; instead it keeps the row's key in okid
    ''' and copies the row's columns into the four text boxes. Button1_Click reads them back in the
    ''' same field order.
    ''' </summary>
    Public Sub gd_edit(ByVal sender As Object, ByVal e As DataGridCommandEventArgs)
        okid = gd_anclass.DataKeys(e.Item.ItemIndex)

        Dim sqlstr As String = "select * from anclass where anclassid=" + okid
        Dim ds As New DataSet

        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If

        ds = opendb.GetDS(sqlstr, "anclass")
        If ds Is Nothing Then
            opendb.endconn()
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If
        opendb.endconn()

        ' If the row is gone since the grid was bound, the boxes are cleared but okid still holds
        ' the key.
        If ds.Tables("anclass").Rows.Count > 0 Then
            TextBox1.Text = ds.Tables("anclass").Rows(0).Item("classname")
            TextBox2.Text = ds.Tables("anclass").Rows(0).Item("anclassidorder")

            TextBox4.Text = ds.Tables("anclass").Rows(0).Item("showorder")

            TextBox3.Text = ds.Tables("anclass").Rows(0).Item("anweb")
            TextBox1.Focus()
        Else
            TextBox1.Text = ""
            TextBox2.Text = ""
            TextBox3.Text = ""
            TextBox4.Text = ""
        End If
        ds.Dispose()
        ds = Nothing
    End Sub

    ''' <summary>
    ''' Runs on every request, postbacks included, so the grid and button handlers execute only
    ''' after the outsn, login-cookie and permission checks pass. The grid is filled from the
    ''' database only on the first request; postbacks keep it from view state.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If opendb.outsn() = False Then
            Response.Write("请联系开发商：www.belritor.com")
            Response.End()
        End If

        If Request.Cookies("lguser") Is Nothing OrElse HttpUtility.UrlDecode(Request.Cookies("lguser").Value) = "" Then
            Response.Redirect("../xy_login.aspx")
            Exit Sub
        End If

        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If

        ' When qxok returns 0 for this user and the named permission, the response ends before any
        ' handler runs.
        If opendb.qxok(HttpUtility.UrlDecode(Request.Cookies("lguser").Value), "导航管理") = 0 Then
            opendb.endconn()
            Response.Write("<script>alert('权限不足！');</script>")
            Response.End()
            Exit Sub
        End If
        opendb.endconn()

        If Page.IsPostBack = True Then
            Exit Sub
        End If

        data_show("select * from anclass order by anclassidorder")
    End Sub

    ''' <summary>
    ''' Update handler for the row held in okid. The first three boxes must be non-blank, and a
    ''' blank fourth box becomes 0. TextBox2 and TextBox4 must be numeric because they go into the
    ''' statement unquoted. The two text fields have each single quote doubled, so Tom's is written
    ''' as 'Tom''s'.
    ''' </summary>
    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        If Trim(TextBox1.Text) = "" Then
            TextBox1.Focus()
            Response.Write("<script>alert('不为空值！');</script>")
            Exit Sub

        End If

        If Trim(TextBox2.Text) = "" Then
            TextBox2.Focus()
            Response.Write("<script>alert('不为空值！');</script>")
            Exit Sub
        End If

        If Trim(TextBox3.Text) = "" Then
            TextBox3.Focus()
            Response.Write("<script>alert('不为空值！');</script>")
            Exit Sub
        End If

        If Trim(TextBox4.Text) = "" Then
            TextBox4.Text = 0
        End If

        If Not IsNumeric(Trim(TextBox2.Text)) Or Not IsNumeric(Trim(TextBox4.Text)) Then
            Response.Write("<script>alert('修改失败！');</script>")
            Exit Sub
        End If

        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If

        ' Exec_Comm's Boolean result picks the alert. Either way the connection is closed and the
        ' grid reloaded.
        If opendb.Exec_Comm("update anclass set classname='" + Replace(Trim(TextBox1.Text), "'", "''") + "',anclassidorder=" + Trim(TextBox2.Text) + ",anweb='" + Replace(Trim(TextBox3.Text), "'", "''") + "',showorder=" + Trim(TextBox4.Text) + " where anclassid=" + okid) Then
            Response.Write("<script>alert('修改成功！');</script>")
        Else
            Response.Write("<script>alert('修改失败！');</script>")
        End If

        opendb.endconn()
        data_show("select * from anclass order by anclassidorder")

    End Sub

    ''' <summary>
    ''' Insert handler with the same checks as Button1_Click. anclassid is left out of the column
    ''' list and okid is not used, so a new row is added even while a row is being edited.
    ''' </summary>
    Protected Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        If Trim(TextBox1.Text) = "" Then
            TextBox1.Focus()
            Response.Write("<script>alert('不为空值！');</script>")

            Exit Sub
        End If

        If Trim(TextBox2.Text) = "" Then
            TextBox2.Focus()
            Response.Write("<script>alert('不为空值！');</script>")
            Exit Sub
        End If

        If Trim(TextBox3.Text) = "" Then
            TextBox3.Focus()
            Response.Write("<script>alert('不为空值！');</script>")
            Exit Sub
        End If


        If Trim(TextBox4.Text) = "" Then
            TextBox4.Text = 0
        End If

        If Not IsNumeric(Trim(TextBox2.Text)) Or Not IsNumeric(Trim(TextBox4.Text)) Then
            Response.Write("<script>alert('增加失败！');</script>")
            Exit Sub
        End If

        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If

        If opendb.Exec_Comm("insert into anclass(classname,anclassidorder,anweb,showorder) values ('" + Replace(Trim(TextBox1.Text), "'", "''") + "'," + Trim(TextBox2.Text) + ",'" + Replace(Trim(TextBox3.Text), "'", "''") + "'," + Trim(TextBox4.Text) + ")") Then
            Response.Write("<script>alert('增加成功！');</script>")
        Else
            Response.Write("<script>alert('增加失败！');</script>")
        End If

        opendb.endconn()
        data_show("select * from anclass order by anclassidorder")

    End Sub
End Class
