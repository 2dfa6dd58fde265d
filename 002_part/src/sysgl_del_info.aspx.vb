Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI.WebControls

Partial Public Class sysgl_del_info
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Paging handler for del_info. It stores the new page index, leaves edit mode, and then binds
    ''' again with the role-based query, because a DataGrid only shows the new page after it is
    ''' bound again.
    ''' </summary>
    Public Sub mypage(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs)
        Me.del_info.CurrentPageIndex = e.NewPageIndex
        Me.del_info.EditItemIndex = -1
        ' If the decoded QuanXian cookie isn't 管理员, only rows whose infofrom equals the decoded bm
        ' cookie are shown, with single quotes doubled inside the literal; otherwise every row is
        ' shown. Both cases list the highest ProductID first.
        If HttpUtility.UrlDecode(Request.Cookies("QuanXian").Value) <> "管理员" Then
            data_show("select ProductID,ProductName,ChangeDate from Product where infofrom='" & Replace(HttpUtility.UrlDecode(Request.Cookies("bm").Value), "'", "''") & "' order by ProductID desc")
        Else
            data_show("select ProductID,ProductName,ChangeDate from Product order by ProductID desc")
        End If

    End Sub

    ''' <summary>
    ''' Opens the connection, loads the query into a table named Product and closes the connection
    ''' before binding. On an open or load failure it only writes an alert, so the grid and Label4
    ''' keep their previous contents.
    ''' </summary>
    Public Sub data_show(ByVal sqlstr As String)
        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If

        Dim ds As New DataSet()
        ds = opendb.GetDS(sqlstr, "Product")
        If ds Is Nothing Then
            opendb.endconn()
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If

        opendb.endconn()
        Dim total As Integer
        total = ds.Tables("Product").Rows.Count
        ' Moves the page index back to the last page that still has rows. For example, with 25
        ' rows, PageSize 10 and index 3, 30 >= 25, so the index becomes 24 \ 10 = 2. With 0 rows,
        ' Max(-1, 0) \ PageSize gives 0. Without this, binding after deletions could leave the
        ' index past the last page, and the DataGrid raises an error.
        If Me.del_info.CurrentPageIndex * Me.del_info.PageSize >= total Then Me.del_info.CurrentPageIndex = Math.Max(total - 1, 0) \ Me.del_info.PageSize
        Me.del_info.DataSource = ds.Tables("Product").DefaultView
        Me.del_info.DataBind()
        ds.Dispose()
        ds = Nothing
        Me.Label4.Text = "合计：" & total.ToString & " 条记录"
    End Sub

    Public Sub gd_edit(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)
        ' Passes the clicked row's DataKeys value to modiinfo.aspx as id; t carries the current
        ' second of the clock (0–59).
        Response.Redirect("modiinfo.aspx?id=" & Me.del_info.DataKeys(e.Item.ItemIndex) & "&t=" & Second(Now).ToString)
    End Sub

    Public Sub gd_dele(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)
        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If

        ' The result of Exec_Comm is not checked, so the grid is bound again whether or not the
        ' delete succeeded.
        opendb.Exec_Comm("delete from Product  where ProductID=" & Me.del_info.DataKeys(e.Item.ItemIndex))
        opendb.endconn()
        Me.del_info.EditItemIndex = -1
        If HttpUtility.UrlDecode(Request.Cookies("QuanXian").Value) <> "管理员" Then
            data_show("select ProductID,ProductName,ChangeDate from Product where infofrom='" & Replace(HttpUtility.UrlDecode(Request.Cookies("bm").Value), "'", "''") & "' order by ProductID desc")
        Else
            data_show("select ProductID,ProductName,ChangeDate from Product order by ProductID desc")
        End If
    End Sub

    ''' <summary>
    ''' On each request, the response ends if opendb.outsn returns False. A non-empty lguser cookie
    ''' must then pass opendb.qxok for "信息管理", or the response ends after an alert. With no cookie,
    ''' the user is redirected to the login page.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If opendb.outsn() = False Then
            Response.Write("请联系开发商：www.vendor.example")
            Response.End()
        End If

        Dim lguser As String = ""
        If Request.Cookies("lguser") IsNot Nothing Then lguser = HttpUtility.UrlDecode(Request.Cookies("lguser").Value)

        If lguser <> "" Then
            If opendb.Open("gwyks") = False Then
                Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
                Exit Sub
            End If
            If opendb.qxok(HttpUtility.UrlDecode(Request.Cookies("lguser").Value), "信息管理") = False Then
                opendb.endconn()
                Response.Write("<script>alert('权限不足！');</script>")
                Response.End()
            End If
            opendb.endconn()

            ' The grid is bound only on the first load; on postbacks, the event handlers bind it
            ' again.
            If Not Page.IsPostBack Then
                If HttpUtility.UrlDecode(Request.Cookies("QuanXian").Value) <> "管理员" Then
                    data_show("select ProductID,ProductName,ChangeDate from Product where infofrom='" & Replace(HttpUtility.UrlDecode(Request.Cookies("bm").Value), "'", "''") & "' order by ProductID desc")
                Else
                    data_show("select ProductID,ProductName,ChangeDate from Product order by ProductID desc")
                End If
            End If
        Else
            Response.Redirect("../xy_login.aspx")
        End If
    End Sub

    ''' <summary>
    ''' Sets the chkdel box in each row that del_info currently holds (the current page only) to
    ''' match Chkall, and clears the status label.
    ''' </summary>
    Protected Sub Chkall_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Chkall.CheckedChanged
        Me.Label5.Text = ""
        Dim ddi As DataGridItem
        Dim chkd As CheckBox
        For Each ddi In Me.del_info.Items
            chkd = ddi.FindControl("chkdel")
            If Chkall.Checked Then
                chkd.Checked = True
            Else
                chkd.Checked = False
            End If
        Next ddi
    End Sub

    Protected Sub Butaddall_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Butaddall.Click
        Dim ddi As DataGridItem
        Dim failed As Boolean
        Dim checkedCount As Integer
        Dim chkd As CheckBox
        Dim lab As Label
        ' Deletes the key in labela1 for each checked row, one at a time, and stops at the first
        ' failure. Rows deleted before the failure stay deleted, and the grid is bound again only
        ' when all deletes succeed.
        For Each ddi In Me.del_info.Items
            chkd = ddi.FindControl("chkdel")
            lab = ddi.FindControl("labela1")
            If chkd.Checked Then
                checkedCount = checkedCount + 1
                If okbbsdele(lab.Text) Then
                    failed = False
                Else
                    failed = True
                    Exit For
                End If
            End If
        Next ddi
        If checkedCount > 0 Then
            If failed Then
                Me.Label5.Text = "警告:" & Err.Description
            Else
                Me.Label5.Text = "删除成功！"
                If HttpUtility.UrlDecode(Request.Cookies("QuanXian").Value) <> "管理员" Then
                    data_show("select ProductID,ProductName,ChangeDate from Product where infofrom='" & Replace(HttpUtility.UrlDecode(Request.Cookies("bm").Value), "'", "''") & "' order by ProductID desc")
                Else
                    data_show("select ProductID,ProductName,ChangeDate from Product order by ProductID desc")
                End If
            End If
        Else
            Me.Label5.Text = "删除项未选择！"
        End If
    End Sub

    ''' <summary>
    ''' Returns Exec_Comm's result for a single delete. If the connection can't be opened, it exits
    ''' with the default False, which makes Butaddall_Click report a failure.
    ''' </summary>
    Public Function okbbsdele(ByVal kid As String) As Boolean
        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Function
        End If
        okbbsdele = opendb.Exec_Comm("delete from Product where ProductID=" & kid)
        opendb.endconn()
    End Function

End Class
