Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI.WebControls

Partial Public Class sysgl_nclass
    Inherits System.Web.UI.Page
    ' Kept in the page's view state: each user's page has its own, not one for all requests.
    Public Property nclass As String()
        Get
            ' Holds Nothing until the first non-postback load fills it, and the handlers that
            ' index it rely on that load having succeeded.
            Return ViewState("nclass")
        End Get
        Set(ByVal value As String())
            ViewState("nclass") = value
        End Set
    End Property
    ''' <summary>
    ''' Key of the row last loaded by gd_edit. Button1_Click puts it in the update's WHERE clause,
    ''' so an edit pick has to come before Button1.
    ''' </summary>
    Public Property okid As String
        Get
            Return ViewState("okid")
        End Get
        Set(ByVal value As String)
            ViewState("okid") = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the same guard chain as the product page: opendb.outsn, then the lguser cookie, then
    ''' qxok for "导航管理", with a redirect to login when there is no cookie. On the first load it
    ''' fills dlist1 from anclass ordered by anclassidorder; gd_nclass isn't bound until a selection
    ''' change or an add or update.
    ''' </summary>
    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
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
            If opendb.qxok(HttpUtility.UrlDecode(Request.Cookies("lguser").Value), "导航管理") = False Then
                opendb.endconn()
                Response.Write("<script>alert('权限不足！');</script>")
                Response.End()
            End If
            opendb.endconn()

            If Not Page.IsPostBack Then
                If opendb.Open("gwyks") = False Then
                    Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
                    Exit Sub
                End If

                Dim ds As New DataSet()
                ds = opendb.GetDS("select classname,anclassid from anclass order by anclassidorder", "anclass")
                If ds Is Nothing Then
                    opendb.endconn()
                    Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
                    Exit Sub
                End If

                opendb.endconn()

                dlist1.Items.Clear()
                If ds.Tables("anclass").Rows.Count > 0 Then
                    ' ReDim gives Count + 1 elements, so the last slot stays empty. Entry k holds
                    ' the anclassid for dlist1 item k, which is why nclass(dlist1.SelectedIndex)
                    ' picks the chosen class.
                    ReDim nclass(ds.Tables("anclass").Rows.Count)
                    For k As Integer = 0 To ds.Tables("anclass").Rows.Count - 1
                        dlist1.Items.Add(ds.Tables("anclass").Rows(k).Item("classname"))
                        nclass(k) = ds.Tables("anclass").Rows(k).Item("anclassid").ToString
                    Next
                End If
                ds.Dispose()
                ds = Nothing
            End If
        Else
            Response.Redirect("../xy_login.aspx")
        End If
    End Sub

    ''' <summary>
    ''' Binds gd_nclass when the query returns rows; otherwise it hides the grid and shows Label6.
    ''' On an open or load failure it only alerts and changes neither control.
    ''' </summary>
    Public Sub data_show(ByVal sqlstr As String)
        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If

        Dim ds As New DataSet()
        ds = opendb.GetDS(sqlstr, "nclass")
        If ds Is Nothing Then
            opendb.endconn()
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If

        opendb.endconn()

        If ds.Tables("nclass").Rows.Count > 0 Then
            Me.Label6.Visible = False
            Me.gd_nclass.Visible = True
            ' Same clamp as on the product page: with 12 rows, PageSize 5 and index 3, 15 >= 12,
            ' so the index becomes 11 \ 5 = 2.
            If Me.gd_nclass.CurrentPageIndex * Me.gd_nclass.PageSize >= ds.Tables("nclass").Rows.Count Then Me.gd_nclass.CurrentPageIndex = Math.Max(ds.Tables("nclass").Rows.Count - 1, 0) \ Me.gd_nclass.PageSize
            Me.gd_nclass.DataSource = ds.Tables("nclass").DefaultView
            Me.gd_nclass.DataBind()
        Else
            Me.gd_nclass.Visible = False
            Me.Label6.Visible = True
        End If

        ds.Dispose()
        ds = Nothing
    End Sub

    Public Sub mypage(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs)
        Me.gd_nclass.CurrentPageIndex = e.NewPageIndex
        Me.gd_nclass.EditItemIndex = -1
        ' Binds the page again using the subcategories of the class currently selected in dlist1.
        data_show("select nclassid,classname,nclassidorder,nweb from nclass where anclassid=" & nclass(dlist1.SelectedIndex) & " order by nclassidorder")
    End Sub

    Public Sub gd_dele(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)
        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If

        ' Exec_Comm's result is ignored, and the grid is bound again whether or not the delete
        ' succeeded.
        opendb.Exec_Comm("delete from nclass  where nclassid=" & Me.gd_nclass.DataKeys(e.Item.ItemIndex))
        opendb.endconn()

        Me.gd_nclass.EditItemIndex = -1
        data_show("select nclassid,classname,nclassidorder,nweb from nclass where anclassid=" & nclass(dlist1.SelectedIndex) & " order by nclassidorder")
    End Sub

    Public Sub gd_edit(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)
        ' okid is set before the connection opens, so it changes even if the load below fails.
        okid = Me.gd_nclass.DataKeys(e.Item.ItemIndex)
        Dim sqlt As String
        sqlt = "select classname,nclassidorder,nweb from nclass where nclassid=" & okid
        Dim ds As New DataSet()

        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If
        ds = opendb.GetDS(sqlt, "nclass")
        If ds Is Nothing Then
            opendb.endconn()
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If
        opendb.endconn()
        ' If the row no longer exists, the boxes are cleared, but okid still holds the missing
        ' key.
        If ds.Tables("nclass").Rows.Count > 0 Then
            Me.TextBox1.Text = ds.Tables("nclass").Rows(0).Item("classname")
            Me.TextBox2.Text = ds.Tables("nclass").Rows(0).Item("nclassidorder")
            Me.TextBox3.Text = ds.Tables("nclass").Rows(0).Item("nweb")
            Me.TextBox1.Focus()
        Else
            Me.TextBox1.Text = ""
            Me.TextBox2.Text = ""
            Me.TextBox3.Text = ""
        End If
        ds.Dispose()
        ds = Nothing
    End Sub

    ''' <summary>
    ''' Checks the three boxes in order, after Trim, and stops at the first blank one, focusing it.
    ''' It then updates the row named by okid and binds the selected class again.
    ''' </summary>
    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        If Trim(Me.TextBox1.Text) = "" Then
            Me.TextBox1.Focus()
            Response.Write("<script>alert('不为空值！');</script>")
            Exit Sub
        End If
        If Trim(Me.TextBox2.Text) = "" Then
            Me.TextBox2.Focus()
            Response.Write("<script>alert('不为空值！');</script>")
            Exit Sub
        End If
        If Trim(Me.TextBox3.Text) = "" Then
            Me.TextBox3.Focus()
            Response.Write("<script>alert('不为空值！');</script>")
            Exit Sub
        End If

        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If
        ' Val reads the leading number of the text: "12abc" gives 12, "abc" gives 0, and "3.5"
        ' gives 3.5. Formatting with the invariant culture always writes "." as the decimal point,
        ' whatever the server culture.
        If opendb.Exec_Comm("update nclass set classname='" & Replace(Trim(Me.TextBox1.Text), "'", "''") & "',nclassidorder=" & Val(Trim(Me.TextBox2.Text)).ToString(System.Globalization.CultureInfo.InvariantCulture) & ",nweb='" & Replace(Trim(Me.TextBox3.Text), "'", "''") & "' where nclassid=" & okid) Then
            Response.Write("<script>alert('修改成功！');</script>")
        Else
            Response.Write("<script>alert('修改失败！');</script>")
        End If
        opendb.endconn()
        data_show("select nclassid,classname,nclassidorder,nweb from nclass where anclassid=" & nclass(dlist1.SelectedIndex) & " order by nclassidorder")
    End Sub

    ''' <summary>
    ''' Uses the same blank checks as Button1, then inserts a new row under the anclassid selected
    ''' in dlist1 and binds that class again.
    ''' </summary>
    Protected Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        If Trim(Me.TextBox1.Text) = "" Then
            Me.TextBox1.Focus()
            Response.Write("<script>alert('不为空值！');</script>")
            Exit Sub
        End If
        If Trim(Me.TextBox2.Text) = "" Then
            Me.TextBox2.Focus()
            Response.Write("<script>alert('不为空值！');</script>")
            Exit Sub
        End If
        If Trim(Me.TextBox3.Text) = "" Then
            Me.TextBox3.Focus()
            Response.Write("<script>alert('不为空值！');</script>")
            Exit Sub
        End If

        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If
        If opendb.Exec_Comm("insert into nclass(classname,nclassidorder,nweb,anclassid) values ('" & Replace(Trim(Me.TextBox1.Text), "'", "''") & "'," & Val(Trim(Me.TextBox2.Text)).ToString(System.Globalization.CultureInfo.InvariantCulture) & ",'" & Replace(Trim(Me.TextBox3.Text), "'", "''") & "'," & nclass(dlist1.SelectedIndex) & ")") Then
            Response.Write("<script>alert('增加成功！');</script>")
        Else
            Response.Write("<script>alert('增加失败！');</script>")
        End If
        opendb.endconn()
        data_show("select nclassid,classname,nclassidorder,nweb from nclass where anclassid=" & nclass(dlist1.SelectedIndex) & " order by nclassidorder")
    End Sub

    ''' <summary>
    ''' Loads the subcategories of the newly chosen class and clears the edit boxes. okid is left as
    ''' it was, so Button1 still targets the row picked earlier.
    ''' </summary>
    Protected Sub dlist1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dlist1.SelectedIndexChanged
        data_show("select nclassid,classname,nclassidorder,nweb from nclass where anclassid=" & nclass(dlist1.SelectedIndex) & " order by nclassidorder")
        Me.TextBox1.Text = ""
        Me.TextBox2.Text = ""
        Me.TextBox3.Text = ""
    End Sub
End Class
