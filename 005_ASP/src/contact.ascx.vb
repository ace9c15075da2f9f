Imports HelpersBrileVia

''' <summary>
''' The edit form of one contact in the contacts grid of contacts.aspx (?sid=). The grid sets
''' DataItem and binds the form; its save and cancel buttons raise the grid's Update/PerformInsert
''' and Cancel commands, and the page then calls SaveContact.
''' </summary>
Partial Public Class editor_phone_params_contact
    Inherits System.Web.UI.UserControl

    Protected WithEvents hid_UC_PostBack, hid_PageValidator As HiddenField
    Protected WithEvents lbl_groupGUID, lbl_Firstname, lbl_Lastname, lbl_Company, lbl_Position As Label
    Protected WithEvents lbl_Phone1, lbl_Phone2, lbl_Phone3, lbl_Phone4, lbl_isPresenceRelevant, lbl_Entity, lbl_accountSlot As Label
    Protected WithEvents dd_GroupGUID, dd_accountSlot As DropDownList
    Protected WithEvents tBox_Firstname, tBox_Lastname, tBox_Company, tBox_Position As TextBox
    Protected WithEvents tBox_Phone1, tBox_Phone2, tBox_Phone3, tBox_Phone4, tBox_Entity As TextBox
    Protected WithEvents rad_sdiPhone1, rad_sdiPhone2, rad_sdiPhone3, rad_sdiPhone4 As RadioButton
    Protected WithEvents cBox_isPresenceRelevant As CheckBox
    Protected WithEvents btn_cancel, btn_save As ImageButton

    Private Const _resPrefix As String = "editor_builder_phone_params_contact"
    Private _e_required As String

    Private _dataItem As Object
    Public Property DataItem() As Object
        Get
            Return _dataItem
        End Get
        Set(ByVal value As Object)
            _dataItem = value
        End Set
    End Property

    Private ReadOnly Property SDIButtons() As RadioButton()
        Get
            Return New RadioButton() {rad_sdiPhone1, rad_sdiPhone2, rad_sdiPhone3, rad_sdiPhone4}
        End Get
    End Property

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        Dim vars As SessionVars = CType(Session("SessionVariables"), SessionVars)
        If vars Is Nothing Then Response.Redirect("../../editor/builder/error.aspx")
        Dim rm As System.Resources.ResourceManager = Resources.GetResourceManager(vars.Language)
        For Each ctrl As System.Web.UI.Control In New System.Web.UI.Control() {lbl_groupGUID, lbl_Firstname, lbl_Lastname, lbl_Company, lbl_Position, _
                lbl_Phone1, lbl_Phone2, lbl_Phone3, lbl_Phone4, lbl_isPresenceRelevant, lbl_Entity, lbl_accountSlot, rad_sdiPhone1, rad_sdiPhone2, rad_sdiPhone3, rad_sdiPhone4}
            Resources.GetControlString(rm, _resPrefix, "", True, ctrl)
        Next
        Resources.GetGeneralString(rm, Resources.GeneralStrings.SaveData, "", False, btn_save)
        Resources.GetGeneralString(rm, Resources.GeneralStrings.Cancel, "", False, btn_cancel)
        _e_required = Resources.GetGeneralString(rm, Resources.GeneralStrings.RequiredField, lbl_Lastname.Text, False)
        For Each rad As RadioButton In SDIButtons
            rad.GroupName = "sdi"
        Next
        btn_save.ImageUrl = Consts.URLs.Images.FolderPath & "ico16_update.png"
        btn_cancel.ImageUrl = Consts.URLs.Images.FolderPath & "ico16_cancel.png"
        btn_cancel.CommandName = Telerik.Web.UI.RadGrid.CancelCommandName
        btn_cancel.CausesValidation = False
    End Sub

    Protected Sub Me_DataBinding(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DataBinding
        Dim schemeGUID As String = Request.QueryString("sid")
        With dd_GroupGUID
            .DataSource = Queries2.Contacts.GetGroups(schemeGUID)
            .DataTextField = "Designation"
            .DataValueField = "GUID"
            .DataBind()
        End With
        With dd_accountSlot
            .DataSource = Queries2.Contacts.GetProxies(schemeGUID)
            .DataTextField = "text"
            .DataValueField = "value"
            .DataBind()
        End With

        Dim row As DataRowView = TryCast(DataItem, DataRowView)
        btn_save.CommandName = IIf(row Is Nothing, Telerik.Web.UI.RadGrid.PerformInsertCommandName, Telerik.Web.UI.RadGrid.UpdateCommandName)
        If row Is Nothing Then Exit Sub
        SelectValue(dd_GroupGUID, row("GroupGUID") & "")
        SelectValue(dd_accountSlot, row("AccountSlot") & "")
        tBox_Firstname.Text = row("Firstname") & ""
        tBox_Lastname.Text = row("Lastname") & ""
        tBox_Company.Text = row("Company") & ""
        tBox_Position.Text = row("Position") & ""
        tBox_Phone1.Text = row("Phone1") & ""
        tBox_Phone2.Text = row("Phone2") & ""
        tBox_Phone3.Text = row("Phone3") & ""
        tBox_Phone4.Text = row("Phone4") & ""
        tBox_Entity.Text = row("Entity") & ""
        cBox_isPresenceRelevant.Checked = CBool(row("bool_IsPresenceRelevant"))
        Dim sdi As Integer = CInt(row("SDI"))
        If sdi >= 1 And sdi <= 4 Then SDIButtons(sdi - 1).Checked = True
    End Sub

    Private Shared Sub SelectValue(ByVal dd As DropDownList, ByVal value As String)
        If dd.Items.FindByValue(value) IsNot Nothing Then dd.SelectedValue = value
    End Sub

    ''' <summary>
    ''' Stores the form as the contact contactGUID (a new one when empty). Values the form does not
    ''' show are kept from the stored row. A contact needs a first name, last name or company.
    ''' </summary>
    Public Function SaveContact(ByVal contactGUID As String, ByVal schemeGUID As String) As Boolean
        If (tBox_Firstname.Text & tBox_Lastname.Text & tBox_Company.Text).Trim = "" Then
            InfoBox.ShowInfobox(_e_required, InfoBox.InfoBoxType.Error, 0)
            Return False
        End If
        Dim externGUID As String = ""
        Dim persistent, [readOnly] As Integer
        Dim street, zip, city, country, remark As String
        street = "" : zip = "0" : city = "" : country = "" : remark = ""
        Dim DR As DataRow = Nothing
        If contactGUID > "" Then DR = Queries2.Contacts.GetContact(contactGUID)
        If DR IsNot Nothing Then
            externGUID = DR("ExternGUID") & ""
            persistent = CInt(DR("Persistent"))
            [readOnly] = CInt(DR("ReadOnly"))
            street = DR("Street") & "" : zip = DR("Zip") & "" : city = DR("City") & ""
            country = DR("Country") & "" : remark = DR("Remark") & ""
        End If
        Dim sdi As Integer = 0
        For i As Integer = 0 To 3
            If SDIButtons(i).Checked Then sdi = i + 1
        Next
        Return Queries2.Contacts.SaveContact(contactGUID, externGUID, schemeGUID, dd_GroupGUID.SelectedValue, persistent, [readOnly], _
                                             tBox_Firstname.Text.Trim, tBox_Lastname.Text.Trim, tBox_Company.Text.Trim, tBox_Position.Text.Trim, sdi, _
                                             street, zip, city, country, tBox_Phone1.Text.Trim, tBox_Phone2.Text.Trim, tBox_Phone3.Text.Trim, tBox_Phone4.Text.Trim, _
                                             tBox_Entity.Text.Trim, dd_accountSlot.SelectedValue, IIf(cBox_isPresenceRelevant.Checked, "1", "0"), remark)
    End Function

End Class
