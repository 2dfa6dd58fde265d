Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI.WebControls

Partial Class sysgl_mglink
    Inherits System.Web.UI.Page

    ' Kept in the page's view state: each user's page has its own, not one for all requests.
    Public Property okid As String
        Get
            Return ViewState("okid")
        End Get
        Set(ByVal value As String)
            ViewState("okid") = value
        End Set
    End Property

    Public Sub mypage(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs)
        ' Paging handler: it moves to the chosen page, leaves edit mode and reloads the links
        ' sorted by linkorder.
        gd_anclass.CurrentPageIndex = e.NewPageIndex
        gd_anclass.EditItemIndex = -1
        data_show("select * from jtlink order by linkorder")
    End Sub
    ''' <summary>
    ''' Loads the query's rows into a "jtlink" table and binds them to gd_anclass. The connection is
    ''' closed as soon as the read returns.
    ''' </summary>
    Sub data_show(ByVal sqlstr As String)
        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
        Else
            Dim myds As New DataSet
            myds = opendb.GetDS(sqlstr, "jtlink")
            If myds Is Nothing Then
                opendb.endconn()
                Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Else
                opendb.endconn()
                ' Clamps the page index to the last page with rows. For example, with PageSize 5,
                ' 10 rows and index 2: 10 >= 10, so the index becomes (10-1)\5 = 1. With no rows
                ' it becomes 0.
                If gd_anclass.CurrentPageIndex * gd_anclass.PageSize >= myds.Tables("jtlink").Rows.Count Then gd_anclass.CurrentPageIndex = Math.Max(myds.Tables("jtlink").Rows.Count - 1, 0) \ gd_anclass.PageSize
                gd_anclass.DataSource = myds.Tables("jtlink").DefaultView
                gd_anclass.DataBind()
                myds.Dispose()
                myds = Nothing
            End If
        End If

    End Sub
    Sub gd_dele(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)
        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
        Else
            ' The key is read from DataKeys at the clicked row's position on the current page. The
            ' delete's result is not checked, and the reload below clamps the page if it emptied.
            opendb.Exec_Comm("delete from jtlink  where id=" & gd_anclass.DataKeys(e.Item.ItemIndex))
            opendb.endconn()
            gd_anclass.EditItemIndex = -1
            data_show("select * from jtlink order by linkorder")
        End If
    End Sub

    Sub gd_edit(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)
        ' The key stays in view state so that the update in Button1_Click later acts on this row.
        okid = gd_anclass.DataKeys(e.Item.ItemIndex)
        Dim SqlS As String = "select * from jtlink where id=" & okid
        Dim ds As DataSet
        ds = New DataSet


        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
        Else

            ds = opendb.GetDS(SqlS, "jtlink")
            If ds Is Nothing Then
                opendb.endconn()
                Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Else
                opendb.endconn()
                If ds.Tables("jtlink").Rows.Count > 0 Then
                    TextBox1.Text = ds.Tables("jtlink").Rows(0).Item("linkname")
                    ' The box numbering does not follow the columns: TextBox2 holds linkorder,
                    ' TextBox3 the URL and TextBox4 the picture.
                    TextBox2.Text = ds.Tables("jtlink").Rows(0).Item("linkorder")

                    TextBox4.Text = ds.Tables("jtlink").Rows(0).Item("linkpic")
                    TextBox3.Text = ds.Tables("jtlink").Rows(0).Item("linkurl")
                    TextBox1.Focus()
                Else
                    ' All four boxes are cleared when no row has the key.
                    TextBox1.Text = ""
                    TextBox2.Text = ""
                    TextBox3.Text = ""
                    TextBox4.Text = ""
                End If
                ds.Dispose()
                ds = Nothing
            End If
        End If

    End Sub

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init

    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' When outsn is False, the response ends here.
        If opendb.outsn = False Then
            Response.Write("请联系开发商：www.vendor.example")
            Response.End()
        End If
        ' A missing or empty lguser cookie redirects to the login page, and its URL-decoded value
        ' is what qxok checks against the "友情链接" right.
        If Request.Cookies("lguser") IsNot Nothing AndAlso HttpUtility.UrlDecode(Request.Cookies("lguser").Value) <> "" Then

            If opendb.Open("gwyks") = False Then
                Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
                ' On a first load, a failed open only shows the alert and the grid stays empty. On
                ' a postback the response ends, so no handler runs without the database.
                If Me.Page.IsPostBack Then
                    Response.End()
                End If
            ElseIf opendb.qxok(HttpUtility.UrlDecode(Request.Cookies("lguser").Value), "友情链接") = 0 Then
                opendb.endconn()
                Response.Write("<script>alert('权限不足！');</script>")
                Response.End()
            Else
                opendb.endconn()
                ' Postbacks keep the grid from view state, and the handlers reload it after
                ' changes.
                If Me.Page.IsPostBack = False Then
                    data_show("select * from jtlink order by linkorder")
                End If
            End If
        Else
            Response.Redirect("../xy_login.aspx")
        End If
    End Sub

    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
        ' Name, order and URL are required and are checked in that order; the first empty one gets
        ' focus and the save stops.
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
            ' The picture box is optional: an empty value becomes "0" through the implicit
            ' Integer-to-String conversion.
            TextBox4.Text = 0
        End If

        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
        Else
            ' Val reads the leading number of the order text, so "12abc" gives 12 and "abc" gives
            ' 0. The invariant culture keeps a dot as the decimal mark, so 1.5 is written as 1.5
            ' under any server culture. Text fields have their single quotes doubled, and okid
            ' picks the row that gd_edit set.
            If opendb.Exec_Comm("update jtlink set linkname='" & Replace(Trim(TextBox1.Text), "'", "''") & "',linkorder=" & Val(Trim(TextBox2.Text)).ToString(System.Globalization.CultureInfo.InvariantCulture) & ",linkurl='" & Replace(Trim(TextBox3.Text), "'", "''") & "',linkpic='" & Replace(Trim(TextBox4.Text), "'", "''") & "' where id=" & okid) Then
                Response.Write("<script>alert('修改成功！');</script>")
            Else
                Response.Write("<script>alert('修改失败！');</script>")
            End If
            opendb.endconn()
            ' data_show opens its own connection, so this one is closed first.
            data_show("select * from jtlink order by linkorder")
        End If
    End Sub

    Protected Sub Button2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button2.Click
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
        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
        Else
            ' Uses the same values as the update, inserted as a new row without an id so that the
            ' database assigns it.
            If opendb.Exec_Comm("insert into jtlink(linkname,linkorder,linkurl,linkpic) values ('" & Replace(Trim(TextBox1.Text), "'", "''") & "'," & Val(Trim(TextBox2.Text)).ToString(System.Globalization.CultureInfo.InvariantCulture) & ",'" & Replace(Trim(TextBox3.Text), "'", "''") & "','" & Replace(Trim(TextBox4.Text), "'", "''") & "')") Then
                Response.Write("<script>alert('增加成功！');</script>")
            Else
                Response.Write("<script>alert('增加失败！');</script>")

            End If
            opendb.endconn()
            data_show("select * from jtlink order by linkorder")
        End If

    End Sub

    Protected Sub Button1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Load

    End Sub
End Class
