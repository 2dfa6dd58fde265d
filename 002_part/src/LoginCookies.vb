' The login cookies that xy_login.aspx sets (lguser, QuanXian, bm) count only in the session that logged in:
' where one differs from what that login stored in the session, all are dropped from the request before the
' page reads them, so a cookie that a browser made or changed is taken as no login.
Public Class LoginCookies
    Implements IHttpModule

    Public Shared ReadOnly Names As String() = {"lguser", "QuanXian", "bm"}

    Public Sub Init(ByVal app As HttpApplication) Implements IHttpModule.Init
        AddHandler app.PostAcquireRequestState, Sub() Check(app.Context)
    End Sub

    Public Shared Sub Check(ByVal context As HttpContext)
        If Names.Any(Function(name) context.Request.Cookies(name) IsNot Nothing AndAlso (context.Session Is Nothing OrElse context.Request.Cookies(name).Value <> CStr(context.Session(name)))) Then
            For Each name As String In Names
                context.Request.Cookies.Remove(name)
            Next
        End If
    End Sub

    Public Sub Dispose() Implements IHttpModule.Dispose
    End Sub
End Class
