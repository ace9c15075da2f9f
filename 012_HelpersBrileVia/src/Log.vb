' Appends one line to a text log file: a timestamp, a tab, the name, three tabs, then the value.
' Relative paths are resolved under the web application's physical root, and any failure ends the
' call silently.
Imports System.IO
Imports System.Text
Imports System.Web

Public Class Log
    Public Shared Sub WriteLine(ByVal logFilePath As String, ByVal name As String, ByVal value As String)
        Try
            ' A path whose second and third characters are ":\" counts as absolute. For example,
            ' "logs\app.txt" becomes the application folder plus "logs\app.txt", while
            ' "D:\logs\app.txt" is used unchanged.
            If (logFilePath > "" AndAlso logFilePath.Length > 2) And (Not logFilePath.Substring(1).StartsWith(":\")) Then
                Dim Request As HttpRequest = HttpContext.Current.Request
                logFilePath = Request.PhysicalApplicationPath + logFilePath
            End If

            Dim tgt As StreamWriter

            Try
                tgt = New StreamWriter(logFilePath, True)
            Catch ex As Exception
                Exit Sub
            End Try

            Dim sb As New StringBuilder

            sb.AppendFormat("{0}{1}", Format(Now, "yyyy-MM-dd HH:mm:ss"), vbTab)
            sb.AppendFormat("{0}{1}{1}{1}", name, vbTab)
            sb.AppendFormat("{0}{1}", value, Environment.NewLine)

            tgt.Write(sb.ToString())

            tgt.Flush()
            tgt.Close()
        Catch ex As Exception

        End Try
    End Sub
End Class
