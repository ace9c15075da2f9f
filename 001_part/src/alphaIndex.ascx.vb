''' <summary>
''' The alpha index above the schemes and accounts grids: one link per start character ("0" for
''' the digits, A-Z) and one for all. Each link reloads the page with ?alphaIndex=X, which the page
''' copies into its hid_AlphaIndex for Queries2.Common.AppendAlphaIndexSearch.
''' </summary>
Public Class editor_builder_alphaIndex
    Inherits System.Web.UI.UserControl

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim current As String = Request.QueryString("alphaIndex")
        Dim div As New System.Web.UI.HtmlControls.HtmlGenericControl("div")
        div.Attributes.Add("class", "alphaIndex")
        Controls.Add(div)
        Dim indexes As New List(Of String) From {"", "0"}
        For c As Integer = Asc("A") To Asc("Z")
            indexes.Add(Chr(c))
        Next
        For Each index As String In indexes
            Dim qs As Specialized.NameValueCollection = HttpUtility.ParseQueryString(Request.QueryString.ToString)
            qs.Remove("alphaIndex")
            If index > "" Then qs("alphaIndex") = index
            Dim lnk As New HyperLink
            lnk.Text = IIf(index = "", "*", IIf(index = "0", "0-9", index))
            lnk.NavigateUrl = Request.Path & IIf(qs.Count > 0, "?" & qs.ToString, "")
            lnk.CssClass = IIf(index = current OrElse (index = "" AndAlso current Is Nothing), "alphaIndex_selected", "alphaIndex_item")
            div.Controls.Add(lnk)
            div.Controls.Add(New System.Web.UI.LiteralControl(" "))
        Next
    End Sub
End Class

Namespace ASP
    Public Class editor_builder_alphaindex_ascx
        Inherits Global.editor_builder_alphaIndex

        Public Sub New()
            Me.AppRelativeVirtualPath = "~/editor/builder/alphaIndex.ascx"
        End Sub

        Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
            Get
                Return False
            End Get
        End Property
    End Class
End Namespace
