Imports System.IO
Imports System.Configuration
Imports System.Globalization

Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>
    ''' Functions shared by the EMR pages: session check, startup scripts, log file and date parsing.
    ''' </summary>
    Public Class GenFunction

        ''' <summary>
        ''' Sends a request without a signed-in user to the sign-in page (setting SignInPage) with the
        ''' page's address to come back to, and ends the request there.
        ''' </summary>
        Public Sub CheckSession()
            Dim _context As HttpContext = HttpContext.Current
            If _context.Session("UserCode") & "" = "" Then
                Dim signIn As String = VirtualPathUtility.ToAbsolute(ConfigurationManager.AppSettings("SignInPage"))
                _context.Response.Redirect(signIn & "?ReturnUrl=" & HttpUtility.UrlEncode(_context.Request.RawUrl), True)
            End If
        End Sub

        ''' <summary>
        ''' Registers a script to run when the page loads in the browser. The script is its own key, so
        ''' each distinct script renders once.
        ''' </summary>
        Public Sub RunScript(ByVal page As Page, ByVal script As String, ByVal addScriptTags As Boolean)
            ScriptManager.RegisterStartupScript(page, page.GetType(), script, script, addScriptTags)
        End Sub

        ''' <summary>
        ''' Appends the message, the exception and the two strings with the time to the log file named by
        ''' the setting LogFile.
        ''' </summary>
        Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal source As String, ByVal remarks As String)
            Dim logFile As String = HttpContext.Current.Server.MapPath(ConfigurationManager.AppSettings("LogFile"))
            Directory.CreateDirectory(Path.GetDirectoryName(logFile))
            File.AppendAllText(logFile, DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture) & " " & message & " " & source & " " & remarks & vbCrLf & ex.ToString() & vbCrLf)
        End Sub

        ''' <summary>
        ''' Parses text written in the given format into dateValue; says whether it could.
        ''' </summary>
        Public Function ConvertToDate(ByVal text As String, ByRef dateValue As Date, ByVal format As String) As Boolean
            Return Date.TryParseExact(text, format, CultureInfo.InvariantCulture, DateTimeStyles.None, dateValue)
        End Function
    End Class
End Namespace
