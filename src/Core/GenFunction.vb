Imports System.Configuration
Imports System.Globalization
Imports System.IO
Imports System.Web
Imports System.Web.UI

Namespace Cylaza.Mediware.CAS.Core
    Public Class GenFunction

        ' Sends a user who is not signed in to the sign-in page.
        Public Sub CheckSession()
            If Len(HttpContext.Current.Session("UserCode")) <= 0 Then
                HttpContext.Current.Response.Redirect("~/Login.aspx", True)
            End If
        End Sub

        ' Runs a script in the browser after a full or a partial postback: as a startup script (once the
        ' page's elements are there) or as a script block (where the form begins).
        Public Sub RunScript(ByVal page As Page, ByVal script As String, ByVal isStartupScript As Boolean)
            Dim key As String = Guid.NewGuid().ToString()
            If isStartupScript Then
                ScriptManager.RegisterStartupScript(page, page.GetType(), key, script, True)
            Else
                ScriptManager.RegisterClientScriptBlock(page, page.GetType(), key, script, True)
            End If
        End Sub

        ' Appends the message and the exception to the log file that the setting LogFile names; never throws.
        Public Sub AddToLogFile(ByVal message As String, ByVal err As Exception, ByVal userCode As String, ByVal pageName As String)
            Try
                Dim logFile As String = HttpContext.Current.Server.MapPath(ConfigurationManager.AppSettings("LogFile"))
                File.AppendAllText(logFile, Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & userCode & " " & pageName & " " & message & Environment.NewLine & err.ToString() & Environment.NewLine)
            Catch
            End Try
        End Sub

        Public Function ConvertToDate(ByVal text As String, ByRef result As Date, ByVal format As String) As Boolean
            Return Date.TryParseExact(text, format, CultureInfo.InvariantCulture, DateTimeStyles.None, result)
        End Function

        Public Function GetDateString(ByVal value As Date, ByVal format As String) As String
            Return value.ToString(format, CultureInfo.InvariantCulture)
        End Function
    End Class
End Namespace
