' Stand-in for the hospital system's sign-in, which is not part of this project. It signs in whoever
' the ReturnUrl's query names (UsCode, MhCode, HospTime) into the session and sends the browser back.
Imports System.Web
Imports System.Web.SessionState

Public Class SignInHandler
    Implements IHttpHandler, IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim _returnUrl As String = Convert.ToString(context.Request.QueryString("ReturnUrl"))
        Dim _query As Specialized.NameValueCollection = HttpUtility.ParseQueryString(_returnUrl.Substring(_returnUrl.IndexOf("?") + 1))
        If String.IsNullOrEmpty(_query("UsCode")) Then
            context.Response.StatusCode = 403
            context.Response.Write("No user named.")
            Return
        End If
        context.Session("UserCode") = _query("UsCode")
        context.Session("MhCode") = _query("MhCode")
        context.Session("HospitalTime") = _query("HospTime")
        context.Response.Redirect(_returnUrl)
    End Sub

End Class
