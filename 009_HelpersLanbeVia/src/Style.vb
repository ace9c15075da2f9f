Imports System.Web

''' <summary>
''' Page styles of the grid helpers.
''' </summary>
Public Class Style
    Public Class RadGrid
        ''' <summary>
        ''' Registers the Autoprov look of all grids of the page (font, header, rows, command row, pager, edit
        ''' form). Each grid calls it in its Init; the block is written once per page.
        ''' </summary>
        Public Shared Sub SetStyle_Autoprov()
            Dim page As Web.UI.Page = TryCast(HttpContext.Current.CurrentHandler, Web.UI.Page)
            If page Is Nothing Then Return
            Dim css As New Text.StringBuilder
            css.Append("<style type=""text/css"">")
            css.Append(".RadGrid { font:normal 11px arial; border:solid 1px gray; background:#fff; }")
            css.Append(".RadGrid table { border-collapse:collapse; }")
            css.Append(".RadGrid th { background:#d4dbe3; color:black; font-weight:bold; padding:4px 3px; border-bottom:solid 1px gray; }")
            css.Append(".RadGrid td { padding:2px 3px; border-bottom:solid 1px #ddd; }")
            css.Append(".RadGrid .rgAltRow { background:#f4f6f8; }")
            css.Append(".RadGrid .rgSelectedRow { background:#ffe8a0; }")
            css.Append(".RadGrid .rgCommandRow td, .RadGrid .rgPager td { background:#eef1f4; }")
            css.Append(".RadGrid .rgPager a { margin:0 2px; }")
            css.Append(".RadGrid .rgEditForm td { background:#eef1f4; vertical-align:top; }")
            css.Append(".RadGrid input[type=image] { border:0; vertical-align:middle; }")
            css.Append("</style>")
            page.ClientScript.RegisterClientScriptBlock(GetType(RadGrid), "SetStyle_Autoprov", css.ToString)
        End Sub
    End Class
End Class
