Imports System.Web

Public Class RadWindow
    ''' <summary>
    ''' Registers the client function radWin_Open(url, title, width, height, sender) once per page: it opens
    ''' the url in the first window of the page's RadWindowManager, with the title and size (width and height
    ''' may be null to keep the window's own). sender, the element that opened it, is not used.
    ''' </summary>
    Public Shared Sub SetOpenWindowScript()
        Dim page As Web.UI.Page = TryCast(HttpContext.Current.CurrentHandler, Web.UI.Page)
        If page Is Nothing Then Return
        Dim nl As String = Environment.NewLine
        Dim sb As New Text.StringBuilder
        sb.Append(nl & "function radWin_Open(url, title, width, height, sender) {")
        sb.Append(nl & "  var radWin = GetRadWindowManager().open(url);")
        sb.Append(nl & "  if (!radWin) return false;")
        sb.Append(nl & "  if (title) radWin.set_title(title);")
        sb.Append(nl & "  if (width) radWin.set_width(width);")
        sb.Append(nl & "  if (height) radWin.set_height(height);")
        sb.Append(nl & "  return false;")
        sb.Append(nl & "}")
        page.ClientScript.RegisterClientScriptBlock(GetType(RadWindow), "radWin_Open", sb.ToString, True)
    End Sub
End Class
