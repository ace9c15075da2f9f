Imports HelpersBrileVia, HelpersBrileVia.PageRights, HelpersLanbeVia, HelpersLanbeVia.RadGrid
Imports System.IO, System.Net, System.Text
Imports System.Web.UI, System.Web.UI.WebControls

Partial Class editor_system_software
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region " *** PUBLIC VARS *** "
    ''' <summary>
    ''' Per-session state loaded from the session in _initPage and written back in Page_Unload; it
    ''' holds the agent, whose type, rights and schemes drive the whole page, and the language used
    ''' to load labels.
    ''' </summary>
    Protected vars As SessionVars
#End Region
#Region " *** PRIVATE VARS *** "
    ''' <summary>
    ''' Guard that makes _initPage run once per request, although both Page_Init and each grid's
    ''' Init call it.
    ''' </summary>
    Private _pageInitialized As Boolean = False
    ''' <summary>
    ''' Rights of the current agent for this page. _rightEdit also controls whether the update panel
    ''' is shown, whether grid rows can be selected or deleted and which client-side click handlers
    ''' the setup button gets.
    ''' </summary>
    Private _rightShow, _rightEdit As Boolean
    Private _rAjaxManager As Telerik.Web.UI.RadAjaxManager
    Private _rAjaxLoadPanel As Telerik.Web.UI.RadAjaxLoadingPanel
    ''' <summary>
    ''' License from application state; its Brands list (index 0 and, if enabled, index 1),
    ''' licenseDate and enableBranding flag are read throughout the page.
    ''' </summary>
    Private _license As HelpersAutoprov.XLicense.Lic
    ''' <summary>
    ''' True only when the license has at least two brands and the second is enabled with a positive
    ''' ID; every brand-1 branch except the brand-1 update click handler checks it before touching
    ''' Brands(1).
    ''' </summary>
    Private _enableBrand1 As Boolean
    ''' <summary>
    ''' Set by GenerateSoftware only when generation finishes without an error text; GridItemCommand
    ''' reads it afterwards to decide whether to show the success message.
    ''' </summary>
    Private _softwareGenerated As Boolean = False
#End Region
#Region " *** LANGUAGE STRINGS *** "
    Private _t_addNew, _t_edit As String
    Private _t_setActivated, _t_setDesactivated, _t_delete, _t_restore, _t_remove, _a_delete, _a_remove, _a_dataSaved, _t_noRecords As String
    Private _t_pageTitle As String
    Private _t_downloadInfoEnabled, _t_downloadInfoDisabled, _t_downloadInfoDisabledLicence As String
    Private _t_updateSuccessful As String
    Private _a_selectScheme, _a_noSchemeFound, _a_updateSoftware, _a_noSoftwareFound, _a_softwareGeneratedFormat As String
    Private _t_select, _t_setup As String
    Private _t_formatEmptyDownloadFrom, _t_formatCouldNotSaveFileOn As String
    Private _t_downloadTemplateNotEnabledDueToLicenseDate, _t_downloadTemplateNotEnabledDueToLicenseDate2 As String
    Private _t_formatFileInfoLocal, _t_formatFileInfoOnline, _t_formatFileInfoActualSoftware As String
    Private _t_dialogOK, _t_dialogCancel As String
#End Region
#Region " *** GRID VARS *** "
    'constant
    Private Const _divHolderWidth As Integer = 450
    ''' <summary>
    ''' The scroll width is 20 pixels narrower than the grid, which leaves room for the vertical
    ''' scrollbar once GridNeedDataSource finds more than eight rows.
    ''' </summary>
    Private Const _gridWidth As Integer = 448, _gridHeight As Integer = 240, _gridWidthScroll As Integer = 428
    'cols
    Private _gridCols0 As List(Of RadGrid.GridColumn),
            _gridCols1 As List(Of RadGrid.GridColumn)
    ''' <summary>
    ''' Column names shared by the grid's column definitions, its DataKeyNames and the DataTable
    ''' built in GridNeedDataSource; renaming one must be done in all three.
    ''' </summary>
    Private Const _i_path As String = "Path", _i_name As String = "Name",
                  _i_version As String = "Version", _i_build As String = "Build"
    ''' <summary>
    ''' Command names double as column unique names, so GridPreRender and ItemDataBound find the
    ''' button cells with them and GridItemCommand dispatches on them.
    ''' </summary>
    Private Const _c_select As String = "COMMAND_Select", _c_setup As String = "COMMAND_Setup", _c_delete As String = "COMMAND_Delete"
#End Region

    ''' <summary>
    ''' Idempotent setup: loads session vars, rights, license and labels. Grid Init events fire
    ''' before the page's Init in the ASP.NET life cycle, so GridInit calls this too, and the labels
    ''' and rights are ready before the columns are built.
    ''' </summary>
    Private Sub _initPage()
        If _pageInitialized Then Exit Sub
        _pageInitialized = True
        vars = CType(Session("SessionVariables"), SessionVars)
        ' A missing session or an agent without a GUID sends the request to the error page before
        ' anything below reads vars.agent.
        If vars Is Nothing OrElse vars.agent.GUID = "" Then Response.Redirect("../../editor/builder/error.aspx")
        'agent rights
        _rightShow = HasRight(vars.agent, Consts.Rights.Software_Show)
        _rightEdit = HasRight(vars.agent, Consts.Rights.Software_Edit)
        ' Takes both rights and a message; whether it redirects or throws when access is denied is
        ' decided inside HasPageRights.
        HasPageRights(vars.agent, _rightShow, _rightEdit, "You are not allowed to see this page!")
        'license
        _license = CType(Application("Application_License"), HelpersAutoprov.XLicense.Lic)
        ' AndAlso short-circuits, so Brands(1) is not indexed when the license has a single brand.
        _enableBrand1 = _license.Brands.Count > 1 AndAlso _license.Brands(1).Enabled AndAlso _license.Brands(1).BrandID > 0
        LoadLabels()
        Helpers.Common.SetPageTitle(_t_pageTitle)
        ' Compares the agent type with the reseller value by enum order, so only types ordered
        ' below reseller see the update panel; LoadObjects hides it again when the agent lacks the
        ' edit right.
        div_updateSoftware.Visible = (vars.agent.AgentType < AutoprovConsts.Intern.AgentType.reseller)
    End Sub

#Region " *** PAGE EVENTS *** "
    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        _initPage()
    End Sub
    ''' <summary>
    ''' Ajax settings and the client script are registered on every request, but dropdowns, version
    ''' info and template paths are loaded only on the first GET, or again after a successful
    ''' update.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        LoadAjax()
        If Not (IsPostBack) Then LoadObjects()
        LoadJS()
    End Sub
    ''' <summary>
    ''' Writes the possibly modified session object back so the next request sees the same instance
    ''' under the same key.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        If Not (vars Is Nothing) Then Session("SessionVariables") = vars
    End Sub
#End Region
#Region " *** PAGE METHODS *** "
    ''' <summary>
    ''' Fills every label and message field from the resource group of this page in the agent's
    ''' language. It must run before GridInit and LoadJS, which embed these strings in columns and
    ''' script.
    ''' </summary>
    Private Sub LoadLabels()
        Dim _s As String, _sGroup As String = ""
        Dim rm As System.Resources.ResourceManager = HelpersBrileVia.Resources.GetResourceManager(vars.Language)
        _sGroup = "editor_builder_system_software"
        Dim _sSubGroup As String = ""
        ' Resource entry 1 seeds the shared grid strings; the numeric IDs below select entries
        ' within the page's resource group.
        _s = HelpersBrileVia.Resources.GetString(rm, _sGroup, _sSubGroup, 1, False)
        'grid labels
        HelpersBrileVia.Resources.SetGridStrings(rm, _s, _t_addNew, _t_edit, "", "", _t_delete, _a_delete, _t_restore, _t_remove, _a_remove,
                        _t_setActivated, _t_setDesactivated, _a_dataSaved, _t_noRecords)
        'general labels
        _t_dialogOK = HelpersBrileVia.Resources.GetGeneralString(rm, HelpersBrileVia.Resources.GeneralStrings.OK, "", True)
        _t_dialogCancel = HelpersBrileVia.Resources.GetGeneralString(rm, HelpersBrileVia.Resources.GeneralStrings.Cancel, "", True)
        'page labels
        _t_pageTitle = HelpersBrileVia.Resources.GetString(rm, _sGroup, _sSubGroup, 2, True)
        HelpersBrileVia.Resources.GetControlString(rm, _sGroup, _sSubGroup, True, lbl_brand0_info)
        HelpersBrileVia.Resources.GetControlString(rm, _sGroup, _sSubGroup, True, lbl_brand1_info)
        HelpersBrileVia.Resources.GetControlString(rm, _sGroup, _sSubGroup, True, lbl_brand0_scheme)
        HelpersBrileVia.Resources.GetControlString(rm, _sGroup, _sSubGroup, True, lbl_brand1_scheme)
        _t_downloadInfoEnabled = HelpersBrileVia.Resources.GetString(rm, _sGroup, _sSubGroup, 4, True)
        _t_downloadInfoDisabled = HelpersBrileVia.Resources.GetString(rm, _sGroup, _sSubGroup, 5, True)
        _t_downloadInfoDisabledLicence = HelpersBrileVia.Resources.GetString(rm, _sGroup, _sSubGroup, 6, True)
        _a_updateSoftware = HelpersBrileVia.Resources.GetString(rm, _sGroup, _sSubGroup, 7, False)
        _a_noSchemeFound = HelpersBrileVia.Resources.GetString(rm, _sGroup, _sSubGroup, 8, True)
        _t_updateSuccessful = HelpersBrileVia.Resources.GetString(rm, _sGroup, _sSubGroup, 9, True)
        _a_noSoftwareFound = HelpersBrileVia.Resources.GetString(rm, _sGroup, _sSubGroup, 10, True)
        _a_selectScheme = HelpersBrileVia.Resources.GetString(rm, _sGroup, _sSubGroup, 11, True)
        _a_softwareGeneratedFormat = HelpersBrileVia.Resources.GetString(rm, _sGroup, _sSubGroup, 14, True)
        'section: LoadGrid
        _t_select = HelpersBrileVia.Resources.GetString(rm, _sGroup, _sSubGroup, 15, True)
        _t_setup = HelpersBrileVia.Resources.GetString(rm, _sGroup, _sSubGroup, 16, False)
        'rest
        _t_formatEmptyDownloadFrom = HelpersBrileVia.Resources.GetString(rm, _sGroup, _sSubGroup, 21, False)
        _t_formatCouldNotSaveFileOn = HelpersBrileVia.Resources.GetString(rm, _sGroup, _sSubGroup, 22, False)
        _t_downloadTemplateNotEnabledDueToLicenseDate = HelpersBrileVia.Resources.GetString(rm, _sGroup, _sSubGroup, 31, False)
        _t_downloadTemplateNotEnabledDueToLicenseDate2 = HelpersBrileVia.Resources.GetString(rm, _sGroup, _sSubGroup, 32, False)
        _t_formatFileInfoLocal = HelpersBrileVia.Resources.GetString(rm, _sGroup, _sSubGroup, 36, False)
        _t_formatFileInfoOnline = HelpersBrileVia.Resources.GetString(rm, _sGroup, _sSubGroup, 37, False)
        _t_formatFileInfoActualSoftware = HelpersBrileVia.Resources.GetString(rm, _sGroup, _sSubGroup, 38, False)
    End Sub

    ''' <summary>
    ''' Wires the partial-update graph: each grid refreshes itself; each update button refreshes
    ''' both buttons, its own brand's download label and its own grid, with the loading panel on the
    ''' buttons.
    ''' </summary>
    Private Sub LoadAjax()
        'Ajax Manager
        _rAjaxManager = CType(Master.FindControl("rAjaxManager"), Telerik.Web.UI.RadAjaxManager)
        _rAjaxLoadPanel = CType(Master.FindControl("rAjaxLoadPanel"), Telerik.Web.UI.RadAjaxLoadingPanel)
        'Panel 1
        _rAjaxManager.AjaxSettings.AddAjaxSetting(rGrid_brand0, rGrid_brand0, _rAjaxLoadPanel)
        _rAjaxManager.AjaxSettings.AddAjaxSetting(btn_brand0_UpdateSoftware, btn_brand0_UpdateSoftware, _rAjaxLoadPanel)
        ' The other brand's button is refreshed too, because a successful update reruns
        ' LoadObjects, which recalculates both brands' version info and button states.
        _rAjaxManager.AjaxSettings.AddAjaxSetting(btn_brand0_UpdateSoftware, btn_brand1_UpdateSoftware, _rAjaxLoadPanel)
        _rAjaxManager.AjaxSettings.AddAjaxSetting(btn_brand0_UpdateSoftware, lbl_brand0_DownloadInfo)
        _rAjaxManager.AjaxSettings.AddAjaxSetting(btn_brand0_UpdateSoftware, rGrid_brand0)
        'Panel 2
        _rAjaxManager.AjaxSettings.AddAjaxSetting(rGrid_brand1, rGrid_brand1, _rAjaxLoadPanel)
        _rAjaxManager.AjaxSettings.AddAjaxSetting(btn_brand1_UpdateSoftware, btn_brand1_UpdateSoftware, _rAjaxLoadPanel)
        _rAjaxManager.AjaxSettings.AddAjaxSetting(btn_brand1_UpdateSoftware, btn_brand0_UpdateSoftware, _rAjaxLoadPanel)
        _rAjaxManager.AjaxSettings.AddAjaxSetting(btn_brand1_UpdateSoftware, lbl_brand1_DownloadInfo)
        ' After this, the script manager's async timeout is raised to 360 seconds so a template
        ' download during an update can finish; the Try ignores a master page without a
        ' ScriptManager named "sm".
        _rAjaxManager.AjaxSettings.AddAjaxSetting(btn_brand1_UpdateSoftware, rGrid_brand1)
        'Script Manager
        Try : CType(Master.FindControl("sm"), ScriptManager).AsyncPostBackTimeout = 360 : Catch : End Try
    End Sub

    ''' <summary>
    ''' Builds the page's first state: scheme dropdowns per brand, brand-1 visibility, version and
    ''' update info, and the template path that the grids mark as selected.
    ''' </summary>
    Private Sub LoadObjects()
        ' The first argument is true for agents below reseller type; the agent's own schemes are
        ' passed as well, and the filtering itself happens in the query.
        Dim dt As DataTable = Queries2.Schemes.getSchemesList(vars.agent.AgentType < AutoprovConsts.Intern.AgentType.reseller, vars.agent.Schemes)
        'dd
        dd_brand0_scheme.Items.Clear() : dd_brand1_scheme.Items.Clear()
        Dim dr0, dr1 As DataRow
        ' Only non-branded schemes (isBrand=0) belonging to the brand's license ID are listed,
        ' ordered by description; the GUID becomes the item value that getScheme later reads from
        ' the posted form.
        For Each dr0 In dt.Select(String.Format("isBrand=0 AND brandId={0}", _license.Brands(0).BrandID), "Description ASC")
            dd_brand0_scheme.Items.Add(New ListItem(CStr(dr0("Description")), CStr(dr0("GUID"))))
        Next dr0
        If _enableBrand1 Then
            For Each dr1 In dt.Select(String.Format("isBrand=0 AND brandId={0}", _license.Brands(1).BrandID), "Description ASC")
                dd_brand1_scheme.Items.Add(New ListItem(CStr(dr1("Description")), CStr(dr1("GUID"))))
            Next dr1
        End If
        ' A blank first item keeps the dropdown unselected at start; the client-side
        ' schemeSelected check and getScheme both treat a blank value as no scheme chosen.
        dd_brand0_scheme.Items.Insert(0, New ListItem("", ""))
        dd_brand1_scheme.Items.Insert(0, New ListItem("", ""))
        'hide brand1 info
        td_01_brand1.Visible = _enableBrand1
        td_02_brand1.Visible = _enableBrand1
        'update version
        If _rightEdit Then
            LoadSoftwareVersion(_license.Brands(0))
            If _enableBrand1 Then LoadSoftwareVersion(_license.Brands(1))
        Else : div_updateSoftware.Visible = False
        End If
        'get sotware locations
        Dim _strBrand0Path As String = Queries2.Settings.GetSettingValue(AutoprovConsts.Intern.SettingType.systemAprTemplatePath_brand0)
        If _strBrand0Path = "" OrElse Not File.Exists(_strBrand0Path) Then
            _strBrand0Path = HelpersAutoprov.INI.AppDataFolder & _license.Brands(0).BrandName & ".exe"
            If File.Exists(_strBrand0Path) Then Queries2.Settings.SaveSetting(AutoprovConsts.Intern.SettingType.systemAprTemplatePath_brand0, _strBrand0Path)
        End If
        ' The hidden field carries the current template path to GridPreRender, which compares it
        ' case-insensitively with each row's path to mark the active row.
        hid_brand0_SoftwareTemplatePath.Value = _strBrand0Path
        If _enableBrand1 Then
            Dim _strBrand1Path As String = Queries2.Settings.GetSettingValue(AutoprovConsts.Intern.SettingType.systemAprTemplatePath_brand1)
            If _strBrand1Path = "" OrElse Not File.Exists(_strBrand1Path) Then
                _strBrand1Path = HelpersAutoprov.INI.AppDataFolder & _license.Brands(1).BrandName & ".exe"
                If File.Exists(_strBrand1Path) Then Queries2.Settings.SaveSetting(AutoprovConsts.Intern.SettingType.systemAprTemplatePath_brand1, _strBrand1Path)
            End If
            hid_brand1_SoftwareTemplatePath.Value = _strBrand1Path
        End If
    End Sub

    ''' <summary>
    ''' Compares the brand's local template with the version published next to the brand's
    ''' TemplateURL and sets that brand's download label, button icon, enabled state and confirm
    ''' dialog.
    ''' </summary>
    Private Sub LoadSoftwareVersion(brand As HelpersAutoprov.XLicense.LicBrand)
        Dim _strOnlineVersion_ProductVersion As String = "", _strOnlineVersion_FileVersion As String = "",
            _newVersionAvailable_template As Boolean,
            _strBrandName As String = "",
            _softwareDownloadInfo As StringBuilder
        _newVersionAvailable_template = False
        'get brand name
        If brand.BrandID = _license.Brands(0).BrandID Then _strBrandName = _license.Brands(0).BrandName
        If _enableBrand1 AndAlso brand.BrandID = _license.Brands(1).BrandID Then _strBrandName = _license.Brands(1).BrandName
        '-> existing software
        Dim _strPath As String = HelpersAutoprov.INI.AppDataFolder & _strBrandName & ".exe"
        ' When the plain file is missing, the last of the timestamped copies created by
        ' UpdateSoftware, as returned by Directory.GetFiles, is used as the local version.
        If Not File.Exists(_strPath) Then
            Dim _aFiles As String() = Directory.GetFiles(HelpersAutoprov.INI.AppDataFolder, _strBrandName & "_*.exe")
            If _aFiles.Length > 0 Then _strPath = _aFiles(_aFiles.Length - 1)
        End If
        ' With no local file at all the update counts as available, whatever the remote version
        ' is.
        If File.Exists(_strPath) Then
            With FileVersionInfo.GetVersionInfo(_strPath)
                _strOnlineVersion_ProductVersion = Replace(.ProductVersion, " ", "")
                _strOnlineVersion_FileVersion = Replace(.FileVersion, " ", "")
            End With
        Else : _newVersionAvailable_template = True
        End If
        ' A missing or blank local version becomes "0" so the comparisons below always have a
        ' numeric part.
        If _strOnlineVersion_ProductVersion = "" Then _strOnlineVersion_ProductVersion = "0"
        If _strOnlineVersion_FileVersion = "" Then _strOnlineVersion_FileVersion = "0"
        '-> available software
        _softwareDownloadInfo = New StringBuilder
        ' The remote date keeps the value set here when version.txt cannot be read or parsed; the
        ' license-date check below uses whichever value results.
        Dim _strX_ProductVersion As String = "", _strX_FileVersion As String = "", _xDate As DateTime = New DateTime(2099, 12, 31)
        '-> get template download link
        Dim _downloadableSoftwareExists As Boolean = False,
            _templateURL As String
        _templateURL = ""
        If (brand.BrandID = _license.Brands(0).BrandID) Then
            _templateURL = _license.Brands(0).TemplateURL
        ElseIf _enableBrand1 AndAlso (brand.BrandID = _license.Brands(1).BrandID) Then
            _templateURL = _license.Brands(1).TemplateURL
        End If
        ' A brand without a TemplateURL gets no remote check, and its button stays disabled with
        ' the license notice.
        If _templateURL = "" Then
            _downloadableSoftwareExists = False
        Else
            _downloadableSoftwareExists = True
            Dim _downloadInfo As String
            ' The version file sits in the same folder as the template; for example
            ' "…/dl/Brand.exe" becomes "…/dl/version.txt".
            Dim _sUrl As String = _templateURL.Substring(0, _templateURL.LastIndexOf("/")) & "/version.txt"
            Dim _statusCode As HttpStatusCode = HttpStatusCode.OK
            ' The HTTP helper reports the status through its ByRef first argument; only an OK
            ' status parses the text, and the remote versions otherwise stay blank.
            _downloadInfo = HTTP.ReadFromURL(_statusCode, _sUrl, 20)
            If _statusCode = HttpStatusCode.OK Then
                ' The file is read as "product;file;date" split on semicolons; missing fields stay
                ' blank.
                Dim _aInfo As String() = Split(_downloadInfo, ";")
                Dim _strDate As String = ""
                If _aInfo.Length > 0 Then _strX_ProductVersion = _aInfo(0) Else _strX_ProductVersion = ""
                If _aInfo.Length > 1 Then _strX_FileVersion = _aInfo(1) Else _strX_FileVersion = ""
                If _aInfo.Length > 2 Then _strDate = _aInfo(2) Else _strDate = ""
                ' The date is read as year from the first four characters, then month and day from
                ' the next two each; a short or non-numeric value throws, and the catch keeps the
                ' default date.
                Try : _xDate = New DateTime(CInt(_strDate.Substring(0, 4)), CInt(_strDate.Substring(4, 2)), CInt(_strDate.Substring(6, 2)))
                Catch : End Try
            End If
            'determine new version
            If Not _newVersionAvailable_template AndAlso Not (_strOnlineVersion_ProductVersion = _strX_ProductVersion AndAlso _strOnlineVersion_FileVersion = _strX_FileVersion) Then
                ' A newer version is reported when the dotted product version is lower part by
                ' part or the file version is lower as a number. For example, local "1.9" vs
                ' remote "1.10" compares 9 < 10, giving -1, so an update is shown. A blank remote
                ' product counts as zeros. Parse failures count as no update.
                Try : _newVersionAvailable_template = (_compareVersionParts(_strOnlineVersion_ProductVersion, _strX_ProductVersion) < 0 _
                                          Or HelpersBrileVia.Common.StringToDouble(_strOnlineVersion_FileVersion) < HelpersBrileVia.Common.StringToDouble(_strX_FileVersion))
                Catch ex As Exception : _newVersionAvailable_template = False
                End Try
            End If
        End If
        '-> download info
        If Not _downloadableSoftwareExists Then
            ' With no template URL, the update flag is cleared even when no local file exists, so
            ' the button stays disabled.
            _newVersionAvailable_template = False : _softwareDownloadInfo.Append(_t_downloadInfoDisabledLicence)
        ElseIf _newVersionAvailable_template And DateTime.Compare(_xDate, _license.licenseDate.AddYears(1).AddDays(7)) > 0 Then
            ' A remote build dated after one year and seven days past the license date is not
            ' offered: the flag is cleared and both local and remote versions are shown with the
            ' explanation.
            _newVersionAvailable_template = False : _softwareDownloadInfo.Append(_t_downloadTemplateNotEnabledDueToLicenseDate)
            _softwareDownloadInfo.Append("<br>") : _softwareDownloadInfo.AppendFormat(_t_formatFileInfoLocal, _strOnlineVersion_ProductVersion, _strOnlineVersion_FileVersion)
            _softwareDownloadInfo.Append("<br>") : _softwareDownloadInfo.AppendFormat(_t_formatFileInfoOnline, _strX_ProductVersion, _strX_FileVersion, HelpersBrileVia.Formatting.FormatDate(_xDate))
        ElseIf _newVersionAvailable_template Then
            ' Enabled case: the label shows the availability text plus local and remote versions
            ' and the remote date.
            _softwareDownloadInfo.Append(_t_downloadInfoEnabled)
            _softwareDownloadInfo.Append("<br>") : _softwareDownloadInfo.AppendFormat(_t_formatFileInfoLocal, _strOnlineVersion_ProductVersion, _strOnlineVersion_FileVersion)
            _softwareDownloadInfo.Append("<br>") : _softwareDownloadInfo.AppendFormat(_t_formatFileInfoOnline, _strX_ProductVersion, _strX_FileVersion, HelpersBrileVia.Formatting.FormatDate(_xDate))
        Else
            ' Up-to-date case: only the local version is shown.
            _softwareDownloadInfo.Append(_t_downloadInfoDisabled)
            _softwareDownloadInfo.Append("<br>") : _softwareDownloadInfo.AppendFormat(_t_formatFileInfoActualSoftware, _strOnlineVersion_ProductVersion, _strOnlineVersion_FileVersion)
        End If
        '-> update labels
        If (brand.BrandID = _license.Brands(0).BrandID) Then
            ' The icon variant, the enabled state and the label all follow the final update flag;
            ' the click runs UpdateSoftware only after the confirm dialog is accepted.
            btn_brand0_UpdateSoftware.ImageUrl = CStr(IIf(_newVersionAvailable_template, Consts.URLs.Images.Icons.x48.sync, Consts.URLs.Images.Icons.x48.sync_))
            lbl_brand0_DownloadInfo.Text = _softwareDownloadInfo.ToString()
            btn_brand0_UpdateSoftware.Enabled = _newVersionAvailable_template
            HelpersBrileVia.jQueryUI.RegisterDialogConfirm(btn_brand0_UpdateSoftware, _a_updateSoftware, _t_dialogOK, _t_dialogCancel, True)
        ElseIf _enableBrand1 AndAlso (brand.BrandID = _license.Brands(1).BrandID) Then
            btn_brand1_UpdateSoftware.ImageUrl = CStr(IIf(_newVersionAvailable_template, Consts.URLs.Images.Icons.x48.sync, Consts.URLs.Images.Icons.x48.sync_))
            lbl_brand1_DownloadInfo.Text = _softwareDownloadInfo.ToString()
            btn_brand1_UpdateSoftware.Enabled = _newVersionAvailable_template
            HelpersBrileVia.jQueryUI.RegisterDialogConfirm(btn_brand1_UpdateSoftware, _a_updateSoftware, _t_dialogOK, _t_dialogCancel, True)
        End If
    End Sub

    ''' <summary>
    ''' Returns -1, 0 or 1 comparing dot-separated numeric parts, treating missing or blank parts as
    ''' 0. For example, "1.2" vs "1.2.0" gives 0, and "2.10" vs "2.9" gives 1, because 10 &gt; 9
    ''' numerically, unlike a text compare.
    ''' </summary>
    Private Function _compareVersionParts(a As String, b As String) As Integer
        Dim pa As String() = Split(a, "."), pb As String() = Split(b, ".")
        For i As Integer = 0 To Math.Max(pa.Length, pb.Length) - 1
            Dim va As Double = 0, vb As Double = 0
            If i < pa.Length AndAlso pa(i) > "" Then va = HelpersBrileVia.Common.StringToDouble(pa(i))
            If i < pb.Length AndAlso pb(i) > "" Then vb = HelpersBrileVia.Common.StringToDouble(pb(i))
            ' The first differing part decides the result; later parts are not read.
            If va <> vb Then Return If(va < vb, -1, 1)
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Builds an installer for the scheme chosen in the brand's dropdown from the given template
    ''' exe. It reads scheme flags and extra params, builds the APR bytes, then hands everything to
    ''' the helper that writes the output into the session's software folder.
    ''' </summary>
    Private Sub GenerateSoftware(softwareTemplatePath As String, brandId As Integer)
        Dim _err As String = ""
        Dim schemeRow As DataRow = Nothing
        ' getScheme has already shown the warning when no scheme is selected or the GUID is not
        ' found.
        If Not getScheme(schemeRow, brandId) Then Exit Sub
        'process scheme
        Dim schemeGUID As String = CStr(schemeRow("GUID")),
            acsActive As Boolean = CBool(schemeRow("ACSActive") And HelpersAutoprov.XLicense.ModuleIsenabled(_license, HelpersAutoprov.XLicense.Enums.Modules.APS)),
            fetchUrlSequence As AutoprovConsts.fetchUrlSequence = CType(schemeRow("fetchUrlSequence"), AutoprovConsts.fetchUrlSequence),
            isBrand As Boolean = CBool(schemeRow("isBrand")) And _license.enableBranding,
            checkExeName As String = "", archiveName As String = "", iniFileName As String = "", brandName As String = ""
        ' Extra phone-config params are one text block; GetParamValue reads single keys from it by
        ' path.
        Dim schemeParams As String = Queries2.Params.getParams(schemeGUID, AutoprovConsts.ParamsTypes.PhoneConfig_Extra)
        ' isBrand is true only when both the scheme row and the license allow branding; the ACS
        ' flag likewise needs the scheme flag and the module enabled in the license.
        If isBrand Then
            checkExeName = HelpersAutoprov.Params.GetParamValue(schemeParams, "\Brand\CheckExeName")
            ' A trailing extension of three characters plus the dot is stripped. For example,
            ' "App.exe" gives LastIndexOf 3, Right(7 - 3) = ".exe", length 4, so "App" is kept;
            ' "App.setup" keeps its suffix.
            If checkExeName > "" AndAlso checkExeName.IndexOf(".") > -1 Then 'check for extension
                Dim fileExtension As String = Right(checkExeName, checkExeName.Length - checkExeName.LastIndexOf("."))
                If fileExtension > "" AndAlso fileExtension.Length = 4 Then checkExeName = Left(checkExeName, checkExeName.LastIndexOf("."))
            End If
        Else
            checkExeName = HelpersAutoprov.Params.GetParamValue(schemeParams, "\CompilerValue\BrandFileName")
            ' For non-branded schemes the configured file name is turned into "<name>.exe" and
            ' passed on to getAPR; it stays blank when the key is empty, because the brand-name
            ' default below is applied afterwards.
            If checkExeName > "" Then iniFileName = String.Format("{0}.exe", checkExeName)
        End If
        archiveName = HelpersAutoprov.Params.GetParamValue(schemeParams, "\CompilerValue\ArchiveName")
        Dim webAppParamSalt As String = HelpersAutoprov.Params.GetParamValue(schemeParams, "\WebApp\ParamSalt")
        ' Only the exact value "1" switches these options on; any other value, including a missing
        ' key, leaves them off.
        Dim skipSIPUserData As Boolean = "1" = HelpersAutoprov.Params.GetParamValue(schemeParams, "\CompilerValue\SkipSIPUserDatainFetchURL"),
            skipSIPUserPWD As Boolean = "1" = HelpersAutoprov.Params.GetParamValue(schemeParams, "\CompilerValue\SkipSIPUserPWDinFetchURL"),
            licenseValidation As Boolean = "1" = HelpersAutoprov.Params.GetParamValue(schemeParams, "\CompilerValue\LicenseValidation\Enabled")
        brandName = ""
        If brandId = _license.Brands(0).BrandID Then
            brandName = _license.Brands(0).BrandName
        ElseIf _enableBrand1 AndAlso brandId = _license.Brands(1).BrandID Then
            brandName = _license.Brands(1).BrandName
        End If
        'set defaults
        If checkExeName = "" Then checkExeName = brandName
        If archiveName = "" Then archiveName = brandName

        'process files
        '-> generate apr
        Dim aprFile As Byte() = getAPR(_err, schemeGUID, isBrand, brandId, skipSIPUserData, skipSIPUserPWD, acsActive, fetchUrlSequence, iniFileName, webAppParamSalt, licenseValidation)
        ' Generation goes ahead only when APR bytes were produced; otherwise nothing more happens
        ' here.
        If Not aprFile Is Nothing AndAlso aprFile.Length > 0 Then
            '-> generate software
            Dim _fileName As String = "", _cpeCode As String = ""
            ' The scheme's files go to the generator together with the template path, scheme
            ' params and the session's output folder; _fileName and _err come back ByRef.
            Dim _dtFiles As DataTable = Queries2.Files.GetFiles(schemeGUID, True)
            HelpersAutoprov.Software.GenerateNinjaEnterprise_FULL(_err, _fileName, _cpeCode, aprFile, vars.sys_softwareFolderPath, softwareTemplatePath, schemeGUID, brandName, isBrand, checkExeName, archiveName, schemeParams, _dtFiles, False, Nothing)
            'prepare response or add error
            If _err = "" Then
                ' Success is recorded before the file response so the grid command can report it;
                ' the generated file is streamed only when the helper returned a name.
                _softwareGenerated = True
                If _fileName > "" Then
                    HTTP.ResponseFile(_err, _fileName, "")
                End If
            Else : InfoBox.ShowInfobox(_err, InfoBox.InfoBoxType.Warning)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the posted dropdown value straight from Request.Form by the control's UniqueID. It
    ''' returns False with a warning for a blank selection or an unknown GUID, and otherwise fills
    ''' schemeRow ByRef.
    ''' </summary>
    Private Function getScheme(ByRef schemeRow As DataRow, brandId As Integer) As Boolean
        Dim _isOK As Boolean = True, schemeGUID As String = ""
        If brandId = _license.Brands(0).BrandID Then
            ' A brand ID matching neither license entry leaves the GUID blank, which is handled as
            ' no scheme selected.
            schemeGUID = Request.Form(dd_brand0_scheme.UniqueID)
        ElseIf _enableBrand1 AndAlso _license.Brands(1).BrandID = brandId Then
            schemeGUID = Request.Form(dd_brand1_scheme.UniqueID)
        End If
        If schemeGUID = "" Then
            InfoBox.ShowInfobox(_a_selectScheme, InfoBox.InfoBoxType.Warning)
            _isOK = False
        Else
            ' Looks up the scheme row in the schemes table by its GUID column; Nothing means the
            ' scheme is gone.
            schemeRow = Queries2.Common.GetDataRow(AutoprovConsts.dbTables.ninja_schemes, schemeGUID, "GUID")
            If schemeRow Is Nothing Then
                InfoBox.ShowInfobox(_a_noSchemeFound, InfoBox.InfoBoxType.Warning)
                _isOK = False
            End If
        End If
        Return _isOK
    End Function

    ''' <summary>
    ''' Returns the APR bytes for a scheme, or Nothing, with an error text in err. Branded schemes
    ''' use their stored param lists; the others pass the individual scheme options.
    ''' </summary>
    Private Function getAPR(ByRef err As String, schemeGUID As String, isBrand As Boolean, schemeBrandID As Integer, skipSIPUserData As Boolean, skipSIPUserPWD As Boolean, acsActive As Boolean, fetchUrlSequence As AutoprovConsts.fetchUrlSequence, checkExeName As String, webAppParamSalt As String, licenseValidation As Boolean) As Byte()
        Dim aprFile As Byte() = Nothing
        ' Branding needs both the license flag and the scheme flag; for non-branded calls,
        ' GenerateSaftware passes iniFileName into the checkExeName parameter.
        If _license.enableBranding And isBrand Then
            Dim aprParams As String = Queries2.Params.getParams(schemeGUID, AutoprovConsts.ParamsTypes.PhoneConfig_Extra)
            Dim schemeDefaultPhoneParams As String = Queries2.Params.getParams(schemeGUID, AutoprovConsts.ParamsTypes.Phone)
            ' Merges the scheme's extra params with its default phone params into the list form
            ' that the branded GenerateAPR overload takes.
            Dim _aprParams As List(Of HelpersAutoprov.PhoneParams.AprParam) = HelpersAutoprov.PhoneParams.GetDbAprParams(aprParams, schemeDefaultPhoneParams, "")
            aprFile = HelpersAutoprov.Software.GenerateAPR(err, False, schemeGUID, _aprParams, _license, Consts.ConfigManager.LICENSING_USE_FORM_2)
        Else
            aprFile = HelpersAutoprov.Software.GenerateAPR(err, False, schemeGUID, schemeBrandID, _license, fetchUrlSequence, _
                checkExeName, licenseValidation, webAppParamSalt, skipSIPUserData, skipSIPUserPWD, _
                acsActive, "", "", False, "")
        End If
        Return aprFile
    End Function

    ''' <summary>
    ''' Both handlers pass the brand's name, download URL, setting key and grid to the same routine.
    ''' </summary>
    Protected Sub btn_brand0_UpdateSoftware_Click(sender As Object, e As ImageClickEventArgs) Handles btn_brand0_UpdateSoftware.Click
        UpdateSoftware(_license.Brands(0).BrandName, _license.Brands(0).TemplateURL, AutoprovConsts.Intern.SettingType.systemAprTemplatePath_brand0, rGrid_brand0)
    End Sub
    Protected Sub btn_brand1_UpdateSoftware_Click(sender As Object, e As ImageClickEventArgs) Handles btn_brand1_UpdateSoftware.Click
        UpdateSoftware(_license.Brands(1).BrandName, _license.Brands(1).TemplateURL, AutoprovConsts.Intern.SettingType.systemAprTemplatePath_brand1, rGrid_brand1)
    End Sub
    ''' <summary>
    ''' Downloads the brand's template from its URL into &lt;AppDataFolder&gt;&lt;brandName&gt;.exe.
    ''' It keeps any previous file as a timestamped copy, refreshes the matching zip, then reloads
    ''' page state and the grid.
    ''' </summary>
    Private Sub UpdateSoftware(brandName As String, templateURL As String, settingType As AutoprovConsts.Intern.SettingType, gridToUpdate As Telerik.Web.UI.RadGrid)
        Dim savePath As String = String.Format("{0}{1}.exe", HelpersAutoprov.INI.AppDataFolder, brandName)
        ' A failed or empty download changes nothing on disk and only shows a warning that
        ' includes the URL.
        Dim _file As Byte() = HTTP.DownloadFromURL(templateURL)
        If _file Is Nothing OrElse _file.Length = 0 Then
            Dim message As String = String.Format(_t_formatEmptyDownloadFrom, templateURL)
            InfoBox.ShowInfobox(message, InfoBox.InfoBoxType.Warning, 10)
        Else
            'make backup if file already exists and update is required
            Dim existingFile As FileInfo = New FileInfo(savePath)
            ' The existing file is renamed rather than overwritten, so older builds stay listed in
            ' the grid and can still be selected.
            If existingFile.Exists Then
                ' Splits at the last dot: "C:\data\Brand.exe" gives "C:\data\Brand" and ".exe".
                Dim leftPath As String = Left(savePath, savePath.LastIndexOf(".")),
                            rightPath As String = Right(savePath, Len(savePath) - Len(leftPath)),
                            xPath As String, _i As Integer = 1,
                            _dt As DateTime = File.GetLastWriteTime(savePath)
                ' The copy's name uses the old file's last write time, for example
                ' "Brand_<yyyyMMddHHmm>.exe"; if that name is taken, the loop tries "_2", "_3" and
                ' so on until a free name is found.
                xPath = String.Format("{0}_{1}{2}", leftPath, Format(_dt, "yyyyMMddHHmm"), rightPath)
                'check if file already exists, if yes continue adding numbers "xFirstFileName_201510195140_2.exe"
                Do While File.Exists(xPath)
                    _i += 1
                    Dim _buildPath As String() = {leftPath, Format(_dt, "yyyyMMddHHmm"), CStr(_i), rightPath}
                    xPath = String.Format("{0}_{1}_{2}{3}", _buildPath)
                Loop
                'rename file
                existingFile.MoveTo(xPath)
                ' If the setting pointed at the file just moved, it now points at the renamed
                ' copy, so the selected template stays the same file. With no previous file, the
                ' setting is set to the new path.
                If Queries2.Settings.GetSettingValue(settingType) = savePath Then Queries2.Settings.SaveSetting(settingType, xPath)
            Else : Queries2.Settings.SaveSetting(settingType, savePath)
            End If
            'save new software
            Dim errorMessage As String = ""
            ' After a successful write, the zip, dropdowns, version labels, template path and grid
            ' are refreshed in that order, so the grid lists the new exe.
            If InOut.BytesToFile(errorMessage, _file, savePath) Then
                RefreshDeployZipFile(savePath, brandName, templateURL)
                LoadObjects()
                gridToUpdate.Rebind()
                InfoBox.ShowInfobox(_t_updateSuccessful, InfoBox.InfoBoxType.Info, 3)
            Else
                Dim message As String = String.Format(_t_formatCouldNotSaveFileOn, savePath)
                InfoBox.ShowInfobox(message, InfoBox.InfoBoxType.Warning, 10)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Derives the zip location from the template: URL "…/Brand.exe" becomes "…/Brand.zip", and it
    ''' is saved as "Brand.zip" in the folder of savePath. Download errors are shown as a warning
    ''' instead of being raised.
    ''' </summary>
    Private Sub RefreshDeployZipFile(savePath As String, brandName As String, templateURL As String)
        templateURL = Left(templateURL, templateURL.LastIndexOf(".exe"))
        templateURL = String.Format("{0}.zip", templateURL)

        savePath = String.Format("{0}\{1}", Left(savePath, savePath.LastIndexOf("\")), String.Format("{0}.zip", brandName))
        Try : HTTP.DownloadFromURL(templateURL, savePath)
        Catch ex As Exception : InfoBox.ShowInfobox(ex.Message, InfoBox.InfoBoxType.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Registers the client functions used by the grid buttons' OnClientClick handlers set in
    ''' GridPreRender, plus the styling of the div_holder panels.
    ''' </summary>
    Private Sub LoadJS()
        Dim sb As New StringBuilder, _nl As String = Environment.NewLine
        sb.Append(_nl & "function schemeSelected($obj) {")
        ' Returns true, letting the postback run, only when the dropdown value is non-blank;
        ' otherwise it shows the select-scheme message and cancels the click.
        sb.Append(_nl & "    if ($obj.val() > '') return true;")
        sb.AppendFormat(_nl & "  showInfobox('{0}', 1, 0);", _a_selectScheme)
        sb.AppendFormat(_nl & "  return false;")
        sb.Append(_nl & "}")
        ' Always cancels the click after showing the license-date message; GridPreRender attaches
        ' it to rows whose template is too new for the license.
        sb.Append(_nl & "function templateNotEnabled() {")
        sb.AppendFormat(_nl & "  showInfobox('{0}', 1, 0);", _t_downloadTemplateNotEnabledDueToLicenseDate2)
        sb.AppendFormat(_nl & "  return false;")
        sb.Append(_nl & "}")
        sb.Append(_nl & "$(function() {")
        sb.AppendFormat(_nl & "  $('.div_holder').css({{ 'width':'{0}px', 'padding':'10px', 'margin':'10px', 'border':'solid 1px gray', '-webkit-border-radius':'7px', '-moz-border-radius':'7px', 'border-radius':'7px','background':'#ddd' }});", _divHolderWidth)
        sb.Append(_nl & "});")
        HelpersBrileVia.Scripts.RegStartupScript(sb.ToString, "")
    End Sub
#End Region

#Region " *** GRID 0 EVENTS *** "
    ''' <summary>
    ''' Column definitions are built in Init so they exist before view state and events are
    ''' processed; the list is kept in _gridCols0 for ColumnCreated.
    ''' </summary>
    Protected Sub rGrid_brand0_Init(sender As Object, e As EventArgs) Handles rGrid_brand0.Init
        GridInit(rGrid_brand0, _gridCols0)
    End Sub
    ''' <summary>
    ''' Brand 0 always lists files; rows come from AppData files matching the brand name.
    ''' </summary>
    Protected Sub rGrid_brand0_NeedDataSource(sender As Object, e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles rGrid_brand0.NeedDataSource
        GridNeedDataSource(rGrid_brand0, True, _license.Brands(0).BrandName)
    End Sub
    Protected Sub rGrid_brand0_ColumnCreated(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridColumnCreatedEventArgs) Handles rGrid_brand0.ColumnCreated
        ' Uses the column list filled by GridInit to render each created column.
        RadGrid.RenderColumnCreated(_gridCols0, e.OwnerTableView.Columns)
    End Sub
    Protected Sub rGrid_brand0_PreRender(sender As Object, e As EventArgs) Handles rGrid_brand0.PreRender
        ' The hidden template path and the brand-0 dropdown let the shared pre-render mark the
        ' active row and bind the scheme check.
        GridPreRender(rGrid_brand0.Items, hid_brand0_SoftwareTemplatePath, dd_brand0_scheme)
    End Sub
    ''' <summary>
    ''' The setup button is registered as a full postback control so its click bypasses the
    ''' asynchronous postback and the generated file can be returned in the response; the Try
    ''' ignores a missing script manager or button.
    ''' </summary>
    Protected Sub rGrid_brand0_ItemDataBound(sender As Object, e As Telerik.Web.UI.GridItemEventArgs) Handles rGrid_brand0.ItemDataBound
        If TypeOf e.Item Is Telerik.Web.UI.GridDataItem Then
            Dim item As Telerik.Web.UI.GridDataItem = CType(e.Item, Telerik.Web.UI.GridDataItem)
            Try : CType(Master.FindControl("sm"), ScriptManager).RegisterPostBackControl(item(_c_setup).Controls(0))
            Catch : End Try
        End If
    End Sub
    ''' <summary>
    ''' The brand index 0 tells the shared handler which setting, grid and license brand to use.
    ''' </summary>
    Protected Sub rGrid_brand0_ItemCommand(source As Object, e As Telerik.Web.UI.GridCommandEventArgs) Handles rGrid_brand0.ItemCommand
        GridItemCommand(CType(e.Item, Telerik.Web.UI.GridDataItem), e.CommandName, 0)
    End Sub
#End Region
#Region " *** GRID 1 EVENTS *** "
    Protected Sub rGrid_brand1_Init(sender As Object, e As EventArgs) Handles rGrid_brand1.Init
        GridInit(rGrid_brand1, _gridCols1)
    End Sub
    Protected Sub rGrid_brand1_NeedDataSource(sender As Object, e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles rGrid_brand1.NeedDataSource
        Dim _brandName As String = ""
        ' With brand 1 disabled, an empty table is bound, so the grid shows no rows instead of
        ' failing on Brands(1).
        If _enableBrand1 Then _brandName = _license.Brands(1).BrandName
        GridNeedDataSource(rGrid_brand1, _enableBrand1, _brandName)
    End Sub
    Protected Sub rGrid_brand1_ColumnCreated(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridColumnCreatedEventArgs) Handles rGrid_brand1.ColumnCreated
        RadGrid.RenderColumnCreated(_gridCols1, e.OwnerTableView.Columns)
    End Sub
    Protected Sub rGrid_brand1_PreRender(sender As Object, e As EventArgs) Handles rGrid_brand1.PreRender
        GridPreRender(rGrid_brand1.Items, hid_brand1_SoftwareTemplatePath, dd_brand1_scheme)
    End Sub
    Protected Sub rGrid_brand1_ItemDataBound(sender As Object, e As Telerik.Web.UI.GridItemEventArgs) Handles rGrid_brand1.ItemDataBound
        If TypeOf e.Item Is Telerik.Web.UI.GridDataItem Then
            Dim item As Telerik.Web.UI.GridDataItem = CType(e.Item, Telerik.Web.UI.GridDataItem)
            Try : CType(Master.FindControl("sm"), ScriptManager).RegisterPostBackControl(item(_c_setup).Controls(0))
            Catch : End Try
        End If
    End Sub
    Protected Sub rGrid_brand1_ItemCommand(source As Object, e As Telerik.Web.UI.GridCommandEventArgs) Handles rGrid_brand1.ItemCommand
        GridItemCommand(CType(e.Item, Telerik.Web.UI.GridDataItem), e.CommandName, 1)
    End Sub
#End Region
#Region " --- Grid / Shared --- "
    ''' <summary>
    ''' Sets up a grid: general settings and images, seven columns (hidden path, name, version,
    ''' build, then select, setup and delete buttons), and data keys. It calls _initPage first
    ''' because grid Init runs before Page_Init.
    ''' </summary>
    Private Sub GridInit(rGrid As Telerik.Web.UI.RadGrid, ByRef gridCols As List(Of RadGrid.GridColumn))
        _initPage()
        'grid settings
        RadGrid.SetGeneralSettings(rGrid, True, "Default", _gridWidth, _gridHeight)
        HelpersLanbeVia.Style.RadGrid.SetStyle_Autoprov()
        RadGrid.ImgFolder = Consts.URLs.Images.FolderPath
        RadGrid.ImgURLEdit = "ico16_edit.png" : RadGrid.ImgURLUpdate = "ico16_update.png" : RadGrid.ImgURLCancel = "ico16_cancel.png"
        'grid cols
        gridCols = New List(Of RadGrid.GridColumn)
        gridCols.Add(New RadGrid.GridColumn(_i_path, False))
        gridCols.Add(New RadGrid.GridColumn(_i_name))
        gridCols.Add(New RadGrid.GridColumn(_i_version))
        gridCols.Add(New RadGrid.GridColumn(_i_build))
        ' The button columns get _rightEdit, the button type, caption text and icon; delete also
        ' gets the delete confirm text.
        gridCols.Add(New RadGrid.GridColumn(_c_select, _rightEdit, "", 1, Telerik.Web.UI.GridButtonColumnType.PushButton, _t_select, "", ""))
        gridCols.Add(New RadGrid.GridColumn(_c_setup, _rightEdit, "", 1, Telerik.Web.UI.GridButtonColumnType.ImageButton, _t_setup, "", "ico16_setup.png"))
        gridCols.Add(New RadGrid.GridColumn(_c_delete, _rightEdit, "", 1, Telerik.Web.UI.GridButtonColumnType.ImageButton, _t_delete, _a_delete, "ico16_delete.png"))
        'render cols
        RadGrid.RenderTableView(rGrid.MasterTableView, gridCols)
        With rGrid.MasterTableView
            ' Path, version and build are data keys, because GridItemCommand and GridPreRender
            ' read them with GetKeyValue rather than from cell text.
            .DataKeyNames = {_i_path, _i_version, _i_build}
            .CommandItemDisplay = Telerik.Web.UI.GridCommandItemDisplay.None
            .ShowHeader = False
        End With
    End Sub

    ''' <summary>
    ''' Lists every .exe in the AppData folder whose name contains the brand name, ignoring case, so
    ''' both the current template and its timestamped copies appear with their product and file
    ''' versions.
    ''' </summary>
    Private Sub GridNeedDataSource(rGrid As Telerik.Web.UI.RadGrid, brandEnabled As Boolean, brandName As String)
        Dim _dt As New DataTable
        _dt.Columns.Add(New DataColumn(_i_path, GetType(String)))
        _dt.Columns.Add(New DataColumn(_i_name, GetType(String)))
        _dt.Columns.Add(New DataColumn(_i_version, GetType(String)))
        _dt.Columns.Add(New DataColumn(_i_build, GetType(String)))
        'read all versions
        Dim _dir As New DirectoryInfo(HelpersAutoprov.INI.AppDataFolder)
        If brandEnabled Then
            For Each _file As FileInfo In _dir.GetFiles
                ' Matching is by substring, so a file like "Brand_<stamp>_2.exe" is listed under
                ' brand "Brand".
                If _file.Name.ToLower.IndexOf(brandName.ToLower) > -1 And _file.Extension.ToLower = ".exe" Then
                    Dim _row As DataRow = _dt.NewRow
                    Dim _version As FileVersionInfo = FileVersionInfo.GetVersionInfo(_file.FullName)
                    _row(_i_path) = _file.FullName
                    _row(_i_name) = _file.Name
                    _row(_i_version) = Replace(_version.ProductVersion, " ", "")
                    _row(_i_build) = Replace(_version.FileVersion, " ", "")
                    _dt.Rows.Add(_row)
                End If
            Next _file
        End If
        ' Rows are bound as an array sorted by the Build text, descending.
        rGrid.DataSource = _dt.Select("", "Build DESC")
        'need scroll?
        If _dt.Rows.Count > 8 Then rGrid.MasterTableView.Width = Web.UI.WebControls.Unit.Pixel(_gridWidthScroll)
    End Sub

    ''' <summary>
    ''' Handles select, setup and delete for a row of either grid; brandIndex (0 or 1) picks the
    ''' setting key, hidden field, grid and license brand.
    ''' </summary>
    Private Sub GridItemCommand(item As Telerik.Web.UI.GridDataItem, commandName As String, brandIndex As Integer)
        Dim _sPath As String = ""
        ' Non-data items have index -1 and leave the path blank.
        If item.ItemIndex > -1 Then _sPath = RadGrid.GetKeyValue(item, _i_path)
        Select Case commandName
            Case _c_select
                If brandIndex = 0 Then
                    ' The hidden field and grid are updated only when the setting was saved, so
                    ' the marked row always matches the stored path.
                    If Queries2.Settings.SaveSetting(AutoprovConsts.Intern.SettingType.systemAprTemplatePath_brand0, _sPath) Then
                        hid_brand0_SoftwareTemplatePath.Value = _sPath : rGrid_brand0.Rebind()
                    End If
                ElseIf brandIndex = 1 Then
                    If Queries2.Settings.SaveSetting(AutoprovConsts.Intern.SettingType.systemAprTemplatePath_brand1, _sPath) Then
                        hid_brand1_SoftwareTemplatePath.Value = _sPath : rGrid_brand1.Rebind()
                    End If
                End If
            Case _c_setup
                Dim _msg As String = ""
                ' Brand 0 always runs; brand 1 only when enabled, otherwise a warning naming the
                ' index is shown.
                If brandIndex = 0 OrElse _enableBrand1 Then
                    Dim _brandID As Integer = _license.Brands(brandIndex).BrandID
                    ' The row's exe is the template; the scheme comes from the brand's dropdown.
                    ' The success message reuses the row's version and build keys and appears only
                    ' if generation set _softwareGenerated.
                    GenerateSoftware(_sPath, _brandID)
                    Dim _version As String = RadGrid.GetKeyValue(item, _i_version),
                        _build As String = RadGrid.GetKeyValue(item, _i_build)
                    _msg = String.Format(_a_softwareGeneratedFormat, _version, _build)
                    If _softwareGenerated Then InfoBox.ShowInfobox(_msg, InfoBox.InfoBoxType.Info, 5)
                Else
                    _msg = String.Format("Brand 0{0} is NULL.<br>Please check your license!", brandIndex)
                    InfoBox.ShowInfobox(_msg, InfoBox.InfoBoxType.Warning, 5)
                End If
            Case _c_delete
                ' Deletion only happens when the file still exists, and the grid is rebound
                ' afterwards so the row disappears.
                Dim _fi As FileInfo = New FileInfo(_sPath)
                If _fi.Exists Then
                    InOut.DeleteFile(_sPath)
                    If brandIndex = 0 Then
                        rGrid_brand0.Rebind()
                    ElseIf brandIndex = 1 Then
                        rGrid_brand1.Rebind()
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Adjusts each row's buttons before rendering, based on the template file date, the active
    ''' template path and the agent's edit right.
    ''' </summary>
    Private Sub GridPreRender(gridItems As Telerik.Web.UI.GridDataItemCollection, hid_softwareTemplatePath As HiddenField, dd_scheme As DropDownList)
        Dim _dataItem As Telerik.Web.UI.GridDataItem, _sender_select As Button, _sender_delete, _sender_setup As ImageButton, _path As String, _hasRightEdit As Boolean
        'format grid
        For Each _dataItem In gridItems
            ' Any row missing one of the button controls makes its casts throw; the empty Catch
            ' skips that row instead of stopping the render.
            Try
                _sender_select = CType(_dataItem(_c_select).Controls(0), Button)
                _sender_delete = CType(_dataItem(_c_delete).Controls(0), ImageButton)
                _sender_setup = CType(_dataItem(_c_setup).Controls(0), ImageButton)
                _path = RadGrid.GetKeyValue(_dataItem, _i_path)
                _hasRightEdit = _rightEdit
                'select button
                _sender_select.Style.Add("font", "normal 11px arial") : _sender_select.Style.Add("height", "20px")
                'setup button
                Dim _dt As New FileInfo(_path)
                ' Templates written more than one year and seven days after the license date are
                ' blocked on the client: select and setup both call templateNotEnabled, which
                ' always cancels.
                If DateTime.Compare(_dt.LastWriteTime, _license.licenseDate.AddYears(1).AddDays(7)) > 0 Then
                    _sender_select.OnClientClick = "return templateNotEnabled();"
                    _sender_setup.OnClientClick = "return templateNotEnabled();"
                    ' Clearing the local flag keeps the scheme-check handler below from replacing
                    ' templateNotEnabled on the setup button.
                    _hasRightEdit = False
                ElseIf _path.ToLower = hid_softwareTemplatePath.Value.ToLower Then
                    ' The active template's row is selected, its select button disabled and its
                    ' delete click cancelled, so the file in use cannot be deleted from the grid.
                    _dataItem.Selected = True : _sender_select.Enabled = False
                    _sender_delete.ImageUrl = Consts.URLs.Images.Icons.x16.delete_ : _sender_delete.OnClientClick = "return false"
                End If
                ' For allowed rows, setup first checks on the client that the brand's scheme
                ' dropdown has a value before posting back.
                If _hasRightEdit Then _sender_setup.OnClientClick = "return schemeSelected($('#" & dd_scheme.ClientID & "'));"
                ' Without edit rights, select is disabled and delete shows the inactive icon with
                ' its click cancelled, regardless of the earlier branches.
                If Not _rightEdit Then
                    _sender_select.Enabled = False
                    _sender_delete.ImageUrl = Consts.URLs.Images.Icons.x16.delete_ : _sender_delete.OnClientClick = "return false"
                End If
            Catch : End Try
        Next _dataItem
    End Sub
#End Region

End Class
