' Builds HTML markup as strings on the server: one method renders an ASP.NET control through an
' HtmlTextWriter, and two methods fill fixed img and anchor templates with String.Format.
Imports System.IO

Public Class HTML

#Region "Server-side HTML helpers"
    Public Enum LinkTarget
        self
        blank
        parent
        top
    End Enum

    ''' <summary>
    ''' Renders the control into an in-memory StringWriter and returns the whole markup it wrote.
    ''' </summary>
    Public Shared Function RenderControl(ByVal ctrl As System.Web.UI.Control) As String
        Dim sw As New StringWriter
        Dim hw As New System.Web.UI.HtmlTextWriter(sw)
        ctrl.RenderControl(hw)
        Return sw.ToString()
    End Function

    Public Shared Function ImageTag(ByVal src As String, ByVal alt As String, Optional ByVal onClick As String = "", Optional ByVal moreAttributes As String = "") As String
        Dim result As String
        ' The VB string comparison treats Nothing like an empty string, so only a non-empty
        ' handler adds onclick and a pointer cursor.
        If onClick > "" Then onClick = String.Format(" onclick=""{0}"" style=""cursor:pointer""", onClick)
        If moreAttributes > "" Then moreAttributes = " " & moreAttributes
        Dim parameters As String() = {src, alt, onClick, moreAttributes}
        ' Placeholder {1} appears twice, so the alt text also becomes the title tooltip.
        result = String.Format("<img src=""{0}"" alt=""{1}"" title=""{1}"" border=""0""{2}{3} />", parameters)
        Return result
    End Function

    Public Shared Function LinkTag(ByVal href As String, ByVal innerHTML As String, ByVal onClick As String, ByVal target As LinkTarget) As String

        ' The target is built from the enum member's name with an underscore in front, so
        ' LinkTarget.blank gives "_blank" and LinkTarget.top gives "_top".
        Dim t As String = "_" & System.Enum.GetName(GetType(LinkTarget), target)
        If onClick > "" Then onClick = String.Format(" onclick=""{0}""", onClick)
        Dim result As String
        Dim parameters As String() = {href, t, onClick, innerHTML}
        result = String.Format("<a href=""{0}"" target=""{1}""{2}>{3}</a>", parameters)
        Return result
    End Function

#End Region

End Class
