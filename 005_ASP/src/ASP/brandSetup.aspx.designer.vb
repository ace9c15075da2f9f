Option Strict On
Option Explicit On

Namespace ASP
<System.Runtime.CompilerServices.CompilerGlobalScope()> _
Public Class editor_phone_params_brandsetup_aspx
    Inherits Global.editor_phone_params_brandSetup

    Private Shared __initialized As Boolean

    Private Shared __stringResource As Object

    Private Shared __fileDependencies As Object

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()
        Me.AppRelativeVirtualPath = "~/editor/phone_params/brandSetup.aspx"
        If Not __initialized Then
            __stringResource = Me.ReadStringResource()
            Dim dependencies(3) As String
            dependencies(0) = "~/editor/phone_params/brandSetup.aspx"
            dependencies(1) = "~/editor/builder/mp_popup.master"
            dependencies(2) = "~/editor/builder/mp_popup.master.vb"
            dependencies(3) = "~/editor/phone_params/brandSetup.aspx.vb"
            __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
            __initialized = True
        End If
        Me.Server.ScriptTimeout = 30000000
    End Sub

    Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
        Get
            Return False
        End Get
    End Property

    <System.Diagnostics.DebuggerNonUserCode()> _
    Private Function __BuildControlhid_SchemeGUID() As Global.System.Web.UI.WebControls.HiddenField
        Dim ctrl As Global.System.Web.UI.WebControls.HiddenField = New Global.System.Web.UI.WebControls.HiddenField()
        Me.hid_SchemeGUID = ctrl
        ctrl.TemplateControl = Me
        ctrl.ID = "hid_SchemeGUID"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()> _
    Private Function __BuildControlhid_lastBuildPath() As Global.System.Web.UI.WebControls.HiddenField
        Dim ctrl As Global.System.Web.UI.WebControls.HiddenField = New Global.System.Web.UI.WebControls.HiddenField()
        Me.hid_lastBuildPath = ctrl
        ctrl.TemplateControl = Me
        ctrl.ID = "hid_lastBuildPath"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()> _
    Private Function __BuildControlbtn_GenerateLink() As Global.System.Web.UI.WebControls.ImageButton
        Dim ctrl As Global.System.Web.UI.WebControls.ImageButton = New Global.System.Web.UI.WebControls.ImageButton()
        Me.btn_GenerateLink = ctrl
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "btn_GenerateLink"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()> _
    Private Function __BuildControlbtn_GenerateSoftware() As Global.System.Web.UI.WebControls.ImageButton
        Dim ctrl As Global.System.Web.UI.WebControls.ImageButton = New Global.System.Web.UI.WebControls.ImageButton()
        Me.btn_GenerateSoftware = ctrl
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "btn_GenerateSoftware"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()> _
    Private Function __BuildControlbtn_GenerateGPO() As Global.System.Web.UI.WebControls.ImageButton
        Dim ctrl As Global.System.Web.UI.WebControls.ImageButton = New Global.System.Web.UI.WebControls.ImageButton()
        Me.btn_GenerateGPO = ctrl
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "btn_GenerateGPO"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()> _
    Private Function __BuildControlbtn_GenerateSoftwareZip() As Global.System.Web.UI.WebControls.ImageButton
        Dim ctrl As Global.System.Web.UI.WebControls.ImageButton = New Global.System.Web.UI.WebControls.ImageButton()
        Me.btn_GenerateSoftwareZip = ctrl
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "btn_GenerateSoftwareZip"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()> _
    Private Function __BuildControllnk_GenerateLink() As Global.System.Web.UI.WebControls.LinkButton
        Dim ctrl As Global.System.Web.UI.WebControls.LinkButton = New Global.System.Web.UI.WebControls.LinkButton()
        Me.lnk_GenerateLink = ctrl
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "lnk_GenerateLink"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()> _
    Private Function __BuildControllnk_GenerateSoftware() As Global.System.Web.UI.WebControls.LinkButton
        Dim ctrl As Global.System.Web.UI.WebControls.LinkButton = New Global.System.Web.UI.WebControls.LinkButton()
        Me.lnk_GenerateSoftware = ctrl
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "lnk_GenerateSoftware"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()> _
    Private Function __BuildControllnk_GenerateGPO() As Global.System.Web.UI.WebControls.LinkButton
        Dim ctrl As Global.System.Web.UI.WebControls.LinkButton = New Global.System.Web.UI.WebControls.LinkButton()
        Me.lnk_GenerateGPO = ctrl
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "lnk_GenerateGPO"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()> _
    Private Function __BuildControllnk_GenerateSoftwareZip() As Global.System.Web.UI.WebControls.LinkButton
        Dim ctrl As Global.System.Web.UI.WebControls.LinkButton = New Global.System.Web.UI.WebControls.LinkButton()
        Me.lnk_GenerateSoftwareZip = ctrl
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "lnk_GenerateSoftwareZip"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()> _
    Private Function __BuildControlval_versionInfo() As Global.System.Web.UI.WebControls.Label
        Dim ctrl As Global.System.Web.UI.WebControls.Label = New Global.System.Web.UI.WebControls.Label()
        Me.val_versionInfo = ctrl
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "val_versionInfo"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()> _
    Private Function __BuildControlval_Link() As Global.System.Web.UI.WebControls.Label
        Dim ctrl As Global.System.Web.UI.WebControls.Label = New Global.System.Web.UI.WebControls.Label()
        Me.val_Link = ctrl
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "val_Link"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()> _
    Private Sub __BuildControlContent1(ByVal __ctrl As Global.System.Web.UI.Control)
        Dim parser As Global.System.Web.UI.IParserAccessor = __ctrl
        parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl(vbCrLf & vbCrLf))
        Dim schemeGuidField As Global.System.Web.UI.WebControls.HiddenField = Me.__BuildControlhid_SchemeGUID()
        parser.AddParsedSubObject(schemeGuidField)
        parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl(vbCrLf))
        Dim lastBuildPathField As Global.System.Web.UI.WebControls.HiddenField = Me.__BuildControlhid_lastBuildPath()
        parser.AddParsedSubObject(lastBuildPathField)
        parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl(vbCrLf & vbCrLf & "<table  cellpadding=""0"" cellspacing=""0"" class=""holderContent"">" & vbCrLf & "    <tr>" & vbCrLf & "        <td align=""center"">" & vbCrLf & "            <table cellpadding=""3"" cellspacing=""3"">" & vbCrLf & "                <tr>" & vbCrLf & "                    <td align=""center"">"))
        Dim generateLinkButton As Global.System.Web.UI.WebControls.ImageButton = Me.__BuildControlbtn_GenerateLink()
        parser.AddParsedSubObject(generateLinkButton)
        parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                    <td align=""center"">"))
        Dim generateSoftwareButton As Global.System.Web.UI.WebControls.ImageButton = Me.__BuildControlbtn_GenerateSoftware()
        parser.AddParsedSubObject(generateSoftwareButton)
        parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                    <td align=""center"">"))
        Dim generateGpoButton As Global.System.Web.UI.WebControls.ImageButton = Me.__BuildControlbtn_GenerateGPO()
        parser.AddParsedSubObject(generateGpoButton)
        parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                    <td align=""center"">"))
        Dim generateSoftwareZipButton As Global.System.Web.UI.WebControls.ImageButton = Me.__BuildControlbtn_GenerateSoftwareZip()
        parser.AddParsedSubObject(generateSoftwareZipButton)
        parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                </tr>" & vbCrLf & "                <tr>" & vbCrLf & "                    <td align=""center"">"))
        Dim generateLinkLink As Global.System.Web.UI.WebControls.LinkButton = Me.__BuildControllnk_GenerateLink()
        parser.AddParsedSubObject(generateLinkLink)
        parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                    <td align=""center"">"))
        Dim generateSoftwareLink As Global.System.Web.UI.WebControls.LinkButton = Me.__BuildControllnk_GenerateSoftware()
        parser.AddParsedSubObject(generateSoftwareLink)
        parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                    <td align=""center"">"))
        Dim generateGpoLink As Global.System.Web.UI.WebControls.LinkButton = Me.__BuildControllnk_GenerateGPO()
        parser.AddParsedSubObject(generateGpoLink)
        parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                    <td align=""center"">"))
        Dim generateSoftwareZipLink As Global.System.Web.UI.WebControls.LinkButton = Me.__BuildControllnk_GenerateSoftwareZip()
        parser.AddParsedSubObject(generateSoftwareZipLink)
        parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                </tr>" & vbCrLf & "            </table>" & vbCrLf & "        </td>" & vbCrLf & "    </tr>" & vbCrLf & "    <tr>" & vbCrLf & "        <td style=""padding-left:10px;padding-bottom:10px;padding-top:10px;"">"))
        Dim versionInfoLabel As Global.System.Web.UI.WebControls.Label = Me.__BuildControlval_versionInfo()
        parser.AddParsedSubObject(versionInfoLabel)
        parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "    </tr>" & vbCrLf & "    <tr>" & vbCrLf & "        <td style=""padding-bottom:10px;padding-top:10px;"">"))
        Dim linkLabel As Global.System.Web.UI.WebControls.Label = Me.__BuildControlval_Link()
        parser.AddParsedSubObject(linkLabel)
        parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "    </tr>" & vbCrLf & "</table>" & vbCrLf & vbCrLf))
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Private Sub __BuildControlTree(ByVal __ctrl As editor_phone_params_brandsetup_aspx)
        __ctrl.MasterPageFile = "~/editor/builder/mp_popup.master"
        Me.InitializeCulture()
        Me.AddContentTemplate("cph_01", New Global.System.Web.UI.CompiledTemplateBuilder(New Global.System.Web.UI.BuildTemplateMethod(AddressOf Me.__BuildControlContent1)))
        Dim parser As Global.System.Web.UI.IParserAccessor = __ctrl
        parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl(vbCrLf & vbCrLf))
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub FrameworkInitialize()
        MyBase.FrameworkInitialize()
        Me.SetStringResourcePointer(__stringResource, 0)
        Me.__BuildControlTree(Me)
        Me.AddWrappedFileDependencies(__fileDependencies)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Overrides Function GetTypeHashCode() As Integer
        Return 138080311
    End Function

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Overrides Sub ProcessRequest(ByVal context As Global.System.Web.HttpContext)
        MyBase.ProcessRequest(context)
    End Sub
End Class
End Namespace
