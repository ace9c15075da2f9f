Option Strict On
Option Explicit On

Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace ASP
<System.Runtime.CompilerServices.CompilerGlobalScope()>
Public Class editor_phone_params_account_aspx
    Inherits Global.editor_phone_params_account

    Private Shared __initialized As Boolean

    Private Shared __fileDependencies As Object

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New()
        MyBase.New()
        Me.AppRelativeVirtualPath = "~/editor/phone_params/account.aspx"
        If Not __initialized Then
            Dim dependencies(3) As String
            dependencies(0) = "~/editor/phone_params/account.aspx"
            dependencies(1) = "~/editor/builder/mp_popup.master"
            dependencies(2) = "~/editor/builder/mp_popup.master.vb"
            dependencies(3) = "~/editor/phone_params/account.aspx.vb"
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

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlhid_GUID() As HiddenField
        Dim ctrl As HiddenField = New HiddenField()
        Me.hid_GUID = ctrl
        ctrl.TemplateControl = Me
        ctrl.ID = "hid_GUID"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlhid_schemeGUID() As HiddenField
        Dim ctrl As HiddenField = New HiddenField()
        Me.hid_schemeGUID = ctrl
        ctrl.TemplateControl = Me
        ctrl.ID = "hid_schemeGUID"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlhid_groupGUID() As HiddenField
        Dim ctrl As HiddenField = New HiddenField()
        Me.hid_groupGUID = ctrl
        ctrl.TemplateControl = Me
        ctrl.ID = "hid_groupGUID"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlhid_pollIndex() As HiddenField
        Dim ctrl As HiddenField = New HiddenField()
        Me.hid_pollIndex = ctrl
        ctrl.TemplateControl = Me
        ctrl.ID = "hid_pollIndex"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControllbl_active() As Label
        Dim ctrl As Label = New Label()
        Me.lbl_active = ctrl
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "lbl_active"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlcbox_active() As CheckBox
        Dim ctrl As CheckBox = New CheckBox()
        Me.cbox_active = ctrl
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "cbox_active"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControllbl_intUsername() As Label
        Dim ctrl As Label = New Label()
        Me.lbl_intUsername = ctrl
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "lbl_intUsername"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControltbox_intUsername() As TextBox
        Dim ctrl As TextBox = New TextBox()
        Me.tbox_intUsername = ctrl
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "tbox_intUsername"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControllbl_description() As Label
        Dim ctrl As Label = New Label()
        Me.lbl_description = ctrl
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "lbl_description"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControltbox_description() As TextBox
        Dim ctrl As TextBox = New TextBox()
        Me.tbox_description = ctrl
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "tbox_description"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControllbl_pcInfoType() As Label
        Dim ctrl As Label = New Label()
        Me.lbl_pcInfoType = ctrl
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "lbl_pcInfoType"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControldd_pcInfoType() As DropDownList
        Dim ctrl As DropDownList = New DropDownList()
        Me.dd_pcInfoType = ctrl
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "dd_pcInfoType"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControllbl_intPassword() As Label
        Dim ctrl As Label = New Label()
        Me.lbl_intPassword = ctrl
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "lbl_intPassword"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControltbox_intPassword() As TextBox
        Dim ctrl As TextBox = New TextBox()
        Me.tbox_intPassword = ctrl
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "tbox_intPassword"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControllbl_pollIndex() As Label
        Dim ctrl As Label = New Label()
        Me.lbl_pollIndex = ctrl
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "lbl_pollIndex"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControldd_pollIndex() As DropDownList
        Dim ctrl As DropDownList = New DropDownList()
        Me.dd_pollIndex = ctrl
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "dd_pollIndex"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControllbl_pcInfo() As Label
        Dim ctrl As Label = New Label()
        Me.lbl_pcInfo = ctrl
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "lbl_pcInfo"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControltbox_pcInfo() As TextBox
        Dim ctrl As TextBox = New TextBox()
        Me.tbox_pcInfo = ctrl
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "tbox_pcInfo"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControllbl_costUnit() As Label
        Dim ctrl As Label = New Label()
        Me.lbl_costUnit = ctrl
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "lbl_costUnit"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControltbox_costUnit() As TextBox
        Dim ctrl As TextBox = New TextBox()
        Me.tbox_costUnit = ctrl
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "tbox_costUnit"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlbtn_Save() As ImageButton
        Dim ctrl As ImageButton = New ImageButton()
        Me.btn_Save = ctrl
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "btn_Save"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlbtn_SaveAndClose() As ImageButton
        Dim ctrl As ImageButton = New ImageButton()
        Me.btn_SaveAndClose = ctrl
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "btn_SaveAndClose"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControllbl_sipAccounts() As Label
        Dim ctrl As Label = New Label()
        Me.lbl_sipAccounts = ctrl
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "lbl_sipAccounts"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlrGrid() As Global.Telerik.Web.UI.RadGrid
        Dim ctrl As Global.Telerik.Web.UI.RadGrid = New Global.Telerik.Web.UI.RadGrid()
        Me.rGrid = ctrl
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "rGrid"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Sub __BuildControlContent1(ByVal __ctrl As Control)
        Dim hidGuid As HiddenField
        Dim tboxDescription As TextBox
        Dim lblPcInfoType As Label
        Dim ddPcInfoType As DropDownList
        Dim lblIntPassword As Label
        Dim tboxIntPassword As TextBox
        Dim lblPollIndex As Label
        Dim ddPollIndex As DropDownList
        Dim lblPcInfo As Label
        Dim tboxPcInfo As TextBox
        Dim lblCostUnit As Label
        Dim hidSchemeGuid As HiddenField
        Dim tboxCostUnit As TextBox
        Dim btnSave, btnSaveAndClose As ImageButton
        Dim lblSipAccounts As Label
        Dim grid As Global.Telerik.Web.UI.RadGrid
        Dim hidGroupGuid, hidPollIndex As HiddenField
        Dim lblActive As Label
        Dim cboxActive As CheckBox
        Dim lblIntUsername As Label
        Dim tboxIntUsername As TextBox
        Dim lblDescription As Label
        Dim parser As IParserAccessor = __ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "    "))
        hidGuid = Me.__BuildControlhid_GUID()
        parser.AddParsedSubObject(hidGuid)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
        hidSchemeGuid = Me.__BuildControlhid_schemeGUID()
        parser.AddParsedSubObject(hidSchemeGuid)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
        hidGroupGuid = Me.__BuildControlhid_groupGUID()
        parser.AddParsedSubObject(hidGroupGuid)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
        hidPollIndex = Me.__BuildControlhid_pollIndex()
        parser.AddParsedSubObject(hidPollIndex)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "    <table cellpadding=""0"" cellspacing=""0"" style=""width:100%;"">" & vbCrLf & "        <tr>" & vbCrLf & "            <td>"))
        lblActive = Me.__BuildControllbl_active()
        parser.AddParsedSubObject(lblActive)
        parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "            <td style=""padding-right:16px;"">"))
        cboxActive = Me.__BuildControlcbox_active()
        parser.AddParsedSubObject(cboxActive)
        parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "            <td></td>" & vbCrLf & "            <td></td>" & vbCrLf & "            <td>"))
        lblIntUsername = Me.__BuildControllbl_intUsername()
        parser.AddParsedSubObject(lblIntUsername)
        parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "            <td>"))
        tboxIntUsername = Me.__BuildControltbox_intUsername()
        parser.AddParsedSubObject(tboxIntUsername)
        parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "        </tr>" & vbCrLf & "        <tr>" & vbCrLf & "            <td>"))
        lblDescription = Me.__BuildControllbl_description()
        parser.AddParsedSubObject(lblDescription)
        parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "            <td style=""padding-right:16px;"">"))
        tboxDescription = Me.__BuildControltbox_description()
        parser.AddParsedSubObject(tboxDescription)
        parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "            <td>"))
        lblPcInfoType = Me.__BuildControllbl_pcInfoType()
        parser.AddParsedSubObject(lblPcInfoType)
        parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "            <td style=""padding-right:16px;"">"))
        ddPcInfoType = Me.__BuildControldd_pcInfoType()
        parser.AddParsedSubObject(ddPcInfoType)
        parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "            <td>"))
        lblIntPassword = Me.__BuildControllbl_intPassword()
        parser.AddParsedSubObject(lblIntPassword)
        parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "            <td>"))
        tboxIntPassword = Me.__BuildControltbox_intPassword()
        parser.AddParsedSubObject(tboxIntPassword)
        parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "        </tr>" & vbCrLf & "        <tr>" & vbCrLf & "            <td>"))
        lblPollIndex = Me.__BuildControllbl_pollIndex()
        parser.AddParsedSubObject(lblPollIndex)
        parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "            <td>"))
        ddPollIndex = Me.__BuildControldd_pollIndex()
        parser.AddParsedSubObject(ddPollIndex)
        parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "            <td>"))
        lblPcInfo = Me.__BuildControllbl_pcInfo()
        parser.AddParsedSubObject(lblPcInfo)
        parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "            <td style=""padding-right:16px;"">"))
        tboxPcInfo = Me.__BuildControltbox_pcInfo()
        parser.AddParsedSubObject(tboxPcInfo)
        parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "            <td>"))
        lblCostUnit = Me.__BuildControllbl_costUnit()
        parser.AddParsedSubObject(lblCostUnit)
        parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "            <td>"))
        tboxCostUnit = Me.__BuildControltbox_costUnit()
        parser.AddParsedSubObject(tboxCostUnit)
        parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "        </tr>" & vbCrLf & "        <tr>" & vbCrLf & "            <td></td>" & vbCrLf & "            <td></td>" & vbCrLf & "            <td></td>" & vbCrLf & "            <td></td>" & vbCrLf & "            <td></td>" & vbCrLf & "            <td style=""text-align:right;padding:16px 0px;"">"))
        btnSave = Me.__BuildControlbtn_Save()
        parser.AddParsedSubObject(btnSave)
        btnSaveAndClose = Me.__BuildControlbtn_SaveAndClose()
        parser.AddParsedSubObject(btnSaveAndClose)
        parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "        </tr>" & vbCrLf & "    </table>" & vbCrLf & vbCrLf & "    "))
        lblSipAccounts = Me.__BuildControllbl_sipAccounts()
        parser.AddParsedSubObject(lblSipAccounts)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
        grid = Me.__BuildControlrGrid()
        parser.AddParsedSubObject(grid)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf))
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Sub __BuildControlTree(ByVal __ctrl As editor_phone_params_account_aspx)
        __ctrl.Title = ""
        __ctrl.MasterPageFile = "~/editor/builder/mp_popup.master"
        Me.InitializeCulture()
        Me.AddContentTemplate("cph_01", New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControlContent1)))
        Dim parser As IParserAccessor = __ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf))
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub FrameworkInitialize()
        MyBase.FrameworkInitialize()
        Me.__BuildControlTree(Me)
        Me.AddWrappedFileDependencies(__fileDependencies)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Overrides Function GetTypeHashCode() As Integer
        Return -827837490
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
        MyBase.ProcessRequest(context)
    End Sub

End Class
End Namespace
