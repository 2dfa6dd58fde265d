Imports system.web.ui
Partial Class sysgl_rightpic
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Handles the upload for image slot 1. It checks the posted file, keeps only its bare file
    ''' name, and accepts only .jpg, .bmp or .gif. It then saves the file under the uploadfile
    ''' folder and puts the relative path into TextBox11. The path reaches the database only when
    ''' Button0 is clicked later. Buttona2 to Buttona5 repeat these steps for slots 2 to 5 with
    ''' their own upload control and text box.
    ''' </summary>
    Protected Sub Buttona1_Click(sender As Object, e As System.EventArgs) Handles Buttona1.Click
        ' A length of zero covers both cases: no file was chosen, or the chosen file was empty.
        ' Either way the handler alerts and stops before any path parsing.
        If UploadFile1.PostedFile.ContentLength = 0 Then
            Response.Write("<script>alert('上交失败或上交文件不存在！');</script>")
            Return
        End If
        Dim filename As String, _
            FileExt As String, _
        allowExt As String

        ' Browsers may send a full client path with either separator, so forward slashes are first
        ' turned into backslashes. Splitting on the backslash then leaves the bare name as the
        ' last element. For example, "C:/pics/a.JPG" gives {"C:", "pics", "a.JPG"}, and filename
        ' becomes "a.JPG".
        Dim parts As String() = Split(Replace(UploadFile1.PostedFile.FileName, "/", "\"), "\")
        filename = parts(parts.Length - 1)
        ' The extension is lower-cased so it can be echoed in a consistent form; the comparison
        ' below is already case-insensitive through CompareMethod.Text.
        FileExt = LCase(IO.Path.GetExtension(filename))
        allowExt = ".jpg.bmp.gif"
        ' A dot is appended to both strings so that only a whole extension matches. ".jpg" becomes
        ' ".jpg.", which is found at position 1 in ".jpg.bmp.gif.". A partial ".jp" becomes
        ' ".jp.", which is not found, and ".jpeg." is not found either. The empty-extension test
        ' comes first because "" & "." would match the leading dot and pass.
        If FileExt = "" OrElse InStr(allowExt & ".", FileExt & ".", CompareMethod.Text) <= 0 Then
            ' The rejected extension is placed inside the alert text so the user sees which type
            ' was refused; the handler then returns without saving.
            Response.Write("<script>alert('" & FileExt & " 类型的文件不能提交！');</script>")
            Return
        End If
        ' Server.MapPath("..") resolves to the parent of the page's folder, so the file lands in a
        ' sibling uploadfile directory under the client's original file name.
        UploadFile1.PostedFile.SaveAs(Server.MapPath("..") & "\uploadfile\" & filename)
        ' The stored value is relative ("uploadfile\" plus the name), not the physical path used
        ' by SaveAs. Focus moves to the box so the user can see the filled path before saving.
        TextBox11.Text = "uploadfile\" & filename
        TextBox11.Focus()
        Response.Write("<script>alert('文件上交保存成功！');</script>")
    End Sub

    ''' <summary>
    ''' Same upload steps as Buttona1_Click, but for slot 2: UploadFile2 feeds TextBox12.
    ''' </summary>
    Protected Sub Buttona2_Click(sender As Object, e As System.EventArgs) Handles Buttona2.Click
        If UploadFile2.PostedFile.ContentLength = 0 Then
            Response.Write("<script>alert('上交失败或上交文件不存在！');</script>")
            Return
        End If
        Dim filename As String, _
            FileExt As String, _
        allowExt As String

        Dim parts As String() = Split(Replace(UploadFile2.PostedFile.FileName, "/", "\"), "\")
        filename = parts(parts.Length - 1)
        FileExt = LCase(IO.Path.GetExtension(filename))
        allowExt = ".jpg.bmp.gif"
        If FileExt = "" OrElse InStr(allowExt & ".", FileExt & ".", CompareMethod.Text) <= 0 Then
            Response.Write("<script>alert('" & FileExt & " 类型的文件不能提交！');</script>")
            Return
        End If
        ' Saved into the same uploadfile folder as the other slots, so two slots given files with
        ' the same name end up pointing to one file.
        UploadFile2.PostedFile.SaveAs(Server.MapPath("..") & "\uploadfile\" & filename)
        TextBox12.Text = "uploadfile\" & filename
        TextBox12.Focus()
        Response.Write("<script>alert('文件上交保存成功！');</script>")
    End Sub

    ''' <summary>
    ''' Same upload steps as Buttona1_Click, but for slot 3: UploadFile3 feeds TextBox13.
    ''' </summary>
    Protected Sub Buttona3_Click(sender As Object, e As System.EventArgs) Handles Buttona3.Click
        If UploadFile3.PostedFile.ContentLength = 0 Then
            Response.Write("<script>alert('上交失败或上交文件不存在！');</script>")
            Return
        End If
        Dim filename As String, _
            FileExt As String, _
        allowExt As String

        Dim parts As String() = Split(Replace(UploadFile3.PostedFile.FileName, "/", "\"), "\")
        filename = parts(parts.Length - 1)
        FileExt = LCase(IO.Path.GetExtension(filename))
        allowExt = ".jpg.bmp.gif"
        If FileExt = "" OrElse InStr(allowExt & ".", FileExt & ".", CompareMethod.Text) <= 0 Then
            Response.Write("<script>alert('" & FileExt & " 类型的文件不能提交！');</script>")
            Return
        End If
        UploadFile3.PostedFile.SaveAs(Server.MapPath("..") & "\uploadfile\" & filename)
        TextBox13.Text = "uploadfile\" & filename
        TextBox13.Focus()
        Response.Write("<script>alert('文件上交保存成功！');</script>")
    End Sub

    ''' <summary>
    ''' Same upload steps as Buttona1_Click, but for slot 4: UploadFile4 feeds TextBox14.
    ''' </summary>
    Protected Sub Buttona4_Click(sender As Object, e As System.EventArgs) Handles Buttona4.Click
        If UploadFile4.PostedFile.ContentLength = 0 Then
            Response.Write("<script>alert('上交失败或上交文件不存在！');</script>")
            Return
        End If
        Dim filename As String, _
            FileExt As String, _
        allowExt As String

        Dim parts As String() = Split(Replace(UploadFile4.PostedFile.FileName, "/", "\"), "\")
        filename = parts(parts.Length - 1)
        FileExt = LCase(IO.Path.GetExtension(filename))
        allowExt = ".jpg.bmp.gif"
        If FileExt = "" OrElse InStr(allowExt & ".", FileExt & ".", CompareMethod.Text) <= 0 Then
            Response.Write("<script>alert('" & FileExt & " 类型的文件不能提交！');</script>")
            Return
        End If
        UploadFile4.PostedFile.SaveAs(Server.MapPath("..") & "\uploadfile\" & filename)
        TextBox14.Text = "uploadfile\" & filename
        TextBox14.Focus()
        Response.Write("<script>alert('文件上交保存成功！');</script>")
    End Sub

    ''' <summary>
    ''' Same upload steps as Buttona1_Click, but for slot 5: UploadFile5 feeds TextBox15.
    ''' </summary>
    Protected Sub Buttona5_Click(sender As Object, e As System.EventArgs) Handles Buttona5.Click
        If UploadFile5.PostedFile.ContentLength = 0 Then
            Response.Write("<script>alert('上交失败或上交文件不存在！');</script>")
            Return
        End If
        Dim filename As String, _
            FileExt As String, _
        allowExt As String

        Dim parts As String() = Split(Replace(UploadFile5.PostedFile.FileName, "/", "\"), "\")
        filename = parts(parts.Length - 1)
        FileExt = LCase(IO.Path.GetExtension(filename))
        allowExt = ".jpg.bmp.gif"
        If FileExt = "" OrElse InStr(allowExt & ".", FileExt & ".", CompareMethod.Text) <= 0 Then
            Response.Write("<script>alert('" & FileExt & " 类型的文件不能提交！');</script>")
            Return
        End If
        UploadFile5.PostedFile.SaveAs(Server.MapPath("..") & "\uploadfile\" & filename)
        TextBox15.Text = "uploadfile/" & filename
        TextBox15.Focus()
        Response.Write("<script>alert('文件上交保存成功！');</script>")
    End Sub

    ''' <summary>
    ''' Doubles every single quote so a value can sit inside a quoted SQL literal without ending it.
    ''' For example, O'Brien becomes O''Brien. Every text value Button0 writes goes through this
    ''' function.
    ''' </summary>
    Private Function SqlText(ByVal value As String) As String
        Return Replace(value, "'", "''")
    End Function

    ''' <summary>
    ''' Writes the ten text boxes back into baseinfo. The five path boxes (TextBox11 to TextBox15)
    ''' and the five text boxes (TextBoxa1 to TextBoxa5) go to one column group picked by
    ''' DropDownList1. The UPDATE has no WHERE clause, so it sets these columns on every row of the
    ''' table. It uses the same index-to-group mapping as showdata, which keeps a load followed by a
    ''' save on the same columns.
    ''' </summary>
    Protected Sub Button0_Click(sender As Object, e As System.EventArgs) Handles Button0.Click
        ' If the database cannot be opened, the handler alerts and returns before running any
        ' statement; endconn is not needed because nothing was opened.
        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Return
        End If
        ' Index 0 maps to columns rightpic11 to rightpic15 and rightpica1 to rightpica5. Index 1
        ' maps to rightpic2x with rightpicbx, index 2 to rightpic3x with rightpiccx, and index 3
        ' to rightpic4x with rightpicdx. The digit in the name follows the index, for example
        ' index 2 writes rightpic31 and rightpicc1.
        Select Case DropDownList1.SelectedIndex
            Case 0
                opendb.Exec_Comm("update  baseinfo  set rightpic11='" & SqlText(TextBox11.Text) & "',rightpica1='" & SqlText(TextBoxa1.Text) & "',rightpic12='" & SqlText(TextBox12.Text) & "',rightpica2='" & SqlText(TextBoxa2.Text) & "',rightpic13='" & SqlText(TextBox13.Text) & "',rightpica3='" & SqlText(TextBoxa3.Text) & "',rightpic14='" & SqlText(TextBox14.Text) & "',rightpica4='" & SqlText(TextBoxa4.Text) & "',rightpic15='" & SqlText(TextBox15.Text) & "',rightpica5='" & SqlText(TextBoxa5.Text) & "'")
            Case 1
                opendb.Exec_Comm("update  baseinfo  set rightpic21='" & SqlText(TextBox11.Text) & "',rightpicb1='" & SqlText(TextBoxa1.Text) & "',rightpic22='" & SqlText(TextBox12.Text) & "',rightpicb2='" & SqlText(TextBoxa2.Text) & "',rightpic23='" & SqlText(TextBox13.Text) & "',rightpicb3='" & SqlText(TextBoxa3.Text) & "',rightpic24='" & SqlText(TextBox14.Text) & "',rightpicb4='" & SqlText(TextBoxa4.Text) & "',rightpic25='" & SqlText(TextBox15.Text) & "',rightpicb5='" & SqlText(TextBoxa5.Text) & "'")
            Case 2
                opendb.Exec_Comm("update  baseinfo  set rightpic31='" & SqlText(TextBox11.Text) & "',rightpicc1='" & SqlText(TextBoxa1.Text) & "',rightpic32='" & SqlText(TextBox12.Text) & "',rightpicc2='" & SqlText(TextBoxa2.Text) & "',rightpic33='" & SqlText(TextBox13.Text) & "',rightpicc3='" & SqlText(TextBoxa3.Text) & "',rightpic34='" & SqlText(TextBox14.Text) & "',rightpicc4='" & SqlText(TextBoxa4.Text) & "',rightpic35='" & SqlText(TextBox15.Text) & "',rightpicc5='" & SqlText(TextBoxa5.Text) & "'")
            Case 3
                opendb.Exec_Comm("update  baseinfo  set rightpic41='" & SqlText(TextBox11.Text) & "',rightpicd1='" & SqlText(TextBoxa1.Text) & "',rightpic42='" & SqlText(TextBox12.Text) & "',rightpicd2='" & SqlText(TextBoxa2.Text) & "',rightpic43='" & SqlText(TextBox13.Text) & "',rightpicd3='" & SqlText(TextBoxa3.Text) & "',rightpic44='" & SqlText(TextBox14.Text) & "',rightpicd4='" & SqlText(TextBoxa4.Text) & "',rightpic45='" & SqlText(TextBox15.Text) & "',rightpicd5='" & SqlText(TextBoxa5.Text) & "'")
            ' Any other index, such as -1 when nothing is selected, falls back to the first group
            ' so the statement always targets a known column set.
            Case Else
                opendb.Exec_Comm("update  baseinfo  set rightpic11='" & SqlText(TextBox11.Text) & "',rightpica1='" & SqlText(TextBoxa1.Text) & "',rightpic12='" & SqlText(TextBox12.Text) & "',rightpica2='" & SqlText(TextBoxa2.Text) & "',rightpic13='" & SqlText(TextBox13.Text) & "',rightpica3='" & SqlText(TextBoxa3.Text) & "',rightpic14='" & SqlText(TextBox14.Text) & "',rightpica4='" & SqlText(TextBoxa4.Text) & "',rightpic15='" & SqlText(TextBox15.Text) & "',rightpica5='" & SqlText(TextBoxa5.Text) & "'")
        End Select
        ' The connection opened at the start is closed before the confirmation alert is written.
        opendb.endconn()
        Response.Write("<script>alert('保存完毕！');</script>")
    End Sub

    ''' <summary>
    ''' Runs on every request, before any button or dropdown handler. The request must pass three
    ''' checks in order: opendb.outsn, a non-empty lguser cookie, and the permission check through
    ''' qxok. Only when all pass does the form get filled, and only on the first load.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        ' When the check fails, a contact message is written and Response.End stops the page, so
        ' no later check or handler runs.
        If opendb.outsn = False Then
            Response.Write("请联系开发商：www.vendor.example")
            Response.End()
        End If

        ' The cookie value is URL-decoded before the empty test, and the same decoded value is
        ' passed to qxok as the user. A missing or empty cookie sends the browser to the login
        ' page in the parent folder.
        If Request.Cookies("lguser") IsNot Nothing AndAlso System.Web.HttpUtility.UrlDecode(Request.Cookies("lguser").Value) <> "" Then
            ' The connection is needed here only for the permission check. On a postback,
            ' Response.End stops the pending click or change handler from running after the
            ' failure; on a first load the page just returns with an empty form.
            If opendb.Open("gwyks") = False Then
                Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
                If Me.Page.IsPostBack Then
                    Response.End()
                End If
                Return
            End If
            ' A result of 0 from qxok for this user and this module name means no access. The
            ' connection is closed before Response.End halts the page.
            If opendb.qxok(System.Web.HttpUtility.UrlDecode(Request.Cookies("lguser").Value), "右栏管理") = 0 Then
                opendb.endconn()
                Response.Write("<script>alert('权限不足！');</script>")
                Response.End()
            Else
                ' The connection is closed here because showdata and the button handlers each open
                ' their own connection.
                opendb.endconn()
                ' Filling only on the first load keeps edits posted back in the text boxes from
                ' being overwritten before a button handler reads them. Changing the dropdown
                ' reloads through its own handler.
                If Me.Page.IsPostBack = False Then
                    Call showdata()
                End If
            End If
        Else
            Response.Redirect("../xy_login.aspx")
        End If

    End Sub
    ''' <summary>
    ''' Loads the ten values of the column group chosen by DropDownList1 into the text boxes. It
    ''' builds a SELECT for that group, reads the first row of baseinfo, and copies each non-NULL
    ''' column into its box. The index-to-group mapping is the same one Button0_Click uses for
    ''' saving.
    ''' </summary>
    Public Sub showdata()
        Dim sqlstr As String = ""
        ' Each query lists the five path columns of the group first, then the five text columns.
        ' Case Else reads the first group, matching the fallback in Button0_Click.
        Select Case DropDownList1.SelectedIndex
            Case 0
                sqlstr = "select rightpic11,rightpic12,rightpic13,rightpic14,rightpic15,rightpica1,rightpica2,rightpica3,rightpica4,rightpica5 from baseinfo"
            Case 1
                sqlstr = "select rightpic21,rightpic22,rightpic23,rightpic24,rightpic25,rightpicb1,rightpicb2,rightpicb3,rightpicb4,rightpicb5 from baseinfo"
            Case 2
                sqlstr = "select rightpic31,rightpic32,rightpic33,rightpic34,rightpic35,rightpicc1,rightpicc2,rightpicc3,rightpicc4,rightpicc5 from baseinfo"
            Case 3
                sqlstr = "select rightpic41,rightpic42,rightpic43,rightpic44,rightpic45,rightpicd1,rightpicd2,rightpicd3,rightpicd4,rightpicd5 from baseinfo"
            Case Else
                sqlstr = "select rightpic11,rightpic12,rightpic13,rightpic14,rightpic15,rightpica1,rightpica2,rightpica3,rightpica4,rightpica5 from baseinfo"
        End Select


        ' If opening fails, the handler alerts and returns, and the text boxes keep whatever they
        ' showed before.
        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Return
        End If
        ' The command runs on opendb.Conn, the connection that opendb.Open just set up; the
        ' Finally block below closes it through endconn.
        Dim mycom As New System.Data.OleDb.OleDbCommand(sqlstr, opendb.Conn)
        ' The timeout is in seconds, so a slow read may run up to two minutes before failing.
        mycom.CommandTimeout = 120

        Dim mydr As System.Data.OleDb.OleDbDataReader = mycom.ExecuteReader
        Try
            ' All ten boxes are cleared first, so a table with no rows or a NULL column shows
            ' blank. Without this, the values of the previously selected group would remain.
            TextBox11.Text = ""
            TextBox12.Text = ""
            TextBox13.Text = ""
            TextBox14.Text = ""
            TextBox15.Text = ""
            TextBoxa1.Text = ""
            TextBoxa2.Text = ""
            TextBoxa3.Text = ""
            TextBoxa4.Text = ""
            TextBoxa5.Text = ""
            ' Only the first row is read; any further rows in baseinfo are ignored. If there is no
            ' row at all, the boxes stay empty.
            If mydr.Read = True Then
                Select Case DropDownList1.SelectedIndex
                    Case 0
                        ' Each column is checked for DBNull before assignment, because a NULL
                        ' cannot be turned into text. A non-null value is assigned to Text through
                        ' Visual Basic's implicit conversion from Object to String.
                        If IsDBNull(mydr.Item("rightpic11")) = False Then
                            TextBox11.Text = mydr.Item("rightpic11")
                        End If
                        If IsDBNull(mydr.Item("rightpic12")) = False Then
                            TextBox12.Text = mydr.Item("rightpic12")
                        End If
                        If IsDBNull(mydr.Item("rightpic13")) = False Then
                            TextBox13.Text = mydr.Item("rightpic13")
                        End If
                        If IsDBNull(mydr.Item("rightpic14")) = False Then
                            TextBox14.Text = mydr.Item("rightpic14")
                        End If
                        If IsDBNull(mydr.Item("rightpic15")) = False Then
                            TextBox15.Text = mydr.Item("rightpic15")
                        End If

                        If IsDBNull(mydr.Item("rightpica1")) = False Then
                            TextBoxa1.Text = mydr.Item("rightpica1")
                        End If
                        If IsDBNull(mydr.Item("rightpica2")) = False Then
                            TextBoxa2.Text = mydr.Item("rightpica2")
                        End If
                        If IsDBNull(mydr.Item("rightpica3")) = False Then
                            TextBoxa3.Text = mydr.Item("rightpica3")
                        End If
                        If IsDBNull(mydr.Item("rightpica4")) = False Then
                            TextBoxa4.Text = mydr.Item("rightpica4")
                        End If
                        If IsDBNull(mydr.Item("rightpica5")) = False Then
                            TextBoxa5.Text = mydr.Item("rightpica5")
                        End If
                    ' Group 2 fills the same ten boxes in the same order, from rightpic21 to
                    ' rightpic25 and rightpicb1 to rightpicb5.
                    Case 1
                        If IsDBNull(mydr.Item("rightpic21")) = False Then
                            TextBox11.Text = mydr.Item("rightpic21")
                        End If
                        If IsDBNull(mydr.Item("rightpic22")) = False Then
                            TextBox12.Text = mydr.Item("rightpic22")
                        End If
                        If IsDBNull(mydr.Item("rightpic23")) = False Then
                            TextBox13.Text = mydr.Item("rightpic23")
                        End If
                        If IsDBNull(mydr.Item("rightpic24")) = False Then
                            TextBox14.Text = mydr.Item("rightpic24")
                        End If
                        If IsDBNull(mydr.Item("rightpic25")) = False Then
                            TextBox15.Text = mydr.Item("rightpic25")
                        End If

                        If IsDBNull(mydr.Item("rightpicb1")) = False Then
                            TextBoxa1.Text = mydr.Item("rightpicb1")
                        End If
                        If IsDBNull(mydr.Item("rightpicb2")) = False Then
                            TextBoxa2.Text = mydr.Item("rightpicb2")
                        End If
                        If IsDBNull(mydr.Item("rightpicb3")) = False Then
                            TextBoxa3.Text = mydr.Item("rightpicb3")
                        End If
                        If IsDBNull(mydr.Item("rightpicb4")) = False Then
                            TextBoxa4.Text = mydr.Item("rightpicb4")
                        End If
                        If IsDBNull(mydr.Item("rightpicb5")) = False Then
                            TextBoxa5.Text = mydr.Item("rightpicb5")
                        End If
                    ' Group 3 reads rightpic31 to rightpic35 and rightpicc1 to rightpicc5.
                    Case 2
                        If IsDBNull(mydr.Item("rightpic31")) = False Then
                            TextBox11.Text = mydr.Item("rightpic31")
                        End If
                        If IsDBNull(mydr.Item("rightpic32")) = False Then
                            TextBox12.Text = mydr.Item("rightpic32")
                        End If
                        If IsDBNull(mydr.Item("rightpic33")) = False Then
                            TextBox13.Text = mydr.Item("rightpic33")
                        End If
                        If IsDBNull(mydr.Item("rightpic34")) = False Then
                            TextBox14.Text = mydr.Item("rightpic34")
                        End If
                        If IsDBNull(mydr.Item("rightpic35")) = False Then
                            TextBox15.Text = mydr.Item("rightpic35")
                        End If

                        If IsDBNull(mydr.Item("rightpicc1")) = False Then
                            TextBoxa1.Text = mydr.Item("rightpicc1")
                        End If
                        If IsDBNull(mydr.Item("rightpicc2")) = False Then
                            TextBoxa2.Text = mydr.Item("rightpicc2")
                        End If
                        If IsDBNull(mydr.Item("rightpicc3")) = False Then
                            TextBoxa3.Text = mydr.Item("rightpicc3")
                        End If
                        If IsDBNull(mydr.Item("rightpicc4")) = False Then
                            TextBoxa4.Text = mydr.Item("rightpicc4")
                        End If
                        If IsDBNull(mydr.Item("rightpicc5")) = False Then
                            TextBoxa5.Text = mydr.Item("rightpicc5")
                        End If
                    ' Group 4 reads rightpic41 to rightpic45 and rightpicd1 to rightpicd5.
                    Case 3
                        If IsDBNull(mydr.Item("rightpic41")) = False Then
                            TextBox11.Text = mydr.Item("rightpic41")
                        End If
                        If IsDBNull(mydr.Item("rightpic42")) = False Then
                            TextBox12.Text = mydr.Item("rightpic42")
                        End If
                        If IsDBNull(mydr.Item("rightpic43")) = False Then
                            TextBox13.Text = mydr.Item("rightpic43")
                        End If
                        If IsDBNull(mydr.Item("rightpic44")) = False Then
                            TextBox14.Text = mydr.Item("rightpic44")
                        End If
                        If IsDBNull(mydr.Item("rightpic45")) = False Then
                            TextBox15.Text = mydr.Item("rightpic45")
                        End If

                        If IsDBNull(mydr.Item("rightpicd1")) = False Then
                            TextBoxa1.Text = mydr.Item("rightpicd1")
                        End If
                        If IsDBNull(mydr.Item("rightpicd2")) = False Then
                            TextBoxa2.Text = mydr.Item("rightpicd2")
                        End If
                        If IsDBNull(mydr.Item("rightpicd3")) = False Then
                            TextBoxa3.Text = mydr.Item("rightpicd3")
                        End If
                        If IsDBNull(mydr.Item("rightpicd4")) = False Then
                            TextBoxa4.Text = mydr.Item("rightpicd4")
                        End If
                        If IsDBNull(mydr.Item("rightpicd5")) = False Then
                            TextBoxa5.Text = mydr.Item("rightpicd5")
                        End If
                    ' This branch mirrors Case 0, so it reads columns that the Case Else query
                    ' above actually selected.
                    Case Else
                        If IsDBNull(mydr.Item("rightpic11")) = False Then
                            TextBox11.Text = mydr.Item("rightpic11")
                        End If
                        If IsDBNull(mydr.Item("rightpic12")) = False Then
                            TextBox12.Text = mydr.Item("rightpic12")
                        End If
                        If IsDBNull(mydr.Item("rightpic13")) = False Then
                            TextBox13.Text = mydr.Item("rightpic13")
                        End If
                        If IsDBNull(mydr.Item("rightpic14")) = False Then
                            TextBox14.Text = mydr.Item("rightpic14")
                        End If
                        If IsDBNull(mydr.Item("rightpic15")) = False Then
                            TextBox15.Text = mydr.Item("rightpic15")
                        End If

                        If IsDBNull(mydr.Item("rightpica1")) = False Then
                            TextBoxa1.Text = mydr.Item("rightpica1")
                        End If
                        If IsDBNull(mydr.Item("rightpica2")) = False Then
                            TextBoxa2.Text = mydr.Item("rightpica2")
                        End If
                        If IsDBNull(mydr.Item("rightpica3")) = False Then
                            TextBoxa3.Text = mydr.Item("rightpica3")
                        End If
                        If IsDBNull(mydr.Item("rightpica4")) = False Then
                            TextBoxa4.Text = mydr.Item("rightpica4")
                        End If
                        If IsDBNull(mydr.Item("rightpica5")) = False Then
                            TextBoxa5.Text = mydr.Item("rightpica5")
                        End If
                End Select

            End If
        Finally
            ' Cleanup runs even if reading a column throws. The reader is closed before the
            ' command is disposed and the connection is closed, since a connection cannot be
            ' closed cleanly while a reader is still open on it.
            mydr.Close()
            mydr = Nothing
            mycom.Dispose()
            mycom = Nothing
            opendb.endconn()
        End Try

    End Sub
    ''' <summary>
    ''' Switching the group reloads all ten boxes from the database, so unsaved edits for the
    ''' previous group are lost.
    ''' </summary>
    Protected Sub DropDownList1_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles DropDownList1.SelectedIndexChanged
        showdata()
    End Sub
End Class
