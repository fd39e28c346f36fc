Imports System.Globalization
Imports System.IO
Imports System.Web
Imports System.Web.UI

Namespace Cylaza.Mediware.CAS.Core

    Public Class GenFunction

        'Runs the script in the browser when the page comes back, whichever the flag.
        Public Sub RunScript(ByVal page As Page, ByVal script As String, ByVal flag As Boolean)
            ' The script doubles as its own key, so registering it twice in one request emits it
            ' once.
            page.ClientScript.RegisterStartupScript(page.GetType(), script, script, True)
        End Sub

        Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal userId As String, ByVal source As String)
            ' Appends a sortable timestamp, the message and the exception's full text to
            ' ErrorLog.txt in the application root.
            File.AppendAllText(Path.Combine(HttpRuntime.AppDomainAppPath, "ErrorLog.txt"), DateTime.Now.ToString("s") & " " & message & vbCrLf & ex.ToString() & vbCrLf)
        End Sub

        Public Function ConvertToDate(ByVal text As String, ByRef value As DateTime, ByVal format As String) As Boolean
            ' The text must match the format exactly; on failure value becomes DateTime.MinValue.
            Return DateTime.TryParseExact(text, format, CultureInfo.InvariantCulture, DateTimeStyles.None, value)
        End Function

    End Class

End Namespace
