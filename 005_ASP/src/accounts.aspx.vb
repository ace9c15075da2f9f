Imports HelpersBrileVia, HelpersLanbeVia

''' <summary>
''' Groups and accounts of one scheme (?sid=): the groups grid with their accounts below each group,
''' the filter and alpha index, reassigning an account to another group and importing accounts
''' into a group from a text file.
''' </summary>
Partial Public Class editor_phone_params_accounts
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents hid_SchemeGUID, hid_AlphaIndex, hid_gridExpands, hid_AvailableGroups, hid_AccountGUID, hid_AccountImportGroupGUID, hid_GridExpandedIndexes As HiddenField
    Protected WithEvents lbl_filter As Label
    Protected WithEvents dd_filter As DropDownList
    Protected WithEvents tBox_filter As TextBox
    Protected WithEvents btn_setFilter, btn_clearFilter As ImageButton
    Protected WithEvents lbl_Groups As Label
    Protected WithEvents dd_Groups As DropDownList
    Protected WithEvents btn_ReassignAccount As ImageButton
    Protected WithEvents div_reassign As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents upl_import As FileUpload
    Protected WithEvents cBox_removeExisting As CheckBox
    Protected WithEvents btn_import As ImageButton
    Protected WithEvents lbl_ImportAccountsInfo As Label
    Protected WithEvents tbl_import As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents div_import As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents alphaIndex As Global.ASP.editor_builder_alphaindex_ascx
    Protected WithEvents rGrid As Telerik.Web.UI.RadGrid

    Protected vars As SessionVars

    Private _pageInitialized As Boolean = False
    Private _rightShow, _rightEdit As Boolean

    Private _groupCols As New List(Of RadGrid.GridColumn)
    Private _accountCols As New List(Of RadGrid.GridColumn)

    Private Const _dmGroups As String = "Groups"
    Private Const _dmAccounts As String = "Accounts"
    Private Const _dmPolls As String = "Polls"

    Private Const _c_AddAccount As String = "COMMAND_AddAccount"
    Private Const _c_Import As String = "COMMAND_Import"
    Private Const _c_Edit As String = "COMMAND_Edit"
    Private Const _c_Reassign As String = "COMMAND_Reassign"

    Private Const _i_GUID As String = "GUID"
    Private Const _i_GroupGUID As String = "GroupGUID"
    Private Const _i_boolActive As String = "boolActive"
    Private Const _i_description As String = "description"
    Private Const _i_pollIndex As String = "pollIndex"

    ' One account a line: Description;IntUsername;IntPassword;DisplayName;Username;AuthUsername;Password
    Private Const _importFields As Integer = 7

    Private Const _resPrefix As String = "editor_builder_phone_params_accounts"
    Private _t_edit, _t_dataSaved, _t_noRecords As String
    Private _t_addAccount, _t_import, _t_reassign, _t_imported As String
    Private _h_active, _h_group, _h_account, _h_pollIndex As String
    Private _e_importFile, _e_noGroup As String

    Private Sub _initPage()
        If _pageInitialized Then Exit Sub
        _pageInitialized = True

        vars = CType(Session("SessionVariables"), SessionVars)
        If vars Is Nothing OrElse vars.agent.GUID = "" Then Response.Redirect("../../editor/builder/error.aspx")

        _rightShow = PageRights.HasRight(vars.agent, Consts.Rights.Account_Show)
        _rightEdit = PageRights.HasRight(vars.agent, Consts.Rights.Account_Edit)
        PageRights.HasPageRights(vars.agent, _rightShow, _rightEdit, "You are not allowed to see this page!")
        LoadLabels()
    End Sub

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        _initPage()
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            hid_SchemeGUID.Value = Request.QueryString("sid")
            hid_AlphaIndex.Value = Request.QueryString("alphaIndex")
            If hid_SchemeGUID.Value = "" Then
                PageRights.ClearPageControls("")
            Else
                LoadObjects()
            End If
        End If
        LoadJS()
    End Sub

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        If vars IsNot Nothing Then Session("SessionVariables") = vars
    End Sub

    Private Sub LoadLabels()
        Dim rm As System.Resources.ResourceManager = Resources.GetResourceManager(vars.Language)
        Dim gridText As String = Resources.GetString(rm, _resPrefix, "", 1, False)
        Resources.SetGridStrings(rm, gridText, "", _t_edit, "", "", "", "", "", "", "", "", "", _t_dataSaved, _t_noRecords)

        For Each ctrl As System.Web.UI.Control In New System.Web.UI.Control() {lbl_filter, btn_setFilter, btn_clearFilter, lbl_Groups, btn_ReassignAccount, cBox_removeExisting, btn_import}
            Resources.GetControlString(rm, _resPrefix, "", False, ctrl)
        Next
        _h_active = Resources.GetString(rm, _resPrefix, "", 10, True)
        _h_group = Resources.GetString(rm, _resPrefix, "", 11, True)
        _h_account = Resources.GetString(rm, _resPrefix, "", 12, True)
        _h_pollIndex = Resources.GetString(rm, _resPrefix, "", 13, True)
        _t_addAccount = Resources.GetString(rm, _resPrefix, "", 20, False)
        _t_import = Resources.GetString(rm, _resPrefix, "", 21, False)
        _t_reassign = Resources.GetString(rm, _resPrefix, "", 22, False)
        _t_imported = Resources.GetString(rm, _resPrefix, "", 23, False)
        lbl_ImportAccountsInfo.Text = Resources.GetString(rm, _resPrefix, "", 24, False)
        _e_importFile = Resources.GetString(rm, _resPrefix, "", 30, False)
        _e_noGroup = Resources.GetString(rm, _resPrefix, "", 31, False)
    End Sub

    Private Sub LoadObjects()
        With dd_filter
            .DataSource = Converts.EnumToDataTable(GetType(Consts.Filter.Accounts.fieldType), False)
            .DataTextField = "name"
            .DataValueField = "value"
            .DataBind()
        End With
        Dim filter As Consts.Filter.Accounts = vars.filterAccounts
        If filter.value > "" Then
            dd_filter.SelectedValue = CStr(CInt(filter.field))
            tBox_filter.Text = filter.value
        End If

        With dd_Groups
            .DataSource = Queries2.Groups.getGroups(hid_SchemeGUID.Value, False)
            .DataTextField = _i_description
            .DataValueField = _i_GUID
            .DataBind()
        End With

        btn_setFilter.ImageUrl = Consts.URLs.Images.FolderPath & "ico16_filter.png"
        btn_clearFilter.ImageUrl = Consts.URLs.Images.FolderPath & "ico16_filter_clear.png"
        btn_ReassignAccount.ImageUrl = Consts.URLs.Images.FolderPath & "ico16_update.png"
        btn_import.ImageUrl = Consts.URLs.Images.FolderPath & "ico16_import.png"

        ' The reassign and import panels open from a row's command.
        div_reassign.Visible = False
        div_import.Visible = False
    End Sub

    Private Sub LoadJS()
        ' account.aspx opens in the popup of mp_popup; the grid rebinds when it closes.
        Dim sb As New Text.StringBuilder
        sb.Append("function showAccount(gid, aid, title){")
        sb.AppendFormat("$('#{0}').val('{1}');", CType(Master.FindControl("hid_AjaxRequestArgs"), HiddenField).ClientID, rGrid.UniqueID)
        sb.AppendFormat("radWin_Open('account.aspx?sid={0}&gid=' + gid + '&aid=' + aid, title, $(window).width() - 40, null, $('#{1}'));", hid_SchemeGUID.Value, rGrid.ClientID)
        sb.Append("return false;}")
        Scripts.RegisterBlockHeader(sb.ToString, "")
    End Sub

#Region "filter"
    Protected Sub btn_setFilter_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btn_setFilter.Click
        Dim filter As New Consts.Filter.Accounts
        filter.field = CType(CInt(dd_filter.SelectedValue), Consts.Filter.Accounts.fieldType)
        filter.value = tBox_filter.Text.Trim
        vars.filterAccounts = filter
        rGrid.Rebind()
    End Sub

    Protected Sub btn_clearFilter_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btn_clearFilter.Click
        vars.filterAccounts = Nothing
        tBox_filter.Text = ""
        hid_AlphaIndex.Value = ""
        rGrid.Rebind()
    End Sub
#End Region

#Region "reassign / import"
    Protected Sub btn_ReassignAccount_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btn_ReassignAccount.Click
        If Not _rightEdit Then Exit Sub
        If hid_AccountGUID.Value > "" AndAlso dd_Groups.SelectedValue > "" Then
            If Queries2.Accounts.reassignAccount(hid_AccountGUID.Value, dd_Groups.SelectedValue) Then
                InfoBox.ShowInfobox(_t_dataSaved, InfoBox.InfoBoxType.Info, 3)
            End If
        End If
        hid_AccountGUID.Value = ""
        div_reassign.Visible = False
        rGrid.Rebind()
    End Sub

    Protected Sub btn_import_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btn_import.Click
        If Not _rightEdit Then Exit Sub
        Dim schemeGUID As String = hid_SchemeGUID.Value
        Dim groupGUID As String = hid_AccountImportGroupGUID.Value
        If groupGUID = "" Then
            InfoBox.ShowInfobox(_e_noGroup, InfoBox.InfoBoxType.Error, 0)
            Exit Sub
        End If

        ' Every line must hold a description and at most the known fields, or nothing is imported.
        Dim lines As New List(Of String())
        If upl_import.HasFile Then
            Dim fileText As String = InOut.ByteArrayToString(upl_import.FileBytes, System.Text.Encoding.UTF8)
            For Each line As String In Split(Replace(fileText, vbCr, ""), vbLf)
                If line.Trim = "" Then Continue For
                Dim values() As String = Split(line, ";")
                If values.Length > _importFields OrElse values(0).Trim = "" Then
                    lines.Clear()
                    Exit For
                End If
                ReDim Preserve values(_importFields - 1)
                lines.Add(values)
            Next
        End If
        If lines.Count = 0 Then
            InfoBox.ShowInfobox(_e_importFile, InfoBox.InfoBoxType.Error, 0)
            Exit Sub
        End If

        If cBox_removeExisting.Checked Then Queries2.Accounts.RemoveAccounts_FromGroup(groupGUID)
        Dim count As Integer = 0
        For Each values As String() In lines
            Dim accountGUID As String = Common.NewGUID(32)
            If Queries2.Accounts.Save(accountGUID, schemeGUID, groupGUID, 1, values(0).Trim, CType(-1, AutoprovConsts.Polls), _
                                      values(1) & "", values(2) & "", "", "", True, 0, True) Then
                Queries2.Accounts.SaveCredentials(Common.NewGUID(32), accountGUID, 0, values(3) & "", values(4) & "", values(5) & "", values(6) & "")
                count += 1
            End If
        Next
        InfoBox.ShowInfobox(String.Format(_t_imported, count), InfoBox.InfoBoxType.Info, 3)
        div_import.Visible = False
        rGrid.Rebind()
    End Sub
#End Region

#Region "rGrid"
    Protected Sub rGrid_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles rGrid.Init
        _initPage()
        RadGrid.SetGeneralSettings(rGrid, True, "Default", 0, 0)
        HelpersLanbeVia.Style.RadGrid.SetStyle_Autoprov()
        RadGrid.ImgFolder = Consts.URLs.Images.FolderPath
        RadGrid.ImgURLEdit = "ico16_edit.png"

        Dim hNotSet As HorizontalAlign = HorizontalAlign.NotSet
        'Groups
        _groupCols.Add(New RadGrid.GridColumn(_i_GUID, False, "", 0, hNotSet, hNotSet))
        _groupCols.Add(New RadGrid.GridColumn(_i_boolActive, True, _h_active))
        _groupCols.Add(New RadGrid.GridColumn(_i_description, True, _h_group, 0, hNotSet, hNotSet))
        _groupCols.Add(New RadGrid.GridColumn(_i_pollIndex, True, _h_pollIndex, 1, _dmPolls, "value", "name", hNotSet, hNotSet))
        _groupCols.Add(New RadGrid.GridColumn(_c_AddAccount, _rightEdit, "", 16, hNotSet, hNotSet))
        _groupCols.Add(New RadGrid.GridColumn(_c_Import, _rightEdit, "", 1, Telerik.Web.UI.GridButtonColumnType.ImageButton, _t_import, "", "ico16_import.png"))
        RadGrid.RenderTableView(rGrid.MasterTableView, _groupCols)
        With rGrid.MasterTableView
            .DataMember = _dmGroups
            .DataKeyNames = New String() {_i_GUID}
            .CommandItemDisplay = Telerik.Web.UI.GridCommandItemDisplay.None
            .HierarchyDefaultExpanded = True
            .AllowPaging = True
            .PagerStyle.Mode = Telerik.Web.UI.GridPagerMode.NextPrevAndNumeric
            .PagerStyle.Position = Telerik.Web.UI.GridPagerPosition.Top
        End With

        'Accounts of each group
        Dim tvAccounts As New Telerik.Web.UI.GridTableView(rGrid)
        Dim relation As New Telerik.Web.UI.GridRelationFields
        relation.MasterKeyField = _i_GUID
        relation.DetailKeyField = _i_GroupGUID
        tvAccounts.ParentTableRelation.Add(relation)
        tvAccounts.DataMember = _dmAccounts
        tvAccounts.DataKeyNames = New String() {_i_GUID, _i_GroupGUID}
        rGrid.MasterTableView.DetailTables.Add(tvAccounts)

        _accountCols.Add(New RadGrid.GridColumn(_i_GUID, False, "", 0, hNotSet, hNotSet))
        _accountCols.Add(New RadGrid.GridColumn(_i_GroupGUID, False, "", 0, hNotSet, hNotSet))
        _accountCols.Add(New RadGrid.GridColumn(_c_Edit, _rightEdit, "", 16, hNotSet, hNotSet))
        _accountCols.Add(New RadGrid.GridColumn(_i_boolActive, True, _h_active))
        _accountCols.Add(New RadGrid.GridColumn(_i_description, True, _h_account, 0, hNotSet, hNotSet))
        _accountCols.Add(New RadGrid.GridColumn(_c_Reassign, _rightEdit, "", 1, Telerik.Web.UI.GridButtonColumnType.ImageButton, _t_reassign, "", "ico16_reassign.png"))
        RadGrid.RenderTableView(tvAccounts, _accountCols)
    End Sub

    Protected Sub rGrid_NeedDataSource(ByVal source As Object, ByVal e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles rGrid.NeedDataSource
        rGrid.DataSource = Queries2.Groups.getGroups(hid_SchemeGUID.Value, True, True, hid_AlphaIndex.Value, vars.filterAccounts)
        rGrid.PageSize = vars.sys_recordsetCountGroups
    End Sub

    Protected Sub rGrid_ColumnCreated(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridColumnCreatedEventArgs) Handles rGrid.ColumnCreated
        RadGrid.RenderColumnCreated(If(e.OwnerTableView.DataMember = _dmAccounts, _accountCols, _groupCols), e.OwnerTableView.Columns)
    End Sub

    Protected Sub rGrid_ItemDataBound(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridItemEventArgs) Handles rGrid.ItemDataBound
        If TypeOf e.Item Is Telerik.Web.UI.GridDataItem Then
            Dim dItem As Telerik.Web.UI.GridDataItem = CType(e.Item, Telerik.Web.UI.GridDataItem)
            Dim theGUID As String = RadGrid.GetKeyValue(dItem, _i_GUID)
            Dim js As String
            If dItem.OwnerTableView.DataMember = _dmAccounts Then
                js = String.Format("return showAccount('{0}', '{1}', '{2}')", RadGrid.GetKeyValue(dItem, _i_GroupGUID), theGUID, _t_edit)
                dItem(_c_Edit).Text = HTML.ImageTag(Consts.URLs.Images.FolderPath & "ico16_edit.png", _t_edit, js, "")
            Else
                js = String.Format("return showAccount('{0}', '', '{1}')", theGUID, _t_addAccount)
                dItem(_c_AddAccount).Text = HTML.ImageTag(Consts.URLs.Images.FolderPath & "ico16_plus.png", _t_addAccount, js, "")
            End If
        End If
    End Sub

    Protected Sub rGrid_ItemCommand(ByVal source As Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles rGrid.ItemCommand
        Select Case e.CommandName
            Case _c_Import
                hid_AccountImportGroupGUID.Value = RadGrid.GetKeyValue(e.Item, _i_GUID)
                div_import.Visible = True
                div_reassign.Visible = False
            Case _c_Reassign
                hid_AccountGUID.Value = RadGrid.GetKeyValue(e.Item, _i_GUID)
                Dim item As ListItem = dd_Groups.Items.FindByValue(RadGrid.GetKeyValue(e.Item, _i_GroupGUID))
                dd_Groups.ClearSelection()
                If item IsNot Nothing Then item.Selected = True
                div_reassign.Visible = True
                div_import.Visible = False
        End Select
    End Sub
#End Region

End Class
