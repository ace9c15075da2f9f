' Gives the paramsEditorGroup user control its fixed layout: a full-width table with one cell that
' holds a placeholder named ph_params. FrameworkInitialize runs the base initialization, then adds
' the opening markup, the placeholder and the closing markup as children in that order.
Namespace ASP
    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class editor_phone_params_paramseditorgroup_ascx
        Inherits Global.editor_phone_params_paramsEditorGroup

        ''' <summary>
        ''' Shared by all instances; set on the first construction and not read elsewhere in this
        ''' class.
        ''' </summary>
        Private Shared __initialized As Boolean

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Sub New()
            Me.AppRelativeVirtualPath = "~/editor/phone_params/paramsEditorGroup.ascx"
            If Not __initialized Then
                __initialized = True
            End If
        End Sub

        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                ' False turns off automatic wiring of Page_-named event handlers for this control.
                Return False
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlph_params() As System.Web.UI.WebControls.PlaceHolder
            Dim ctrl As New System.Web.UI.WebControls.PlaceHolder()
            ' The ph_params field holds the same instance that goes into the tree.
            ph_params = ctrl
            ctrl.ID = "ph_params"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ByVal __ctrl As editor_phone_params_paramseditorgroup_ascx)
            Dim placeHolder As System.Web.UI.WebControls.PlaceHolder
            Dim parser As System.Web.UI.IParserAccessor = __ctrl
            parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf & "<table cellpadding=""0"" cellspacing=""0"" style=""width: 100%"" class=""MultiPageHolder"">" & vbCrLf & "    <tr>" & vbCrLf & "        <td>"))
            placeHolder = __BuildControlph_params()
            ' The order of these three calls keeps the placeholder inside the single table cell.
            parser.AddParsedSubObject(placeHolder)
            parser.AddParsedSubObject(New System.Web.UI.LiteralControl("</td>" & vbCrLf & "    </tr>" & vbCrLf & "</table>"))
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            __BuildControlTree(Me)
        End Sub
    End Class
End Namespace
