Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI.WebControls

Partial Class sysgl_mageuser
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
    ''' <summary>
    ''' Number of permission radio buttons that Page_Load built on this request. It is not kept
    ''' between requests, so it is 0 until Page_Load runs, and every loop over
    ''' checkclass0..checkclass(classnum-1) depends on that rebuild.
    ''' </summary>
    Public classnum As Integer

    ''' <summary>
    ''' Paging handler: it moves to the chosen page, leaves edit mode and reloads the list, since
    ''' the grid only shows the page that was last bound.
    ''' </summary>
    Public Sub mypage(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs)
        gd_SysAdmin.CurrentPageIndex = e.NewPageIndex
        gd_SysAdmin.EditItemIndex = -1
        data_show("select * from SysAdmin order by id")
    End Sub
    ''' <summary>
    ''' Loads the query's rows into a "SysAdmin" table and binds them to the grid. The connection is
    ''' closed right after the read, whether the result is a DataSet or Nothing, and before any
    ''' binding.
    ''' </summary>
    Sub data_show(ByVal sqlstr As String)
        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
        Else
            Dim myds As New DataSet
            myds = opendb.GetDS(sqlstr, "SysAdmin")
            If myds Is Nothing Then
                opendb.endconn()
                Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Else
                opendb.endconn()
                ' Pulls the page index back to the last page that still has rows. For example,
                ' with PageSize 10, 25 rows and index 3: 30 >= 25, so the index becomes (25-1)\10
                ' = 2. With no rows, Math.Max gives 0 and the index becomes 0, so binding never
                ' asks for a page past the end.
                If gd_SysAdmin.CurrentPageIndex * gd_SysAdmin.PageSize >= myds.Tables("SysAdmin").Rows.Count Then gd_SysAdmin.CurrentPageIndex = Math.Max(myds.Tables("SysAdmin").Rows.Count - 1, 0) \ gd_SysAdmin.PageSize
                gd_SysAdmin.DataSource = myds.Tables("SysAdmin").DefaultView
                gd_SysAdmin.DataBind()
                myds.Dispose()
                myds = Nothing
            End If
        End If

    End Sub
    Sub gd_dele(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)
        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
        Else
            ' The key comes from the grid's DataKeys at the clicked row's position on the current
            ' page, and the delete's result is not checked.
            opendb.Exec_Comm("delete from SysAdmin  where id=" & gd_SysAdmin.DataKeys(e.Item.ItemIndex))
            opendb.endconn()
            gd_SysAdmin.EditItemIndex = -1
            ' Reloading after the delete lets data_show clamp the page index if the last page
            ' became empty.
            data_show("select * from SysAdmin order by id")
        End If
    End Sub

    Sub gd_edit(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)
        ' Storing the key in view state lets the later Button1_Click update target this row on its
        ' own postback.
        okid = gd_SysAdmin.DataKeys(e.Item.ItemIndex)
        Dim SqlS As String = "select * from SysAdmin where id=" & okid
        Dim ds As DataSet
        ds = New DataSet
        Dim quanxian As String

        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
        Else

            ds = opendb.GetDS(SqlS, "SysAdmin")
            If ds Is Nothing Then
                opendb.endconn()
                Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Else
                opendb.endconn()
                quanxian = ""
                If ds.Tables("SysAdmin").Rows.Count > 0 Then
                    TextBox1.Text = ds.Tables("SysAdmin").Rows(0).Item("AdminName")
                    ' The stored password goes through repdyh2 and then EDcode with mode 2, the
                    ' opposite order of the repdyh(EDcode(..., 2)) used when saving.
                    TextBox3.Text = opendb.EDcode(opendb.repdyh2(ds.Tables("SysAdmin").Rows(0).Item("AdminPass")), 2)
                    TextBox2.Text = ds.Tables("SysAdmin").Rows(0).Item("bm")
                    quanxian = ds.Tables("SysAdmin").Rows(0).Item("QuanXian")
                    Dim chck As CheckBox
                    Dim i As Integer
                    For i = 0 To classnum - 1
                        ' These controls are RadioButtons made in Page_Load, and the cast to
                        ' CheckBox works because RadioButton derives from CheckBox.
                        chck = CType(php.FindControl("checkclass" & i.ToString), CheckBox)
                        ' The text compare ignores case: only the button whose label equals the
                        ' stored QuanXian value is checked, and all others are cleared.
                        If StrComp(quanxian, chck.Text, CompareMethod.Text) = 0 Then
                            chck.Checked = True
                        Else
                            chck.Checked = False
                        End If
                    Next
                    TextBox1.Focus()
                Else
                    ' Only the name box is cleared when no row has the key.
                    TextBox1.Text = ""
                End If
                ds.Dispose()
                ds = Nothing
            End If
        End If

    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' When outsn is False, the response ends here and nothing below runs.
        If opendb.outsn = False Then
            Response.Write("请联系开发商：www.vendor.example")
            Response.End()
        End If
        ' A missing or empty lguser cookie sends the user to the login page, and its URL-decoded
        ' value is what qxok checks further down.
        If Request.Cookies("lguser") IsNot Nothing AndAlso HttpUtility.UrlDecode(Request.Cookies("lguser").Value) <> "" Then
            If opendb.Open("gwyks") = False Then
                ' If this first open fails, the page carries on with no radio buttons and classnum
                ' 0.
                Exit Sub
            End If
            Dim sql As String
            sql = "select zbname from zbtype order by id"
            Dim comm As New OleDbCommand(sql, opendb.Conn)
            comm.CommandTimeout = 120
            Dim rd As OleDbDataReader
            rd = comm.ExecuteReader
            Dim rdb As RadioButton
            Dim i As Integer
            classnum = 0
            i = 0
            ' Builds one radio button per zbtype row, in id order, named checkclass0, checkclass1
            ' and so on. The other handlers look up these same names with FindControl, so the
            ' buttons must be rebuilt on every request, postbacks included, before those handlers
            ' run.
            While rd.Read
                rdb = New RadioButton
                rdb.ID = "checkclass" & i.ToString
                rdb.Text = rd("zbname")
                ' A shared GroupName makes the buttons exclusive, so at most one permission name
                ' is selected.
                rdb.GroupName = "butck1"
                php.Controls.Add(rdb)
                classnum = classnum + 1
                i = i + 1
            End While
            rd.Close()
            rd = Nothing
            comm.Dispose()
            comm = Nothing
            opendb.endconn()
            If opendb.Open("gwyks") = False Then
                Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
                If Me.Page.IsPostBack Then
                    Response.End()
                End If
            ElseIf opendb.qxok(HttpUtility.UrlDecode(Request.Cookies("lguser").Value), "用户管理") = 0 Then
                opendb.endconn()
                Response.Write("<script>alert('权限不足！');</script>")
                Response.End()
            Else
                opendb.endconn()
                If Me.Page.IsPostBack = False Then
                    ' On postbacks the grid is not reloaded here: it keeps its view state, and the
                    ' event handlers reload it when they change data.
                    data_show("select * from SysAdmin order by id")
                End If
            End If
        Else
            Response.Redirect("../xy_login.aspx")
        End If

    End Sub

    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
        ' The three fields are checked in order, and the first empty one gets focus and an alert
        ' and stops the save.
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
        Dim chck As CheckBox
        Dim i As Integer
        Dim quanxian As String = ""
        ' Since the buttons share a radio group, at most one is checked; if none is, QuanXian is
        ' saved as an empty string.
        For i = 0 To classnum - 1
            chck = CType(php.FindControl("checkclass" & i.ToString), CheckBox)
            If chck.Checked = True Then
                quanxian = chck.Text
            End If
        Next

        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
        Else
            ' Single quotes in the name and department are doubled, so O'Neil becomes O''Neil. The
            ' row updated is the one whose key gd_edit stored in okid, and Exec_Comm's Boolean
            ' result picks the alert.
            If opendb.Exec_Comm("update SysAdmin set AdminName='" & Replace(Trim(TextBox1.Text), "'", "''") & "',bm='" & Replace(Trim(TextBox2.Text), "'", "''") & "',AdminPass='" & opendb.repdyh(opendb.EDcode(Trim(TextBox3.Text), 2)) & "',QuanXian='" & quanxian & "' where id=" & okid) Then
                Response.Write("<script>alert('修改成功！');</script>")
            Else
                Response.Write("<script>alert('修改失败！');</script>")
            End If
            opendb.endconn()
            ' The connection is closed first because data_show opens its own.
            data_show("select * from SysAdmin order by id")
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

        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
        Else
            Dim chck As CheckBox
            Dim i As Integer
            Dim quanxian As String = ""
            For i = 0 To classnum - 1
                chck = CType(php.FindControl("checkclass" & i.ToString), CheckBox)
                If chck.Checked = True Then
                    quanxian = chck.Text
                End If
            Next

            ' Writes the same fields as the update, but as a new row with no id given, so the
            ' database supplies the key.
            If opendb.Exec_Comm("insert into SysAdmin(AdminName,bm,AdminPass,QuanXian) values ('" & Replace(Trim(TextBox1.Text), "'", "''") & "','" & Replace(Trim(TextBox2.Text), "'", "''") & "','" & opendb.repdyh(opendb.EDcode(Trim(TextBox3.Text), 2)) & "','" & quanxian & "')") Then
                Response.Write("<script>alert('增加成功！');</script>")
            Else
                Response.Write("<script>alert('增加失败！');</script>")

            End If
            opendb.endconn()
            data_show("select * from SysAdmin order by id")
        End If

    End Sub

End Class
