Imports System.Configuration
Imports System.Globalization
Imports System.IO
Imports System.Web
Imports System.Web.UI

Namespace Cylaza.Mediware.CAS.Domain

    Public Class GenFunction

        ''' <summary>
        ''' Sends the browser to the sign-in page when no user is signed in.
        ''' </summary>
        Public Sub CheckSession()
            Dim context As HttpContext = HttpContext.Current
            If (IsNothing(context.Session("UserCode"))) Then
                context.Response.Redirect(ConfigurationManager.AppSettings("SignInUrl") & "?ReturnUrl=" & HttpUtility.UrlEncode(context.Request.RawUrl))
            End If
        End Sub

        ''' <summary>
        ''' Runs a script in the browser after this request, full or partial postback.
        ''' </summary>
        ''' <param name="onReady">True: wait until the page is ready before running it</param>
        Public Sub RunScript(ByVal page As Page, ByVal script As String, ByVal onReady As Boolean)
            If (onReady) Then
                script = "$(function(){" & script & "});"
            End If
            ScriptManager.RegisterStartupScript(page, page.GetType(), Guid.NewGuid().ToString(), script, True)
        End Sub

        Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal userCode As String, ByVal hoCode As String)
            Dim logFile As String = HttpContext.Current.Server.MapPath(ConfigurationManager.AppSettings("LogFile"))
            File.AppendAllText(logFile, Date.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & " " & message & Environment.NewLine & ex.ToString() & Environment.NewLine)
        End Sub

        Public Function ConvertToDate(ByVal text As String, ByRef value As DateTime, ByVal format As String) As Boolean
            Return DateTime.TryParseExact(text, format, CultureInfo.InvariantCulture, DateTimeStyles.None, value)
        End Function

    End Class

End Namespace
