' Ends the current HTTP response through the ambient request context, so no further page output is
' sent.
Imports HelpersBrileVia
Imports NinjaTools.Common
Imports System.Web
Imports DBBrileVia


Namespace Global.BrileVia
Public Class Common
    Public Shared Sub EndRequest()
        HttpContext.Current.Response.End()
    End Sub
End Class
End Namespace
