Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data

Public Class sysgl_modiinfo
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents TextBox4 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents TextBox6 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents dList1 As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents FCKeditor1 As Global.FredCK.FCKeditorV2.FCKeditor
    Protected WithEvents TextBox5 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents TextBox11 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents UploadFile1 As Global.System.Web.UI.WebControls.FileUpload
    Protected WithEvents Buttona1 As Global.System.Web.UI.WebControls.Button
    Protected WithEvents CheckBox1 As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents CheckBox2 As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents CheckBox3 As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents CheckBox4 As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents Button2 As Global.System.Web.UI.WebControls.Button
    Protected WithEvents Button3 As Global.System.Web.UI.WebControls.Button
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '共用变量
    ' Kept in the page's view state: each user's page has its own, not one for all requests.
    Public Property nclass As String()
        Get
            Return ViewState("nclass")
        End Get
        Set(ByVal value As String())
            ViewState("nclass") = value
        End Set
    End Property
    Public Property anclass As String()
        Get
            Return ViewState("anclass")
        End Get
        Set(ByVal value As String())
            ViewState("anclass") = value
        End Set
    End Property
    '代码关联
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim sqlstr, temp1 As String
        Dim Command As OleDbCommand
        Dim Reader As OleDbDataReader
        Dim ds As DataSet  ''新闻表
        Dim count, selected As Int32
        Dim anclassid, nclassid, classname As String
        Dim Ir As Integer
        '判断是否登陆
        If opendb.outsn = False Then
            Response.Write("请联系开发商：www.vendor.example")
            Response.End()
        End If
        ' The login name comes from the URL-decoded "lguser" cookie; a missing cookie or an empty
        ' decoded value sends the user to the login page, and every later permission check reuses
        ' this same cookie value.
        If Request.Cookies("lguser") Is Nothing OrElse System.Web.HttpUtility.UrlDecode(Request.Cookies("lguser").Value) = "" Then  ''未登陆返回登陆界面
            Response.Redirect("../xy_login.aspx")
        Else '判断权限
            If opendb.Open("gwyks") = False Then
                Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
                Exit Sub
            Else
                temp1 = "信息管理"  ''此处填写相应栏目名称
                ' opendb.qxok is given the user name and the section name set just above; a result
                ' of 0 means the user may not use this section, so the connection is closed and
                ' the response ends before any product data is read.
                If opendb.qxok(System.Web.HttpUtility.UrlDecode(Request.Cookies("lguser").Value), temp1) = 0 Then
                    opendb.endconn()
                    Response.Write("<script>alert('权限不足！');</script>")
                    Response.End()
                Else
                    opendb.endconn()
                    ' Loading runs only on the first request; on postbacks the controls keep their
                    ' posted values, so the user's edits are not overwritten before Button2_Click
                    ' reads them.
                    If Not Me.Page.IsPostBack Then
                        If opendb.Open("gwyks") = False Then
                            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
                            Exit Sub
                        Else
                            nclassid = ""
                            anclassid = ""
                            ' The product to edit comes from the "ID" query string, passed through
                            ' opendb.cutsql; Button2_Click uses the same query string value in its
                            ' WHERE clause, so the ID must stay in the URL across postbacks.
                            sqlstr = "select ClassID,anClassID,ProductName,Content,smallPic,infofrom,xyflag,newsflag,ggflag,infofrom,flvfile,floatflag from Product where ProductID=" & opendb.cutsql(Request.QueryString("ID"))
                            Command = New OleDbCommand(sqlstr, opendb.Conn)
                            ' CommandTimeout is in seconds, so the read may wait up to two
                            ' minutes.
                            Command.CommandTimeout = 120
                            Reader = Command.ExecuteReader
                            Try
                                ' The text boxes are cleared first, so when no product matches the
                                ' ID the title, picture and keyword fields stay blank and nclassid
                                ' stays empty.
                                TextBox4.Text = "" : TextBox5.Text = "" : TextBox6.Text = ""
                                If Reader.Read Then
                                    If Not IsDBNull(Reader("ProductName")) Then ''标题
                                        TextBox4.Text = Reader("ProductName")
                                    End If
                                    If Not IsDBNull(Reader("infofrom")) Then    '新闻关键字
                                        TextBox6.Text = Reader("infofrom")
                                    End If
                                    If Not IsDBNull(Reader("ClassID")) Then   '新闻大类所属栏目
                                        nclassid = Reader("ClassID").ToString
                                    End If
                                    If Not IsDBNull(Reader("anClassID")) Then    '新闻小类所属栏目
                                        anclassid = Reader("anClassID").ToString
                                    End If
                                    If Not IsDBNull(Reader("Content")) Then       '新闻内容
                                        FCKeditor1.Value = Reader("Content")
                                    End If
                                    If Not IsDBNull(Reader("smallPic")) Then       '新闻列表图片
                                        TextBox5.Text = Reader("smallPic")
                                    End If
                                    ' Each flag column maps to one checkbox: 1 checks it, any
                                    ' other non-null value unchecks it, and a null leaves the
                                    ' checkbox in its designer default.
                                    If Not IsDBNull(Reader("xyflag")) Then
                                        If Reader("xyflag") = 1 Then
                                            CheckBox1.Checked = True
                                        Else
                                            CheckBox1.Checked = False
                                        End If
                                    End If
                                    If Not IsDBNull(Reader("newsflag")) Then
                                        If Reader("newsflag") = 1 Then
                                            CheckBox2.Checked = True
                                        Else
                                            CheckBox2.Checked = False
                                        End If
                                    End If
                                    If Not IsDBNull(Reader("ggflag")) Then
                                        If Reader("ggflag") = 1 Then
                                            CheckBox3.Checked = True
                                        Else
                                            CheckBox3.Checked = False
                                        End If
                                    End If
                                    If Not IsDBNull(Reader("floatflag")) Then
                                        If Reader("floatflag") = 1 Then
                                            CheckBox4.Checked = True
                                        Else
                                            CheckBox4.Checked = False
                                        End If
                                    End If
                                    If Not IsDBNull(Reader("infofrom")) Then
                                        TextBox6.Text = Reader("infofrom")
                                    End If
                                    If Not IsDBNull(Reader("flvfile")) Then
                                        TextBox11.Text = Reader("flvfile")
                                    End If
                                End If
                            Finally
                                Reader.Close()
                                Reader = Nothing
                                Command.Dispose()
                                Command = Nothing
                            End Try

                            '生成新闻栏目
                            ds = New DataSet
                            ' Categories are ordered by anclassid and then nclassidorder, which
                            ' fixes the order of the drop-down items and of the nclass/anclass
                            ' arrays built below.
                            ds = opendb.GetDS("select classname,nclassid,anclassid from nclass order by anclassid,nclassidorder", "nclass")
                            If ds Is Nothing Then
                                opendb.endconn()
                                Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
                                Exit Sub
                            Else
                                opendb.endconn()
                                count = 0
                                dList1.Items.Clear()  ''清空栏目列表
                                selected = 0
                                If ds.Tables("nclass").Rows.Count > 0 Then
                                    ' ReDim gives both arrays Rows.Count + 1 slots, which is
                                    ' always enough because count never exceeds the number of
                                    ' rows.
                                    ReDim nclass(ds.Tables("nclass").Rows.Count), anclass(ds.Tables("nclass").Rows.Count)
                                    For Ir = 0 To ds.Tables("nclass").Rows.Count - 1
                                        ' A connection is opened for every row because outqx2
                                        ' reads through opendb.Conn and qxok needs it too; it is
                                        ' closed again at the end of each pass.
                                        If opendb.Open("gwyks") = False Then
                                            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
                                            Exit Sub
                                        Else
                                            ' The row's anclassid is turned into a section name by
                                            ' outqx2, and that name is the permission checked for
                                            ' this user, so a category is offered only if the user
                                            ' holds its parent section's right.
                                            classname = outqx2(ds.Tables("nclass").Rows(Ir).Item("anclassid"))
                                            If opendb.qxok(System.Web.HttpUtility.UrlDecode(Request.Cookies("lguser").Value), classname) <> 0 Then
                                                ' count is the index the new item gets in dList1, so
                                                ' nclass(count) and anclass(count) stay aligned with
                                                ' the list; for example, if the user lacks the right
                                                ' for the first of three rows, the second row lands
                                                ' at index 0 and the third at index 1.
                                                dList1.Items.Add(ds.Tables("nclass").Rows(Ir).Item("classname"))
                                                nclass(count) = ds.Tables("nclass").Rows(Ir).Item("nclassid").ToString
                                                anclass(count) = ds.Tables("nclass").Rows(Ir).Item("anclassid").ToString
                                                ' The list position whose nclassid equals the
                                                ' product's stored ClassID is remembered so the
                                                ' drop-down opens on the product's current category.
                                                If nclass(count) = nclassid Then
                                                    selected = count
                                                End If
                                                count = count + 1
                                            End If
                                            opendb.endconn()
                                        End If
                                    Next
                                End If
                                ds.Dispose()
                                ds = Nothing
                                ' Index 0 is already the drop-down's default selection, so only a
                                ' later position needs to be set; when no category matches, the
                                ' first permitted one is shown.
                                If selected > 0 Then
                                    dList1.SelectedIndex = selected
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Looks up the classname of an anclass row by id and returns "1" when no row matches or the
    ''' name is null; opendb.Conn must already be open, and temp is placed unquoted into the SQL, so
    ''' it has to be a numeric id string.
    ''' </summary>
    Public Function outqx2(ByVal temp As String) As String
        Dim comm As OleDbCommand
        Dim sqlstrzw As String
        Dim Reader As OleDbDataReader
        sqlstrzw = "select classname from anclass where anclassid=" & temp
        comm = New OleDbCommand(sqlstrzw, opendb.Conn)
        comm.CommandTimeout = 120
        Reader = comm.ExecuteReader
        ' The "1" default is set before the read, so the function still returns a value if the row
        ' is found with a null classname.
        outqx2 = "1"
        Try
            If Reader.Read Then
                If Not IsDBNull(Reader("classname")) Then
                    outqx2 = Reader("classname")
                End If
            Else
                outqx2 = "1"
            End If
        Finally
            Reader.Close()
            Reader = Nothing
            comm.Dispose()
            comm = Nothing
        End Try
    End Function

    Protected Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim sp_1, sp_2, sp_3, sp_4 As String
        ' A negative SelectedIndex means the drop-down is empty, which happens when the user holds
        ' no right for any category during the first load, so the save is refused.
        If dList1.SelectedIndex < 0 Then Response.Write("<script>alert('权限不足！');</script>") : Exit Sub
        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        Else
            ' An empty keyword field is filled with a default keyword before saving, and the box
            ' shows it afterwards.
            If Trim(TextBox6.Text) = "" Then
                TextBox6.Text = "本站" ''零时关键字
            End If
            If CheckBox1.Checked Then '判断是否心语
                sp_4 = "1"
            Else
                sp_4 = "0"
            End If
            If CheckBox2.Checked Then '判断是否新闻
                sp_3 = "1"  ''新闻标记
            Else
                sp_3 = "0"
            End If
            If CheckBox3.Checked Then '判断是否广告
                sp_2 = "1"
            Else
                sp_2 = "0"
            End If
            If CheckBox4.Checked Then '判断是否动态标题
                sp_1 = "1"
            Else
                sp_1 = "0"
            End If
            ' The category ids come from the view-state arrays at the drop-down's selected index,
            ' so they match the list built in Page_Load. Text fields have single quotes doubled,
            ' the editor HTML goes through opendb.repdyh, and ChangeDate is written as
            ' Now.ToString in the server's current culture format.
            opendb.Exec_Comm("update Product set ClassID=" & nclass(dList1.SelectedIndex) & ",anClassID=" & anclass(dList1.SelectedIndex) & ",ProductName='" & Replace(Trim(TextBox4.Text), "'", "''") & "',smallPic='" & Replace(Trim(TextBox5.Text), "'", "''") & "',ChangeDate='" & Now.ToString & "',xyflag=" & sp_4 & ",newsflag=" & sp_3 & ",ggflag=" & sp_2 & ",infofrom='" & Replace(Trim(TextBox6.Text), "'", "''") & "',Content='" & opendb.repdyh(FCKeditor1.Value) & "',flvfile='" & Replace(Trim(TextBox11.Text), "'", "''") & "',floatflag=" & sp_1 & "  where  ProductID=" & opendb.cutsql(Request.QueryString("ID")))
            opendb.endconn()
            '判断是否修改成功
            If Err.Description = Nothing Then
                Response.Write("<script>alert('修改成功！');</script>")
            Else
                Response.Write("<script>alert('修改失败！');</script>")
            End If
        End If
    End Sub

    Protected Sub Button3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' The redirect happens in the browser through written script, so the server request
        ' completes normally and the page is still rendered before the browser navigates.
        Response.Write("<script language=javascript>window.location.href='del_info.aspx';</script>")
    End Sub

    Protected Sub Buttona1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Buttona1.Click
        Dim parts() As String
        Dim fileExt, FileName, FilePath, allowExt As String
        '判断上传文件是否成功
        If UploadFile1.PostedFile.ContentLength = 0 Then '上传是否成功
            Response.Write("<script>alert('上交失败或上交文件不存在！');</script>")
        Else
            ' Some browsers send the full client path, so both slash kinds are normalised and only
            ' the last segment is kept, for example "C:\clips\a.flv" gives "a.flv".
            parts = Split(Replace(UploadFile1.PostedFile.FileName, "/", "\"), "\")
            FileName = parts(parts.Length - 1)
            '取扩展名
            fileExt = LCase(IO.Path.GetExtension(FileName))
            allowExt = ".flv"
            FilePath = "" ''相对文件地址
            ' Only the .flv extension is accepted, compared without regard to case, so "A.FLV"
            ' passes as well.
            If String.Compare(fileExt, allowExt, StringComparison.OrdinalIgnoreCase) = 0 Then
                ' Server.MapPath("..") resolves to the parent of this page's folder, so the file
                ' lands in an uploadfile folder one level above the page and keeps the client's
                ' file name.
                UploadFile1.PostedFile.SaveAs(Server.MapPath("..") & "\uploadfile\" & FileName)
                ' The text box stores the path with a backslash for the flvfile column, while
                ' FilePath uses a forward slash because it goes into the player markup as a URL.
                TextBox11.Text = "uploadfile\" & FileName
                FilePath = "uploadfile/" & FileName
                TextBox11.Focus()
                Response.Write("<script>alert('视频插入成功！');</script>")
                ' The player table is appended to the editor content only; nothing reaches the
                ' database until Button2 is clicked, and the embedded script expects swfobject.js,
                ' player.swf and Images/player.jpg at paths relative to the page that shows the
                ' content.
                FCKeditor1.Value = FCKeditor1.Value & "<table align='center' style ='width: 400px;border-collapse: collapse;height: 320px;border-left-style: solid;border-left-width: 1px;border-right: 1px solid #C0C0C0;border-top-style: solid;border-top-width: 1px;border-bottom: 1px solid #C0C0C0;'><tr><td><div id='container'></div> <script type='text/javascript' src='swfobject.js'></script> <script type='text/javascript'> var s1 = new SWFObject('player.swf','ply','400','320','9','#FFFFFF'); s1.addParam('allowfullscreen','true'); s1.addParam('allowscriptaccess','always'); s1.addParam('flashvars','file=" & FilePath & "&image=Images/player.jpg'); s1.write('container'); </script></td></tr></table>"
            Else
                ' A rejected file is not saved, and the alert shows the extension that was
                ' refused.
                Response.Write("<script>alert('" & fileExt & " 类型的文件不能提交！');</script>")
            End If
        End If
    End Sub

End Class
