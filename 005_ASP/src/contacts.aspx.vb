Imports HelpersBrileVia, HelpersLanbeVia

''' <summary>
''' Contacts of one scheme (?sid=): the contact groups and the contacts on two tabs, the contacts
''' filter, and export and import of the whole list in the chosen format. A contact is edited in
''' contact.ascx, the contacts grid's edit form.
''' </summary>
Partial Public Class editor_phone_params_contacts
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents hid_SchemeGUID, hid_AlphaIndex, hid_AccountGUID As HiddenField
    Protected WithEvents rTabStrip As Telerik.Web.UI.RadTabStrip
    Protected WithEvents rMultiPage As Telerik.Web.UI.RadMultiPage
    Protected WithEvents rPageViewID_Groups, rPageViewID_Contacts As Telerik.Web.UI.RadPageView
    Protected WithEvents tbl_export, tbl_import As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents lbl_exportFormat, lbl_file, lbl_importFormat, lbl_filter, lbl_filterGroup As Label
    Protected WithEvents dd_exportFormat, dd_importFormat, dd_filter, dd_filterGroup As DropDownList
    Protected WithEvents btn_export, btn_import, btn_setFilter, btn_clearFilter As ImageButton
    Protected WithEvents file_import As FileUpload
    Protected WithEvents cBox_overwrite As CheckBox
    Protected WithEvents img_export, img_import As Image
    Protected WithEvents tBox_filter As TextBox
    Protected WithEvents gGrid, cGrid As Telerik.Web.UI.RadGrid

    Protected vars As SessionVars

    Private _pageInitialized As Boolean = False
    Private _rightShow, _rightEdit As Boolean

    ''' <summary>
    ''' Export and import formats; XML is the contacts file of the phone software.
    ''' </summary>
    Private Enum enuFormat
        XML = 1
    End Enum

    Private _groupCols As New List(Of RadGrid.GridColumn)
    Private _contactCols As New List(Of RadGrid.GridColumn)
    Private Const _dmContacts As String = "Contacts"
    Private Const _dmGroups As String = "Groups"
    Private Const _dmProxies As String = "Proxies"

    Private Const _c_Edit As String = "COMMAND_Edit"
    Private Const _i_GUID As String = "GUID"
    Private Const _i_Designation As String = "Designation"
    Private Const _i_GroupGUID As String = "GroupGUID"

    Private Const _resPrefix As String = "editor_builder_phone_params_contacts"
    Private _t_addNew, _t_edit, _t_dataSaved, _t_noRecords As String
    Private _t_imported As String
    Private _h_group, _h_firstname, _h_lastname, _h_company, _h_phone1, _h_entity As String
    Private _e_importFile As String

    Private Sub _initPage()
        If _pageInitialized Then Exit Sub
        _pageInitialized = True

        vars = CType(Session("SessionVariables"), SessionVars)
        If vars Is Nothing OrElse vars.agent.GUID = "" Then Response.Redirect("../../editor/builder/error.aspx")

        _rightShow = PageRights.HasRight(vars.agent, Consts.Rights.Contact_Show)
        _rightEdit = PageRights.HasRight(vars.agent, Consts.Rights.Contact_Edit)
        PageRights.HasPageRights(vars.agent, _rightShow, _rightEdit, "You are not allowed to see this page!")
        LoadLabels()
    End Sub

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        _initPage()
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            hid_SchemeGUID.Value = Request.QueryString("sid")
            If hid_SchemeGUID.Value = "" Then
                PageRights.ClearPageControls("")
            Else
                LoadObjects()
            End If
        End If
        tbl_import.Visible = _rightEdit
    End Sub

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        If vars IsNot Nothing Then Session("SessionVariables") = vars
    End Sub

    Private Sub LoadLabels()
        Dim rm As System.Resources.ResourceManager = Resources.GetResourceManager(vars.Language)
        Dim gridText As String = Resources.GetString(rm, _resPrefix, "", 1, False)
        Resources.SetGridStrings(rm, gridText, _t_addNew, _t_edit, "", "", "", "", "", "", "", "", "", _t_dataSaved, _t_noRecords)

        For Each ctrl As System.Web.UI.Control In New System.Web.UI.Control() {lbl_exportFormat, lbl_file, lbl_importFormat, lbl_filter, lbl_filterGroup, _
                btn_export, btn_import, btn_setFilter, btn_clearFilter, cBox_overwrite}
            Resources.GetControlString(rm, _resPrefix, "", False, ctrl)
        Next
        _h_group = Resources.GetString(rm, _resPrefix, "", 10, True)
        _h_firstname = Resources.GetString(rm, _resPrefix, "", 11, True)
        _h_lastname = Resources.GetString(rm, _resPrefix, "", 12, True)
        _h_company = Resources.GetString(rm, _resPrefix, "", 13, True)
        _h_phone1 = Resources.GetString(rm, _resPrefix, "", 14, True)
        _h_entity = Resources.GetString(rm, _resPrefix, "", 15, True)
        _t_imported = Resources.GetString(rm, _resPrefix, "", 21, False)
        _e_importFile = Resources.GetString(rm, _resPrefix, "", 30, False)
    End Sub

    Private Sub LoadObjects()
        Dim DT_Formats As DataTable = Converts.EnumToDataTable(GetType(enuFormat), False)
        For Each dd As DropDownList In New DropDownList() {dd_exportFormat, dd_importFormat}
            dd.DataSource = DT_Formats
            dd.DataTextField = "name"
            dd.DataValueField = "value"
            dd.DataBind()
        Next
        With dd_filter
            .DataSource = Converts.EnumToDataTable(GetType(Consts.Filter.Contacts.fieldType), False)
            .DataTextField = "name"
            .DataValueField = "value"
            .DataBind()
        End With
        LoadFilterGroups()
        Dim filter As Consts.Filter.Contacts = vars.filterContacts
        If filter.value > "" Then
            dd_filter.SelectedValue = CStr(CInt(filter.field))
            tBox_filter.Text = filter.value
        End If
        If dd_filterGroup.Items.FindByValue(filter.group & "") IsNot Nothing Then dd_filterGroup.SelectedValue = filter.group & ""

        btn_export.ImageUrl = Consts.URLs.Images.FolderPath & "ico16_export.png"
        btn_import.ImageUrl = Consts.URLs.Images.FolderPath & "ico16_import.png"
        btn_setFilter.ImageUrl = Consts.URLs.Images.FolderPath & "ico16_filter.png"
        btn_clearFilter.ImageUrl = Consts.URLs.Images.FolderPath & "ico16_filter_clear.png"
        img_export.Visible = False
        img_import.Visible = False
    End Sub

    Private Sub LoadFilterGroups()
        Dim DT As DataTable = Queries2.Contacts.GetGroups(hid_SchemeGUID.Value)
        With dd_filterGroup
            .Items.Clear()
            .Items.Add(New ListItem("", ""))
            For Each DR As DataRow In DT.Rows
                .Items.Add(New ListItem(CStr(DR(_i_Designation)), CStr(DR(_i_GUID))))
            Next
        End With
    End Sub

#Region "filter"
    Protected Sub btn_setFilter_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btn_setFilter.Click
        Dim filter As New Consts.Filter.Contacts
        filter.field = CType(CInt(dd_filter.SelectedValue), Consts.Filter.Contacts.fieldType)
        filter.value = tBox_filter.Text.Trim
        filter.group = dd_filterGroup.SelectedValue
        vars.filterContacts = filter
        cGrid.Rebind()
    End Sub

    Protected Sub btn_clearFilter_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btn_clearFilter.Click
        vars.filterContacts = Nothing
        tBox_filter.Text = ""
        dd_filterGroup.ClearSelection()
        cGrid.Rebind()
    End Sub
#End Region

#Region "export / import"
    Protected Sub btn_export_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btn_export.Click
        Dim DS As DataSet = Queries2.Contacts.GetContacts(hid_SchemeGUID.Value, _dmContacts, _dmGroups, _dmProxies, Nothing)
        Dim bytes() As Byte = HelpersAutoprov.Contacts.Export.XML(DS, _dmGroups, _dmContacts)
        HTTP.ResponseBYTE(bytes, String.Format("contacts_{0}.xml", Format(Now, "yyyyMMdd_HHmmss")), HTTP.ResponseType.Application_XML, False)
    End Sub

    ''' <summary>
    ''' Reads a file as Export.XML writes it: Contacts/Group/ContactItem/BuddyInfo. Groups and
    ''' contacts are matched by their ID (ExternGUID); a matching contact is overwritten only with
    ''' cBox_overwrite, new ones are added.
    ''' </summary>
    Protected Sub btn_import_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btn_import.Click
        If Not _rightEdit Then Exit Sub
        Dim schemeGUID As String = hid_SchemeGUID.Value
        Dim xDoc As XDocument = Nothing
        Try
            If file_import.HasFile Then xDoc = XDocument.Load(New IO.MemoryStream(file_import.FileBytes))
        Catch
        End Try
        If xDoc Is Nothing OrElse xDoc.Root.Name.LocalName <> "Contacts" Then
            InfoBox.ShowInfobox(_e_importFile, InfoBox.InfoBoxType.Error, 0)
            Exit Sub
        End If

        Dim DS As DataSet = Queries2.Contacts.GetContacts(schemeGUID, _dmContacts, _dmGroups, _dmProxies, Nothing)
        Dim count As Integer = 0
        For Each xGroup As XElement In xDoc.Root.Elements("Group")
            Dim groupID As String = xGroup.@ID & ""
            Dim groupRows() As DataRow = DS.Tables(_dmGroups).Select(String.Format("ExternGUID='{0}'", groupID.Replace("'", "''")))
            If groupRows.Length = 0 Then
                Queries2.Contacts.SaveGroup("", groupID, schemeGUID, Val(xGroup.@Persistent), Val(xGroup.@ReadOnly), Val(xGroup.@Expanded), xGroup.@Designation & "")
                DS.Tables(_dmGroups).Merge(Queries2.Contacts.GetGroups(schemeGUID))
                groupRows = DS.Tables(_dmGroups).Select(String.Format("ExternGUID='{0}'", groupID.Replace("'", "''")))
            End If
            If groupRows.Length = 0 Then Continue For
            For Each xContact As XElement In xGroup.Elements("ContactItem")
                Dim contactID As String = xContact.@ID & ""
                Dim contactGUID As String = ""
                Dim existing() As DataRow = DS.Tables(_dmContacts).Select(String.Format("ExternGUID='{0}'", contactID.Replace("'", "''")))
                If existing.Length > 0 Then
                    If Not cBox_overwrite.Checked Then Continue For
                    contactGUID = CStr(existing(0)(_i_GUID))
                End If
                Dim xBuddy As XElement = xContact.Element("BuddyInfo")
                Dim entity As String = "", accountSlot As String = "-99", presence As String = "0"
                If xBuddy IsNot Nothing Then
                    entity = xBuddy.@Entity & ""
                    accountSlot = CStr(Val(xBuddy.@AccountSlot))
                    presence = CStr(Val(xBuddy.@IsPresenceRelevant))
                End If
                If Queries2.Contacts.SaveContact(contactGUID, contactID, schemeGUID, CStr(groupRows(0)(_i_GUID)), Val(xContact.@Persistent), Val(xContact.@ReadOnly), _
                        xContact.@FirstName & "", xContact.@LastName & "", xContact.@Company & "", xContact.@Position & "", Val(xContact.@SDI), _
                        xContact.@Street & "", CStr(Val(xContact.@Zip)), xContact.@City & "", xContact.@Country & "", _
                        xContact.@Phone1 & "", xContact.@Phone2 & "", xContact.@Phone3 & "", xContact.@Phone4 & "", _
                        entity, accountSlot, presence, Replace(xContact.@Remark & "", "\n", Environment.NewLine)) Then count += 1
            Next
        Next
        InfoBox.ShowInfobox(String.Format(_t_imported, count), InfoBox.InfoBoxType.Info, 3)
        LoadFilterGroups()
        gGrid.Rebind()
        cGrid.Rebind()
    End Sub
#End Region

#Region "gGrid (groups)"
    Protected Sub gGrid_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles gGrid.Init
        _initPage()
        RadGrid.SetGeneralSettings(gGrid, True, "Default", 0, 0)
        HelpersLanbeVia.Style.RadGrid.SetStyle_Autoprov()
        RadGrid.ImgFolder = Consts.URLs.Images.FolderPath
        Dim hNotSet As HorizontalAlign = HorizontalAlign.NotSet
        _groupCols.Add(New RadGrid.GridColumn(_i_GUID, False, "", 0, hNotSet, hNotSet))
        _groupCols.Add(New RadGrid.GridColumn(_i_Designation, True, _h_group, 0, hNotSet, hNotSet))
        RadGrid.RenderTableView(gGrid.MasterTableView, _groupCols)
        With gGrid.MasterTableView
            .DataMember = _dmGroups
            .DataKeyNames = New String() {_i_GUID}
            .CommandItemDisplay = Telerik.Web.UI.GridCommandItemDisplay.None
        End With
    End Sub

    Protected Sub gGrid_NeedDataSource(ByVal source As Object, ByVal e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles gGrid.NeedDataSource
        gGrid.DataSource = Queries2.Contacts.GetGroups(hid_SchemeGUID.Value)
    End Sub

    Protected Sub gGrid_ColumnCreated(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridColumnCreatedEventArgs) Handles gGrid.ColumnCreated
        RadGrid.RenderColumnCreated(_groupCols, e.OwnerTableView.Columns)
    End Sub

#End Region

#Region "cGrid (contacts)"
    Protected Sub cGrid_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles cGrid.Init
        _initPage()
        RadGrid.SetGeneralSettings(cGrid, True, "Default", 0, 0)
        HelpersLanbeVia.Style.RadGrid.SetStyle_Autoprov()
        RadGrid.ImgFolder = Consts.URLs.Images.FolderPath
        RadGrid.ImgURLEdit = "ico16_edit.png"
        Dim hNotSet As HorizontalAlign = HorizontalAlign.NotSet
        _contactCols.Add(New RadGrid.GridColumn(_i_GUID, False, "", 0, hNotSet, hNotSet))
        _contactCols.Add(New RadGrid.GridColumn(_c_Edit, _rightEdit, 1, Telerik.Web.UI.GridButtonColumnType.ImageButton, _t_edit))
        _contactCols.Add(New RadGrid.GridColumn(_i_GroupGUID, True, _h_group, 0, _dmGroups, _i_GUID, _i_Designation, hNotSet, hNotSet))
        _contactCols.Add(New RadGrid.GridColumn("Firstname", True, _h_firstname, 0, hNotSet, hNotSet))
        _contactCols.Add(New RadGrid.GridColumn("Lastname", True, _h_lastname, 0, hNotSet, hNotSet))
        _contactCols.Add(New RadGrid.GridColumn("Company", True, _h_company, 0, hNotSet, hNotSet))
        _contactCols.Add(New RadGrid.GridColumn("Phone1", True, _h_phone1, 0, hNotSet, hNotSet))
        _contactCols.Add(New RadGrid.GridColumn("Entity", True, _h_entity, 0, hNotSet, hNotSet))
        RadGrid.RenderTableView(cGrid.MasterTableView, _contactCols)
        With cGrid.MasterTableView
            .DataMember = _dmContacts
            .DataKeyNames = New String() {_i_GUID}
            .CommandItemDisplay = IIf(_rightEdit, Telerik.Web.UI.GridCommandItemDisplay.Top, Telerik.Web.UI.GridCommandItemDisplay.None)
            .EditMode = Telerik.Web.UI.GridEditMode.EditForms
            .EditFormSettings.EditFormType = Telerik.Web.UI.GridEditFormType.WebUserControl
            .EditFormSettings.UserControlName = "~/editor/phone_params/contact.ascx"
            .AllowPaging = True
            .PagerStyle.Mode = Telerik.Web.UI.GridPagerMode.NextPrevAndNumeric
            .PagerStyle.Position = Telerik.Web.UI.GridPagerPosition.Top
        End With
    End Sub

    Protected Sub cGrid_NeedDataSource(ByVal source As Object, ByVal e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles cGrid.NeedDataSource
        cGrid.DataSource = Queries2.Contacts.GetContacts(hid_SchemeGUID.Value, _dmContacts, _dmGroups, _dmProxies, vars.filterContacts)
        cGrid.PageSize = vars.sys_recordsetCountAccounts
    End Sub

    Protected Sub cGrid_ColumnCreated(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridColumnCreatedEventArgs) Handles cGrid.ColumnCreated
        RadGrid.RenderColumnCreated(_contactCols, e.OwnerTableView.Columns)
    End Sub

    Protected Sub cGrid_ItemCreated(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridItemEventArgs) Handles cGrid.ItemCreated
        If TypeOf e.Item Is Telerik.Web.UI.GridCommandItem Then
            RadGrid.RenderCommandRow(CType(e.Item, Telerik.Web.UI.GridCommandItem), _t_addNew, "", "ico16_plus.png")
        End If
    End Sub

    Protected Sub cGrid_ItemCommand(ByVal source As Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles cGrid.ItemCommand
        Dim contactGUID As String = RadGrid.GetKeyValue(e.Item, _i_GUID)
        Select Case e.CommandName
            Case Telerik.Web.UI.RadGrid.InitInsertCommandName
                e.Item.OwnerTableView.OwnerGrid.EditIndexes.Clear()
            Case _c_Edit
                e.Item.OwnerTableView.IsItemInserted = False
            Case Telerik.Web.UI.RadGrid.PerformInsertCommandName, Telerik.Web.UI.RadGrid.UpdateCommandName
                Dim uc As editor_phone_params_contact = CType(e.Item.FindControl(Telerik.Web.UI.GridEditFormItem.EditFormUserControlID), editor_phone_params_contact)
                If _rightEdit AndAlso uc.SaveContact(contactGUID, hid_SchemeGUID.Value) Then
                    InfoBox.ShowInfobox(_t_dataSaved, InfoBox.InfoBoxType.Info, 3)
                Else
                    e.Canceled = True
                End If
        End Select
    End Sub
#End Region

End Class
