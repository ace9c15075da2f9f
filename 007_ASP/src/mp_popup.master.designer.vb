Option Strict On
Option Explicit On

Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace ASP
    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class editor_phone_params_paramseditor_aspx
        Inherits Global.editor_phone_params_paramsEditor

        Private Shared __initialized As Boolean
        Private Shared __fileDependencies As Object

        <DebuggerNonUserCode()>
        Public Sub New()
            MyBase.New()
            Me.AppRelativeVirtualPath = "~/editor/phone_params/paramsEditor.aspx"
            If Not editor_phone_params_paramseditor_aspx.__initialized Then
                Dim dependencies(5) As String
                dependencies(0) = "~/editor/phone_params/paramsEditor.aspx"
                dependencies(1) = "~/editor/builder/mp_popup.master"
                dependencies(2) = "~/editor/builder/mp_popup.master.vb"
                dependencies(3) = "~/editor/phone_params/paramsEditor.aspx.vb"
                dependencies(4) = "~/editor/phone_params/paramsEditorGroup.ascx"
                dependencies(5) = "~/editor/phone_params/paramsEditorGroup.ascx.vb"
                editor_phone_params_paramseditor_aspx.__fileDependencies = Me.GetWrappedFileDependencies(dependencies)
                editor_phone_params_paramseditor_aspx.__initialized = True
            End If
            Me.Server.ScriptTimeout = 30000000
        End Sub

        Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
            Get
                Return False
            End Get
        End Property

        <DebuggerNonUserCode()>
        Private Function __BuildControlhid_SchemeGUID() As HiddenField
            Dim ctrl As New HiddenField()
            Me.hid_SchemeGUID = ctrl
            ctrl.TemplateControl = Me
            ctrl.ID = "hid_SchemeGUID"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlhid_MaxProxies() As HiddenField
            Dim ctrl As New HiddenField()
            Me.hid_MaxProxies = ctrl
            ctrl.TemplateControl = Me
            ctrl.ID = "hid_MaxProxies"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlhid_MaxProxiesTemplate() As HiddenField
            Dim ctrl As New HiddenField()
            Me.hid_MaxProxiesTemplate = ctrl
            ctrl.TemplateControl = Me
            ctrl.ID = "hid_MaxProxiesTemplate"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlhid_ParamsGUID() As HiddenField
            Dim ctrl As New HiddenField()
            Me.hid_ParamsGUID = ctrl
            ctrl.TemplateControl = Me
            ctrl.ID = "hid_ParamsGUID"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlrStrip() As Global.Telerik.Web.UI.RadTabStrip
            Dim ctrl As New Global.Telerik.Web.UI.RadTabStrip()
            Me.rStrip = ctrl
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "rStrip"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlbtn_Save() As ImageButton
            Dim ctrl As New ImageButton()
            Me.btn_Save = ctrl
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "btn_Save"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlimg_loading() As Global.System.Web.UI.WebControls.Image
            Dim ctrl As New Global.System.Web.UI.WebControls.Image()
            Me.img_loading = ctrl
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "img_loading"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlrMultiPage() As Global.Telerik.Web.UI.RadMultiPage
            Dim ctrl As New Global.Telerik.Web.UI.RadMultiPage()
            Me.rMultiPage = ctrl
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "rMultiPage"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Sub __BuildControlContent1(ByVal __ctrl As Control)
            Dim schemeGuidField As HiddenField
            Dim maxProxiesField As HiddenField
            Dim maxProxiesTemplateField As HiddenField
            Dim paramsGuidField As HiddenField
            Dim tabStrip As Global.Telerik.Web.UI.RadTabStrip
            Dim saveButton As ImageButton
            Dim loadingImage As Global.System.Web.UI.WebControls.Image
            Dim multiPage As Global.Telerik.Web.UI.RadMultiPage
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf))
            schemeGuidField = Me.__BuildControlhid_SchemeGUID()
            parser.AddParsedSubObject(schemeGuidField)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf))
            maxProxiesField = Me.__BuildControlhid_MaxProxies()
            parser.AddParsedSubObject(maxProxiesField)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf))
            maxProxiesTemplateField = Me.__BuildControlhid_MaxProxiesTemplate()
            parser.AddParsedSubObject(maxProxiesTemplateField)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf))
            paramsGuidField = Me.__BuildControlhid_ParamsGUID()
            parser.AddParsedSubObject(paramsGuidField)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<table cellpadding=""0"" cellspacing=""0"" class=""holderContent"">" & vbCrLf & "    <tr>" & vbCrLf & "        <td style=""vertical-align:bottom"">"))
            tabStrip = Me.__BuildControlrStrip()
            parser.AddParsedSubObject(tabStrip)
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "        <td style=""text-align:right;"">"))
            saveButton = Me.__BuildControlbtn_Save()
            parser.AddParsedSubObject(saveButton)
            loadingImage = Me.__BuildControlimg_loading()
            parser.AddParsedSubObject(loadingImage)
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "    </tr>" & vbCrLf & "</table>" & vbCrLf))
            multiPage = Me.__BuildControlrMultiPage()
            parser.AddParsedSubObject(multiPage)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbTab & vbTab & vbTab & vbTab & "    " & vbCrLf))
        End Sub

        <DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ByVal __ctrl As editor_phone_params_paramseditor_aspx)
            __ctrl.MasterPageFile = "~/editor/builder/mp_popup.master"
            Me.InitializeCulture()
            Me.AddContentTemplate("cph_01", New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControlContent1)))
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf))
        End Sub

        <DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            Me.__BuildControlTree(Me)
            Me.AddWrappedFileDependencies(editor_phone_params_paramseditor_aspx.__fileDependencies)
        End Sub

        <DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            Return 508640046
        End Function

        <DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As Global.System.Web.HttpContext)
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
