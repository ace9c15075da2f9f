Imports HelpersBrileVia, HelpersLanbeVia

''' <summary>
''' One account (?sid=&amp;gid=&amp;aid=, no aid for a new one): its values and the SIP credentials
''' of each proxy of the scheme.
''' </summary>
Partial Public Class editor_phone_params_account
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents hid_GUID, hid_schemeGUID, hid_groupGUID, hid_pollIndex As HiddenField
    Protected WithEvents lbl_active As Label
    Protected WithEvents cbox_active As CheckBox
    Protected WithEvents lbl_intUsername, lbl_description, lbl_intPassword, lbl_pcInfo, lbl_costUnit As Label
    Protected WithEvents tbox_intUsername, tbox_description, tbox_intPassword, tbox_pcInfo, tbox_costUnit As TextBox
    Protected WithEvents lbl_pcInfoType As Label
    Protected WithEvents dd_pcInfoType As DropDownList
    Protected WithEvents lbl_pollIndex As Label
    Protected WithEvents dd_pollIndex As DropDownList
    Protected WithEvents btn_Save, btn_SaveAndClose As ImageButton
    Protected WithEvents lbl_sipAccounts As Label
    Protected WithEvents rGrid As Telerik.Web.UI.RadGrid

    Protected vars As SessionVars

    Private _pageInitialized As Boolean = False
    Private _rightShow, _rightEdit As Boolean

    ''' <summary>
    ''' The PC value an account is known by; pcInfo holds "type=value", the type named like the
    ''' fetch URL's %%win...%% tags.
    ''' </summary>
    Private Enum enuPcInfoType
        NotSet = 0
        winuser = 1
        wincomputername = 2
        windomain = 3
        winworkgroup = 4
        winlocalip = 5
    End Enum

    Private _gridCols As New List(Of RadGrid.GridColumn)
    Private Const _dataMember As String = "Credentials"
    Private Const _c_Edit As String = "COMMAND_Edit"
    Private Const _i_GUID As String = "GUID"
    Private Const _i_CredentialsIndex As String = "CredentialsIndex"
    Private Const _i_DisplayName As String = "DisplayName"
    Private Const _i_Username As String = "Username"
    Private Const _i_AuthUsername As String = "AuthUsername"
    Private Const _i_Password As String = "Password"

    Private Const _resPrefix As String = "editor_builder_phone_params_account"
    Private _t_edit, _t_dataSaved, _t_noRecords As String
    Private _h_index, _h_displayName, _h_username, _h_authUsername, _h_password As String
    Private _e_required As String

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
            hid_schemeGUID.Value = Request.QueryString("sid")
            hid_groupGUID.Value = Request.QueryString("gid")
            hid_GUID.Value = Request.QueryString("aid")
            If hid_schemeGUID.Value = "" Then
                PageRights.ClearPageControls("")
            Else
                LoadValues()
            End If
        End If
        btn_Save.Visible = _rightEdit
        btn_SaveAndClose.Visible = _rightEdit
        ' Credentials belong to a stored account.
        rGrid.Visible = hid_GUID.Value > ""
    End Sub

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        If vars IsNot Nothing Then Session("SessionVariables") = vars
    End Sub

    Private Sub LoadLabels()
        Dim rm As System.Resources.ResourceManager = Resources.GetResourceManager(vars.Language)
        Dim gridText As String = Resources.GetString(rm, _resPrefix, "", 1, False)
        Resources.SetGridStrings(rm, gridText, "", _t_edit, "", "", "", "", "", "", "", "", "", _t_dataSaved, _t_noRecords)

        For Each ctrl As System.Web.UI.Control In New System.Web.UI.Control() {lbl_active, lbl_intUsername, lbl_description, lbl_intPassword, lbl_pcInfoType, lbl_pcInfo, lbl_pollIndex, lbl_costUnit, lbl_sipAccounts}
            Resources.GetControlString(rm, _resPrefix, "", True, ctrl)
        Next
        Resources.GetGeneralString(rm, Resources.GeneralStrings.SaveData, "", False, btn_Save)
        Resources.GetGeneralString(rm, Resources.GeneralStrings.SaveAndclose, "", False, btn_SaveAndClose)
        _e_required = Resources.GetGeneralString(rm, Resources.GeneralStrings.RequiredField, lbl_description.Text, False)

        _h_index = Resources.GetString(rm, _resPrefix, "", 10, True)
        _h_displayName = Resources.GetString(rm, _resPrefix, "", 11, True)
        _h_username = Resources.GetString(rm, _resPrefix, "", 12, True)
        _h_authUsername = Resources.GetString(rm, _resPrefix, "", 13, True)
        _h_password = Resources.GetString(rm, _resPrefix, "", 14, True)
    End Sub

    Private Sub LoadValues()
        Dim DT_Polls As DataTable = Converts.EnumToDataTable(GetType(AutoprovConsts.Polls), True)
        For Each DR As DataRow In DT_Polls.Select(String.Format("name='{0}'", AutoprovConsts.Polls.tBackground.ToString))
            DT_Polls.Rows.Remove(DR)
        Next
        With dd_pollIndex
            .DataSource = DT_Polls
            .DataTextField = "name"
            .DataValueField = "value"
            .DataBind()
        End With
        With dd_pcInfoType
            .DataSource = Converts.EnumToDataTable(GetType(enuPcInfoType), True)
            .DataTextField = "name"
            .DataValueField = "value"
            .DataBind()
        End With
        tbox_intPassword.TextMode = TextBoxMode.Password
        btn_Save.ImageUrl = Consts.URLs.Images.Icons.x48.save
        btn_SaveAndClose.ImageUrl = Consts.URLs.Images.Icons.x48.save_

        cbox_active.Checked = True
        Dim DR_Account As DataRow = Queries2.Common.GetDataRow(AutoprovConsts.dbTables.ninja_accounts, hid_GUID.Value)
        If DR_Account Is Nothing Then
            hid_GUID.Value = ""
        Else
            hid_groupGUID.Value = CStr(DR_Account("GroupGUID"))
            cbox_active.Checked = CBool(DR_Account("active"))
            tbox_description.Text = CStr(DR_Account("description"))
            tbox_intUsername.Text = CStr(DR_Account("intUsername") & "")
            tbox_costUnit.Text = CStr(DR_Account("CostUnit") & "")
            hid_pollIndex.Value = CStr(DR_Account("pollIndex"))
            If dd_pollIndex.Items.FindByValue(hid_pollIndex.Value) IsNot Nothing Then dd_pollIndex.SelectedValue = hid_pollIndex.Value
            Dim pcInfo As String = CStr(DR_Account("pcInfo") & "")
            Dim pos As Integer = pcInfo.IndexOf("=")
            If pos > 0 AndAlso [Enum].IsDefined(GetType(enuPcInfoType), pcInfo.Substring(0, pos)) Then
                dd_pcInfoType.SelectedValue = CStr(CInt([Enum].Parse(GetType(enuPcInfoType), pcInfo.Substring(0, pos))))
                pcInfo = pcInfo.Substring(pos + 1)
            End If
            tbox_pcInfo.Text = pcInfo
        End If
    End Sub

    Private Function SaveValues() As Boolean
        If Not _rightEdit Then Return False
        If tbox_description.Text.Trim = "" Then
            InfoBox.ShowInfobox(_e_required, InfoBox.InfoBoxType.Error, 0)
            Return False
        End If
        Dim accountGUID As String = hid_GUID.Value
        If accountGUID = "" Then accountGUID = Common.NewGUID(32)
        Dim pcInfoType As enuPcInfoType = CType(CInt(dd_pcInfoType.SelectedValue), enuPcInfoType)
        Dim pcInfo As String = tbox_pcInfo.Text.Trim
        If pcInfoType <> enuPcInfoType.NotSet Then pcInfo = String.Format("{0}={1}", pcInfoType, pcInfo)
        ' The password box shows no stored password; an empty box keeps it.
        Dim intPassword As String = tbox_intPassword.Text
        If Queries2.Accounts.Save(accountGUID, hid_schemeGUID.Value, hid_groupGUID.Value, IIf(cbox_active.Checked, 1, 0), tbox_description.Text.Trim, _
                                  CType(CInt(dd_pollIndex.SelectedValue), AutoprovConsts.Polls), tbox_intUsername.Text.Trim, intPassword, _
                                  pcInfo, tbox_costUnit.Text.Trim, intPassword > "", 0, False) Then
            hid_GUID.Value = accountGUID
            rGrid.Visible = True
            CType(Master.FindControl("hid_update"), HiddenField).Value = "1"
            InfoBox.ShowInfobox(_t_dataSaved, InfoBox.InfoBoxType.Info, 3)
            Return True
        End If
        Return False
    End Function

    Protected Sub btn_Save_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btn_Save.Click
        If SaveValues() Then rGrid.Rebind()
    End Sub

    Protected Sub btn_SaveAndClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btn_SaveAndClose.Click
        If SaveValues() Then
            ' Closes the popup with an argument, so the opener's grid rebinds.
            Scripts.RegStartupScript("var m = window.parent.GetRadWindowManager ? window.parent.GetRadWindowManager() : null; var w = m ? m.getActiveWindow() : null; if (w) w.close(true);", "")
        End If
    End Sub

#Region "rGrid"
    Protected Sub rGrid_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles rGrid.Init
        _initPage()
        RadGrid.SetGeneralSettings(rGrid, True, "Default", 0, 0)
        HelpersLanbeVia.Style.RadGrid.SetStyle_Autoprov()
        RadGrid.ImgFolder = Consts.URLs.Images.FolderPath
        RadGrid.ImgURLEdit = "ico16_edit.png"
        RadGrid.ImgURLUpdate = "ico16_update.png"
        RadGrid.ImgURLCancel = "ico16_cancel.png"

        Dim hNotSet As HorizontalAlign = HorizontalAlign.NotSet
        _gridCols.Add(New RadGrid.GridColumn(_i_GUID, False, "", 0, hNotSet, hNotSet))
        _gridCols.Add(New RadGrid.GridColumn(_c_Edit, _rightEdit, 1, Telerik.Web.UI.GridButtonColumnType.ImageButton, _t_edit))
        _gridCols.Add(New RadGrid.GridColumn(_i_CredentialsIndex, True, _h_index, 1, hNotSet, HorizontalAlign.Right))
        _gridCols.Add(New RadGrid.GridColumn(_i_DisplayName, True, _h_displayName, 0, hNotSet, hNotSet))
        _gridCols.Add(New RadGrid.GridColumn(_i_Username, True, _h_username, 0, hNotSet, hNotSet))
        _gridCols.Add(New RadGrid.GridColumn(_i_AuthUsername, True, _h_authUsername, 0, hNotSet, hNotSet))
        _gridCols.Add(New RadGrid.GridColumn(_i_Password, True, _h_password, 0, hNotSet, hNotSet))
        RadGrid.RenderTableView(rGrid.MasterTableView, _gridCols)
        With rGrid.MasterTableView
            .DataMember = _dataMember
            .DataKeyNames = New String() {_i_GUID, _i_CredentialsIndex}
            .CommandItemDisplay = Telerik.Web.UI.GridCommandItemDisplay.None
            .EditMode = Telerik.Web.UI.GridEditMode.InPlace
        End With
    End Sub

    Protected Sub rGrid_NeedDataSource(ByVal source As Object, ByVal e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles rGrid.NeedDataSource
        Dim maxProxies As Integer = Queries2.Params.getParamValue_MaxProxies(hid_schemeGUID.Value)
        rGrid.DataSource = Queries2.Accounts.getCredentials(hid_GUID.Value, maxProxies)
    End Sub

    Protected Sub rGrid_ColumnCreated(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridColumnCreatedEventArgs) Handles rGrid.ColumnCreated
        RadGrid.RenderColumnCreated(_gridCols, e.OwnerTableView.Columns)
    End Sub

    Protected Sub rGrid_ItemDataBound(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridItemEventArgs) Handles rGrid.ItemDataBound
        If TypeOf e.Item Is Telerik.Web.UI.GridDataItem AndAlso e.Item.IsInEditMode Then
            ' The proxy index is fixed by its row.
            With CType(e.Item, Telerik.Web.UI.GridEditableItem).EditManager
                CType(.GetColumnEditor(_i_CredentialsIndex), Telerik.Web.UI.GridTextBoxColumnEditor).TextBoxControl.ReadOnly = True
            End With
        End If
    End Sub

    Protected Sub rGrid_ItemCommand(ByVal source As Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles rGrid.ItemCommand
        If e.CommandName = Telerik.Web.UI.RadGrid.UpdateCommandName AndAlso _rightEdit Then
            Dim ht As New Hashtable
            e.Item.OwnerTableView.ExtractValuesFromItem(ht, CType(e.Item, Telerik.Web.UI.GridEditableItem))
            If Queries2.Accounts.SaveCredentials(RadGrid.GetKeyValue(e.Item, _i_GUID), hid_GUID.Value, CInt(RadGrid.GetKeyValue(e.Item, _i_CredentialsIndex)), _
                                                 ht(_i_DisplayName) & "", ht(_i_Username) & "", ht(_i_AuthUsername) & "", ht(_i_Password) & "") Then
                InfoBox.ShowInfobox(_t_dataSaved, InfoBox.InfoBoxType.Info, 3)
            End If
        End If
    End Sub
#End Region

End Class
