Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls


Partial Class sysgl_info
    Inherits System.Web.UI.Page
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
    ''' <summary>
    ''' Page_Load runs its checks on every request, postbacks included, in a fixed order: outsn, the
    ''' login cookie, opening the gwyks connection, the qxok permission check, then closing the
    ''' connection. Only after all of these pass does a first (non-postback) load fill the dropdown.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not outsn() Then
            Response.Write("请联系开发商：www.belritor.example")
            Response.End()
        End If
        ' A missing lguser cookie, or one that URL-decodes to an empty string, sends the user to
        ' the login page before any database work.
        If Request.Cookies("lguser") Is Nothing OrElse System.Web.HttpUtility.UrlDecode(Request.Cookies("lguser").Value) = "" Then
            Response.Redirect("../xy_login.aspx")
            Exit Sub
        End If
        If Not Open("gwyks") Then
        Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If
        ' A qxok result of 0 means the user lacks the required permission. The connection is
        ' closed before the response ends so that it is not left open.
        If qxok(System.Web.HttpUtility.UrlDecode(Request.Cookies("lguser").Value), "信息管理") = 0 Then
            endconn()
            Response.Write("<script>alert('权限不足！');</script>")
            Response.End()
            Exit Sub
        End If
        endconn()
        ' The dropdown and the two arrays are built only on the first request. On postbacks the
        ' arrays are read back from ViewState, so dList1 indexes still line up with them.
        If Not Me.Page.IsPostBack Then
            If Not Open("gwyks") Then
                Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
                Exit Sub
            End If
            Dim ds As New DataSet
            ' Ordering by anclassid and then nclassidorder keeps child classes grouped under their
            ' parent class in the dropdown.
            ds = GetDS("select classname,nclassid,anclassid from nclass order by anclassid,nclassidorder", "nclass")
            If ds Is Nothing Then
                endconn()
                Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
                Exit Sub
            End If
            endconn()

            dList1.Items.Clear()
            Dim count As Integer
            count = 0
            If ds.Tables("nclass").Rows.Count > 0 Then
                ' ReDim takes an upper bound, so 5 rows give arrays of 6 slots. Only the first
                ' count slots are filled. If 3 rows pass the permission check, indexes 0 to 2 hold
                ' values and the rest stay Nothing.
                ReDim nclass(ds.Tables("nclass").Rows.Count)
                ReDim anclass(ds.Tables("nclass").Rows.Count)
                For i As Integer = 0 To ds.Tables("nclass").Rows.Count - 1
                    ' The connection is opened and closed for each row because outqx2 and qxok
                    ' both run against Conn while it is open.
                    If Not Open("gwyks") Then
                        Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
                        Exit Sub
                    End If
                    Dim classname As String
                    classname = outqx2(ds.Tables("nclass").Rows(i).Item("anclassid"))
                    ' A row is added only when the user has permission for its parent class name.
                    ' Because count advances only then, dropdown item i always matches nclass(i)
                    ' and anclass(i).
                    If qxok(System.Web.HttpUtility.UrlDecode(Request.Cookies("lguser").Value), classname) <> 0 Then
                        dList1.Items.Add(ds.Tables("nclass").Rows(i).Item("classname"))
                        nclass(count) = ds.Tables("nclass").Rows(i).Item("nclassid").ToString
                        anclass(count) = ds.Tables("nclass").Rows(i).Item("anclassid").ToString
                        count = count + 1
                    End If
                    endconn()
                Next
            End If
            ds.Dispose()
            ds = Nothing
            TextBox4.Focus()
        End If
        ' Page_Load runs before the click handlers, so Button2_Click always sees TextBox6 holding
        ' the decoded bm cookie value.
        TextBox6.Text = System.Web.HttpUtility.UrlDecode(Request.Cookies("bm").Value)

    End Sub
    ''' <summary>
    ''' outqx2 looks up the parent class name for an anclassid using the already open Conn. It
    ''' returns "1" when no row matches or the name is DBNull.
    ''' </summary>
    Public Function outqx2(ByVal temp As String) As String
        Dim sqlstr As String
        Dim cmd As OleDb.OleDbCommand
        Dim rs As OleDb.OleDbDataReader
        sqlstr = "select classname from anclass where anclassid=?"
        cmd = New OleDb.OleDbCommand(sqlstr, Conn)
        ' OleDb binds parameters by position, so the "?" name only fills the single placeholder.
        cmd.Parameters.AddWithValue("?", temp)
        cmd.CommandTimeout = 120
        rs = cmd.ExecuteReader()
        Dim classname As String
        classname = "1"
        Try
            If rs.Read Then
                If Not IsDBNull(rs.Item("classname")) Then
                    classname = rs.Item("classname")
                End If
            Else
                classname = "1"
            End If
        Finally
            ' The reader is closed in Finally so that Conn is free for the qxok call the caller
            ' makes next, even if reading throws.
            rs.Close()
            rs = Nothing
            cmd.Dispose()
            cmd = Nothing
        End Try
        Return classname
    End Function
    ''' <summary>
    ''' Button2_Click checks permission again on the server for the selected class. It then inserts
    ''' one Product row built from the form fields.
    ''' </summary>
    Protected Sub Button2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button2.Click
        ' A SelectedIndex of -1 means nothing is selected, and the same denial alert is shown as
        ' for missing permission.
        If dList1.SelectedIndex < 0 Then Response.Write("<script>alert('权限不足！');</script>") : Exit Sub
        If Not Open("gwyks") Then
        Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If
        Dim classname As String
        classname = outqx2(anclass(dList1.SelectedIndex))
        If qxok(System.Web.HttpUtility.UrlDecode(Request.Cookies("lguser").Value), classname) = 0 Then
                    endconn()

            Response.Write("<script>alert('权限不足！');</script>")
            Response.End()
            Exit Sub
        End If
        endconn()
        If Not Open("gwyks") Then
        Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If
        Dim adp As OleDb.OleDbDataAdapter
        Dim ds As DataSet
        ' This query mainly supplies the Product column layout. Positions in the new row follow
        ' the select list: 0 is ClassID and 11 is floatflag.
        adp = New OleDb.OleDbDataAdapter("select ClassID,anClassID,ProductName,Content,smallPic,ChangeDate,infofrom,xyflag,newsflag,ggflag,flvfile,floatflag from Product where ProductID=0", Conn)
        ds = New DataSet
        adp.Fill(ds, "Product")
        Dim row As DataRow
        row = ds.Tables("Product").NewRow

        row(0) = nclass(dList1.SelectedIndex)
        row(1) = anclass(dList1.SelectedIndex)
        row(2) = Trim(TextBox4.Text)
        row(3) = FCKeditor1.Value
        row(4) = Trim(TextBox5.Text)
        row(5) = Now()
        ' An empty source field falls back to a fixed default label.
        If Trim(TextBox6.Text) = "" Then
            row(6) = "本站"
        Else
            row(6) = Trim(TextBox6.Text)
        End If
        ' Each checkbox is stored as an integer flag, 1 when checked and 0 otherwise.
        If CheckBox1.Checked Then
            row(7) = 1
        Else
            row(7) = 0
        End If
        If CheckBox2.Checked Then
            row(8) = 1
        Else
            row(8) = 0
        End If
        If CheckBox3.Checked Then
            row(9) = 1
        Else
            row(9) = 0
        End If
        row(10) = Trim(TextBox11.Text)
        If CheckBox4.Checked Then
            row(11) = 1
        Else
            row(11) = 0
        End If
        ds.Tables("Product").Rows.Add(row)
        ds.GetChanges()
        Dim makeCmd As OleDb.OleDbCommandBuilder
        ' The command builder generates the INSERT command from the adapter's select. It must
        ' exist before Update, or the added row cannot be written.
        makeCmd = New OleDb.OleDbCommandBuilder(adp)
        adp.Update(ds, "Product")
        adp.Dispose()
        adp = Nothing
        ds.Dispose()
        ds = Nothing
        endconn()
        ' Success is judged by the VB Err object having no description. On success, the title,
        ' body and checkboxes are cleared, while the category, picture, source and video path
        ' remain.
        If Err.Description = vbNullString Then
            TextBox4.Text = ""
            FCKeditor1.Value = ""
            CheckBox1.Checked = False
            CheckBox2.Checked = False
            CheckBox3.Checked = False
            CheckBox4.Checked = False
            Response.Write("<script>alert('发布成功！');</script>")
            Exit Sub
        End If
        Response.Write("<script>alert('发布失败，请重新发布！');</script>")
    End Sub

    ''' <summary>
    ''' Buttona1_Click accepts only .flv uploads and saves them in the uploadfile folder one level
    ''' above the page. It then puts the relative path into TextBox11, which Button2_Click stores as
    ''' flvfile, and appends a player block to the editor body.
    ''' </summary>
    Protected Sub Buttona1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Buttona1.Click
        Dim allowExt As String
        Dim parts() As String
        Dim fpath As String
        Dim filename As String, fileExt As String
        If UploadFile1.PostedFile.ContentLength = 0 Then
            Response.Write("<script>alert('上交失败或上交文件不存在！');</script>")
            Exit Sub
        End If
        ' Some browsers send the full client path. Turning "/" into "\" and taking the last
        ' segment leaves the bare name, so "C:\v\clip.FLV" becomes "clip.FLV", and its extension
        ' becomes ".flv" after LCase.
        parts = Split(Replace(UploadFile1.PostedFile.FileName, "/", "\"), "\")
        filename = parts(parts.Length - 1)
        fileExt = LCase(IO.Path.GetExtension(filename))
        allowExt = ".flv"
        fpath = ""
        If fileExt = allowExt Then
            ' TextBox11 keeps a backslash path, while fpath uses a forward slash because it goes
            ' into the player's URL.
            UploadFile1.PostedFile.SaveAs(Server.MapPath("..") & "\uploadfile\" & filename)
            TextBox11.Text = "uploadfile\" & filename
            fpath = "uploadfile/" & filename
            TextBox11.Focus()
            Response.Write("<script>alert('视频插入成功！');</script>")
            ' The appended table loads swfobject.js and passes fpath as the player's file
            ' variable, so the video shows inside the article body.
            FCKeditor1.Value = FCKeditor1.Value + "<table align='center' style ='width: 400px;border-collapse: collapse;height: 320px;border-left-style: solid;border-left-width: 1px;border-right: 1px solid #C0C0C0;border-top-style: solid;border-top-width: 1px;border-bottom: 1px solid #C0C0C0;'><tr><td><div id='container'></div> <script type='text/javascript' src='swfobject.js'></script> <script type='text/javascript'> var s1 = new SWFObject('player.swf','ply','400','320','9','#FFFFFF'); s1.addParam('allowfullscreen','true'); s1.addParam('allowscriptaccess','always'); s1.addParam('flashvars','file=" + fpath + "&image=player.jpg'); s1.write('container'); </script></td></tr></table>"
            Exit Sub
        End If
        ' Any other extension is rejected, and the alert names that extension.
        Response.Write("<script>alert('" & fileExt & " 类型的文件不能提交！');</script>")
    End Sub

End Class
