Imports System.Configuration
Imports System.Globalization
Imports System.IO
Imports System.Web

Public Class GenFunction

    ''' <summary>
    ''' The invariant culture keeps separators and month names the same whatever the server's
    ''' locale.
    ''' </summary>
    Public Function GetDateString(ByVal _date As Date, ByVal _format As String) As String
        Return _date.ToString(_format, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Succeeds only when _text matches _format exactly. On failure, False is returned and _date is
    ''' set to Date.MinValue.
    ''' </summary>
    Public Function ConvertToDate(ByVal _text As String, ByRef _date As Date, ByVal _format As String) As Boolean
        Return Date.TryParseExact(_text, _format, CultureInfo.InvariantCulture, DateTimeStyles.None, _date)
    End Function

    Public Sub CheckSession()
        Dim _context As HttpContext = HttpContext.Current
        ' A missing or empty UserCode counts as signed out.
        If String.IsNullOrEmpty(Convert.ToString(_context.Session("UserCode"))) Then
            ' The current path and query go along URL-encoded as ReturnUrl, so the browser can
            ' come back here after sign-in.
            _context.Response.Redirect(ConfigurationManager.AppSettings("SignInUrl") & "?ReturnUrl=" & HttpUtility.UrlEncode(_context.Request.RawUrl))
        End If
    End Sub

    Public Sub AddToLogFile(ByVal _message As String, ByVal _ex As Exception, ByVal _str1 As String, ByVal _str2 As String)
        ' Writes one timestamped line and then the exception text to App_Data/Log.txt under the
        ' site root; _ex has to be set because its ToString is called.
        File.AppendAllText(Path.Combine(HttpRuntime.AppDomainAppPath, "App_Data", "Log.txt"), DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & _message & " " & _str1 & " " & _str2 & Environment.NewLine & _ex.ToString() & Environment.NewLine)
    End Sub

End Class
