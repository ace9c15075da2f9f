' Serves an editor page that shows and saves application configuration: a general settings record,
' dynamic fields read from an app configuration dataset, auto-backup values kept in an INI store
' on fallback servers, and a large JPEG logo. Page_Init restores session variables, checks rights,
' reads the license, loads labels and builds the dynamic field rows on every request. Page_Load
' fills the static controls only on first load and always registers the client script. The save
' handler reads the raw posted form values and writes the record, the INI values and the logo,
' while the remove handler deletes the logo setting and file. Session variables are written back
' on unload.
Imports System.Data
Imports System.IO
Imports System.Resources.ResourceManager
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Devart.Data.Universal
Imports System.Drawing
Imports System.Drawing.Bitmap
Imports System.Drawing.Imaging
Imports System.Drawing.Graphics
Imports System.Drawing.Drawing2D
Imports System.Web.UI.HtmlControls
Imports HelpersBrileVia
Imports HelpersBrileVia.Common
Imports HelpersBrileVia.Encrypt
Imports HelpersBrileVia.FileSystem
Imports HelpersBrileVia.InfoBox
Imports HelpersBrileVia.InOut
Imports HelpersBrileVia.PageControls
Imports HelpersBrileVia.PageRights
Imports HelpersBrileVia.Resources
Imports HelpersBrileVia.Scripts
Imports HelpersBrileVia.Structures

Partial Class editor_system_configuration
  Inherits System.Web.UI.Page
  Implements System.Web.SessionState.IRequiresSessionState

  'Variables
  'caching ###########################################################################################################################################
  Protected vars As SessionVars
  'page specific #####################################################################################################################################
  Private _rightShow As Boolean
  ''' <summary>
  ''' Both flags are set in Page_Init from HasRight; _rightEdit decides in LoadObjects whether
  ''' saving and logo removal are offered.
  ''' </summary>
  Private _rightEdit As Boolean
  'input
  Private Const _inputPrefix As String = "req_"
  ''' <summary>
  ''' Dynamic text box IDs are the "req_" prefix plus the field id; boxes whose id contains
  ''' "_count_" get this class, and LoadJS attaches the numeric input filter to every element
  ''' carrying it.
  ''' </summary>
  Private Const _inputFilterClass As String = "input_filter_num"
  'special
  Private _isFallback As Boolean
  ''' <summary>
  ''' Both values come from the license in application state; the fallback flag shows the
  ''' auto-backup row and switches on INI reads and writes.
  ''' </summary>
  Private _autoprovURL As String
  'labels ############################################################################################################################################
  'others
  Private _a_uploadFile As String
  ''' <summary>
  ''' Filled by LoadLabels from the page's resource strings and used in the client script, the
  ''' delete confirmation and the info boxes.
  ''' </summary>
  Private _a_cannotUploadFile As String
  Private _t_deleteFile As String
  Private _a_fileDeleted As String
  Private _a_configSaved As String
  Private _a_configNotSaved As String
  'dialogs
  Private _t_dialogOK As String
  Private _t_dialogCancel As String
  'PageLoad ##########################################################################################################################################
  Protected Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init
    'caching
    vars = CType(Session("SessionVariables"), SessionVars)
    ' A missing session object or an agent with an empty GUID sends the user to the error page
    ' before any rights or data are loaded.
    If vars Is Nothing OrElse vars.agent.GUID = "" Then Response.Redirect("../../editor/builder/error.aspx")
    'page specific rights
    With vars.agent
      _rightShow = HasRight(vars.agent, 91)
      _rightEdit = HasRight(vars.agent, 92)
      HasPageRights(vars.agent, _rightShow, _rightEdit, "You are not allowed to see this page!")
    End With
    'special
    Dim val_XLic As HelpersAutoprov.XLicense.Lic = CType(Application("Application_License"), HelpersAutoprov.XLicense.Lic)
    ' Requires a license object in application state; only the JavaFallBackServer type counts as
    ' fallback.
    _isFallback = (val_XLic.serverType = HelpersAutoprov.XLicense.Enums.ServerType.JavaFallBackServer)
    _autoprovURL = val_XLic.autoprovURL
    'load ##########################################################################################################################################
    LoadLabels()
    ' Runs in Init on every request, postbacks included, so the dynamic inputs are recreated with
    ' the same IDs before posted data is applied; building them only on first load would drop them
    ' after a save.
    LoadConfigFromDB()
  End Sub
  Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
    ' Disables caching so returning to the page shows current settings, not a stored copy.
    Response.Cache.SetCacheability(HttpCacheability.NoCache)
    'load ##########################################################################################################################################
    If Not Page.IsPostBack Then
      ' Only on first load, so values the user just posted are not overwritten by stored ones.
      LoadObjects()
      LoadValues()
    End If
    ' Registered on every request so the extension check and input filters remain after a
    ' postback.
    LoadJS()
  End Sub
  Protected Sub Page_Unload(sender As Object, e As EventArgs) Handles Me.Unload
    'caching
    If Not (vars Is Nothing) Then
      ' Writes the possibly changed session variables back for the next request.
      Session("SessionVariables") = vars
    End If
  End Sub
  Private Sub LoadJS()
    Dim sbJS As New StringBuilder
    'upload logo
    Dim newLine As String = Environment.NewLine
    ' Passes an empty name (nothing chosen), else takes the lowercased text from the last dot:
    ' "Logo.JPG" gives ".jpg" and passes, "logo.png" shows the alert for 3000 ms and returns
    ' false, and a name without a dot yields its last character and fails.
    sbJS.Append(newLine & "function checkExtension(fileName){")
    sbJS.Append(newLine & "    if (fileName.length==0) return true;")
    sbJS.Append(newLine & "    var fileExtension = fileName.substr(fileName.lastIndexOf('.')).toLowerCase();")
    sbJS.Append(newLine & "    if (fileExtension != '.jpg'){")
    sbJS.AppendFormat(newLine & "  showInfobox('{0}', 1, 3000);", _a_uploadFile)
    sbJS.Append(newLine & "        return false;")
    sbJS.Append(newLine & "    }")
    sbJS.Append(newLine & "    return true;")
    sbJS.Append(newLine & "}")
    'autobackup count input must be numeric
    sbJS.Append(newLine & "$(document).ready(function(){")
    ' Applied both to the static backup count box and to every dynamic "_count_" box.
    sbJS.AppendFormat(newLine & "  $('#{0}').ak_InputFilter(0);", tBox_autobackup.ClientID)
    sbJS.AppendFormat(newLine & "  $('.{0}').ak_InputFilter(0);", _inputFilterClass)
    sbJS.Append(newLine & "});")
    'add js to page
    Scripts.RegisterBlockHeader(sbJS.ToString(), "")
  End Sub
  Private Sub LoadLabels()
    'labels
    Dim strRM_editor As System.Resources.ResourceManager = GetResourceManager(vars.Language)
    Dim res_areaName As String = "editor_builder_system_configuration"
    Dim res_pageName As String = ""
    'dialogs
    _t_dialogOK = Resources.GetGeneralString(strRM_editor, Resources.GeneralStrings.dialogOK, "", False)
    _t_dialogCancel = Resources.GetGeneralString(strRM_editor, Resources.GeneralStrings.dialogCancel, "", False)
    Resources.GetControlString(strRM_editor, res_areaName, res_pageName, False, btn_save)
    Resources.GetControlString(strRM_editor, res_areaName, res_pageName, False, img_RemoveLogoBig)
    'labels - default behaviour ################################################################################################################
    Resources.GetControlString(strRM_editor, res_areaName, res_pageName, True, lbl_AprTemplatePath)
    Resources.GetControlString(strRM_editor, res_areaName, res_pageName, True, lbl_DownloadContentType)
    Resources.GetControlString(strRM_editor, res_areaName, res_pageName, True, lbl_DownloadFileName)
    Resources.GetControlString(strRM_editor, res_areaName, res_pageName, True, lbl_UseCryptedParams)
    Resources.GetControlString(strRM_editor, res_areaName, res_pageName, True, lbl_autobackup)
    Resources.GetControlString(strRM_editor, res_areaName, res_pageName, True, lbl_LogoBig)
    'labels clientscripts ######################################################################################################################
    _a_uploadFile = Resources.GetString(strRM_editor, res_areaName, res_pageName, 2, True)
    _a_cannotUploadFile = Resources.GetString(strRM_editor, res_areaName, res_pageName, 3, True)
    _t_deleteFile = Resources.GetString(strRM_editor, res_areaName, res_pageName, 4, True)
    _a_fileDeleted = Resources.GetString(strRM_editor, res_areaName, res_pageName, 5, True)
    _a_configSaved = Resources.GetString(strRM_editor, res_areaName, res_pageName, 6, True)
    _a_configNotSaved = Resources.GetString(strRM_editor, res_areaName, res_pageName, 7, True)
  End Sub
  Private Sub LoadObjects()
    ' With edit rights the save icon is active and logo removal is confirmed through a dialog.
    If _rightEdit Then
      'icons
      btn_save.ImageUrl = Consts.URLs.Images.Icons.x48.save
      btn_save.Enabled = _rightEdit
      ' Clicking save runs the extension check on the upload's current value, and a false result
      ' cancels the postback.
      btn_save.OnClientClick = String.Format("return checkExtension($('#{0}').val())", upl_LogoBig.ClientID)
      img_RemoveLogoBig.ImageUrl = Consts.URLs.Images.Icons.x16.delete
      'dialogs
      jQueryUI.RegisterDialogConfirm(img_RemoveLogoBig, _t_deleteFile, _t_dialogOK, _t_dialogCancel, True, "", True)
    Else
      ' Without edit rights the disabled icon is shown, the click is cancelled on the client and
      ' removal is hidden.
      btn_save.ImageUrl = Consts.URLs.Images.Icons.x48.save_
      btn_save.Enabled = False
      btn_save.OnClientClick = "return false"
      img_RemoveLogoBig.Visible = False
    End If
    'upload logo
    upl_LogoBig.Attributes.Add("accpet", "*.jpg")
    upl_LogoBig.Attributes.Add("size", "55")
    ' The onchange result is not returned, so choosing a wrong file only warns; the save click is
    ' what blocks it.
    upl_LogoBig.Attributes.Add("onchange", "checkExtension(this.value)")
    'textboxes
    tBox_AprTemplatePath.Columns = 55
    tBox_DownloadContentType.Columns = 55
    tBox_DownloadFileName.Columns = 55
    tBox_autobackup.Columns = 4
    'special
    tr_autobackup.Visible = _isFallback
  End Sub
  Private Sub LoadConfigFromDB()
    Dim val_XML As DataSet = Nothing
    ' The call fills val_XML; its "field" table gives one row per dynamic setting with id, value,
    ' type and an optional Columns width.
    HelpersAutoprov.Config.ReadAppConfiguration(val_XML)
    'load table config
    Dim val_fieldId As String
    Dim val_value As String
    Dim val_tRowText As String
    Dim val_tBoxColumns As Integer
    For Each row As DataRow In val_XML.Tables("field").Rows
      val_fieldId = CType(row("id"), String)
      val_value = CType(row("value"), String)
      ' The label comes from the id, e.g. "max_count_items" becomes "max count items" and then
      ' "Max count items"; this relies on a non-empty id.
      val_tRowText = Replace(val_fieldId, "_", " ")
      ' Width defaults to 40 and is replaced only by a numeric Columns value, e.g. "60" gives 60.
      val_tBoxColumns = 40
      If Not row("Columns") Is Nothing AndAlso IsNumeric(row("Columns")) Then
        val_tBoxColumns = CType(row("Columns"), Integer)
      End If
      val_tRowText = val_tRowText.Substring(0, 1).ToUpper & val_tRowText.Substring(1)
      'add to table
      Select Case CStr(row("type"))
        Case "TextBox"
          tbl_config.Rows.Insert(tbl_config.Rows.Count - 1, loadFields_AddTextBoxCell(val_tRowText, val_fieldId, val_value, val_tBoxColumns))
        Case "CheckBox"
          tbl_config.Rows.Insert(tbl_config.Rows.Count - 1, loadFields_AddCheckBoxCell(val_tRowText, val_fieldId, val_value))
      End Select
    Next
  End Sub
  ''' <summary>
  ''' Builds a three-cell row of label, spacer and input; field id "backup_count_days" yields ID
  ''' "req_backup_count_days" and the numeric filter class, so field ids must be unique.
  ''' </summary>
  Private Function loadFields_AddTextBoxCell(tRowText As String, fieldId As String, value As String, tBoxColumns As Integer) As HtmlTableRow
    Dim tRow As New HtmlTableRow
    Dim tCell As New HtmlTableCell
    Dim tBox As New TextBox
    'text cell
    tCell = New HtmlTableCell
    tCell.InnerText = tRowText
    tRow.Cells.Add(tCell)
    'divider cell
    tCell = New HtmlTableCell
    tCell.InnerText = " "
    tRow.Cells.Add(tCell)
    'textbox cell 
    tCell = New HtmlTableCell
    With tBox
      .ID = _inputPrefix & fieldId
      .Text = value
      .Columns = tBoxColumns
      ' The match is case-insensitive but needs underscores on both sides: "item_count_max"
      ' matches, "count_max" does not.
      If fieldId.ToLower.IndexOf("_count_") > -1 Then .CssClass = _inputFilterClass
    End With
    tCell.Controls.Add(tBox)
    tRow.Cells.Add(tCell)
    Return tRow
  End Function
  ''' <summary>
  ''' Same row layout as the text box version, with a checkbox as the input.
  ''' </summary>
  Private Function loadFields_AddCheckBoxCell(tRowText As String, fieldId As String, value As String) As HtmlTableRow
    Dim tRow As New HtmlTableRow
    Dim tCell As New HtmlTableCell
    Dim tBox As New CheckBox
    'text cell
    tCell = New HtmlTableCell
    tCell.InnerText = tRowText
    tRow.Cells.Add(tCell)
    'divider cell
    tCell = New HtmlTableCell
    tCell.InnerText = " "
    tRow.Cells.Add(tCell)
    'checkbox cell
    tCell = New HtmlTableCell
    With tBox
      .ID = _inputPrefix & fieldId
      ' Checked only for "1" or "true" in any letter case: "True" is checked, while "yes", "0" and
      ' an empty value are not.
      .Checked = value > "" AndAlso (value = "1" Or value.ToLower = "true")
    End With
    tCell.Controls.Add(tBox)
    tRow.Cells.Add(tCell)
    Return tRow
  End Function
  Private Sub LoadValues()
    'db_configuration - general config
    Dim dr As DataRow = Queries2.Config.getConfiguration()
    ' Without a record the fields and the hidden GUID stay empty, which makes the next save create
    ' a new GUID.
    If Not (dr Is Nothing) Then
      hid_configGUID.Value = dr.Item("GUID")
      tBox_AprTemplatePath.Text = dr.Item("AprTemplatePath")
      tBox_DownloadContentType.Text = dr.Item("DownloadContentType")
      tBox_DownloadFileName.Text = dr.Item("DownloadFileName")
      cBox_UseCryptedParams.Checked = dr.Item("UseCryptedParams")
    End If
    'fallback
    If _isFallback Then
      'backup
      cBox_autobackup.Checked = HelpersAutoprov.INI.GetValue(HelpersAutoprov.INI.VarTypes.agentAutoBackupActive, CStr(0))
      tBox_autobackup.Text = HelpersAutoprov.INI.GetValue(HelpersAutoprov.INI.VarTypes.agentAutoBackupCount, CStr(0))
    End If
  End Sub
  'events ############################################################################################################################################
  Protected Sub img_RemoveLogoBig_Click(sender As Object, e As ImageClickEventArgs) Handles img_RemoveLogoBig.Click
    ' Builds the same physical path that uploadLogos writes to.
    Dim fsBasePath As String = Request.PhysicalApplicationPath
    Dim fsPath As String = Consts.URLs.Images.FolderPath
    ' Example: "~/images/" becomes "images" plus the path separator, giving the application root plus
    ' "images/LogoBig.jpg". The same steps appear in uploadLogos and must stay in step with these.
    fsPath = Replace(fsPath, "../", "")
    fsPath = Replace(fsPath, "~/", "")
    fsPath = Replace(fsPath, "/", Path.DirectorySeparatorChar)
    Dim fsFullPath As String = fsBasePath & fsPath & "LogoBig.jpg"
    Dim fsFile As New System.IO.FileInfo(fsFullPath)
    'delete setting from db
    Queries2.Common.DELETE_FROM_TABLE("page_configuration.img_RemoveLogoBig_Click()", AutoprovConsts.dbTables.ninja_app_settings, AutoprovConsts.Intern.SettingType.layoutLogoBig, "SettingType")
    If fsFile.Exists Then
      fsFile.Delete()
      'file could not exist because of session timeout or manicured backend workings
      ShowInfobox(_a_fileDeleted, InfoBoxType.Info, 3)
    End If
  End Sub
  Protected Sub btn_save_Click(sender As Object, e As ImageClickEventArgs) Handles btn_save.Click
    'variables
    Dim val_configGUID As String = hid_configGUID.Value
    Dim val_tmplPath As String
    Dim val_downloadContType As String
    Dim val_downloadFName As String
    Dim val_useEncryption As Integer
    Dim val_showDialog As Boolean
    Dim val_dialogText As String
    Dim val_dialogType As InfoBoxType
    Dim val_dialogTime As Integer
    Dim val_dialogError As Boolean = False
    'new GUID
    If val_configGUID = "" Then val_configGUID = NewGUID(32)
    'config values from input
    val_tmplPath = Request.Form(tBox_AprTemplatePath.UniqueID)
    val_downloadContType = Request.Form(tBox_DownloadContentType.UniqueID)
    val_downloadFName = Request.Form(tBox_DownloadFileName.UniqueID)
    'cBox_UseCryptedParams 
    val_useEncryption = 0
    ' An unchecked checkbox posts nothing, so any value other than "on" stores 0.
    If Request.Form(cBox_UseCryptedParams.UniqueID) = "on" Then val_useEncryption = 1
    'update settings
    If Queries2.Config.Save(val_configGUID, val_tmplPath, val_downloadContType, val_downloadFName, val_useEncryption) Then hid_configGUID.Value = val_configGUID
    'fallback
    If _isFallback Then
      'backup
      Dim val_backupActive As Integer = IIf(Request.Form(cBox_autobackup.UniqueID) = "on", 1, 0)
      Dim val_backupCount As String = Request.Form(tBox_autobackup.UniqueID)
      ' A non-numeric count or one below 1 turns backup off and stores 0, e.g. "abc" or "0" gives
      ' active 0 and count 0, while "5" keeps both; OrElse skips CInt for non-numeric text.
      If Not IsNumeric(val_backupCount) OrElse CInt(val_backupCount) < 1 Then
        val_backupActive = 0
        val_backupCount = 0
      End If
      ' The sync value is reset to 0 on every save, before active and count are written.
      HelpersAutoprov.INI.SetValue(HelpersAutoprov.INI.VarTypes.agentAutoBackupSync, 0)
      HelpersAutoprov.INI.SetValue(HelpersAutoprov.INI.VarTypes.agentAutoBackupActive, val_backupActive)
      HelpersAutoprov.INI.SetValue(HelpersAutoprov.INI.VarTypes.agentAutoBackupCount, val_backupCount)
    End If
    'upload logos
    uploadLogos()
    'show info dialog
    val_dialogTime = 3
    val_dialogType = InfoBoxType.Info
    val_dialogText = _a_configSaved
    If val_dialogError Then
      val_dialogTime = 5
      val_dialogType = InfoBoxType.Warning
      val_dialogText = _a_configNotSaved
    End If
    ShowInfobox(val_dialogText, val_dialogType, val_dialogTime)
  End Sub
  Private Sub uploadLogos()
    ' Only the first posted file is handled; an empty FileName means nothing was chosen.
    Dim val_files As HttpFileCollection = Request.Files
    If val_files.Count > 0 AndAlso val_files(0).FileName > "" Then
      Dim val_fName As String = Path.GetFileName(val_files(0).FileName)
      ' Repeats the client extension check, since the form can be posted without running the
      ' script.
      Dim val_extension As String = Path.GetExtension(val_fName).ToLower
      If val_extension <> ".jpg" Then
        SetAlert(_a_uploadFile)
      Else
        ' The bytes and original name go into the settings table first, and the file is written to
        ' disk only when that succeeds; it is always saved as LogoBig.jpg, replacing any previous
        ' logo, and a disk failure only raises an alert.
        Dim val_fileBytes As Byte() = StreamToByteArray(val_files(0).InputStream, val_files(0).ContentLength)
        If Queries2.Settings.SaveSetting(AutoprovConsts.Intern.SettingType.layoutLogoBig, val_fName, val_fileBytes) Then
          Dim fsBasePath As String = Request.PhysicalApplicationPath
          Dim fsPath As String = Consts.URLs.Images.FolderPath
          fsPath = Replace(fsPath, "../", "")
          fsPath = Replace(fsPath, "~/", "")
          fsPath = Replace(fsPath, "/", Path.DirectorySeparatorChar)
          Try : val_files(0).SaveAs(fsBasePath & fsPath & "LogoBig.jpg") : Catch ex As Exception : SetAlert(_a_cannotUploadFile) : End Try
        End If
      End If
    End If
  End Sub
End Class
