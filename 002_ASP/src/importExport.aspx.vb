Imports System.Net
Imports System.Resources
Imports System.Web.UI.HtmlControls

Imports HelpersAutoprov
Imports HelpersBrileVia.InfoBox
Imports HelpersBrileVia.PageRights
Imports HelpersBrileVia.Resources

Public Class editor_system_importExport
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents rPogressManager As Telerik.Web.UI.RadProgressManager
    Protected WithEvents lbl_Export As Label
    Protected WithEvents cBox_Agents As CheckBox
    Protected WithEvents cBox_Schemes As CheckBox
    Protected WithEvents cBox_ParamsError As CheckBox
    Protected WithEvents cBox_Messages As CheckBox
    Protected WithEvents btn_Export As ImageButton
    Protected WithEvents lbl_Import As Label
    Protected WithEvents upl_Import As HtmlInputFile
    Protected WithEvents btn_Import As ImageButton
    Protected WithEvents div_import As HtmlGenericControl
    Protected WithEvents info_AutobackupPrimary As Label
    Protected WithEvents btn_ImportFromPrimary As ImageButton
    Protected WithEvents btn_ExportToPrimary As ImageButton
    Protected WithEvents lbl_ImportFromPrimary As Label
    Protected WithEvents lbl_ExportToPrimary As Label
    Protected WithEvents div_primary As HtmlGenericControl
    Protected WithEvents info_AutobackupFallback As Label
    Protected WithEvents btn_ImportFromFallback As ImageButton
    Protected WithEvents btn_ExportToFallback As ImageButton
    Protected WithEvents lbl_ImportFromFallback As Label
    Protected WithEvents lbl_ExportToFallback As Label
    Protected WithEvents div_fallback As HtmlGenericControl
    Protected WithEvents rPogressArea As Telerik.Web.UI.RadProgressArea
    Protected WithEvents div_progressArea As HtmlGenericControl

    Protected vars As SessionVars

    Dim _rightShow, _rightEdit As Boolean
    Dim _license As XLicense.Lic
    Dim _t_pageTitle As String
    Const _a_selectFile As String = "Select an export file (.bin) to import!"
    Const _a_importFailed As String = "Nothing was imported: the file is empty or not an export file."
    Const _a_imported As String = "Data imported (tables / rows):"
    Const _a_transferFailed As String = "The transfer with the other server failed."
    Const _a_exported As String = "Data sent to the other server"
    Const _t_lastAutobackup As String = "Last auto backup:"

    Protected Sub Page_Init(sender As Object, e As System.EventArgs) Handles Me.Init

        vars = CType(Session("SessionVariables"), SessionVars)
        If (vars Is Nothing) OrElse (vars.agent.GUID = "") Then Response.Redirect("../../editor/builder/error.aspx")

        _rightShow = HasRight(vars.agent, 72)
        _rightEdit = _rightShow
        HasPageRights(vars.agent, _rightShow, _rightEdit, "You are not allowed to see this page!")

        _license = CType(Application("Application_License"), XLicense.Lic)

        LoadLabels()
        Helpers.Common.SetPageTitle(_t_pageTitle)
    End Sub

    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then LoadObjects()
        LoadAutobackupInfo()
    End Sub

    Protected Sub Page_Unload(sender As Object, e As System.EventArgs) Handles Me.Unload
        If vars IsNot Nothing Then Session("SessionVariables") = vars
    End Sub

    Private Sub LoadLabels()

        Dim rm As ResourceManager = GetResourceManager(vars.Language)
        Const resName As String = "editor_builder_system_importExport"

        _t_pageTitle = GetString(rm, resName, "", 2, False)

        For Each ctrl As System.Web.UI.Control In New System.Web.UI.Control() {lbl_Export, cBox_Agents, cBox_Schemes, cBox_ParamsError, cBox_Messages, lbl_Import}
            GetControlString(rm, resName, "", True, ctrl)
        Next
        For Each ctrl As System.Web.UI.Control In New System.Web.UI.Control() {btn_Export, btn_Import, btn_ImportFromPrimary, btn_ExportToPrimary, btn_ImportFromFallback, btn_ExportToFallback}
            GetControlString(rm, resName, "", False, ctrl)
        Next
    End Sub

    Private Sub LoadObjects()

        cBox_Agents.Checked = True
        cBox_Schemes.Checked = True
        cBox_ParamsError.Checked = True
        cBox_Messages.Checked = True

        btn_Export.ImageUrl = Consts.URLs.Images.Icons.x48.save
        btn_Import.ImageUrl = Consts.URLs.Images.Icons.x32.upload
        For Each btn As ImageButton In New ImageButton() {btn_ImportFromPrimary, btn_ExportToPrimary, btn_ImportFromFallback, btn_ExportToFallback}
            btn.ImageUrl = Consts.URLs.Images.Icons.x48.sync
        Next

        upl_Import.Attributes.Add("accept", "*.bin")
        upl_Import.Attributes.Add("size", "70")
        ' The postback starts only with a chosen file; the server checks it again.
        btn_Import.OnClientClick = String.Format("return $('#{0}').val().length>0", upl_Import.ClientID)
    End Sub

    Private Sub LoadAutobackupInfo()
        Dim lastBackup As Date = Queries2.ImportExport.GetLastAutoBackup()
        Dim info As String = String.Format("{0} {1}", _t_lastAutobackup, IIf(lastBackup.Year > 1900, lastBackup.ToString("yyyy-MM-dd"), "-"))
        info_AutobackupPrimary.Text = info
        info_AutobackupFallback.Text = info
    End Sub

    ''' <summary>
    ''' The autoprov URL of the other server: the primary one (the session's, else the licence's first enabled one)
    ''' or the licence's fallback server; this machine's autoprov URL when the licence names none.
    ''' </summary>
    Private Function GetServerURL(primary As Boolean) As String
        Dim url As String = _license.fallbackAutoprovURL
        If primary Then
            Dim primaryServer As XLicense.LicPrimaryServer = TryCast(Session("Session_PrimaryServer"), XLicense.LicPrimaryServer)
            If primaryServer Is Nothing Then primaryServer = _license.PrimaryServers.Find(Function(ps) ps.Enabled)
            url = If(primaryServer Is Nothing, "", primaryServer.AutoprovURL)
        End If
        If url = "" Then url = Common.GetAutoprovURL(Common.GetAutoprovUrlCaller.NinjaAutoprovEditor)
        Return url
    End Function

    Protected Sub btn_Export_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles btn_Export.Click
        Dim data As Byte() = Queries2.ImportExport.ExportData(cBox_Agents.Checked, cBox_Schemes.Checked, cBox_ParamsError.Checked, cBox_Messages.Checked)
        HelpersBrileVia.HTTP.ResponseBYTE(data, String.Format("export_{0}.bin", Format(Now, "yyyyMMdd_HHmmss")), HelpersBrileVia.HTTP.ResponseType.Application_Octet__Stream, False)
    End Sub

    Protected Sub btn_Import_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles btn_Import.Click
        Dim file As HttpPostedFile = upl_Import.PostedFile
        If file Is Nothing OrElse file.ContentLength = 0 Then
            ShowInfobox(_a_selectFile, InfoBoxType.Error, 5)
        Else
            Dim data As Byte() = HelpersBrileVia.InOut.StreamToByteArray(file.InputStream, file.ContentLength)
            Dim message As String = ""
            Dim imported As Boolean = ImportData(data, False, message)
            ShowInfobox(message, IIf(imported, InfoBoxType.Info, InfoBoxType.Error), 5)
        End If
    End Sub

    ''' <summary>Imports an export file; False (the page's error in message) when nothing was imported.</summary>
    Private Function ImportData(data As Byte(), autoBackup As Boolean, ByRef message As String) As Boolean
        Dim cntTables, cntTablesCleared, cntRows, errors As Integer
        Dim agentsImported, schemesImported As Boolean
        Try
            Queries2.ImportExport.ImportData(data, False, cntTables, cntTablesCleared, cntRows, errors, agentsImported, schemesImported)
        Catch ex As Exception
            cntTables = 0
        End Try
        If autoBackup Then Queries2.ImportExport.SaveAutoBackup(data.Length, cntTables, cntRows, errors)
        message = IIf(cntTables = 0, _a_importFailed, String.Format("{0} ({1} / {2})", _a_imported, cntTables, cntRows))
        Return cntTables > 0
    End Function

    ''' <summary>Fetches the other server's data (receive_data) and imports it as an auto backup.</summary>
    Private Function ImportFromServer(serverURL As String) As String
        Dim contentType As String = ""
        Dim url As String = Services.BuildServiceURL(serverURL, Services.Service.receive_data, _license.serverGUID, "")
        Dim data As Byte() = HelpersBrileVia.HTTP.RequestBytes(url, "", "", "", 300, contentType)
        If data Is Nothing OrElse data.Length = 0 Then Return _a_transferFailed
        Dim message As String = ""
        ImportData(data, True, message)
        LoadAutobackupInfo()
        Return message
    End Function

    ''' <summary>Posts the checked data sets to the other server (import_data).</summary>
    Private Function ExportToServer(serverURL As String) As String
        Dim data As Byte() = Queries2.ImportExport.ExportData(cBox_Agents.Checked, cBox_Schemes.Checked, cBox_ParamsError.Checked, cBox_Messages.Checked)
        Dim url As String = Services.BuildServiceURL(serverURL, Services.Service.import_data, _license.serverGUID, "")
        Dim responseData As Byte() = Nothing
        Dim err As String = ""
        Try
            HelpersBrileVia.HTTP.RequestPostFromURL(url, data, 300, responseData, err)
        Catch ex As Exception
            err = ex.Message
        End Try
        If err > "" OrElse responseData Is Nothing Then Return String.Format("{0} {1}", _a_transferFailed, err)
        Return String.Format("{0} ({1} bytes)", _a_exported, data.Length)
    End Function

    Protected Sub btn_ImportFromPrimary_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles btn_ImportFromPrimary.Click
        lbl_ImportFromPrimary.Text = ImportFromServer(GetServerURL(True))
    End Sub

    Protected Sub btn_ExportToPrimary_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles btn_ExportToPrimary.Click
        lbl_ExportToPrimary.Text = ExportToServer(GetServerURL(True))
    End Sub

    Protected Sub btn_ImportFromFallback_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles btn_ImportFromFallback.Click
        lbl_ImportFromFallback.Text = ImportFromServer(GetServerURL(False))
    End Sub

    Protected Sub btn_ExportToFallback_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles btn_ExportToFallback.Click
        lbl_ExportToFallback.Text = ExportToServer(GetServerURL(False))
    End Sub
End Class
