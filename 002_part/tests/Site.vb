' The in-process harness: one ASP.NET host for the run, on a copy of the web root with a fresh database made
' from gwyks.sql. Pages are built by the host from their markup; the tests call their handlers directly.
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Web.Compilation
Imports System.Web.Hosting
Imports System.Web.SessionState
Imports Mono.Data.Sqlite

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Site is a MarshalByRefObject, so the instance made in the ASP.NET domain is reached from the
''' test domain through a proxy. Invoke and TempFolders run there, while the shared helpers run in
''' whichever domain calls them.
''' </summary>
Public Class Site
    Inherits MarshalByRefObject

    Private Shared Host As Site
    Public Shared ReadOnly Root As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "site")
    ''' <summary>
    ''' One session collection serves every request the host handles, so values a page keeps in
    ''' Session stay for later requests and for later tests.
    ''' </summary>
    Public Shared ReadOnly Session As New SessionStateItemCollection
    ''' <summary>
    ''' These are the cookies Open sends unless told otherwise; the values are percent-encoded
    ''' UTF-8.
    ''' </summary>
    Public Const Admin As String = "lguser=admin; QuanXian=%e7%ae%a1%e7%90%86%e5%91%98; bm=%e5%8a%9e%e5%85%ac%e5%ae%a4"

    ' Runs a test's body in the host's domain; a failure there comes back as its text.
    Public Shared Sub Run(ByVal body As Action)
        Run(body, New Object() {})
    End Sub

    ' The same for a test that takes values: the body gets them in the host's domain.
    Public Shared Sub Run(ByVal body As Action(Of String()), ParamArray ByVal args As String())
        ' The String() is wrapped as the single element, so DynamicInvoke passes it whole as the
        ' body's one parameter instead of spreading its items.
        Run(body, New Object() {args})
    End Sub

    Private Shared Sub Run(ByVal body As [Delegate], ByVal args As Object())
        If Host Is Nothing Then
            ' This setup is done once. The test's assemblies go into bin so the new application
            ' domain can load Site and the rest from the web root, and the uploadfile folder is
            ' made ahead of use.
            Directory.CreateDirectory(Path.Combine(Root, "bin"))
            Directory.CreateDirectory(Path.Combine(Root, "uploadfile"))
            For Each dll As String In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.dll")
                File.Copy(dll, Path.Combine(Root, "bin", Path.GetFileName(dll)), True)
            Next
            Dim db As String = Path.Combine(Root, "App_Data", "gwyks.db")
            ' The database is rebuilt from gwyks.sql on every run. File.Delete does nothing when
            ' the file is not there yet, and the whole script runs as one command.
            File.Delete(db)
            Using conn As New SqliteConnection("Data Source=" & db), cmd As New SqliteCommand(File.ReadAllText(Path.Combine(Root, "App_Data", "gwyks.sql")), conn)
                conn.Open()
                cmd.ExecuteNonQuery()
            End Using
            Host = CType(ApplicationHost.CreateApplicationHost(GetType(Site), "/", Root), Site)
            Dim temp As String() = Host.TempFolders()
            ' The folder paths are asked of the host's domain, but deleting them runs in the
            ' test's domain when it unloads.
            AddHandler AppDomain.CurrentDomain.DomainUnload, Sub() Array.ForEach(temp, Sub(d) If Directory.Exists(d) Then Directory.Delete(d, True))
        End If
        Dim failure As String = Host.Invoke(body, args)
        If failure IsNot Nothing Then Throw New Xunit.Sdk.XunitException(failure)
    End Sub

    Public Function Invoke(ByVal body As [Delegate], ByVal args As Object()) As String
        Try
            ' DynamicInvoke wraps whatever the body throws in a TargetInvocationException. Other
            ' exceptions, such as an argument mismatch, are not caught and reach the caller.
            body.DynamicInvoke(args)
            Return Nothing
        Catch ex As TargetInvocationException
            Return ex.InnerException.ToString()
        End Try
    End Function

    Public Function TempFolders() As String()
        Return {HttpRuntime.CodegenDir, AppDomain.CurrentDomain.SetupInformation.CachePath}
    End Function

    Public Overrides Function InitializeLifetimeService() As Object
        ' A Nothing lease keeps the proxy alive for the whole run, however long a test takes.
        Return Nothing
    End Function

    ' Builds the page at path from its markup for a request with these cookies (and a POST body if one is given).
    Public Shared Function Open(ByVal path As String, Optional ByVal query As String = "", Optional ByVal cookies As String = Admin,
                                Optional ByVal body As Byte() = Nothing, Optional ByVal contentType As String = "application/x-www-form-urlencoded") As Page
        Dim context As HttpContext = Begin(path, query, cookies, body, contentType)
        ' BuildManager compiles the page from its markup; none of its life cycle has run yet.
        Dim page As Page = CType(BuildManager.CreateInstanceFromVirtualPath("~/" & path, GetType(Page)), Page)
        page.EnableEventValidation = False
        ' IsPostBack is read-only, so its backing field is set directly: true only when a POST
        ' body is given.
        GetType(Page).GetField("isPostBack", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(page, body IsNot Nothing)
        GetType(Page).GetMethod("SetContext", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(page, {context})
        ' FrameworkInitialize builds the control tree from the markup, which must exist before
        ' form1 can be found. The form's OnInit runs here, but OnLoad and later handlers are left
        ' to the test's Raise calls.
        page.GetType().GetMethod("FrameworkInitialize", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(page, Nothing)
        Raise(page.FindControl("form1"), "OnInit")
        Return page
    End Function

    ' The request's context, with the run's session, made the current one.
    Private Shared Function Begin(ByVal path As String, ByVal query As String, ByVal cookies As String, ByVal body As Byte(), ByVal contentType As String) As HttpContext
        Dim context As New HttpContext(New Request(path, query, cookies, body, contentType))
        HttpContext.Current = context
        SessionStateUtility.AddHttpSessionStateToContext(context, New HttpSessionStateContainer("test", Session,
            New HttpStaticObjectsCollection(), 20, True, HttpCookieMode.UseCookies, SessionStateMode.InProc, False))
        GetType(HttpContext).GetMethod("BeginTimeoutPossible", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(context, Nothing)
        Return context
    End Function

    ' A whole GET request for the page at path, through its life cycle; gives back what it sent.
    Public Shared Function [Get](ByVal path As String, ByVal query As String) As Byte()
        Dim context As HttpContext = Begin(path, query, "", Nothing, Nothing)
        ' This request carries no cookies, unlike Open's Admin default. ProcessRequest runs the
        ' whole life cycle.
        Act(Sub() CType(BuildManager.CreateInstanceFromVirtualPath("~/" & path, GetType(Page)), IHttpHandler).ProcessRequest(context))
        context.Response.Flush()
        Return Sent().Bytes
    End Function

    ' Runs the code as a request would, stopping where Response.End or Response.Redirect stops the request.
    Public Shared Sub Act(ByVal code As Action)
        Try
            ' Response.End and Response.Redirect abort the thread, and ResetAbort cancels that so
            ' the test goes on. A handler called through reflection, as Raise does, gets the abort
            ' wrapped in a TargetInvocationException, hence the second catch. Any other exception
            ' is left to fail the test.
            code()
        Catch ex As ThreadAbortException
            Thread.ResetAbort()
        Catch ex As TargetInvocationException When TypeOf ex.InnerException Is ThreadAbortException
            Thread.ResetAbort()
        End Try
    End Sub

    ' A button's click, a check box's change or a grid row's command, raised as a post back raises it.
    Public Shared Sub Click(ByVal control As Control)
        ' A Button ignores the argument. The control must implement IPostBackEventHandler or the
        ' cast throws.
        Act(Sub() CType(control, IPostBackEventHandler).RaisePostBackEvent(""))
    End Sub

    ' A drop-down's or check box's change, raised as a post back raises it.
    Public Shared Sub Change(ByVal page As Page, ByVal id As String)
        ' No posted data is loaded first, so the test sets the control's value itself before
        ' raising the change.
        Act(Sub() CType(page.FindControl(id), IPostBackDataHandler).RaisePostDataChangedEvent())
    End Sub

    ' Runs a protected handler of the page or control, such as OnLoad or OnPreRender.
    Public Shared Sub Raise(ByVal target As Control, ByVal name As String)
        ' NonPublic Or Instance also finds protected handlers inherited from Page or Control, and
        ' each gets EventArgs.Empty.
        Act(Sub() target.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {EventArgs.Empty}))
    End Sub

    Public Shared Sub Click(ByVal page As Page, ByVal id As String)
        Click(page.FindControl(id))
    End Sub

    ' A grid row's Edit or Delete command, on the row whose key is given.
    Public Shared Sub Command(ByVal page As Page, ByVal grid As String, ByVal key As Object, ByVal name As String)
        Dim item As DataGridItem = CType(page.FindControl(grid), DataGrid).Items(Row(page, grid, key))
        ' Cells are counted from the end: Edit is the next-to-last column and any other name the
        ' last. In a six-cell row, Edit clicks cell 4 and Delete clicks cell 5.
        Click(item.Cells(item.Cells.Count - If(name = "Edit", 2, 1)).Controls(0))
    End Sub

    Public Shared Function Row(ByVal page As Page, ByVal grid As String, ByVal key As Object) As Integer
        ' Keys are compared as text, so the Integer 3 matches a key stored as "3". A key that is
        ' not found gives -1, and Items(-1) then throws.
        Return CType(page.FindControl(grid), DataGrid).DataKeys.Cast(Of Object).ToList().FindIndex(Function(k) k.ToString() = key.ToString())
    End Function

    Public Shared Function Box(ByVal page As Page, ByVal id As String) As TextBox
        Return CType(page.FindControl(id), TextBox)
    End Function

    Public Shared Sub Fill(ByVal page As Page, ParamArray ByVal pairs As String())
        ' The pairs alternate control id and text, as in Fill(page, "name", "x", "age", "3").
        For i As Integer = 0 To pairs.Length - 1 Step 2
            Box(page, pairs(i)).Text = pairs(i + 1)
        Next
    End Sub

    Public Shared Function Output(ByVal page As Page) As String
        page.Response.Flush()
        Return Sent().Text
    End Function

    Private Shared Function Sent() As Request
        ' The current context's worker request is the Request that Begin made, so the cast holds
        ' for any context Begin set up.
        Return CType(CType(HttpContext.Current, IServiceProvider).GetService(GetType(HttpWorkerRequest)), Request)
    End Function

    ' The database as the tests see it: a value, or the rows as text.
    Private Shared ReadOnly Property Database As String
        Get
            ' This uses the host domain's app path, so Query and Table reach the run's database
            ' only when called inside a Run body.
            Return "Data Source=" & Path.Combine(HttpRuntime.AppDomainAppPath, "App_Data", "gwyks.db")
        End Get
    End Property

    Public Shared Function Query(ByVal sql As String) As Object
        Using conn As New SqliteConnection(Database), cmd As New SqliteCommand(sql, conn)
            conn.Open()
            ' Returns the first column of the first row, or Nothing when there is no row. Each
            ' call has its own connection, so it sees what opendb wrote.
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Public Shared Function Table(ByVal sql As String) As List(Of String())
        Dim rows As New List(Of String())
        Using conn As New SqliteConnection(Database), cmd As New SqliteCommand(sql, conn)
            conn.Open()
            Using reader = cmd.ExecuteReader()
                While reader.Read()
                    rows.Add(Enumerable.Range(0, reader.FieldCount).Select(Function(i) reader(i).ToString()).ToArray())
                End While
            End Using
        End Using
        Return rows
    End Function

    Public Shared Function Upload(ByVal field As String, ByVal name As String, ByVal content As String) As Byte()
        ' The boundary is b, so the caller passes this body to Open with contentType
        ' "multipart/form-data; boundary=b".
        Return System.Text.Encoding.UTF8.GetBytes("--b" & vbCrLf & "Content-Disposition: form-data; name=""" & field & """; filename=""" & name & """" & vbCrLf &
            "Content-Type: application/octet-stream" & vbCrLf & vbCrLf & content & vbCrLf & "--b--" & vbCrLf)
    End Function

    Private Class Request
        Inherits SimpleWorkerRequest

        Private ReadOnly Page, QueryText, Cookies, ContentType As String
        Private ReadOnly Body As Byte()
        Private ReadOnly Sent As New MemoryStream

        Public Sub New(ByVal page As String, ByVal query As String, ByVal cookies As String, ByVal body As Byte(), ByVal contentType As String)
            MyBase.New(page, query, TextWriter.Null)
            Me.Page = "/" & page
            QueryText = query
            Me.Cookies = cookies
            Me.Body = body
            Me.ContentType = contentType
        End Sub

        Public ReadOnly Property Text As String
            Get
                Return System.Text.Encoding.UTF8.GetString(Sent.ToArray())
            End Get
        End Property

        Public ReadOnly Property Bytes As Byte()
            Get
                Return Sent.ToArray()
            End Get
        End Property

        Public Overrides Function GetFilePath() As String
            Return Page
        End Function

        Public Overrides Function GetUriPath() As String
            Return Page
        End Function

        Public Overrides Function GetPathInfo() As String
            Return ""
        End Function

        Public Overrides Function GetRawUrl() As String
            ' Page "list.aspx" with query "id=3" gives "/list.aspx?id=3", and an empty query adds
            ' no "?".
            Return Page & If(QueryText = "", "", "?" & QueryText)
        End Function

        Public Overrides Function GetFilePathTranslated() As String
            ' The leading slash is dropped; otherwise Path.Combine would treat the rest as rooted
            ' and ignore the app path.
            Return Path.Combine(HttpRuntime.AppDomainAppPath, Page.Substring(1))
        End Function

        Public Overrides Function GetHttpVerbName() As String
            Return If(Body Is Nothing, "GET", "POST")
        End Function

        Public Overrides Function GetKnownRequestHeader(ByVal index As Integer) As String
            Select Case index
                Case HeaderCookie : Return Cookies
                ' Content type and length are sent only with a body; other headers come from the
                ' base class.
                Case HeaderContentType : Return If(Body Is Nothing, Nothing, ContentType)
                Case HeaderContentLength : Return If(Body Is Nothing, Nothing, Body.Length.ToString())
            End Select
            Return MyBase.GetKnownRequestHeader(index)
        End Function

        Public Overrides Function GetPreloadedEntityBody() As Byte()
            Return Body
        End Function

        Public Overrides Function IsEntireEntityBodyIsPreloaded() As Boolean
            Return True
        End Function

        Public Overrides Sub SendResponseFromMemory(ByVal data As Byte(), ByVal length As Integer)
            Sent.Write(data, 0, length)
        End Sub
    End Class
End Class
