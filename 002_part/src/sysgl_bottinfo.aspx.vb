Imports System.Data.OleDb
Imports System.Web
Imports Microsoft.VisualBasic
Imports System.Web.UI

''' <summary>
''' Lets a signed-in user with the right permission edit one HTML column of the baseinfo table in an
''' FCKeditor. The column is picked by the numeric ID in the query string, from 0 to 10. Page_Init
''' turns the ID into the page heading in title1 and disables the save button for any other ID.
''' Page_Load checks opendb.outsn, the login cookie and the permission, then reads the chosen column
''' into the editor on first load only. Button1_Click writes the editor's value back to that same
''' column, and each method opens and closes the opendb connection itself.
''' </summary>
Public Class sysgl_bottinfo
    Inherits System.Web.UI.Page

    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents FCKeditor1 As Global.FredCK.FCKeditorV2.FCKeditor
    Protected WithEvents Button1 As Global.System.Web.UI.WebControls.Button
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Heading text for the page, filled in Page_Init so it is ready by render time; for example
    ''' ID=3 gives "在线咨询信息修改".
    ''' </summary>
    Public title1 As String

    ''' <summary>
    ''' The case list here must stay in step with the ones in Page_Init and Page_Load, or the page
    ''' would show one column and save into another.
    ''' </summary>
    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If
        ' The ID string is compared as a number against each Case, so ID=5 writes the bottlink
        ' column.
        Dim userquerystr As String = opendb.cutsql(Request.QueryString("ID"))
        Select Case userquerystr
            Case 0 '校长寄语信息
                ' The UPDATE has no WHERE clause, so it sets the column on every baseinfo row;
                ' Page_Load reads back only the first row, treating the table as one settings
                ' record. The editor value passes through opendb.repdyh before it is placed
                ' between the quotes.
                opendb.Exec_Comm("update  baseinfo  set xzjy='" & opendb.repdyh(FCKeditor1.Value) & "'")
            Case 1 '左广告一信息
                opendb.Exec_Comm("update  baseinfo  set left1='" & opendb.repdyh(FCKeditor1.Value) & "'")
            Case 2 '专题专栏信息
                opendb.Exec_Comm("update  baseinfo  set ztzl='" & opendb.repdyh(FCKeditor1.Value) & "'")
            Case 3 '在线咨询信息
                opendb.Exec_Comm("update  baseinfo  set onlinetel='" & opendb.repdyh(FCKeditor1.Value) & "'")
            Case 4 '顶部链接信息
                opendb.Exec_Comm("update  baseinfo  set toplink='" & opendb.repdyh(FCKeditor1.Value) & "'")
            Case 5 '底部链接信息
                opendb.Exec_Comm("update  baseinfo  set bottlink='" & opendb.repdyh(FCKeditor1.Value) & "'")
            Case 6 '底部信息信息
                opendb.Exec_Comm("update  baseinfo  set bottinfo='" & opendb.repdyh(FCKeditor1.Value) & "'")
            Case 7 '顶部横幅信息
                opendb.Exec_Comm("update  baseinfo  set bannertop='" & opendb.repdyh(FCKeditor1.Value) & "'")
            Case 8 '横幅一信息
                opendb.Exec_Comm("update  baseinfo  set banner1='" & opendb.repdyh(FCKeditor1.Value) & "'")
            Case 9 '横幅二信息
                opendb.Exec_Comm("update  baseinfo  set banner2='" & opendb.repdyh(FCKeditor1.Value) & "'")
            Case 10 '横幅三信息
                opendb.Exec_Comm("update  baseinfo  set banner3='" & opendb.repdyh(FCKeditor1.Value) & "'")

        End Select
        ' An ID outside 0 to 10 matches no case, so nothing is written, yet the connection is
        ' still closed and the saved alert is still shown; Page_Init disables the button for such
        ' IDs.
        opendb.endconn()
        Response.Write("<script>alert('保存完毕！');</script>")

    End Sub

    ''' <summary>
    ''' Runs before Page_Load on every request, postbacks included, so the heading and the disabled
    ''' button are set whichever path Page_Load later takes.
    ''' </summary>
    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        Dim userquerystr As String = opendb.cutsql(Request.QueryString("ID"))
        Select Case userquerystr
            Case 0 '校长寄语信息
                title1 = "校长寄语信息修改"
            Case 1 '左广告一信息
                title1 = "左广告一信息修改"
            Case 2 '专题专栏信息
                title1 = "专题专栏信息修改"
            Case 3 '在线咨询信息
                title1 = "在线咨询信息修改"
            Case 4 '顶部链接信息
                title1 = "顶部链接信息修改"
            Case 5 '底部链接信息
                title1 = "底部链接信息修改"
            Case 6 '底部信息信息
                title1 = "底部信息信息修改"
            Case 7 '顶部横幅信息
                title1 = "顶部横幅信息修改"
            Case 8 '横幅一信息
                title1 = "横幅一信息修改"
            Case 9 '横幅二信息
                title1 = "横幅二信息修改"
            Case 10 '横幅三信息
                title1 = "横幅三信息修改"
            Case Else '没有的操作
                title1 = "出错操作"
                ' A disabled button cannot be clicked, which keeps an unknown ID from reaching
                ' Button1_Click.
                Button1.Enabled = False
        End Select
    End Sub

    ''' <summary>
    ''' The checks run in a fixed order. A False from opendb.outsn ends the response. Next, a
    ''' missing lguser cookie, or one that is empty after URL decoding, sends the user to the login
    ''' page. Then comes the permission check, and only after that the database read.
    ''' </summary>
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
            ' A 0 from qxok for this user and this permission name counts as refusal; the
            ' connection is closed before Response.End stops the page.
            If opendb.qxok(HttpUtility.UrlDecode(Request.Cookies("lguser").Value), "基本信息") = 0 Then
                opendb.endconn()
                Response.Write("<script>alert('权限不足！');</script>")
                Response.End()
            End If
            opendb.endconn()
            ' On a postback the editor already holds what the user typed; reloading from the
            ' database here would overwrite it before Button1_Click reads FCKeditor1.Value.
            If IsPostBack = True Then
                Exit Sub
            End If
            Dim myoleDbCommand As OleDbCommand
            Dim myReader As OleDbDataReader
            Dim sqlstr As String = ""
            Dim userquerystr As String = opendb.cutsql(Request.QueryString("ID"))
            ' Picks the single column to read; an unknown ID leaves here before any connection is
            ' opened.
            Select Case userquerystr
                Case 0 '校长寄语信息
                    sqlstr = "select xzjy from baseinfo"
                Case 1 '左广告一信息
                    sqlstr = "select left1 from baseinfo"
                Case 2 '专题专栏信息
                    sqlstr = "select ztzl from baseinfo"
                Case 3 '在线咨询信息
                    sqlstr = "select onlinetel from baseinfo"
                Case 4 '顶部链接信息
                    sqlstr = "select toplink from baseinfo"
                Case 5 '底部链接信息
                    sqlstr = "select bottlink from baseinfo"
                Case 6 '底部信息信息
                    sqlstr = "select bottinfo from baseinfo"
                Case 7 '顶部横幅信息
                    sqlstr = "select bannertop from baseinfo"
                Case 8 '横幅一信息
                    sqlstr = "select banner1 from baseinfo"
                Case 9 '横幅二信息
                    sqlstr = "select banner2 from baseinfo"
                Case 10 '横幅三信息
                    sqlstr = "select banner3 from baseinfo"
                Case Else '没有的操作
                    title1 = "出错操作"
                    Button1.Enabled = False
                    Exit Sub
            End Select

            If opendb.Open("gwyks") = False Then
                Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
                Exit Sub
            End If

            ' Uses the connection opened just above; CommandTimeout is in seconds, so the query
            ' may run for up to two minutes.
            myoleDbCommand = New OleDbCommand(sqlstr, opendb.Conn)
            myoleDbCommand.CommandTimeout = 120
            Try
                myReader = myoleDbCommand.ExecuteReader()

                ' Only the first row is read; if the table is empty or the column is NULL, the
                ' editor keeps its default value.
                If myReader.Read = True Then
                    Select Case userquerystr
                        Case 0 '校长寄语信息
                            If IsDBNull(myReader.Item("xzjy")) = False Then
                                FCKeditor1.Value = myReader.Item("xzjy")
                            End If
                        Case 1 '左广告一信息
                            If IsDBNull(myReader.Item("left1")) = False Then
                                FCKeditor1.Value = myReader.Item("left1")
                            End If
                        Case 2 '专题专栏信息
                            If IsDBNull(myReader.Item("ztzl")) = False Then
                                FCKeditor1.Value = myReader.Item("ztzl")
                            End If
                        Case 3 '在线咨询信息
                            If IsDBNull(myReader.Item("onlinetel")) = False Then
                                FCKeditor1.Value = myReader.Item("onlinetel")
                            End If
                        Case 4 '顶部链接信息
                            If IsDBNull(myReader.Item("toplink")) = False Then
                                FCKeditor1.Value = myReader.Item("toplink")
                            End If
                        Case 5 '底部链接信息
                            If IsDBNull(myReader.Item("bottlink")) = False Then
                                FCKeditor1.Value = myReader.Item("bottlink")
                            End If
                        Case 6 '底部信息信息
                            If IsDBNull(myReader.Item("bottinfo")) = False Then
                                FCKeditor1.Value = myReader.Item("bottinfo")
                            End If
                        Case 7 '顶部横幅信息
                            If IsDBNull(myReader.Item("bannertop")) = False Then
                                FCKeditor1.Value = myReader.Item("bannertop")
                            End If
                        Case 8 '横幅一信息
                            If IsDBNull(myReader.Item("banner1")) = False Then
                                FCKeditor1.Value = myReader.Item("banner1")
                            End If
                        Case 9 '横幅二信息
                            If IsDBNull(myReader.Item("banner2")) = False Then
                                FCKeditor1.Value = myReader.Item("banner2")
                            End If
                        Case 10 '横幅三信息
                            If IsDBNull(myReader.Item("banner3")) = False Then
                                FCKeditor1.Value = myReader.Item("banner3")
                            End If
                    End Select
                End If

            Finally
                ' myReader is still Nothing when ExecuteReader throws, hence the check; the
                ' command and the connection are released either way.
                If myReader IsNot Nothing Then myReader.Close()
                myReader = Nothing
                myoleDbCommand.Dispose()
                myoleDbCommand = Nothing
                opendb.endconn()
            End Try
        Else
            ' With no usable login cookie, the browser is sent to the login page one folder up.
            Response.Redirect("../xy_login.aspx")
        End If
    End Sub
End Class
