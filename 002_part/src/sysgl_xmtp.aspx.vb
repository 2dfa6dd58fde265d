Imports System.Data
Imports System.Data.OleDb
Imports System.Web

''' <summary>
''' Manages voting items stored in the tp table: the gd_tp DataGrid lists every row except id 1, and
''' the user can rename a picked row, delete rows or add new ones. Page_Load applies the outsn,
''' cookie and permission checks, then binds the grid on first load only. gd_edit copies the picked
''' row's key into okid and its name into TextBox1. Button1_Click later updates the row named by
''' okid, while Button2_Click inserts TextBox1 as a new row. Each change ends by calling data_show
''' again, so the grid matches the table.
''' </summary>
Public Class sysgl_xmtp
    Inherits System.Web.UI.Page

    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents gd_tp As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents TextBox1 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Button1 As Global.System.Web.UI.WebControls.Button
    Protected WithEvents Button2 As Global.System.Web.UI.WebControls.Button
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ' Kept in the page's view state: each user's page has its own, not one for all requests.
    Public Property okid As String
        Get
            Return ViewState("okid")
        End Get
        Set(ByVal value As String)
            ViewState("okid") = value
        End Set
    End Property
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If opendb.outsn() = False Then
            Response.Write("请联系开发商：www.vendor.example")
            Response.End()
        End If
        If Request.Cookies("lguser") IsNot Nothing AndAlso HttpUtility.UrlDecode(Request.Cookies("lguser").Value) <> "" Then
            If opendb.Open("gwyks") = False Then
                Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
                Exit Sub
            End If
            If opendb.qxok(HttpUtility.UrlDecode(Request.Cookies("lguser").Value), "投票管理") = 0 Then
                opendb.endconn()
                Response.Write("<script>alert('权限不足！');</script>")
                Response.End()
            End If
            opendb.endconn()

            ' Postbacks skip this bind, because the grid rebuilds its rows from view state and the
            ' handlers below rebind whenever they change data.
            If IsPostBack = True Then
                Exit Sub
            End If

            ' Row id 1 is left out of every listing on this page, so it can never be picked here
            ' for edit or delete.
            data_show("select * from tp where id<>1")

        Else
            Response.Redirect("../xy_login.aspx")
        End If
    End Sub
    ''' <summary>
    ''' Fills a DataSet table named tp from the query and binds it; the connection is closed right
    ''' after GetDS, before binding, because the DataSet already holds the rows.
    ''' </summary>
    Public Sub data_show(ByVal sqlstr As String)
        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If
        Dim myDataSet As DataSet = New DataSet
        myDataSet = opendb.GetDS(sqlstr, "tp")
        If myDataSet Is Nothing Then
            opendb.endconn()
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If
        opendb.endconn()

        If myDataSet.Tables("tp").Rows.Count > 0 Then
            gd_tp.Visible = True
            ' After a delete, the current page can lie past the end, so it is moved to the last
            ' page. With 11 rows, PageSize 10 and page index 2, 2*10=20 >= 11, so the index
            ' becomes (11-1)\10 = 1.
            If gd_tp.CurrentPageIndex * gd_tp.PageSize >= myDataSet.Tables("tp").Rows.Count Then gd_tp.CurrentPageIndex = Math.Max(myDataSet.Tables("tp").Rows.Count - 1, 0) \ gd_tp.PageSize
            gd_tp.DataSource = myDataSet.Tables("tp").DefaultView
            gd_tp.DataBind()
        Else
            ' With no rows, the grid is hidden instead of being shown empty.
            gd_tp.Visible = False
        End If
        myDataSet.Dispose()
        myDataSet = Nothing
    End Sub
    ''' <summary>
    ''' Paging handler: it takes the new page, leaves edit mode and rebinds with the same query.
    ''' </summary>
    Public Sub mypage(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs)
        gd_tp.CurrentPageIndex = e.NewPageIndex
        gd_tp.EditItemIndex = -1
        data_show("select * from tp where id<>1")
    End Sub
    Public Sub gd_dele(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)
        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If
        ' DataKeys holds each row's key in item order, so the clicked item's index gives the id to
        ' delete.
        opendb.Exec_Comm("delete from tp  where id=" & gd_tp.DataKeys(e.Item.ItemIndex))
        opendb.endconn()
        gd_tp.EditItemIndex = -1
        data_show("select * from tp where id<>1")
    End Sub
    Public Sub gd_edit(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)
        ' Kept in view state, so Button1_Click, on a later postback, knows which row to update.
        okid = gd_tp.DataKeys(e.Item.ItemIndex)

        Dim myDataSet As DataSet
        Dim sqlstr As String = "select * from tp where id=" + okid
        myDataSet = New DataSet
        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If
        myDataSet = opendb.GetDS(sqlstr, "tp")
        If myDataSet Is Nothing Then
            opendb.endconn()
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If
        opendb.endconn()
        If myDataSet.Tables("tp").Rows.Count > 0 Then
            ' Puts the current name into the text box for editing; if the row is gone, the box is
            ' cleared instead.
            TextBox1.Text = myDataSet.Tables("tp").Rows(0).Item("xmname")

            TextBox1.Focus()
        Else
            TextBox1.Text = ""
        End If
        myDataSet.Dispose()
        myDataSet = Nothing
    End Sub

    ''' <summary>
    ''' Renames the row picked by gd_edit; blank input, after Trim, is refused before any connection
    ''' is opened.
    ''' </summary>
    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        If Trim(TextBox1.Text) = "" Then
            TextBox1.Focus()
            Response.Write("<script>alert('不为空值！');</script>")
            Exit Sub
        End If
        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If
        ' Single quotes are doubled so that a name such as it's stays inside the SQL string
        ' literal; the result of Exec_Comm picks the success or the failure alert.
        If (opendb.Exec_Comm("update tp set xmname='" & Replace(Trim(TextBox1.Text), "'", "''") & "' where id=" & okid)) Then
            Response.Write("<script>alert('修改成功！');</script>")
        Else
            Response.Write("<script>alert('修改失败！');</script>")
        End If
        opendb.endconn()
        data_show("select * from tp where id<>1")
    End Sub

    ''' <summary>
    ''' Adds the trimmed TextBox1 text as a new voting item, with the same blank check and quote
    ''' doubling as Button1_Click.
    ''' </summary>
    Protected Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        If Trim(TextBox1.Text) = "" Then
            TextBox1.Focus()
            Response.Write("<script>alert('不为空值！');</script>")
            Exit Sub
        End If
        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If
        If (opendb.Exec_Comm("insert into tp(xmname) values ('" & Replace(Trim(TextBox1.Text), "'", "''") & "')")) Then
            Response.Write("<script>alert('增加成功！');</script>")
        Else
            Response.Write("<script>alert('增加失败！');</script>")
        End If
        opendb.endconn()
        data_show("select * from tp where id<>1")
    End Sub
End Class
