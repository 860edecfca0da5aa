Imports System.Globalization
Imports System.Web
Imports System.Web.UI

Namespace Cylaza.Mediware.CAS.Core
    ' Common helpers of the blood bank pages: dates in a fixed format, scripts for the browser, the error log.
    Public Class GenFunction
        Private Shared _scriptCount As Integer

        Public Function GetDateString(ByVal dateValue As Date, ByVal format As String) As String
            Return dateValue.ToString(format, CultureInfo.InvariantCulture)
        End Function

        Public Function ConvertToDate(ByVal text As String, ByRef dateValue As Date, ByVal format As String) As Boolean
            Return Date.TryParseExact(text, format, CultureInfo.InvariantCulture, DateTimeStyles.None, dateValue)
        End Function

        ' Runs the script in the browser once the page, or the UpdatePanel's part of it, is back; each call keeps its own script.
        ' The callers' last argument does not change how the script is run.
        Public Sub RunScript(ByVal page As Page, ByVal script As String, ByVal flag As Boolean)
            Dim _key As String = "RunScript" & Threading.Interlocked.Increment(_scriptCount)
            ScriptManager.RegisterStartupScript(page, page.GetType(), _key, script, True)
        End Sub

        Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal source As String, ByVal userCode As String)
            Dim _line As String = Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & " " & message & " " & source & " " & userCode & vbCrLf & If(ex Is Nothing, "", ex.ToString & vbCrLf)
            IO.File.AppendAllText(IO.Path.Combine(HttpRuntime.AppDomainAppPath, "ErrorLog.txt"), _line)
        End Sub
    End Class
End Namespace
