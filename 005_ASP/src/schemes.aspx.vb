Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI


Partial Class editor_phone_params_schemes
  Inherits System.Web.UI.Page
  Implements System.Web.SessionState.IRequiresSessionState

  ''' <summary>
  ''' Session-held state object, read from Session("SessionVariables") in _initPage and written back
  ''' in Page_Unload. Changes made during a request, such as the Brands mode flag or entries added
  ''' to agent.Schemes, therefore carry over to the next postback.
  ''' </summary>
  Protected vars As SessionVars
  ''' <summary>
  ''' Guards _initPage so its work runs only once per request, however many times it is called.
  ''' </summary>
  Private _pageInitialized As Boolean = False
  ''' <summary>
  ''' Set in _initPage from the agent's Scheme_Show right and passed to the page-level rights check
  ''' together with _rightEdit.
  ''' </summary>
  Private _rightShow As Boolean = False
  ''' <summary>
  ''' Scheme_Edit right. It controls the edit, copy-GUID, send-message, duplicate, delete and remove
  ''' columns and the add-new command row. rGrid_ItemCommand also checks it before saving, deleting,
  ''' restoring or removing.
  ''' </summary>
  Private _rightEdit As Boolean = False
  ''' <summary>
  ''' License object read from Application state, so every session shares it. Its flags decide which
  ''' optional grid columns are visible, and it supplies the default poll timer, the autoprov
  ''' service URL and the salt key used for the echo link.
  ''' </summary>
  Private _license As HelpersAutoprov.XLicense.Lic
  Private _enableContacts As Boolean = False
  Private _enableACSProvisioning As Boolean = False
  ''' <summary>
  ''' Visibility flag for the brand-toggle column, computed once in _initPage from the license's
  ''' customer GUID and the agent type.
  ''' </summary>
  Private _IsWwwMyProvisioningSuperAdmin As Boolean = False
  Private Const _modalPopUpID As String = "ajax_popup"
  Private Const _modalEditorID As String = "ajax_editor"
  ''' <summary>
  ''' Column definitions built in rGrid_Init and read by RenderTableView and RenderColumnCreated.
  ''' Each column's key is also the name later used to reach its cell (dItem(key)) and its editor
  ''' (GetColumnEditor(key)).
  ''' </summary>
  Private _gridCols As New ArrayList
  ''' <summary>
  ''' The numeric values become the item values of rad_DuplicateScheme. btn_DuplicateScheme_Click
  ''' compares the posted value with CStr of each member, for example "2" for Schemes_Params_Groups.
  ''' </summary>
  Private Enum enuDuplicateSchemeMethod
    NotSet = 0
    Schemes_Params = 1
    Schemes_Params_Groups = 2
    Schemes_Params_Groups_Accounts = 3
  End Enum
  ''' <summary>
  ''' Integer codes written into the generated JavaScript (getUrl, getTitle, showDetails) and into
  ''' each row's onclick handlers, so one number selects both the detail page and its window title.
  ''' The values are not contiguous; a code that getUrl does not list leaves url empty and yields
  ''' only the query string.
  ''' </summary>
  Private Enum enuShowDetailTypes
    params = 1
    paramsEditor = 2
    accounts = 3
    logs = 4
    contacts = 5
    pollStats = 6
    brandFiles = 8
    brandSetups = 9
  End Enum
  ''' <summary>
  ''' DataMember of the master table. ColumnCreated and ItemCreated compare against it so that only
  ''' the schemes table gets the custom column and command-row rendering.
  ''' </summary>
  Private Const _dataMemberSchemes As String = "Schemes"
  ''' <summary>
  ''' The next four names are tables in the same DataSet. They feed the dropdown columns for poll
  ''' timer, poll index, brand and fetch-URL sequence, each bound on its "value" and "name" fields.
  ''' </summary>
  Private Const _dataMemberPollTimer As String = "PollTimer"
  Private Const _dataMemberPolls As String = "Polls"
  Private Const _dataMemberBrands As String = "Brands"
  Private Const _dataMemberFetchUrlSequences As String = "FetchUrlSequences"
  'COMMANDS
  Private Const _commEdit As String = "COMMAND_Edit"
  ''' <summary>
  ''' Command names that the grid's button columns raise and that rGrid_ItemCommand handles.
  ''' _commRestore has no column of its own; ItemCreated gives a deleted row's delete button this
  ''' command instead.
  ''' </summary>
  Private Const _commToggleBrand As String = "COMMAND_ToggleBrand"
  Private Const _commDuplicate As String = "COMMAND_Duplicate"
  ''' <summary>
  ''' The client-side OnRequestStart handler in LoadAjax looks for this text in the event target and
  ''' sends the export as a full postback, so the file download can replace the page response.
  ''' </summary>
  Private Const _commExport As String = "COMMAND_Export"
  Private Const _commDelete As String = "COMMAND_Delete"
  Private Const _commRestore As String = "COMMAND_Restore"
  Private Const _commRemove As String = "COMMAND_Remove"
  Private Const _commPollReload As String = "COMMAND_PollReload"
  Private Const _commSendMessage As String = "COMMAND_SendMessage"
  Private Const _commEcho As String = "COMMAND_Echo"
  Private Const _c_copyGUID As String = "COMMAND_CopyGUID"
  '/COMMANDS
  'ITEM KEYS
  Private Const _i_GUID As String = "GUID"
  Private Const _i_Deleted As String = "Deleted"
  Private Const _i_showActions As String = "ShowActions"
  Private Const _i_ShowParams As String = "ShowParams"
  Private Const _i_ShowParamsEditor As String = "ShowParamsEditor"
  Private Const _i_ShowAccounts As String = "ShowAccounts"
  Private Const _i_ShowContacts As String = "ShowContacts"
  Private Const _i_ShowLogs As String = "ShowLogs"
  Private Const _i_ShowBrandFiles As String = "ShowBrandFiles"
  Private Const _i_ShowSetup As String = "ShowSetup"
  Private Const _i_ShowStats As String = "ShowStats"
  Private Const _i_boolActive As String = "boolActive"
  Private Const _i_Description As String = "Description"
  Private Const _i_phoneId As String = "phoneId"
  Private Const _i_boolDisablePoll As String = "boolDisablePoll"
  Private Const _i_pollTimer As String = "pollTimer"
  Private Const _i_boolACSActive As String = "boolACSActive"
  Private Const _i_ACSServer As String = "ACSServer"
  Private Const _i_boolPriorPoll As String = "boolPriorPoll"
  Private Const _i_pollIndex As String = "pollIndex"
  Private Const _i_brandId As String = "brandId"
  Private Const _i_maxLicences As String = "maxLicences"
  Private Const __i_pollCount As String = "pollCount"
  Private Const _i_validUntil As String = "validUntil"
  Private Const _i_Force As String = "Force"
  Private Const _i_boolForceDisplayName As String = "boolForceDisplayName"
  Private Const _i_boolForceUsername As String = "boolForceUsername"
  Private Const _i_boolForceAuthUsername As String = "boolForceAuthUsername"
  Private Const _i_boolForcePassword As String = "boolForcePassword"
  Private Const _i_fetchUrlSequence As String = "fetchUrlSequence"
  Private Const _i_setupVersion As String = "SetupVersion"
  '/ITEM KEYS
  'HEADERS
  Private _t_pageTitle, _t_addNew, _t_edit, _t_setActivated, _t_setDesactivated, _t_delete, _t_duplicate, _a_duplicate, _t_restore As String
  Private _t_remove, _a_delete, _a_remove As String
  Private _a_dataSaved, _t_noRecords As String
  Private _t_export, _a_export As String
  Private _t_sendMessage As String
  Private _a_schemeDuplicated As String
  Private _t_PollReload, _a_PollReload As String
  Private _h_active, _h_description, _h_phoneId As String
  Private _h_disablePoll, _h_pollTimer, _h_priorPoll, _h_pollIndex As String
  Private _h_brandId As String
  Private _h_ACSActive, _h_ACSServer As String
  Private _h_fetchUrlSequence As String
  Private _h_maxLicences, _h_validUntil As String
  Private _h_force, _h_forceDisplayName, _h_forceUsername, _h_forceAuthUsername, _h_forcePassword As String
  Private _h_setupVersion As String
  'ERRORS
  Private _e_checkInput As String
  Private _e_emptyDescription As String
  Private _e_emptyPhoneID As String
  Private _e_invalidmMaxLicences As String
  Private _e_invalidDate As String
  Private _e_existingDescription As String
  Private _e_existingPhoneId As String
  Private _e_emptyParams As String
  'SHOW DETAILS
  Private _t_params, _t_paramsEditor, _t_accounts, _t_logs, _t_contacts, _t_brandSetups, _t_pollStats, _t_echo As String
  Private _t_brandFiles, _t_activeScheme, _t_notActiveScheme As String
  Private _t_duplicateSchemesParams As String
  Private _t_duplicateSchemesParamsGroups As String
  Private _t_duplicateSchemesParamsGroupsAccounts As String
  Private _t_toggleBrand, _a_toggleBrand As String
  ''' <summary>
  ''' Loads session state, rights and the license, and computes the module flags. rGrid_Init calls
  ''' it, and the grid's Init runs before Page_Load, so Page_Load, LoadObjects and every grid event
  ''' can rely on these fields being set.
  ''' </summary>
  Private Sub _initPage()
    If _pageInitialized Then Exit Sub
    _pageInitialized = True
    ' A missing session object or an agent with an empty GUID leads to the redirect to the error
    ' page.
    Me.vars = Session("SessionVariables")
    If vars Is Nothing OrElse vars.agent.GUID = "" Then
      Response.Redirect("../../editor/builder/error.aspx")
    End If
    With vars.agent
      _rightShow = HelpersBrileVia.PageRights.HasRight(vars.agent, Consts.Rights.Scheme_Show)
      _rightEdit = HelpersBrileVia.PageRights.HasRight(vars.agent, Consts.Rights.Scheme_Edit)
      'test the access variables:
      HelpersBrileVia.PageRights.HasPageRights(vars.agent, _rightShow, _rightEdit, "You are not allowed to see this page!")
      ' The remaining flags derive from the license. _enableContacts controls the contacts column,
      ' and _enableACSProvisioning controls both ACS columns and whether rGridSave reads ACS
      ' values.
      _license = Application("Application_License")
      _IsWwwMyProvisioningSuperAdmin = HelpersAutoprov.Common.IsMelvaRexSuperAdmin(_license.customerGUID, vars.agent.AgentType)
      _enableContacts = HelpersAutoprov.XLicense.ModuleIsenabled(_license, HelpersAutoprov.XLicense.Enums.Modules.ibContacts)
      _enableACSProvisioning = HelpersAutoprov.XLicense.ModuleIsenabled(_license, HelpersAutoprov.XLicense.Enums.Modules.ibBlindTransfer)
      ' LoadLabels needs vars.Language, so it must come after the session object is loaded. The
      ' page title it sets depends on labels loaded here.
      LoadLabels()
      Helpers.Common.SetPageTitle(_t_pageTitle)
    End With
  End Sub

  ''' <summary>
  ''' LoadAjax and LoadJS run on every request, postbacks included. LoadObjects runs only on the
  ''' first request, and the dropdown and radio list items it adds are carried across postbacks by
  ''' ViewState.
  ''' </summary>
  Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    LoadAjax()
    If Not IsPostBack Then
      LoadObjects()
    End If
    LoadJS()
    Helpers.RadWindow.RegisterShowMessageEditor(True)
  End Sub

  ''' <summary>
  ''' Stores the possibly changed session object back, for example after btn_Brands_Click flips
  ''' vars.Brands or a save appends to agent.Schemes.
  ''' </summary>
  Protected Sub Page_Unload(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Unload
    If Me.vars IsNot Nothing Then
      Session("SessionVariables") = Me.vars
    End If
  End Sub

  ''' <summary>
  ''' Emits four client functions. getUrl maps a detail type code to a page URL, and getTitle maps
  ''' it to a title. showDetails opens a RadWindow using both. showDuplicateScheme fills the
  ''' duplicate dialog and opens it.
  ''' </summary>
  Private Sub LoadJS()
    Dim rWM_clientID, hid_reqArgs_ClientID As String
    Dim sb As New Text.StringBuilder
    Dim nl As String = Environment.NewLine
    ' Both controls are looked up on the master page. The RadWindowManager must already contain at
    ' least one window, because only the ClientID of Windows(0) is read.
    hid_reqArgs_ClientID = CType(Master.FindControl("hid_AjaxRequestArgs"), HiddenField).ClientID
    rWM_clientID = CType(Master.FindControl("rWinManager"), RadWindowManager).Windows(0).ClientID
    sb.Append(nl & "function getUrl(type, sid){")
    sb.Append(nl & "    var url = """";")
    ' Example: for type 1 and sid "abc" in a 1280-pixel-wide window, getUrl returns
    ' "../../editor/phone_params/params.aspx?sid=abc&top_width=1280".
    sb.AppendFormat(nl & "if (type=={0}) url = ""{1}"";", CInt(enuShowDetailTypes.params), "../../editor/phone_params/params.aspx")
    sb.AppendFormat(nl & "if (type=={0}) url = ""{1}"";", CInt(enuShowDetailTypes.paramsEditor), "../../editor/phone_params/paramsEditor.aspx")
    sb.AppendFormat(nl & "if (type=={0}) url = ""{1}"";", CInt(enuShowDetailTypes.accounts), "../../editor/phone_params/accounts.aspx")
    sb.AppendFormat(nl & "if (type=={0}) url = ""{1}"";", CInt(enuShowDetailTypes.contacts), "../../editor/phone_params/contacts.aspx")
    sb.AppendFormat(nl & "if (type=={0}) url = ""{1}"";", CInt(enuShowDetailTypes.logs), "../../editor/logs/logsScheme.aspx")
    sb.AppendFormat(nl & "if (type=={0}) url = ""{1}"";", CInt(enuShowDetailTypes.brandFiles), "../../editor/phone_params/brandFiles.aspx")
    sb.AppendFormat(nl & "if (type=={0}) url = ""{1}"";", CInt(enuShowDetailTypes.brandSetups), "../../editor/phone_params/brandSetup.aspx")
    sb.AppendFormat(nl & "if (type=={0}) url = ""{1}"";", CInt(enuShowDetailTypes.pollStats), "../../editor/phone_params/pollStats.aspx")
    ' The sid and the current browser width are appended for every type, including unmatched
    ' codes, whose url is then just the query string.
    sb.Append(nl & "    url = url + '?sid=' + sid + '&top_width=' + $(window).width();")
    sb.Append(nl & "    return url;")
    sb.Append(nl & "}")

    sb.Append(nl & "function getTitle(type, desc){")
    sb.Append(nl & "    var title = """";")
    sb.AppendFormat(nl & "if (type=={0}) title = ""Params"";", CInt(enuShowDetailTypes.params))
    sb.AppendFormat(nl & "if (type=={0}) title = ""Params editor"";", CInt(enuShowDetailTypes.paramsEditor))
    sb.AppendFormat(nl & "if (type=={0}) title = ""Groups/Accounts"";", CInt(enuShowDetailTypes.accounts))
    sb.AppendFormat(nl & "if (type=={0}) title = ""Contacts"";", CInt(enuShowDetailTypes.contacts))
    sb.AppendFormat(nl & "if (type=={0}) title = ""Logs"";", CInt(enuShowDetailTypes.logs))
    sb.AppendFormat(nl & "if (type=={0}) title = ""Brand files"";", CInt(enuShowDetailTypes.brandFiles))
    sb.AppendFormat(nl & "if (type=={0}) title = ""Setup builder"";", CInt(enuShowDetailTypes.brandSetups))
    sb.AppendFormat(nl & "if (type=={0}) title = ""Poll statistics"";", CInt(enuShowDetailTypes.pollStats))
    ' desc is inserted into the title markup as given. The row handlers built in
    ' rGridItemDataBound pass it already HTML-encoded.
    sb.Append(nl & "    title = ""<span class='subTitle2'>""+ title +""</span><span class='description2'>""+ desc +""</span>"";")
    sb.Append(nl & "    return title;")
    sb.Append(nl & "}")

    sb.Append(nl & "function showDetails(type, sid, desc){")
    ' The window is 60 pixels narrower than the browser, for example 1220 for a 1280-pixel window.
    ' Brand files and brand setups get a fixed width of 640 instead.
    sb.Append(nl & "    var width = $(window).width() - 60;")
    sb.AppendFormat(nl & "if (type=={0}) width = 640;", CInt(enuShowDetailTypes.brandFiles))
    sb.AppendFormat(nl & "if (type=={0}) width = 640;", CInt(enuShowDetailTypes.brandSetups))
    ' Writes the grid's UniqueID into the master page's AJAX-argument hidden field before the
    ' window opens, and passes the grid's jQuery element as the last argument to radWin_Open.
    sb.AppendFormat(nl & "$('#{0}').val('{1}');", hid_reqArgs_ClientID, rGrid.UniqueID)
    sb.AppendFormat(nl & "radWin_Open(getUrl(type, sid), getTitle(type, desc), width, null, $('#{0}'));", rGrid.ClientID)
    sb.Append(nl & "}")

    ' Puts the scheme GUID into hid_ExportSchemeGUID and its description into the dialog cell,
    ' then opens the dialog that LoadObjects registered. btn_DuplicateScheme_Click later reads the
    ' GUID back from that hidden field.
    sb.Append(nl & "function showDuplicateScheme(sid, desc){")
    sb.AppendFormat(nl & "  $('#{0}').val(sid);", hid_ExportSchemeGUID.ClientID)
    sb.AppendFormat(nl & "  $('#{0}').html(desc);", td_DuplicateSchemeDesc.ClientID)
    sb.AppendFormat(nl & "  $('#{0}').dialog('open')", tbl_DuplicateScheme.ClientID)
    sb.Append(nl & "}")

    HelpersBrileVia.Scripts.RegisterBlockHeader(sb.ToString, "")
  End Sub
  'Telerik AJAX SETTINGS:
  Private Sub LoadAjax()
    'Telerik_Ajax
    Dim AjaxManager As RadAjaxManager = CType(Master.FindControl("rAjaxManager"), RadAjaxManager)
    ' The grid is registered as both the initiator and the updated control of its own AJAX
    ' requests, showing the master page's loading panel.
    Dim AjaxLoadingPanel As RadAjaxLoadingPanel = CType(Master.FindControl("rAjaxLoadPanel"), RadAjaxLoadingPanel)
    AjaxManager.AjaxSettings.AddAjaxSetting(rGrid, rGrid, AjaxLoadingPanel)
    ' Names the client handler that the script below defines. The handler must be registered on
    ' every request, together with the setting.
    AjaxManager.ClientEvents.OnRequestStart = "rAjaxManager_OnRequestStart"
    Dim sb As New Text.StringBuilder
    sb.Append("function rAjaxManager_OnRequestStart(ajaxManager, eventArgs) {")
    ' Any request whose event target contains "COMMAND_Export" has AJAX disabled. The export's
    ' binary attachment then arrives as a normal response instead of an AJAX partial update.
    sb.AppendFormat("   if (eventArgs.get_eventTarget().indexOf('{0}') >= 0)", _commExport)
    sb.Append("             eventArgs.set_enableAjax(false);")
    sb.Append("}")
    HelpersBrileVia.Scripts.RegisterClientScriptBlock(sb.ToString, "")
  End Sub

  ''' <summary>
  ''' Loads every text by numeric index from the page's resource file, in the agent's language.
  ''' Index 1 of that file names a second resource file, from which SetGridStrings fills the shared
  ''' grid texts such as add, edit, delete and the no-records message.
  ''' </summary>
  Private Sub LoadLabels()
    Dim gridResFile As String
    Dim rsM = HelpersBrileVia.Resources.GetResourceManager(CInt(vars.Language))
    Dim resFile As String = "editor_builder_phone_params_schemes"
    Dim resKey As String
    resKey = ""
    gridResFile = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 1, False)
    HelpersBrileVia.Resources.SetGridStrings(rsM, gridResFile, _t_addNew, _t_edit, _t_duplicate, _a_duplicate, _t_delete, _a_delete, _t_restore, _t_remove, _a_remove, _t_setActivated, _t_setDesactivated, _a_dataSaved, _t_noRecords)

    ' Indices 2 and 10 to 28 supply the page title and the column headers, in the same order as
    ' the header fields.
    _t_pageTitle = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 2, True)
    _h_active = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 10, True)
    _h_description = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 11, True)
    _h_phoneId = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 12, True)
    _h_disablePoll = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 13, True)
    _h_pollTimer = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 14, True)
    _h_priorPoll = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 15, True)
    _h_pollIndex = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 16, True)
    _h_brandId = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 17, True)
    _h_ACSActive = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 18, True)
    _h_ACSServer = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 19, True)
    _h_maxLicences = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 20, True)
    _h_validUntil = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 21, True)
    _h_force = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 22, True)
    _h_forceDisplayName = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 23, True)
    _h_forceUsername = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 24, True)
    _h_forceAuthUsername = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 25, True)
    _h_forcePassword = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 26, True)
    _h_fetchUrlSequence = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 27, True)
    _h_setupVersion = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 28, True)

    ' Indices 31 to 60 supply the tooltips, alerts and validation messages. Indices 29, 30, 45, 46
    ' and 49 are not read here.
    _t_export = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 31, False)
    _a_export = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 32, False)
    _t_sendMessage = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 33, False)
    _t_PollReload = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 34, False)
    _a_PollReload = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 35, False)


    _a_schemeDuplicated = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 36, False)
    _e_checkInput = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 37, False)
    _e_emptyDescription = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 38, False)
    _e_emptyPhoneID = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 39, False)
    _e_existingDescription = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 40, False)
    _e_existingPhoneId = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 41, False)
    _e_emptyParams = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 42, False)
    _e_invalidDate = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 43, False)
    _e_invalidmMaxLicences = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 44, False)

    _t_toggleBrand = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 47, False)
    _a_toggleBrand = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 48, False)

    _t_params = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 50, False)
    _t_paramsEditor = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 51, False)
    _t_accounts = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 52, False)
    _t_contacts = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 53, False)
    _t_logs = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 54, False)
    _t_brandSetups = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 55, False)
    _t_brandFiles = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 56, False)
    _t_activeScheme = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 57, False)
    _t_notActiveScheme = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 58, False)
    _t_echo = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 59, False)
    _t_pollStats = HelpersBrileVia.Resources.GetString(rsM, resFile, resKey, 60, False)

    ' The three duplicate-mode labels are fixed English strings, not resource texts.
    _t_duplicateSchemesParams = "Schemes & params"
    _t_duplicateSchemesParamsGroups = "Schemes, params & groups"
    _t_duplicateSchemesParamsGroupsAccounts = "Schemes, params, groups & accounts"
  End Sub

  ''' <summary>
  ''' Runs only on the first request. It sets up the brand button, the alphabetical filter, the
  ''' agent filter dropdown and the duplicate dialog.
  ''' </summary>
  Private Sub LoadObjects()
    Dim dTable As DataTable
    setBrandButton()  'set brand button (depends on license and agent type)
    ' The alphaIndex query value is kept in a hidden field, which rGrid_NeedDataSource reads on
    ' every rebind.
    Me.hid_AlphaIndex.Value = Request.QueryString("alphaIndex")
    ' Only agent types below 2 get the agent filter, and only when at least one agent exists. The
    ' blank first item lets the user pick no agent, which posts an empty GUID.
    If CInt(vars.agent.AgentType) < 2 Then
      dTable = Queries2.Agents.GetAgents_NamesList
      If dTable.Rows.Count = 0 Then
        Me.td_agents.Visible = False
      Else
        Me.td_agents.Visible = True
        With Me.dd_Agents
          .AutoPostBack = True
          .DataSource = dTable
          .DataTextField = "Name"
          .DataValueField = _i_GUID
          .DataBind()
          .Items.Insert(0, New ListItem("", ""))
        End With
      End If
    Else
      Me.td_agents.Visible = False
    End If


    'Duplicate options:---------------------------------------------------------
    With Me.rad_DuplicateScheme
      .CellPadding = 0
      .CellSpacing = 0
      ' Option values are the numeric enum values, and the first option (Schemes_Params) is
      ' selected by default.
      .Items.Add(New ListItem(_t_duplicateSchemesParams, enuDuplicateSchemeMethod.Schemes_Params))
      .Items.Add(New ListItem(_t_duplicateSchemesParamsGroups, enuDuplicateSchemeMethod.Schemes_Params_Groups))
      .Items.Add(New ListItem(_t_duplicateSchemesParamsGroupsAccounts, enuDuplicateSchemeMethod.Schemes_Params_Groups_Accounts))
      .Items(0).Selected = True
    End With
    Me.btn_DuplicateScheme.ImageUrl = Consts.URLs.Images.Icons.x32.duplicate
    ' Registers the duplicate table as a jQuery UI dialog on the form. The client function
    ' showDuplicateScheme opens it.
    HelpersBrileVia.jQueryUI.RegisterDialogControl(Me.tbl_DuplicateScheme.ClientID, Me.Form.ClientID, _t_duplicate, 0, "")
  End Sub
  '_____________________________________________________________________________setBrandButton
  Private Sub setBrandButton()
    ' The brand-mode cell is visible only to superAdminGlobal agents on a branding-enabled
    ' license. The button's icon and tooltip below are still set whenever branding is enabled.
    Me.td_brands.Visible = Me._license.enableBranding And vars.agent.AgentType = HelpersBrileVia.Enums.AgentType.superAdminGlobal
    If Me._license.enableBranding Then
      ' vars.Brands decides whether the grid lists brand schemes or auto-provisioning schemes. The
      ' tooltip offers a switch to the other mode.
      If vars.Brands Then 'is a brand
        Me.btn_Brands.ImageUrl = Consts.URLs.Images.Icons.x16.brandX
        Me.btn_Brands.AlternateText = "Click to show auto-provisioning schemes"
      Else 'is not a brand
        Me.btn_Brands.ImageUrl = Consts.URLs.Images.Icons.x16.brand_
        Me.btn_Brands.AlternateText = "Click to show brand schemes"
      End If
    End If
  End Sub
  '______________________________________________________________________________btn_Brands_Click
  Protected Sub btn_Brands_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles btn_Brands.Click
    ' Flips the mode in the session object, which Page_Unload persists. Rebind calls
    ' NeedDataSource again with the new flag.
    vars.Brands = Not vars.Brands
    setBrandButton()
    rGrid.Rebind()
  End Sub

  '______________________________________________________________________________dd_Agents_SelectedIndexChanged
  Protected Sub dd_Agents_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles dd_Agents.SelectedIndexChanged
    ' Reads the posted selection straight from the form and keeps it in hid_AgentGUID.
    ' rGrid_NeedDataSource uses it as a filter only for super admins.
    Me.hid_AgentGUID.Value = Request.Form(dd_Agents.UniqueID)
    rGrid.Rebind()
  End Sub
  '______________________________________________________________________________btn_DuplicateScheme_Click
  Protected Sub btn_DuplicateScheme_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles btn_DuplicateScheme.Click
    ' Copies the scheme whose GUID showDuplicateScheme stored in hid_ExportSchemeGUID. The posted
    ' radio value selects how much is copied.
    Dim schemeGUID_to_dup, DuplicateScheme_Method As String
    Dim duplicateParams, duplicateAccounts As Boolean
    Dim newSchemeGUID As String = ""

    schemeGUID_to_dup = Request.Form(Me.hid_ExportSchemeGUID.UniqueID)
    ' Every non-empty string sorts after "", so the handler exits only when the posted GUID is
    ' empty or absent.
    If schemeGUID_to_dup <= "" Then Exit Sub
    duplicateParams = False
    duplicateAccounts = False


    ' Mapping of the posted value: "1" copies neither params nor accounts, "2" sets
    ' duplicateParams only, and "3" sets both flags. A value matching none leaves both flags
    ' False, the same as "1".
    DuplicateScheme_Method = Request.Form(Me.rad_DuplicateScheme.UniqueID)
    If DuplicateScheme_Method = CStr(enuDuplicateSchemeMethod.Schemes_Params) Then
      duplicateParams = False
      duplicateAccounts = False
    ElseIf DuplicateScheme_Method = CStr(enuDuplicateSchemeMethod.Schemes_Params_Groups) Then
      duplicateParams = True
      duplicateAccounts = False
    ElseIf DuplicateScheme_Method = CStr(enuDuplicateSchemeMethod.Schemes_Params_Groups_Accounts) Then
      duplicateParams = True
      duplicateAccounts = True
    End If
    ' newSchemeGUID is passed to the query and, after a successful copy, used as the new scheme's
    ' GUID.
    If Queries2.Schemes.duplicateScheme(schemeGUID_to_dup, newSchemeGUID, duplicateParams, duplicateAccounts) Then
      ' For superAdminLocal agents, the new GUID is appended to the agent's scheme list
      ' (vars.agent.Schemes), which is also passed to getSchemes. The whole list is then stored as
      ' one ";"-joined string.
      If vars.agent.AgentType = HelpersBrileVia.Enums.AgentType.superAdminLocal Then
        vars.agent.Schemes.Add(newSchemeGUID)
        Queries2.Agents.UpdateSchemes(vars.agent.GUID, HelpersBrileVia.Common.ArrayToString(vars.agent.Schemes, ";"))
      End If
      HelpersBrileVia.InfoBox.ShowInfobox(_a_schemeDuplicated, HelpersBrileVia.InfoBox.InfoBoxType.InfoBox_Info, 3)
    End If

    ' Clears the stored GUID so a later postback does not act on the same scheme, then rebinds to
    ' show the copy.
    Me.hid_ExportSchemeGUID.Value = ""
    rGrid.Rebind()
  End Sub

#Region "GRID:"
  ''' <summary>
  ''' Builds the grid's columns and master-table settings. Telerik needs them on every request, so
  ''' they are set in Init rather than in Page_Load. _initPage comes first because the rights and
  ''' license flags read here are set there.
  ''' </summary>
  Protected Sub rGrid_Init(ByVal sender As Object, ByVal e As EventArgs) Handles rGrid.Init
    _initPage()
    HelpersLanbeVia.RadGrid.SetGeneralSettings(rGrid, True, "Default", 0, 0)
    HelpersLanbeVia.Style.RadGrid.SetStyle_Autoprov()
    HelpersLanbeVia.RadGrid.ImgFolder = Consts.URLs.Images.FolderPath
    HelpersLanbeVia.RadGrid.ImgURLEdit = "ico16_edit.png"
    HelpersLanbeVia.RadGrid.ImgURLUpdate = "ico16_update.png"
    HelpersLanbeVia.RadGrid.ImgURLCancel = "ico16_cancel.png"
    ' Per-agent rights that decide which detail-link columns are visible. Logs and stats columns
    ' are always visible, whatever the Logs_Show right says.
    Dim rightParams = HelpersBrileVia.PageRights.HasRight(vars.agent, Consts.Rights.Params_Show)
    Dim rightParamsEditor = HelpersBrileVia.PageRights.HasRight(vars.agent, Consts.Rights.Params_Editor)
    Dim rightAccounts = HelpersBrileVia.PageRights.HasRight(vars.agent, Consts.Rights.Account_Show)
    Dim rightLogs = HelpersBrileVia.PageRights.HasRight(vars.agent, Consts.Rights.Logs_Show)
    Dim showBrandSetup = HelpersBrileVia.PageRights.HasRight(vars.agent, Consts.Rights.Software_Show)
    Dim ShowBrandFiles = HelpersBrileVia.PageRights.HasRight(vars.agent, Consts.Rights.BrandFile_Show)
    Dim showContacts As Boolean = _enableContacts And HelpersBrileVia.PageRights.HasRight(vars.agent, Consts.Rights.Contact_Show)
    Dim enablePollReload, enableBrands, allowFallbackURL, enableFetchUrlSequence As Boolean
    ' License switches: the poll-reload button, the disable-poll column and the brand column
    ' depend on these values.
    enablePollReload = _license.activatePollTimer
    allowFallbackURL = _license.allowDisablePolling
    ' Brands count as enabled only when the license lists more than one brand and the second one
    ' (index 1) is enabled. With a single brand, AndAlso skips the index and the result is False.
    enableBrands = (_license.Brands.Count > 1 AndAlso _license.Brands(1).Enabled)
    ' The fetch-URL sequence column appears when the server type is redirectOtherServer or when
    ' any fallback URL is set; > "" means non-empty.
    enableFetchUrlSequence = (_license.serverType = HelpersAutoprov.XLicense.Enums.ServerType.redirectOtherServer) Or _license.fallbackAutoprovURL > ""
    'Add columns _____________________________________________________________
    _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_commEdit, _rightEdit, 30, GridButtonColumnType.ImageButton, _t_edit))
    ' GUID and Deleted are never shown but must exist, because they are data keys and ItemCreated
    ' reads the Deleted key.
    _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_GUID, False, "", 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
    _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_Deleted, False, "", 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
    _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_ShowParams, rightParams, "", 16, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
    _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_ShowParamsEditor, rightParamsEditor, "", 16, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
    _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_ShowAccounts, rightAccounts, "", 16, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
    _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_ShowContacts, showContacts, "", 16, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
    _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_ShowLogs, True, "", 16, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
    _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_ShowBrandFiles, ShowBrandFiles, "", 16, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
    _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_ShowSetup, showBrandSetup, "", 16, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
    _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_ShowStats, True, "", 16, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
    ' The copy-GUID column is visible only with edit rights. In edit mode rGridItemDataBoundEdit
    ' swaps its editor for a copy button.
    _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_c_copyGUID, _rightEdit, "", 1, HorizontalAlign.NotSet, HorizontalAlign.Center))
    _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_boolActive, True, _h_active))
    _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_Description, True, _h_description, 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
    _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_phoneId, False, _h_phoneId, 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
    _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_boolDisablePoll, allowFallbackURL, _h_disablePoll))
    ' Dropdown columns bind to the lookup tables named by _dataMember*, using "value" as the
    ' stored value and "name" as the text.
    _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_pollTimer, True, _h_pollTimer, 1, _dataMemberPollTimer, "value", "name", HorizontalAlign.NotSet, HorizontalAlign.Right))
    _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_boolPriorPoll, True, _h_priorPoll))
    _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_pollIndex, True, _h_pollIndex, 1, _dataMemberPolls, "value", "name", HorizontalAlign.NotSet, HorizontalAlign.NotSet))
    _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_brandId, enableBrands, _h_brandId, 1, _dataMemberBrands, "value", "name", HorizontalAlign.NotSet, HorizontalAlign.NotSet))
    _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_commPollReload, enablePollReload, "", 1, GridButtonColumnType.ImageButton, _t_PollReload, _a_PollReload, "ico16_reload.png"))
    _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_commSendMessage, _rightEdit, "", 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
    _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_boolACSActive, _enableACSProvisioning, _h_ACSActive))
    _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_ACSServer, _enableACSProvisioning, _h_ACSServer, 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
    _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_maxLicences, True, _h_maxLicences, 0, HorizontalAlign.Center, HorizontalAlign.Center))
    _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_validUntil, True, _h_validUntil, 0, HorizontalAlign.Center, HorizontalAlign.Center))
    _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_Force, True, _h_force, 0, HorizontalAlign.Right, HorizontalAlign.NotSet))
    _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_boolForceDisplayName, True, _h_forceDisplayName))
    _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_boolForceUsername, True, _h_forceUsername))
    _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_boolForceAuthUsername, True, _h_forceAuthUsername))
    _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_boolForcePassword, True, _h_forcePassword))
    _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_fetchUrlSequence, enableFetchUrlSequence, _h_fetchUrlSequence, 1, _dataMemberFetchUrlSequences, "value", "name", HorizontalAlign.NotSet, HorizontalAlign.NotSet))
    _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_setupVersion, True, _h_setupVersion, 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
    ' The echo link column is shown only when the license enables echoes. The brand toggle column
    ' is shown only to agents flagged in _IsWwwMyProvisioningSuperAdmin.
    _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_commEcho, _license.enableXWCGEchos, "", 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
    _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_commToggleBrand, _IsWwwMyProvisioningSuperAdmin, "", 1, GridButtonColumnType.ImageButton, _t_toggleBrand, _a_toggleBrand, ""))
    _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_commDuplicate, _rightEdit, "", 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
    _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_commExport, True, "", 1, GridButtonColumnType.ImageButton, _t_export, _a_export, "ico16_export.png"))
    _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_commDelete, _rightEdit, "", 1, GridButtonColumnType.ImageButton, _t_delete, _a_delete, "ico16_delete.png"))
    _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_commRemove, _rightEdit, "", 1, GridButtonColumnType.ImageButton, _t_remove, _a_remove, "ico16_remove.png"))
    'to define styles of all columns
    HelpersLanbeVia.RadGrid.RenderTableView(rGrid.MasterTableView, _gridCols)
    'Build master table (parent table):
    With rGrid.MasterTableView
      ' Keys read back through DataKeyValues and GetKeyValue in ItemCreated, rGridItemDataBound,
      ' rGridItemDataBoundEdit and rGrid_ItemCommand.
      .DataKeyNames = New String() {_i_GUID, _i_phoneId, _i_Deleted}
      .DataMember = _dataMemberSchemes
      ' The command row with the add-new button appears only for agents with edit rights.
      .CommandItemDisplay = IIf(_rightEdit, GridCommandItemDisplay.Top, GridCommandItemDisplay.None)
      .EditFormSettings.ColumnNumber = 3
      ' In-place editing turns the row's own cells into editors. That is why
      ' rGridItemDataBoundEdit hides or replaces many of the default text boxes.
      .EditMode = GridEditMode.InPlace
      .AllowPaging = True
      .PagerStyle.Mode = GridPagerMode.NextPrevAndNumeric
      .PagerStyle.Position = GridPagerPosition.Top
    End With
  End Sub
  '--------------------------------------------------------------------------------------------rGrid_NeedDataSource
  Protected Sub rGrid_NeedDataSource(ByVal source As Object, ByVal e As GridNeedDataSourceEventArgs) Handles rGrid.NeedDataSource
    ' Here "super admin" means AgentType is at most superAdminGlobal, and only such agents get the
    ' agent filter from hid_AgentGUID. Other agents pass an empty GUID, and their own scheme list
    ' is passed as well.
    Dim selectedAgentGUID As String = ""
    Dim schemes As DataSet
    Dim superAdmin As Boolean = CInt(vars.agent.AgentType) <= HelpersBrileVia.Enums.AgentType.superAdminGlobal
    If superAdmin Then selectedAgentGUID = Me.hid_AgentGUID.Value
    schemes = Queries2.Schemes.getSchemes(superAdmin, vars.agent.Schemes, selectedAgentGUID, vars.Brands, _
                                          False, Me.hid_AlphaIndex.Value, _license.pollTimer, _license.Brands, vars.sys_softwareFolderPath)
    ' Returns a DataSet holding the Schemes table and the lookup tables. The page size is taken
    ' from session settings on every rebind.
    rGrid.DataSource = schemes
    rGrid.PageSize = vars.sys_recordsetCountSchemes
  End Sub

  ''' <summary>
  ''' Applies the styles from _gridCols only to columns of the schemes table.
  ''' </summary>
  Protected Sub rGrid_ColumnCreated(ByVal sender As Object, ByVal e As GridColumnCreatedEventArgs) Handles rGrid.ColumnCreated
    If e.OwnerTableView.DataMember = _dataMemberSchemes Then
      HelpersLanbeVia.RadGrid.RenderColumnCreated(_gridCols, e.OwnerTableView.Columns)
    End If
  End Sub

  ''' <summary>
  ''' ItemCreated runs on every request, postbacks included, so the button changes made here are in
  ''' place when the grid dispatches a command. A deleted row's delete button becomes a restore
  ''' button with _commRestore as its command; its attributes are cleared first. A row that is not
  ''' deleted has its remove button hidden, so remove is only offered for rows already marked
  ''' deleted.
  ''' </summary>
  Protected Sub rGrid_ItemCreated(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridItemEventArgs) Handles rGrid.ItemCreated
    If TypeOf e.Item Is GridCommandItem Then
      If e.Item.OwnerTableView.DataMember = _dataMemberSchemes Then
        HelpersLanbeVia.RadGrid.RenderCommandRow(CType(e.Item, GridCommandItem), _t_addNew, "", "ico32_add.png")
      End If
    ElseIf TypeOf e.Item Is GridDataItem Then
      Dim dItem As GridDataItem = CType(e.Item, GridDataItem)
      ' The insert row has ItemIndex -1 and has no data keys to read, so it is skipped.
      If dItem.ItemIndex > -1 Then
        If CBool(HelpersLanbeVia.RadGrid.GetKeyValue(dItem, _i_Deleted)) Then
          With CType(dItem(_commDelete).Controls(0), ImageButton)
            .Attributes.Clear()
            .ImageUrl = Consts.URLs.Images.Icons.x16.restore
            .CommandName = _commRestore
            .ToolTip = _t_restore
          End With
        Else
          With CType(dItem(_commRemove).Controls(0), ImageButton)
            .Visible = False
          End With
        End If
        ' In brand mode the toggle shows the brand_ icon; otherwise it shows brandX.
        With CType(dItem(_commToggleBrand).Controls(0), ImageButton)
          .ImageUrl = CType(IIf(vars.Brands, Consts.URLs.Images.Icons.x16.brand_, Consts.URLs.Images.Icons.x16.brandX), String)
        End With
      End If
    End If
  End Sub
  ''' <summary>
  ''' Edit and insert rows get editor set-up; display rows get links, formatting and computed cells.
  ''' </summary>
  Protected Sub rGrid_ItemDataBound(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridItemEventArgs) Handles rGrid.ItemDataBound
    If TypeOf e.Item Is GridDataItem Then
      Dim dItem As GridDataItem = CType(e.Item, GridDataItem)
      If dItem.IsInEditMode Then
        rGridItemDataBoundEdit(dItem)
      Else
        rGridItemDataBound(dItem)
      End If
    End If
  End Sub
  ''' <summary>
  ''' Fills the display cells of one row. These include the detail icons with onclick handlers, the
  ''' echo test link, duplicate and send-message handlers, licence and expiry formatting, the
  ''' default poll timer and the setup build version.
  ''' </summary>
  Private Sub rGridItemDataBound(ByVal dItem As GridDataItem)
    Dim schemeGUID As String = CStr(dItem.OwnerTableView.DataKeyValues(dItem.ItemIndex)(_i_GUID))
    Dim phoneId As String = CStr(dItem.OwnerTableView.DataKeyValues(dItem.ItemIndex)(_i_phoneId))
    Dim schemeDesc As String = dItem(_i_Description).Text
    ' A year of 1899 or earlier means no expiry date. rGridSave stores 31.12.1899 when the picker
    ' is left empty.
    Dim validUntil As Date = CType(dItem(_i_validUntil).Text, Date)
    Dim maxLicences = CInt(dItem(_i_maxLicences).Text)
    Dim pTimer As String
    ' An empty poll index, or one equal to the string form of Polls -1, is shown as a blank cell.
    If dItem(_i_pollIndex).Text = "" Or dItem(_i_pollIndex).Text = CType(-1, AutoprovConsts.Polls).ToString Then dItem(_i_pollIndex).Text = "&nbsp;"
    dItem(_i_Force).Text = "&nbsp;"
    dItem(_c_copyGUID).Text = "&nbsp;"
    Dim cb As CheckBox
    ' The stored disable-poll flag is displayed inverted. The edit editor inverts it too, and
    ' rGridSave inverts it back on save, so all three places must change together.
    If dItem(_i_boolDisablePoll).HasControls() AndAlso TypeOf dItem(_i_boolDisablePoll).Controls(0) Is CheckBox Then
      cb = CType(dItem(_i_boolDisablePoll).Controls(0), CheckBox)
      cb.Checked = Not cb.Checked
    End If
    ' The description is encoded three times. HTML encoding is needed because getTitle inserts it
    ' into markup; JavaScript encoding because it sits inside a single-quoted JS literal;
    ' attribute encoding because the handler is written into an HTML attribute. The browser undoes
    ' the attribute layer, and JavaScript undoes its own layer.
    Dim jsSchemeDesc As String = HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(HttpUtility.HtmlEncode(schemeDesc)))
    ' {{0}} survives this Format as a literal {0}. Each detail column later formats in its type
    ' code, for example "return showDetails(1, '<guid>', '<desc>')".
    Dim jsShowDetail As String = String.Format("return showDetails({{0}}, '{0}', '{1}')", schemeGUID, jsSchemeDesc)
    Dim jsDuplicateItem As String = String.Format("showDuplicateScheme('{0}', '{1}')", schemeGUID, jsSchemeDesc)
    Dim fetchUrlQS As New System.Text.StringBuilder     'query string
    Dim urlEcho As String
    Dim linkEcho As String

    '---XWCG URL build
    '---GLOBAL VARIABLES CODES
    HelpersAutoprov.Software.BuildFetchUrlQS(fetchUrlQS, AutoprovConsts.Software.FetchURL.Names.Base, AutoprovConsts.Software.FetchURL.Values.Base)
    HelpersAutoprov.Software.BuildFetchUrlQS(fetchUrlQS, AutoprovConsts.Software.FetchURL.Names.SipUserData, AutoprovConsts.Software.FetchURL.Values.SipUserData)
    HelpersAutoprov.Software.BuildFetchUrlQS(fetchUrlQS, AutoprovConsts.Software.FetchURL.Names.SipUserPwd, AutoprovConsts.Software.FetchURL.Values.SipUserPwd)
    ' Builds the echo query string from the global name/value constants and ends it with the
    ' "&echo" flag.
    fetchUrlQS.Append("&echo")
    '---BUILD URL
    urlEcho = _license.autoprovURL
    urlEcho &= "xwcg.aspx"
    urlEcho &= fetchUrlQS.ToString
    '---REPLACE TAGS
    urlEcho = urlEcho.Replace("%%winuser%%", HelpersAutoprov.HelpersNinjaTools.EncryptString("test_winuser", _license.saltKey))
    urlEcho = urlEcho.Replace("%%winworkgroup%%", HelpersAutoprov.HelpersNinjaTools.EncryptString("test_workgroup", _license.saltKey))
    urlEcho = urlEcho.Replace("%%windomain%%", HelpersAutoprov.HelpersNinjaTools.EncryptString("test_domain", _license.saltKey))
    urlEcho = urlEcho.Replace("%%wincomputername%%", HelpersAutoprov.HelpersNinjaTools.EncryptString("test_computername", _license.saltKey))
    urlEcho = urlEcho.Replace("%%winlocalip%%", HelpersAutoprov.HelpersNinjaTools.EncryptString("192.168.0.99", _license.saltKey))
    ' The license-id tag gets a fresh random GUID on each render. The %%tagstr%% tag gets this
    ' row's phone ID, so the echo request targets this scheme.
    urlEcho = urlEcho.Replace("%%license_id%%", HelpersAutoprov.HelpersNinjaTools.EncryptString(Guid.NewGuid.ToString, _license.saltKey))
    urlEcho = urlEcho.Replace("%%lcid%%", HelpersAutoprov.HelpersNinjaTools.EncryptString("1033", _license.saltKey))
    urlEcho = urlEcho.Replace("%%intusername%%", HelpersAutoprov.HelpersNinjaTools.EncryptString("test_intuser", _license.saltKey))
    urlEcho = urlEcho.Replace("%%intpassword%%", HelpersAutoprov.HelpersNinjaTools.EncryptString("test_intpass", _license.saltKey))
    urlEcho = urlEcho.Replace("%%userid%%", HelpersAutoprov.HelpersNinjaTools.EncryptString("test_user", _license.saltKey))
    urlEcho = urlEcho.Replace("%%authusername%%", HelpersAutoprov.HelpersNinjaTools.EncryptString("test_authuser", _license.saltKey))
    urlEcho = urlEcho.Replace("%%displayname%%", HelpersAutoprov.HelpersNinjaTools.EncryptString("test_display", _license.saltKey))
    urlEcho = urlEcho.Replace("%%password%%", HelpersAutoprov.HelpersNinjaTools.EncryptString("test_pass", _license.saltKey))
    urlEcho = urlEcho.Replace("%%tagstr%%", HelpersAutoprov.HelpersNinjaTools.EncryptString(phoneId, _license.saltKey))
    linkEcho = String.Format("<img src=""{0}"" alt=""{1}"" border=""0"" />", Consts.URLs.Images.Icons.x16.download, _t_echo)
    ' Each detail icon carries the shared handler with its own type code, so one click opens the
    ' matching page from getUrl.
    dItem(_i_ShowParams).Text = HelpersBrileVia.HTML.ImageTag(Consts.URLs.Images.Icons.x16.params, _t_params, String.Format(jsShowDetail, CInt(enuShowDetailTypes.params)), "")
    dItem(_i_ShowParamsEditor).Text = HelpersBrileVia.HTML.ImageTag(Consts.URLs.Images.Icons.x16.paramsEditor, _t_paramsEditor, String.Format(jsShowDetail, CInt(enuShowDetailTypes.paramsEditor)), "")
    dItem(_i_ShowAccounts).Text = HelpersBrileVia.HTML.ImageTag(Consts.URLs.Images.Icons.x16.accounts, _t_accounts, String.Format(jsShowDetail, CInt(enuShowDetailTypes.accounts)), "")
    dItem(_i_ShowContacts).Text = HelpersBrileVia.HTML.ImageTag(Consts.URLs.Images.Icons.x16.contacts, _t_contacts, String.Format(jsShowDetail, CInt(enuShowDetailTypes.contacts)), "")
    dItem(_i_ShowLogs).Text = HelpersBrileVia.HTML.ImageTag(Consts.URLs.Images.Icons.x16.logs, _t_logs, String.Format(jsShowDetail, CInt(enuShowDetailTypes.logs)), "")
    dItem(_i_ShowBrandFiles).Text = HelpersBrileVia.HTML.ImageTag(Consts.URLs.Images.Icons.x16.folder, _t_brandFiles, String.Format(jsShowDetail, CInt(enuShowDetailTypes.brandFiles)), "")
    dItem(_i_ShowSetup).Text = HelpersBrileVia.HTML.ImageTag(Consts.URLs.Images.Icons.x16.setup, _t_brandSetups, String.Format(jsShowDetail, CInt(enuShowDetailTypes.brandSetups)), "")
    dItem(_i_ShowStats).Text = HelpersBrileVia.HTML.ImageTag(Consts.URLs.Images.Icons.x16.stats, _t_pollStats, String.Format(jsShowDetail, CInt(enuShowDetailTypes.pollStats)), "")
    dItem(_commEcho).Text = HelpersBrileVia.HTML.LinkTag(urlEcho, linkEcho, "", HelpersBrileVia.HTML.LinkTarget.blank)
    dItem(_commDuplicate).Text = HelpersBrileVia.HTML.ImageTag(Consts.URLs.Images.Icons.x16.duplicate, _t_duplicate, jsDuplicateItem, "")

    ' Zero or negative licence counts are shown as the infinity sign, and rGridSave stores an
    ' empty entry as 0.
    If maxLicences > 0 Then
      dItem(_i_maxLicences).Text = CStr(maxLicences)
    Else
      dItem(_i_maxLicences).Text = "&infin;"
    End If
    ' A past expiry date gets the lbl_alert class. A sentinel year such as 1899 shows a blank
    ' cell.
    If validUntil.Year > 1899 Then
      dItem(_i_validUntil).Text = HelpersBrileVia.Common.FormatDate(validUntil, False)
      dItem(_i_validUntil).CssClass = CType(IIf(validUntil < Today, "lbl_alert", ""), String)
    Else
      dItem(_i_validUntil).Text = "&nbsp;"
    End If

    pTimer = dItem(_i_pollTimer).Text
    ' An empty poll timer shows the license default followed by a double-quote character, for
    ' example 300".
    If pTimer = "" Or pTimer = "&nbsp;" Then dItem(_i_pollTimer).Text = String.Format("{0}""", _license.pollTimer)

    'Show message-------------------------------------------------------------
    Dim jsShowMessage As String
    ' Six arguments fill the showMessageEditor call. The first two are inserted unquoted as
    ' JavaScript literals, and the rest are inserted inside single quotes.
    Dim msgArgs(5) As String
    msgArgs(0) = "false"
    msgArgs(1) = AutoprovConsts.MessageTypes.individualMessage
    msgArgs(2) = schemeGUID
    msgArgs(3) = ""
    msgArgs(4) = ""
    msgArgs(5) = schemeDesc
    jsShowMessage = String.Format("showMessageEditor({0}, {1}, '{2}', '{3}', '{4}', '{5}')", msgArgs)
    dItem(_commSendMessage).Text = HelpersBrileVia.HTML.ImageTag(Consts.URLs.Images.Icons.x16.sendMessage, _t_sendMessage, jsShowMessage, "")

    'Setup version:
    Helpers.BrandSetups.NoVersionInfoText = " ??? "
    Helpers.BrandSetups.VersionInfoFormat = "{0}/{1}"
    dItem(_i_setupVersion).Text = Helpers.BrandSetups.getBuildVersionNumber(vars.sys_softwareFolderPath, schemeGUID, True)

  End Sub

  ''' <summary>
  ''' Prepares the editors of an edit or insert row. It sets defaults for new rows and length limits
  ''' and input filters, and it swaps some editors for other controls. It replaces the link-only
  ''' columns' text boxes with icons or blanks, and it removes the command buttons that make no
  ''' sense while editing.
  ''' </summary>
  Private Sub rGridItemDataBoundEdit(ByVal dItem As GridDataItem)
    With dItem
      Dim schemeGUID As String
      ' For the licence field, "super admin" here means an agent type below superAdminLocal, a
      ' different threshold from the one in NeedDataSource.
      Dim superAdmin As Boolean = CInt(vars.agent.AgentType) < HelpersBrileVia.Enums.AgentType.superAdminLocal
      Dim schemeDesc As String
      'format cells
      For Each cell As TableCell In .Cells
        cell.Style.Add("vertical-align", "middle")
      Next cell
      schemeGUID = HelpersLanbeVia.RadGrid.GetKeyValue(dItem, _i_GUID)
      schemeDesc = ""
      dItem(_commEdit).Width = Unit.Pixel(35)
      With CType(dItem, Telerik.Web.UI.GridEditableItem).EditManager
        ' A new scheme (ItemIndex below 0) starts out active.
        If dItem.ItemIndex < 0 Then
          'New item
          CType(.GetColumnEditor(_i_boolActive), Telerik.Web.UI.GridCheckBoxColumnEditor).CheckBoxControl.Checked = True
        End If
        ' Inverted for the same reason as in display mode. rGridSave inverts the posted value
        ' back.
        With CType(.GetColumnEditor(_i_boolDisablePoll), Telerik.Web.UI.GridCheckBoxColumnEditor).CheckBoxControl
          .Checked = Not .Checked
        End With
        ' The copy-GUID text box is hidden and replaced by a button that carries the scheme GUID
        ' in its zclip_copy attribute. The startup script attaches the zclip plugin to every
        ' element with class zclip so that a click copies that attribute. The fixed script key
        ' makes it register once per response.
        With CType(.GetColumnEditor(_c_copyGUID), Telerik.Web.UI.GridTextBoxColumnEditor).TextBoxControl
          Dim upDiv As Web.UI.HtmlControls.HtmlGenericControl
          Dim btn_copyGUID As Web.UI.HtmlControls.HtmlGenericControl
          Dim sb As New Text.StringBuilder
          .Visible = False
          upDiv = New Web.UI.HtmlControls.HtmlGenericControl("div")
          btn_copyGUID = New Web.UI.HtmlControls.HtmlGenericControl("input")
          .Parent.Controls.Add(upDiv)
          upDiv.Style.Add("position", "relative")
          upDiv.Controls.Add(btn_copyGUID)
          btn_copyGUID.Attributes.Add("type", "button")
          btn_copyGUID.Attributes.Add("value", _i_GUID)
          btn_copyGUID.Attributes.Add("position", "relative")
          btn_copyGUID.Attributes.Add("class", "zclip")
          btn_copyGUID.Attributes.Add("zclip_copy", schemeGUID)
          btn_copyGUID.Style.Add("font-size", "80%")
          sb.AppendFormat("$('.{0}').each(function(){{", "zclip")
          sb.Append("var $this=$(this);")
          sb.AppendFormat("$(this).zclip({{copy:$this.attr('{0}')}})", "zclip_copy")
          sb.Append("});")
          Web.UI.ScriptManager.RegisterStartupScript(Me.Page, Me.Page.GetType, "js_zclip_copy", sb.ToString, True)

        End With
        ' The description is limited to 255 characters and gets the client-side input filter for
        ' parameter values.
        With CType(.GetColumnEditor(_i_Description), Telerik.Web.UI.GridTextBoxColumnEditor).TextBoxControl
          .Columns = 28
          .MaxLength = 255
          schemeDesc = .Text
          Helpers.Scripts.RegisterInputFilterAJAX(.ClientID, Helpers.Scripts.InputFilterType.schemeParamValue)
        End With
        With CType(.GetColumnEditor(_i_phoneId), Telerik.Web.UI.GridTextBoxColumnEditor).TextBoxControl
          .Columns = 32
          .MaxLength = 32
          ' New schemes get a generated 32-character phone ID, which matches the field's MaxLength
          ' of 32.
          If dItem.ItemIndex < 0 Then .Text = HelpersBrileVia.Common.NewGUID(32)
        End With
        With CType(.GetColumnEditor(_i_maxLicences), Telerik.Web.UI.GridTextBoxColumnEditor).TextBoxControl
          .Columns = 4
          .MaxLength = 6
          If dItem.ItemIndex < 0 Then
            .Text = ""
          Else
            ' A stored 0 is shown as an empty box, mirroring rGridSave, which turns an empty box
            ' into 0.
            Dim maxLicences As Integer = CInt(.Text)
            If maxLicences = 0 Then
              .Text = ""
            Else
              .Text = CStr(maxLicences)
            End If
          End If
          ' Only super admins get an integer-only input. Other agents see the value read-only with
          ' the disabled style.
          If superAdmin Then
            Helpers.Scripts.RegisterInputFilterAJAX(.ClientID, Helpers.Scripts.InputFilterType.IntegerNr)
          Else
            .ReadOnly = True
            .CssClass = "tBoxDisabled"
          End If
        End With
        ' The expiry text box is hidden and replaced by a RadDatePicker using the dd.MM.yyyy
        ' format. rGridSave reads the posted value by the item's UniqueID plus "$tBox_validUntil",
        ' so the picker's ID must stay "tBox_validUntil".
        With CType(.GetColumnEditor(_i_validUntil), Telerik.Web.UI.GridTextBoxColumnEditor).TextBoxControl
          Dim rDatePicker_validUntil As Telerik.Web.UI.RadDatePicker
          Dim validUntil As Date
          .Visible = False
          rDatePicker_validUntil = New Telerik.Web.UI.RadDatePicker
          .Parent.Controls.Add(rDatePicker_validUntil)
          rDatePicker_validUntil.ID = "tBox_validUntil"
          rDatePicker_validUntil.RegisterWithScriptManager = True
          rDatePicker_validUntil.Width = Unit.Pixel(90)
          rDatePicker_validUntil.DateInput.DateFormat = "dd.MM.yyyy"
          rDatePicker_validUntil.DateInput.DisplayDateFormat = "dd.MM.yyyy"
          If dItem.ItemIndex > -1 Then
            validUntil = CType(.Text, Date)
            ' Sentinel dates (year 1899 or earlier) leave the picker empty; insert rows also start
            ' empty.
            If validUntil.Year > 1899 Then rDatePicker_validUntil.SelectedDate = CDate(.Text)
          End If
          Dim sb As New Text.StringBuilder
          ' Style block for the picker's input, registered under the key cssRadDatePicker.
          sb.Append(".RadPicker .RadInput .riTextBox {")
          sb.Append("    color: black;")
          sb.Append("    border: solid 1px gray;")
          sb.Append("    background: #d4dbe3;")
          sb.Append("    font-size:11px;")
          sb.Append("    padding:3px 2px 3px 2px;")
          sb.Append("    -webkit-border-radius: 3px;")
          sb.Append("    -moz-border-radius: 3px;")
          sb.Append("    border-radius: 3px;")
          sb.Append("}")
          HelpersBrileVia.Styles.RegisterStyleBlock(sb, "cssRadDatePicker")
        End With

        ' In edit mode the detail-link columns show greyed icons (the underscore variants) in
        ' place of unused text boxes. The same pattern repeats for each detail column below.
        With CType(.GetColumnEditor(_i_ShowParams), Telerik.Web.UI.GridTextBoxColumnEditor).TextBoxControl
          Dim imgField As Image
          .Visible = False
          imgField = New Image
          imgField.ImageUrl = Consts.URLs.Images.Icons.x16.params_
          .Parent.Controls.Add(imgField)
        End With
        With CType(.GetColumnEditor(_i_ShowParamsEditor), Telerik.Web.UI.GridTextBoxColumnEditor).TextBoxControl
          Dim imgField As Image
          .Visible = False
          imgField = New Image
          imgField.ImageUrl = Consts.URLs.Images.Icons.x16.paramsEditor_
          .Parent.Controls.Add(imgField)
        End With
        With CType(.GetColumnEditor(_i_ShowAccounts), Telerik.Web.UI.GridTextBoxColumnEditor).TextBoxControl
          Dim imgField As Image
          .Visible = False
          imgField = New Image
          imgField.ImageUrl = Consts.URLs.Images.Icons.x16.accounts_
          .Parent.Controls.Add(imgField)
        End With
        With CType(.GetColumnEditor(_i_ShowContacts), Telerik.Web.UI.GridTextBoxColumnEditor).TextBoxControl
          Dim imgField As Image
          .Visible = False
          imgField = New Image
          imgField.ImageUrl = Consts.URLs.Images.Icons.x16.contacts_
          .Parent.Controls.Add(imgField)
        End With
        With CType(.GetColumnEditor(_i_ShowLogs), Telerik.Web.UI.GridTextBoxColumnEditor).TextBoxControl
          Dim imgField As Image
          .Visible = False
          imgField = New Image
          imgField.ImageUrl = Consts.URLs.Images.Icons.x16.logs_
          .Parent.Controls.Add(imgField)
        End With
        With CType(.GetColumnEditor(_i_ShowBrandFiles), Telerik.Web.UI.GridTextBoxColumnEditor).TextBoxControl
          Dim imgField As Image
          .Visible = False
          imgField = New Image
          imgField.ImageUrl = Consts.URLs.Images.Icons.x16.folder_
          .Parent.Controls.Add(imgField)
        End With
        With CType(.GetColumnEditor(_i_ShowSetup), Telerik.Web.UI.GridTextBoxColumnEditor).TextBoxControl
          Dim imgField As Image
          .Visible = False
          imgField = New Image
          imgField.ImageUrl = Consts.URLs.Images.Icons.x16.setup_
          .Parent.Controls.Add(imgField)
        End With
        With CType(.GetColumnEditor(_i_ShowStats), Telerik.Web.UI.GridTextBoxColumnEditor).TextBoxControl
          Dim imgField As Image
          .Visible = False
          imgField = New Image
          imgField.ImageUrl = Consts.URLs.Images.Icons.x16.stats_
          .Parent.Controls.Add(imgField)
        End With
        ' Columns with nothing to edit get a blank literal in place of their text box.
        With CType(.GetColumnEditor(_i_Force), Telerik.Web.UI.GridTextBoxColumnEditor).TextBoxControl
          .Visible = False
          .Parent.Controls.Add(Helpers.Common.ctrl_addLiteral("&nbsp;"))
        End With
        With CType(.GetColumnEditor(_i_setupVersion), Telerik.Web.UI.GridTextBoxColumnEditor).TextBoxControl
          .Visible = False
          .Parent.Controls.Add(Helpers.Common.ctrl_addLiteral("&nbsp;"))
        End With
        With CType(.GetColumnEditor(_commEcho), Telerik.Web.UI.GridTextBoxColumnEditor).TextBoxControl
          .Visible = False
          .Parent.Controls.Add(Helpers.Common.ctrl_addLiteral("&nbsp;"))
        End With
        With CType(.GetColumnEditor(_commDuplicate), Telerik.Web.UI.GridTextBoxColumnEditor).TextBoxControl
          .Visible = False
          .Parent.Controls.Add(Helpers.Common.ctrl_addLiteral("&nbsp;"))
        End With
        With CType(.GetColumnEditor(_commSendMessage), Telerik.Web.UI.GridTextBoxColumnEditor).TextBoxControl
          .Visible = False
          .Parent.Controls.Add(Helpers.Common.ctrl_addLiteral("&nbsp;"))
        End With
      End With
      'Hide commands
      dItem(_commPollReload).Controls.Clear()
      dItem(_commPollReload).CssClass = ""
      dItem(_commExport).Controls.Clear()
      dItem(_commExport).CssClass = ""
      dItem(_commDelete).Controls.Clear()
      dItem(_commDelete).CssClass = ""
      dItem(_commRemove).Controls.Clear()
      dItem(_commRemove).CssClass = ""
    End With
  End Sub
  '--------------------------------------------------------------------------------------------rGrid_ItemCommand
  Protected Sub rGrid_ItemCommand(ByVal source As Object, ByVal e As GridCommandEventArgs) Handles rGrid.ItemCommand
    Dim schemeGUID As String = ""
    Dim performRebind As Boolean = False
    If e.Item IsNot Nothing AndAlso e.Item.ItemIndex > -1 Then
      schemeGUID = CStr(e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex)(_i_GUID))
    End If
    Select Case e.CommandName
      Case RadGrid.InitInsertCommandName
        ' Opening the insert form closes any rows in edit mode, so only one editor is open at a
        ' time.
        CType(e.Item.OwnerTableView, GridTableView).OwnerGrid.EditIndexes.Clear()
      Case _commEdit
        ' Starting an edit cancels a pending insert.
        e.Item.OwnerTableView.IsItemInserted = False
      Case RadGrid.PerformInsertCommandName, RadGrid.UpdateCommandName
        ' Without edit rights the save is dropped with no message and no rebind.
        If Not _rightEdit Then Exit Sub
        Dim errors As New ArrayList
        rGridSave(schemeGUID, e.Item, errors)
        ' Any validation error cancels the command. The editor then stays open with the user's
        ' input, and all messages are shown together.
        performRebind = (errors.Count = 0)
        If errors.Count > 0 Then
          e.Canceled = True
          HelpersBrileVia.InfoBox.ShowInfobox(HelpersBrileVia.Common.ArrayToString(errors, "<br>"), HelpersBrileVia.InfoBox.InfoBoxType.InfoBox_Error, 0)
        End If
      Case _commPollReload
        ' Poll reload marks the scheme for reload and notifies the autoprov service. No rebind
        ' follows, so the notification is sent only once here.
        Queries2.Polling.SetReloadPoll(schemeGUID, "", "", _license.pollTimer)
        HelpersBrileVia.InfoBox.ShowInfobox(_a_PollReload, HelpersBrileVia.InfoBox.InfoBoxType.InfoBox_Info, 3)
        HelpersAutoprov.Services.ReloadAutoprovAppicationData(_license.autoprovURL, HelpersAutoprov.Services.Service.reload_poll_data)
      ' Duplication runs through the dialog and btn_DuplicateScheme_Click, not through this
      ' command.
      Case _commDuplicate
        'the duplication is now submited by another btn_duplicate button
      Case _commExport
        ' Export fills a DataSet with the scheme, serializes it with a fixed key and sends it as a
        ' file attachment. desc stays empty, so names look like
        ' export_scheme__<yyyyMMdd_HHmmss>.bin. This needs the full postback set up in LoadAjax.
        Dim desc, fileName As String
        Dim ds As New DataSet
        Dim bytes() As Byte
        desc = ""
        'Describe file:
        Queries2.ImportExport.ExportSchemes(ds, schemeGUID)
        'default on brand file:
        bytes = HelpersBrileVia.Data.SerializeDataset(ds, True, "YOUR_EXPORT_KEY_PLACEHOLDER")
        'export file:
        If bytes.Length > 0 Then
          fileName = String.Format("export_scheme_{0}_{1}.bin", desc, Format(Now, "yyyyMMdd_HHmmss"))
          HelpersBrileVia.HTTP.ResponseBYTE(bytes, fileName, HelpersBrileVia.HTTP.ResponseType.Attachement, False)
        End If
      Case _commToggleBrand
        ' The brand toggle rebinds only when the query reports success.
        performRebind = Queries2.Schemes.ToggleIsBrand(schemeGUID)
      Case _commDelete
        ' AndAlso skips the query entirely when the agent lacks edit rights. Delete and restore
        ' only mark the row; remove goes through RemoveScheme.
        performRebind = _rightEdit AndAlso Queries2.Common.SetAsDeleted(AutoprovConsts.dbTables.ninja_schemes, schemeGUID, _i_GUID)
      Case _commRestore
        performRebind = _rightEdit AndAlso Queries2.Common.SetAsRestored(AutoprovConsts.dbTables.ninja_schemes, schemeGUID, _i_GUID)
      Case _commRemove
        performRebind = _rightEdit AndAlso Queries2.Schemes.RemoveScheme(schemeGUID)
    End Select

    ' After any change that triggers a rebind, the service is asked to reload poll data and then
    ' profiles. Each success appends a line to the saved message. LoadLabels reloads _a_dataSaved
    ' on every request, so these appends do not pile up across requests.
    If performRebind Then
      CType(e.Item.OwnerTableView, GridTableView).OwnerGrid.Rebind()
      If HelpersAutoprov.Services.ReloadAutoprovAppicationData(_license.autoprovURL, HelpersAutoprov.Services.Service.reload_poll_data) Then
        _a_dataSaved &= "<br>Poll data reloaded... OK"
      End If
      If HelpersAutoprov.Services.ReloadAutoprovAppicationData(_license.autoprovURL, HelpersAutoprov.Services.Service.reload_profiles) Then
        _a_dataSaved &= "<br>Profiles reloaded... OK"
      End If
      HelpersBrileVia.InfoBox.ShowInfobox(_a_dataSaved, HelpersBrileVia.InfoBox.InfoBoxType.InfoBox_Info, 3)
    End If
  End Sub

  ''' <summary>
  ''' Validates and saves the edited or inserted row. Editor values are extracted into a Hashtable
  ''' keyed by column name, converted to the integer flags and typed values the save query takes,
  ''' and errors are collected into the caller's list.
  ''' </summary>
  Private Sub rGridSave(ByVal schemeGUID As String, ByVal gItem As GridItem, ByRef errors As ArrayList)

    Dim tablesave As New Hashtable
    Dim maxLicences As Integer
    gItem.OwnerTableView.ExtractValuesFromItem(tablesave, CType(gItem, GridEditableItem))
    Dim isBrand As Integer = 0
    ' The scheme is saved as a brand only when the license enables branding and the page is in
    ' brand mode.
    If _license.enableBranding And vars.Brands Then isBrand = 1
    ' An insert (empty GUID) gets a new 32-character GUID here.
    If schemeGUID = "" Then schemeGUID = HelpersBrileVia.Common.NewGUID(32)
    Dim schemeDesc As String = CStr(tablesave(_i_Description))
    Dim phoneId As String = CStr(tablesave(_i_phoneId))
    Dim boolActive As Integer = CInt(IIf(tablesave(_i_boolActive), 1, 0))
    Dim boolPriorPoll As Integer = CInt(IIf(tablesave(_i_boolPriorPoll), 1, 0))
    ' Dropdown values for poll index, brand and fetch-URL sequence are converted with CInt.
    Dim pollIndex As AutoprovConsts.Polls = CType(CInt(tablesave(_i_pollIndex)), AutoprovConsts.Polls)
    Dim validUntil As Date
    Dim brandId As Integer = CInt(tablesave(_i_brandId))
    Dim boolForceDisplayName, boolForceUsername, boolForceAuthUsername, boolForcePassword As Integer
    Dim fetchUrlSequence As Integer
    boolForceDisplayName = CInt(IIf(tablesave(_i_boolForceDisplayName), 1, 0))
    boolForceUsername = CInt(IIf(tablesave(_i_boolForceUsername), 1, 0))
    boolForceAuthUsername = CInt(IIf(tablesave(_i_boolForceAuthUsername), 1, 0))
    boolForcePassword = CInt(IIf(tablesave(_i_boolForcePassword), 1, 0))
    fetchUrlSequence = CInt(tablesave(_i_fetchUrlSequence))
    Dim s_maxLicences As String = CStr(tablesave(_i_maxLicences))

    'optional fields
    Dim boolDisablePoll As Integer = 0
    Dim pollTimer As Integer
    Dim boolACSActive As Integer = 0
    Dim ACSServer As String = ""
    ' The posted checkbox is inverted back, so a checked box stores 0. Without the license option
    ' the flag is always 0.
    If _license.allowDisablePolling Then
      boolDisablePoll = CInt(IIf(tablesave(_i_boolDisablePoll), 0, 1))
    End If
    pollTimer = CInt(tablesave(_i_pollTimer))
    ' ACS values are read only when ACS provisioning is enabled; otherwise they are saved as 0 and
    ' "".
    If _enableACSProvisioning Then
      boolACSActive = CInt(IIf(tablesave(_i_boolACSActive), 1, 0))
      ACSServer = CStr(tablesave(_i_ACSServer))
    End If

    ' Defaults: 0 licences (shown as infinity) and 31.12.1899 (shown as no date).
    maxLicences = 0
    validUntil = New Date(1899, 12, 31)
    If schemeDesc = "" Then errors.Add(_e_emptyDescription)
    ' Non-empty input must parse as an integer. For example "25" gives 25, while "abc" adds the
    ' invalid-licences error and leaves 0.
    If s_maxLicences > "" Then
      Try
        maxLicences = CInt(s_maxLicences)
      Catch
        errors.Add(_e_invalidmMaxLicences)
      End Try
    End If
    ' The date is read from the raw posted picker value. An empty or unparseable value makes CDate
    ' throw, and the empty Catch keeps the 31.12.1899 sentinel.
    Try
      Dim uRC As New Telerik.Web.UI.RadCalendar
      uRC.SelectedDate = CDate(Request.Form(gItem.UniqueID & "$tBox_validUntil"))
      validUntil = uRC.SelectedDate
    Catch
    End Try
    If phoneId = "" Then errors.Add(_e_emptyPhoneID)
    ' Description and phone ID must each be unique in ninja_schemes. Both checks run even when
    ' earlier errors exist, so every message is shown at once.
    If Queries2.Common.ExistingValue(schemeGUID, AutoprovConsts.dbTables.ninja_schemes, _i_Description, schemeDesc, GetType(String)) Then
      errors.Add(_e_existingDescription)
    End If
    If Queries2.Common.ExistingValue(schemeGUID, AutoprovConsts.dbTables.ninja_schemes, _i_phoneId, phoneId, GetType(String)) Then
      errors.Add(_e_existingPhoneId)
    End If
    If errors.Count = 0 Then
      ' The save query runs only with no errors, and the grid rebinds only after that.
      If Queries2.Schemes.Save(schemeGUID, schemeDesc, boolActive, isBrand, phoneId, boolDisablePoll, pollTimer, boolPriorPoll, pollIndex, brandId,
                               boolACSActive, ACSServer, maxLicences, validUntil,
                               boolForceDisplayName, boolForceUsername, boolForceAuthUsername, boolForcePassword, fetchUrlSequence, 0, False) Then

        ' After a successful save, a superAdminLocal agent gets schemeGUID appended to their
        ' scheme list, and the list is stored again as a ";"-joined string.
        If vars.agent.AgentType = HelpersBrileVia.Enums.AgentType.superAdminLocal Then
          vars.agent.Schemes.Add(schemeGUID)
          Queries2.Agents.UpdateSchemes(vars.agent.GUID, HelpersBrileVia.Common.ArrayToString(vars.agent.Schemes, ";"))
        End If
      End If
    End If
  End Sub

#End Region

End Class
