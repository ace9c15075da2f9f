' Builds the page class for the scheme parameter editor. On the first construction, New stores the
' page's string resource and its wrapped dependency files in shared fields. After that,
' FrameworkInitialize uses them for every instance. The control tree gives the cph_01 placeholder
' of the popup master a hidden scheme field and a RadGrid inside a table. It also stores both
' controls in the inherited fields that the code-behind handlers use.
Namespace ASP

    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class editor_phone_params_params_aspx
        Inherits Global.editor_phone_params_params

        ''' <summary>
        ''' Shared by all instances, so the resource read and the dependency list in New run only on
        ''' the first construction in the application domain.
        ''' </summary>
        Private Shared __initialized As Boolean
        Private Shared __stringResource As Object
        Private Shared __fileDependencies As Object

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Sub New()
            Me.AppRelativeVirtualPath = "~/editor/phone_params/params.aspx"
            If Not __initialized Then
                __stringResource = Me.ReadStringResource()
                ' New String(3) sets an upper bound of 3, which gives four slots, one for each
                ' dependency listed below.
                Dim dependencies As String() = New String(3) {}
                dependencies(0) = "~/editor/phone_params/params.aspx"
                dependencies(1) = "~/editor/builder/mp_popup.master"
                dependencies(2) = "~/editor/builder/mp_popup.master.vb"
                dependencies(3) = "~/editor/phone_params/params.aspx.vb"
                __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
            ' Runs on every construction, outside the one-time block. ScriptTimeout is counted in
            ' seconds, so 30000000 is roughly 347 days.
            Me.Server.ScriptTimeout = 30000000
        End Sub

        ''' <summary>
        ''' Returning False turns off name-based wiring of Page_ methods, so the code-behind's
        ''' handlers are bound only by their Handles clauses.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
            Get
                Return False
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlhid_SchemeGUID() As System.Web.UI.WebControls.HiddenField
            Dim ctrl As New System.Web.UI.WebControls.HiddenField()
            ' Assigns the new control to the inherited field before it joins the tree, so the
            ' code-behind reads and writes this same instance.
            Me.hid_SchemeGUID = ctrl
            ctrl.TemplateControl = Me
            ctrl.ID = "hid_SchemeGUID"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlrGrid() As Telerik.Web.UI.RadGrid
            Dim ctrl As New Telerik.Web.UI.RadGrid()
            ' A Handles rGrid clause needs rGrid to be a WithEvents field, so this assignment is
            ' what attaches the code-behind's grid handlers, including rGrid_Init. It must
            ' therefore happen before the grid is added to the tree.
            Me.rGrid = ctrl
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "rGrid"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControlContent1(ByVal __ctrl As System.Web.UI.Control)
            Dim hiddenField As System.Web.UI.WebControls.HiddenField
            Dim grid As Telerik.Web.UI.RadGrid
            Dim parser As System.Web.UI.IParserAccessor = __ctrl
            parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf))
            hiddenField = Me.__BuildControlhid_SchemeGUID()
            parser.AddParsedSubObject(hiddenField)
            parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf & "<table cellpadding=""0"" cellspacing=""0"" class=""holderContent"">" & vbCrLf & "    <tr>" & vbCrLf & "        <td>"))
            grid = Me.__BuildControlrGrid()
            parser.AddParsedSubObject(grid)
            parser.AddParsedSubObject(New System.Web.UI.LiteralControl("</td>" & vbCrLf & "    </tr>" & vbCrLf & "</table>" & vbCrLf))
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ByVal __ctrl As editor_phone_params_params_aspx)
            ' Set before the content template is registered, so cph_01 is matched against the
            ' popup master's placeholder.
            __ctrl.MasterPageFile = "~/editor/builder/mp_popup.master"
            Me.InitializeCulture()
            Me.AddContentTemplate("cph_01", New System.Web.UI.CompiledTemplateBuilder(New System.Web.UI.BuildTemplateMethod(AddressOf Me.__BuildControlContent1)))
            Dim parser As System.Web.UI.IParserAccessor = __ctrl
            parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf & vbCrLf))
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            ' Points literal text at the shared resource read once in New, starting at offset 0.
            Me.SetStringResourcePointer(__stringResource, 0)
            Me.__BuildControlTree(Me)
            Me.AddWrappedFileDependencies(__fileDependencies)
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            Return -1805053573
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
            MyBase.ProcessRequest(context)
        End Sub
    End Class

End Namespace
