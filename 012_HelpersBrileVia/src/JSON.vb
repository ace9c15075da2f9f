' Replaces the current HTTP response with the object serialized as JSON, then ends it, so page
' code after the call does not run.
Imports System.Web
Imports System.Web.Script.Serialization

Public Class JSon

    Public Shared Sub ResponseJSonObject(obj As Object)
        Dim Response As HttpResponse = HttpContext.Current.Response
        Dim jss As New JavaScriptSerializer()

        Response.ContentType = "application/json"

        Response.Clear()
        Response.Write(jss.Serialize(obj))
        Response.End()

    End Sub

End Class
