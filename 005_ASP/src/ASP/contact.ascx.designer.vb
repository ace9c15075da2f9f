Option Strict On
Option Explicit On


Namespace ASP
<System.Runtime.CompilerServices.CompilerGlobalScope()>
Public Class editor_phone_params_contact_ascx
    Inherits Global.editor_phone_params_contact

    Private Shared __initialized As Boolean

    Private Shared __stringResource As Object

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New()
        MyBase.New()
        Me.AppRelativeVirtualPath = "~/editor/phone_params/contact.ascx"
        If Not __initialized Then
            __stringResource = Me.ReadStringResource()
            __initialized = True
        End If
    End Sub

    Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
        Get
            Return False
        End Get
    End Property

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlhid_UC_PostBack() As Global.System.Web.UI.WebControls.HiddenField
        Dim __ctrl As Global.System.Web.UI.WebControls.HiddenField = New Global.System.Web.UI.WebControls.HiddenField()
        Me.hid_UC_PostBack = __ctrl
        __ctrl.ID = "hid_UC_PostBack"
        Return __ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlhid_PageValidator() As Global.System.Web.UI.WebControls.HiddenField
        Dim __ctrl As Global.System.Web.UI.WebControls.HiddenField = New Global.System.Web.UI.WebControls.HiddenField()
        Me.hid_PageValidator = __ctrl
        __ctrl.ID = "hid_PageValidator"
        Return __ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControllbl_groupGUID() As Global.System.Web.UI.WebControls.Label
        Dim __ctrl As Global.System.Web.UI.WebControls.Label = New Global.System.Web.UI.WebControls.Label()
        Me.lbl_groupGUID = __ctrl
        __ctrl.ApplyStyleSheetSkin(Me.Page)
        __ctrl.ID = "lbl_groupGUID"
        Return __ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControldd_GroupGUID() As Global.System.Web.UI.WebControls.DropDownList
        Dim __ctrl As Global.System.Web.UI.WebControls.DropDownList = New Global.System.Web.UI.WebControls.DropDownList()
        Me.dd_GroupGUID = __ctrl
        __ctrl.ApplyStyleSheetSkin(Me.Page)
        __ctrl.ID = "dd_GroupGUID"
        Return __ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControllbl_Firstname() As Global.System.Web.UI.WebControls.Label
        Dim __ctrl As Global.System.Web.UI.WebControls.Label = New Global.System.Web.UI.WebControls.Label()
        Me.lbl_Firstname = __ctrl
        __ctrl.ApplyStyleSheetSkin(Me.Page)
        __ctrl.ID = "lbl_Firstname"
        Return __ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControltBox_Firstname() As Global.System.Web.UI.WebControls.TextBox
        Dim __ctrl As Global.System.Web.UI.WebControls.TextBox = New Global.System.Web.UI.WebControls.TextBox()
        Me.tBox_Firstname = __ctrl
        __ctrl.ApplyStyleSheetSkin(Me.Page)
        __ctrl.ID = "tBox_Firstname"
        Return __ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControllbl_Lastname() As Global.System.Web.UI.WebControls.Label
        Dim __ctrl As Global.System.Web.UI.WebControls.Label = New Global.System.Web.UI.WebControls.Label()
        Me.lbl_Lastname = __ctrl
        __ctrl.ApplyStyleSheetSkin(Me.Page)
        __ctrl.ID = "lbl_Lastname"
        Return __ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControltBox_Lastname() As Global.System.Web.UI.WebControls.TextBox
        Dim __ctrl As Global.System.Web.UI.WebControls.TextBox = New Global.System.Web.UI.WebControls.TextBox()
        Me.tBox_Lastname = __ctrl
        __ctrl.ApplyStyleSheetSkin(Me.Page)
        __ctrl.ID = "tBox_Lastname"
        Return __ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControllbl_Company() As Global.System.Web.UI.WebControls.Label
        Dim __ctrl As Global.System.Web.UI.WebControls.Label = New Global.System.Web.UI.WebControls.Label()
        Me.lbl_Company = __ctrl
        __ctrl.ApplyStyleSheetSkin(Me.Page)
        __ctrl.ID = "lbl_Company"
        Return __ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControltBox_Company() As Global.System.Web.UI.WebControls.TextBox
        Dim __ctrl As Global.System.Web.UI.WebControls.TextBox = New Global.System.Web.UI.WebControls.TextBox()
        Me.tBox_Company = __ctrl
        __ctrl.ApplyStyleSheetSkin(Me.Page)
        __ctrl.ID = "tBox_Company"
        Return __ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControllbl_Position() As Global.System.Web.UI.WebControls.Label
        Dim __ctrl As Global.System.Web.UI.WebControls.Label = New Global.System.Web.UI.WebControls.Label()
        Me.lbl_Position = __ctrl
        __ctrl.ApplyStyleSheetSkin(Me.Page)
        __ctrl.ID = "lbl_Position"
        Return __ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControltBox_Position() As Global.System.Web.UI.WebControls.TextBox
        Dim __ctrl As Global.System.Web.UI.WebControls.TextBox = New Global.System.Web.UI.WebControls.TextBox()
        Me.tBox_Position = __ctrl
        __ctrl.ApplyStyleSheetSkin(Me.Page)
        __ctrl.ID = "tBox_Position"
        Return __ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControllbl_Phone1() As Global.System.Web.UI.WebControls.Label
        Dim __ctrl As Global.System.Web.UI.WebControls.Label = New Global.System.Web.UI.WebControls.Label()
        Me.lbl_Phone1 = __ctrl
        __ctrl.ApplyStyleSheetSkin(Me.Page)
        __ctrl.ID = "lbl_Phone1"
        Return __ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControltBox_Phone1() As Global.System.Web.UI.WebControls.TextBox
        Dim __ctrl As Global.System.Web.UI.WebControls.TextBox = New Global.System.Web.UI.WebControls.TextBox()
        Me.tBox_Phone1 = __ctrl
        __ctrl.ApplyStyleSheetSkin(Me.Page)
        __ctrl.ID = "tBox_Phone1"
        Return __ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlrad_sdiPhone1() As Global.System.Web.UI.WebControls.RadioButton
        Dim __ctrl As Global.System.Web.UI.WebControls.RadioButton = New Global.System.Web.UI.WebControls.RadioButton()
        Me.rad_sdiPhone1 = __ctrl
        __ctrl.ApplyStyleSheetSkin(Me.Page)
        __ctrl.ID = "rad_sdiPhone1"
        Return __ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControllbl_Phone2() As Global.System.Web.UI.WebControls.Label
        Dim __ctrl As Global.System.Web.UI.WebControls.Label = New Global.System.Web.UI.WebControls.Label()
        Me.lbl_Phone2 = __ctrl
        __ctrl.ApplyStyleSheetSkin(Me.Page)
        __ctrl.ID = "lbl_Phone2"
        Return __ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControltBox_Phone2() As Global.System.Web.UI.WebControls.TextBox
        Dim __ctrl As Global.System.Web.UI.WebControls.TextBox = New Global.System.Web.UI.WebControls.TextBox()
        Me.tBox_Phone2 = __ctrl
        __ctrl.ApplyStyleSheetSkin(Me.Page)
        __ctrl.ID = "tBox_Phone2"
        Return __ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlrad_sdiPhone2() As Global.System.Web.UI.WebControls.RadioButton
        Dim __ctrl As Global.System.Web.UI.WebControls.RadioButton = New Global.System.Web.UI.WebControls.RadioButton()
        Me.rad_sdiPhone2 = __ctrl
        __ctrl.ApplyStyleSheetSkin(Me.Page)
        __ctrl.ID = "rad_sdiPhone2"
        Return __ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControllbl_Phone3() As Global.System.Web.UI.WebControls.Label
        Dim __ctrl As Global.System.Web.UI.WebControls.Label = New Global.System.Web.UI.WebControls.Label()
        Me.lbl_Phone3 = __ctrl
        __ctrl.ApplyStyleSheetSkin(Me.Page)
        __ctrl.ID = "lbl_Phone3"
        Return __ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControltBox_Phone3() As Global.System.Web.UI.WebControls.TextBox
        Dim __ctrl As Global.System.Web.UI.WebControls.TextBox = New Global.System.Web.UI.WebControls.TextBox()
        Me.tBox_Phone3 = __ctrl
        __ctrl.ApplyStyleSheetSkin(Me.Page)
        __ctrl.ID = "tBox_Phone3"
        Return __ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlrad_sdiPhone3() As Global.System.Web.UI.WebControls.RadioButton
        Dim __ctrl As Global.System.Web.UI.WebControls.RadioButton = New Global.System.Web.UI.WebControls.RadioButton()
        Me.rad_sdiPhone3 = __ctrl
        __ctrl.ApplyStyleSheetSkin(Me.Page)
        __ctrl.ID = "rad_sdiPhone3"
        Return __ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControllbl_Phone4() As Global.System.Web.UI.WebControls.Label
        Dim __ctrl As Global.System.Web.UI.WebControls.Label = New Global.System.Web.UI.WebControls.Label()
        Me.lbl_Phone4 = __ctrl
        __ctrl.ApplyStyleSheetSkin(Me.Page)
        __ctrl.ID = "lbl_Phone4"
        Return __ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControltBox_Phone4() As Global.System.Web.UI.WebControls.TextBox
        Dim __ctrl As Global.System.Web.UI.WebControls.TextBox = New Global.System.Web.UI.WebControls.TextBox()
        Me.tBox_Phone4 = __ctrl
        __ctrl.ApplyStyleSheetSkin(Me.Page)
        __ctrl.ID = "tBox_Phone4"
        Return __ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlrad_sdiPhone4() As Global.System.Web.UI.WebControls.RadioButton
        Dim __ctrl As Global.System.Web.UI.WebControls.RadioButton = New Global.System.Web.UI.WebControls.RadioButton()
        Me.rad_sdiPhone4 = __ctrl
        __ctrl.ApplyStyleSheetSkin(Me.Page)
        __ctrl.ID = "rad_sdiPhone4"
        Return __ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControllbl_isPresenceRelevant() As Global.System.Web.UI.WebControls.Label
        Dim __ctrl As Global.System.Web.UI.WebControls.Label = New Global.System.Web.UI.WebControls.Label()
        Me.lbl_isPresenceRelevant = __ctrl
        __ctrl.ApplyStyleSheetSkin(Me.Page)
        __ctrl.ID = "lbl_isPresenceRelevant"
        Return __ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlcBox_isPresenceRelevant() As Global.System.Web.UI.WebControls.CheckBox
        Dim __ctrl As Global.System.Web.UI.WebControls.CheckBox = New Global.System.Web.UI.WebControls.CheckBox()
        Me.cBox_isPresenceRelevant = __ctrl
        __ctrl.ApplyStyleSheetSkin(Me.Page)
        __ctrl.ID = "cBox_isPresenceRelevant"
        Return __ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControllbl_Entity() As Global.System.Web.UI.WebControls.Label
        Dim __ctrl As Global.System.Web.UI.WebControls.Label = New Global.System.Web.UI.WebControls.Label()
        Me.lbl_Entity = __ctrl
        __ctrl.ApplyStyleSheetSkin(Me.Page)
        __ctrl.ID = "lbl_Entity"
        Return __ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControltBox_Entity() As Global.System.Web.UI.WebControls.TextBox
        Dim __ctrl As Global.System.Web.UI.WebControls.TextBox = New Global.System.Web.UI.WebControls.TextBox()
        Me.tBox_Entity = __ctrl
        __ctrl.ApplyStyleSheetSkin(Me.Page)
        __ctrl.ID = "tBox_Entity"
        Return __ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControllbl_accountSlot() As Global.System.Web.UI.WebControls.Label
        Dim __ctrl As Global.System.Web.UI.WebControls.Label = New Global.System.Web.UI.WebControls.Label()
        Me.lbl_accountSlot = __ctrl
        __ctrl.ApplyStyleSheetSkin(Me.Page)
        __ctrl.ID = "lbl_accountSlot"
        Return __ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControldd_accountSlot() As Global.System.Web.UI.WebControls.DropDownList
        Dim __ctrl As Global.System.Web.UI.WebControls.DropDownList = New Global.System.Web.UI.WebControls.DropDownList()
        Me.dd_accountSlot = __ctrl
        __ctrl.ApplyStyleSheetSkin(Me.Page)
        __ctrl.ID = "dd_accountSlot"
        Return __ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlbtn_cancel() As Global.System.Web.UI.WebControls.ImageButton
        Dim __ctrl As Global.System.Web.UI.WebControls.ImageButton = New Global.System.Web.UI.WebControls.ImageButton()
        Me.btn_cancel = __ctrl
        __ctrl.ApplyStyleSheetSkin(Me.Page)
        __ctrl.ID = "btn_cancel"
        Return __ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlbtn_save() As Global.System.Web.UI.WebControls.ImageButton
        Dim __ctrl As Global.System.Web.UI.WebControls.ImageButton = New Global.System.Web.UI.WebControls.ImageButton()
        Me.btn_save = __ctrl
        __ctrl.ApplyStyleSheetSkin(Me.Page)
        __ctrl.ID = "btn_save"
        Return __ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Sub __BuildControlTree(ByVal __ctrl As editor_phone_params_contact_ascx)
        Dim hidPostBack As Global.System.Web.UI.WebControls.HiddenField = Me.__BuildControlhid_UC_PostBack()
        Dim __parser As Global.System.Web.UI.IParserAccessor = CType(__ctrl, Global.System.Web.UI.IParserAccessor)
        __parser.AddParsedSubObject(hidPostBack)
        __parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl(vbCrLf))
        Dim hidPageValidator As Global.System.Web.UI.WebControls.HiddenField = Me.__BuildControlhid_PageValidator()
        __parser.AddParsedSubObject(hidPageValidator)
        __parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(682, 260, True))
        Dim lblGroup As Global.System.Web.UI.WebControls.Label = Me.__BuildControllbl_groupGUID()
        __parser.AddParsedSubObject(lblGroup)
        __parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                    <td>"))
        Dim ddGroup As Global.System.Web.UI.WebControls.DropDownList = Me.__BuildControldd_GroupGUID()
        __parser.AddParsedSubObject(ddGroup)
        __parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                </tr>" & vbCrLf & "                <tr>" & vbCrLf & "                    <td style=""height:20px"">"))
        Dim lblFirstname As Global.System.Web.UI.WebControls.Label = Me.__BuildControllbl_Firstname()
        __parser.AddParsedSubObject(lblFirstname)
        __parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                    <td>"))
        Dim tBoxFirstname As Global.System.Web.UI.WebControls.TextBox = Me.__BuildControltBox_Firstname()
        __parser.AddParsedSubObject(tBoxFirstname)
        __parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                </tr>" & vbCrLf & "                <tr>" & vbCrLf & "                    <td style=""height:20px"">"))
        Dim lblLastname As Global.System.Web.UI.WebControls.Label = Me.__BuildControllbl_Lastname()
        __parser.AddParsedSubObject(lblLastname)
        __parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                    <td>"))
        Dim tBoxLastname As Global.System.Web.UI.WebControls.TextBox = Me.__BuildControltBox_Lastname()
        __parser.AddParsedSubObject(tBoxLastname)
        __parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                </tr>" & vbCrLf & "                <tr>" & vbCrLf & "                    <td style=""height:20px"">"))
        Dim lblCompany As Global.System.Web.UI.WebControls.Label = Me.__BuildControllbl_Company()
        __parser.AddParsedSubObject(lblCompany)
        __parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                    <td>"))
        Dim tBoxCompany As Global.System.Web.UI.WebControls.TextBox = Me.__BuildControltBox_Company()
        __parser.AddParsedSubObject(tBoxCompany)
        __parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                </tr>" & vbCrLf & "                <tr>" & vbCrLf & "                    <td style=""height:20px"">"))
        Dim lblPosition As Global.System.Web.UI.WebControls.Label = Me.__BuildControllbl_Position()
        __parser.AddParsedSubObject(lblPosition)
        __parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                    <td>"))
        Dim tBoxPosition As Global.System.Web.UI.WebControls.TextBox = Me.__BuildControltBox_Position()
        __parser.AddParsedSubObject(tBoxPosition)
        __parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(942, 475, True))
        Dim lblPhone1 As Global.System.Web.UI.WebControls.Label = Me.__BuildControllbl_Phone1()
        __parser.AddParsedSubObject(lblPhone1)
        __parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                    <td>"))
        Dim tBoxPhone1 As Global.System.Web.UI.WebControls.TextBox = Me.__BuildControltBox_Phone1()
        __parser.AddParsedSubObject(tBoxPhone1)
        __parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                    <td>"))
        Dim radPhone1 As Global.System.Web.UI.WebControls.RadioButton = Me.__BuildControlrad_sdiPhone1()
        __parser.AddParsedSubObject(radPhone1)
        __parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                </tr>" & vbCrLf & "                <tr>" & vbCrLf & "                    <td style=""height:20px"">"))
        Dim lblPhone2 As Global.System.Web.UI.WebControls.Label = Me.__BuildControllbl_Phone2()
        __parser.AddParsedSubObject(lblPhone2)
        __parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                    <td>"))
        Dim tBoxPhone2 As Global.System.Web.UI.WebControls.TextBox = Me.__BuildControltBox_Phone2()
        __parser.AddParsedSubObject(tBoxPhone2)
        __parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                    <td>"))
        Dim radPhone2 As Global.System.Web.UI.WebControls.RadioButton = Me.__BuildControlrad_sdiPhone2()
        __parser.AddParsedSubObject(radPhone2)
        __parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                </tr>" & vbCrLf & "                <tr>" & vbCrLf & "                    <td style=""height:20px"">"))
        Dim lblPhone3 As Global.System.Web.UI.WebControls.Label = Me.__BuildControllbl_Phone3()
        __parser.AddParsedSubObject(lblPhone3)
        __parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                    <td>"))
        Dim tBoxPhone3 As Global.System.Web.UI.WebControls.TextBox = Me.__BuildControltBox_Phone3()
        __parser.AddParsedSubObject(tBoxPhone3)
        __parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                    <td>"))
        Dim radPhone3 As Global.System.Web.UI.WebControls.RadioButton = Me.__BuildControlrad_sdiPhone3()
        __parser.AddParsedSubObject(radPhone3)
        __parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                </tr>" & vbCrLf & "                <tr>" & vbCrLf & "                    <td style=""height:20px"">"))
        Dim lblPhone4 As Global.System.Web.UI.WebControls.Label = Me.__BuildControllbl_Phone4()
        __parser.AddParsedSubObject(lblPhone4)
        __parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                    <td>"))
        Dim tBoxPhone4 As Global.System.Web.UI.WebControls.TextBox = Me.__BuildControltBox_Phone4()
        __parser.AddParsedSubObject(tBoxPhone4)
        __parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                    <td>"))
        Dim radPhone4 As Global.System.Web.UI.WebControls.RadioButton = Me.__BuildControlrad_sdiPhone4()
        __parser.AddParsedSubObject(radPhone4)
        __parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(1417, 274, True))
        Dim lblPresence As Global.System.Web.UI.WebControls.Label = Me.__BuildControllbl_isPresenceRelevant()
        __parser.AddParsedSubObject(lblPresence)
        __parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                    <td>"))
        Dim cBoxPresence As Global.System.Web.UI.WebControls.CheckBox = Me.__BuildControlcBox_isPresenceRelevant()
        __parser.AddParsedSubObject(cBoxPresence)
        __parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                </tr>" & vbCrLf & "                <tr>" & vbCrLf & "                    <td style=""height:20px"">"))
        Dim lblEntity As Global.System.Web.UI.WebControls.Label = Me.__BuildControllbl_Entity()
        __parser.AddParsedSubObject(lblEntity)
        __parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                    <td>"))
        Dim tBoxEntity As Global.System.Web.UI.WebControls.TextBox = Me.__BuildControltBox_Entity()
        __parser.AddParsedSubObject(tBoxEntity)
        __parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                </tr>" & vbCrLf & "                <tr>" & vbCrLf & "                    <td style=""height:20px"">"))
        Dim lblAccountSlot As Global.System.Web.UI.WebControls.Label = Me.__BuildControllbl_accountSlot()
        __parser.AddParsedSubObject(lblAccountSlot)
        __parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                    <td>"))
        Dim ddAccountSlot As Global.System.Web.UI.WebControls.DropDownList = Me.__BuildControldd_accountSlot()
        __parser.AddParsedSubObject(ddAccountSlot)
        __parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(1691, 264, True))
        Dim btnCancel As Global.System.Web.UI.WebControls.ImageButton = Me.__BuildControlbtn_cancel()
        __parser.AddParsedSubObject(btnCancel)
        __parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                    <td>"))
        Dim btnSave As Global.System.Web.UI.WebControls.ImageButton = Me.__BuildControlbtn_save()
        __parser.AddParsedSubObject(btnSave)
        __parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                </tr>" & vbCrLf & "            </table>" & vbCrLf & "        </td>" & vbCrLf & "    </tr>" & vbCrLf & "</table>"))
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub FrameworkInitialize()
        MyBase.FrameworkInitialize()
        Me.SetStringResourcePointer(__stringResource, 0)
        Me.__BuildControlTree(Me)
    End Sub
End Class
End Namespace
