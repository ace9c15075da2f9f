' Page for one scheme, taken from the "sid" query string, where a user builds the scheme's
' software, its ZIP package or its GPO package, and gets a download link for the last build.
' Page_Init restores the session object, checks page rights, reads the license and prepares the
' localized texts and the client script. The first request stores the scheme GUID in a hidden
' field, and every later postback reads the scheme from that field. Each image button and its link
' button call the same generator. GenerateSoftware reads the scheme row and its parameters, asks
' getAPR for a byte buffer, and passes that buffer to the ZIP or full build. LoadValues then runs
' again, and the link and GPO buttons are enabled from the newest build.
Imports Telerik.Web.UI
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data

Imports Consts
Imports Consts.URLs
Imports Consts.URLs.Images.Icons

Imports AutoprovConsts

Imports HelpersAutoprov

Imports System.Text

''' <summary>
''' Session state is needed because the page reads its SessionVars object from Session in Page_Init
''' and writes it back in Page_Unload.
''' </summary>
Public Class editor_phone_params_brandSetup
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Filled from the "sid" query string only on the first request; GenerateLink, getScheme,
    ''' GenerateGPO and LoadValues all read the scheme GUID from here on postbacks.
    ''' </summary>
    Protected WithEvents hid_SchemeGUID As System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Holds the last build path with forward slashes, as set by LoadValues each time it runs.
    ''' </summary>
    Protected WithEvents hid_lastBuildPath As System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Image buttons and link buttons come in pairs, and each pair's click handlers call the same
    ''' generator method.
    ''' </summary>
    Protected WithEvents btn_GenerateLink As System.Web.UI.WebControls.ImageButton
    Protected WithEvents btn_GenerateSoftware As System.Web.UI.WebControls.ImageButton
    Protected WithEvents btn_GenerateGPO As System.Web.UI.WebControls.ImageButton
    Protected WithEvents btn_GenerateSoftwareZip As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnk_GenerateLink As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnk_GenerateSoftware As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnk_GenerateGPO As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnk_GenerateSoftwareZip As System.Web.UI.WebControls.LinkButton
    Protected WithEvents val_versionInfo As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Shared output area for the generated link table and for error text; its CSS class switches
    ''' between alertGreen and alertRed.
    ''' </summary>
    Protected WithEvents val_Link As System.Web.UI.WebControls.Label

    ''' <summary>
    ''' Loaded from Session in Page_Init and stored back in Page_Unload, so changes made during the
    ''' request are kept.
    ''' </summary>
    Protected vars As SessionVars

    Private _license As XLicense.Lic
    ''' <summary>
    ''' True only when the license defines a second brand that is enabled and has a positive
    ''' BrandID; GenerateSoftware matches a scheme to brand 1 only when this is set.
    ''' </summary>
    Private _enableBrand1 As Boolean

    ''' <summary>
    ''' Localized texts filled by LoadLabels; _t_infoTextZIP is written into the client script by
    ''' LoadJS, so LoadLabels must run first.
    ''' </summary>
    Private _t_infoTextZIP As String
    Private _t_copyToClipboard As String
    Private _t_link As String
    Private _t_versionInfo As String


#Region "Page Events"

    ''' <summary>
    ''' Order matters here: vars must be set before LoadLabels reads vars.Language, and LoadLabels
    ''' must fill the texts before LoadJS puts them into the script.
    ''' </summary>
    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        Try
            ' Any failure while reading the session leaves vars as Nothing, and the next line
            ' redirects in that case.
            vars = Session("SessionVariables")
        Catch : End Try
        ' With no session object or an empty agent GUID, the request is sent to the error page,
        ' and Response.Redirect ends the response at that point.
        If vars Is Nothing OrElse vars.agent.GUID = "" Then Response.Redirect("../../editor/builder/error.aspx")

        HelpersBrileVia.PageRights.HasPageRights(vars.agent, 81, 82, "You are not allowed to see this page!")
        _license = Application("Application_License")

        ' AndAlso stops at the count check, so a license with one brand never indexes Brands(1); a
        ' license with two brands where Brands(1) is enabled with BrandID 5 gives True.
        _enableBrand1 = (_license.Brands.Count > 1) AndAlso (_license.Brands(1).Enabled) AndAlso (_license.Brands(1).BrandID > 0)

        LoadLabels()

        LoadJS()
    End Sub

    ''' <summary>
    ''' Only the first request sets up values; postbacks keep the GUID and button states in the
    ''' controls and change them only through the generators.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


        If Not IsPostBack Then
            hid_SchemeGUID.Value = Request.QueryString("sid")
            ' Without a scheme GUID the page controls are cleared and no icons or build values are
            ' loaded.
            If hid_SchemeGUID.Value = "" Then
                HelpersBrileVia.PageRights.ClearPageControls("")
            Else
                ' MODIF 08.10.2013
                ' Nastavit objekty
                LoadObjects()

                LoadValues()

            End If
        End If

    End Sub

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        If vars IsNot Nothing Then Session("SessionVariables") = vars
    End Sub

#End Region

    ''' <summary>
    ''' Strings are looked up by page key plus a numeric index, and the four link texts are set on
    ''' the controls directly before the image alt texts are built from them.
    ''' </summary>
    Private Sub LoadLabels()
        Dim ResMan As System.Resources.ResourceManager = HelpersBrileVia.Resources.GetResourceManager(vars.Language)
        Dim m_Page As String = "editor_builder_phone_params_brandSetup"
        Dim m_Control As String = ""
        Dim m_Str As String = ""

        m_Str = HelpersBrileVia.Resources.GetString(ResMan, m_Page, m_Control, 1, False)

        HelpersBrileVia.Resources.GetControlString(ResMan, m_Page, m_Control, True, lnk_GenerateLink)
        HelpersBrileVia.Resources.GetControlString(ResMan, m_Page, m_Control, True, lnk_GenerateSoftware)
        HelpersBrileVia.Resources.GetControlString(ResMan, m_Page, m_Control, True, lnk_GenerateGPO)
        HelpersBrileVia.Resources.GetControlString(ResMan, m_Page, m_Control, True, lnk_GenerateSoftwareZip)

        _t_copyToClipboard = HelpersBrileVia.Resources.GetString(ResMan, m_Page, m_Control, 11, False)
        _t_link = HelpersBrileVia.Resources.GetString(ResMan, m_Page, m_Control, 12, False)
        _t_versionInfo = HelpersBrileVia.Resources.GetString(ResMan, m_Page, m_Control, 13, False)
        _t_infoTextZIP = HelpersBrileVia.Resources.GetString(ResMan, m_Page, m_Control, 14, False)

        ' Alt text is the link text with "<br>" removed and "&nbsp;" turned into spaces. For
        ' example "Build&nbsp;GPO<br>" becomes "Build GPO".
        btn_GenerateLink.AlternateText = Replace(Replace(lnk_GenerateLink.Text, "<br>", ""), "&nbsp;", " ")
        btn_GenerateSoftware.AlternateText = Replace(Replace(lnk_GenerateSoftware.Text, "<br>", ""), "&nbsp;", " ")
        btn_GenerateGPO.AlternateText = Replace(Replace(lnk_GenerateGPO.Text, "<br>", ""), "&nbsp;", " ")
        btn_GenerateSoftwareZip.AlternateText = Replace(Replace(lnk_GenerateSoftwareZip.Text, "<br>", ""), "&nbsp;", " ")

    End Sub
    ''' <summary>
    ''' Sets all four icons in the enabled style; LoadValues, called right after, sets the link and
    ''' GPO icons again to match the build state.
    ''' </summary>
    Private Sub LoadObjects()
        btn_GenerateLink.ImageUrl = x48.link
        btn_GenerateSoftware.ImageUrl = x48.software
        btn_GenerateGPO.ImageUrl = x48.gpo
        btn_GenerateSoftwareZip.ImageUrl = x48.zip
    End Sub
    ''' <summary>
    ''' Rebuilds the version text and the enabled state of the link and GPO buttons from the
    ''' scheme's last build; GenerateSoftware calls it again after each build.
    ''' </summary>
    Private Sub LoadValues()

        Helpers.BrandSetups.NoVersionInfoText = "No version data available!"
        Helpers.BrandSetups.VersionInfoFormat = "Last generated setup version: <b>{0}</b> - build: <b>{1}</b> from <b>{2}</b>"
        ' The display texts are set on BrandSetups before this call, which then formats the
        ' version text shown in val_versionInfo.
        val_versionInfo.Text = Helpers.BrandSetups.getBuildVersionNumber(vars.sys_softwareFolderPath, hid_SchemeGUID.Value, False)

        ' LastBuildPath is read right after getBuildVersionNumber for the same scheme; GenerateGPO
        ' uses the same order.
        Dim bDir As String = Helpers.BrandSetups.LastBuildPath
        ' For example "D:\builds\a.exe" becomes "D:/builds/a.exe".
        hid_lastBuildPath.Value = Replace(bDir, "\", "/")

        ' A string compared with > "" is True only when it is non-empty, so GPO needs both a last
        ' build and a \CompilerValue\Dir value, while the link needs only a last build.
        Dim enableBuildGPO As Boolean = bDir > "" AndAlso Queries2.Params.getParamValue(hid_SchemeGUID.Value, "\CompilerValue\Dir", False) > ""
        Dim enableBuildLink As Boolean = (bDir > "")

        ' Both buttons are first put in the disabled state (alternate icon, client click returning
        ' false so no postback happens) and then enabled below if allowed, so each call resets the
        ' state fully.
        btn_GenerateGPO.ImageUrl = x48.gpo_
        btn_GenerateGPO.OnClientClick = "return false"
        lnk_GenerateGPO.OnClientClick = "return false"
        lnk_GenerateGPO.Enabled = False

        btn_GenerateLink.ImageUrl = x48.link_
        btn_GenerateLink.OnClientClick = "return false"
        lnk_GenerateLink.OnClientClick = "return false"
        lnk_GenerateLink.Enabled = False

        If enableBuildGPO Then
            btn_GenerateGPO.ImageUrl = x48.gpo
            btn_GenerateGPO.OnClientClick = ""
            lnk_GenerateGPO.OnClientClick = ""
            lnk_GenerateGPO.Enabled = True
        End If

        If enableBuildLink Then
            btn_GenerateLink.ImageUrl = x48.link
            btn_GenerateLink.OnClientClick = ""
            lnk_GenerateLink.OnClientClick = ""
            lnk_GenerateLink.Enabled = True
        End If

    End Sub
    ''' <summary>
    ''' Builds a jQuery ready handler: it clears alertGreen from val_Link and binds both ZIP
    ''' controls so that a click first shows the ZIP info text and resizes the frame, then posts
    ''' back under the control's UniqueID, which routes to the server ZIP handlers.
    ''' </summary>
    Private Sub LoadJS()
        ' MODIF 08.10.2013
        ' setInfoText
        ' resize iframe

        Dim sbJS As New StringBuilder
        Dim nl As String = System.Environment.NewLine
        sbJS.Append(nl & "$(function() {")
        sbJS.AppendFormat(nl & "  $('#{0}').removeClass('{1}');", val_Link.ClientID, "alertGreen")
        ' Doubled braces in AppendFormat give literal braces in the JavaScript output.
        sbJS.AppendFormat(nl & "  $('#{0}').click(function() {{ setInfoTextZIP(); __doPostBack('{1}', ''); }});", btn_GenerateSoftwareZip.ClientID, btn_GenerateSoftwareZip.UniqueID)
        sbJS.AppendFormat(nl & "  $('#{0}').click(function() {{ setInfoTextZIP(); __doPostBack('{1}', ''); }});", lnk_GenerateSoftwareZip.ClientID, lnk_GenerateSoftwareZip.UniqueID)

        sbJS.Append(nl & "    function setInfoTextZIP() {")
        sbJS.AppendFormat(nl & "  $('#{0}').html('{1}').addClass('{2}');", val_Link.ClientID, _t_infoTextZIP, "alertGreen")
        sbJS.Append(nl & "        resizeFrame();")
        sbJS.Append(nl & "    }")

        sbJS.Append(nl & "});")

        HelpersBrileVia.Scripts.RegStartupScript(sbJS.ToString, "")
    End Sub

#Region "Buttons"

    ''' <summary>
    ''' Always builds the link for the ".exe" form of the coded scheme.
    ''' </summary>
    Protected Sub btn_GenerateLink_Click(sender As Object, e As ImageClickEventArgs) Handles btn_GenerateLink.Click
        val_Link.Text = GenerateLink(".exe")
    End Sub
    Protected Sub lnk_GenerateLink_Click(sender As Object, e As EventArgs) Handles lnk_GenerateLink.Click
        val_Link.Text = GenerateLink(".exe")
    End Sub

    Protected Sub btn_GenerateSoftware_Click(sender As Object, e As ImageClickEventArgs) Handles btn_GenerateSoftware.Click
        GenerateSoftware(False)
    End Sub
    Protected Sub lnk_GenerateSoftware_Click(sender As Object, e As EventArgs) Handles lnk_GenerateSoftware.Click
        GenerateSoftware(False)
    End Sub
    Protected Sub btn_GenerateGPO_Click(sender As Object, e As ImageClickEventArgs) Handles btn_GenerateGPO.Click
        GenerateGPO()
    End Sub
    Protected Sub lnk_GenerateGPO_Click(sender As Object, e As EventArgs) Handles lnk_GenerateGPO.Click
        GenerateGPO()
    End Sub

    Protected Sub btn_GenerateSoftwareZip_Click(sender As Object, e As ImageClickEventArgs) Handles btn_GenerateSoftwareZip.Click
        GenerateSoftware(True)
    End Sub
    Protected Sub lnk_GenerateSoftwareZip_Click(sender As Object, e As EventArgs) Handles lnk_GenerateSoftwareZip.Click
        GenerateSoftware(True)
    End Sub

#End Region


#Region "Generator"

    ''' <summary>
    ''' Builds the download URL for the current scheme and returns it as rendered HTML, a table with
    ''' the raw URL and its URL-encoded form.
    ''' </summary>
    Private Function GenerateLink(ByVal fileExtension As String) As String
        Dim baseUrl As String = _license.autoprovURL

        If baseUrl = "" Then
            ' With no autoprov URL in the license, the base URL falls back to the local host
            ' address over plain http.
            baseUrl = String.Format("http://{0}/NinjaAutoprov/", HelpersBrileVia.HTTP.GetLocalHostAddress())
        End If


        Dim schemeNumber As String = hid_SchemeGUID.Value
        ' + pri default scheme vsude pouzit GUID (2013-04-03)

        Dim fetchUrl As String = HelpersAutoprov.Services.BuildServiceURL(baseUrl, HelpersAutoprov.Services.Service.download_software_pack, "", Helpers.BrandSetups.getCodedScheme(schemeNumber, fileExtension))


        Dim tRes As String

        Dim table As New Table() With {.CellPadding = 3, .CellSpacing = 0}

        ' Line 1
        Dim tRow As New TableRow
        table.Rows.Add(tRow)

        Dim tCell As New TableCell

        tRow.Cells.Add(tCell)
        ' The copy script walks from the image to its cell, then two cells on, to the third cell
        ' holding the raw URL, so the cell order of this row must stay as is.
        tCell.Text = HelpersBrileVia.HTML.ImageTag(Consts.URLs.Images.Icons.x16.copy, _t_copyToClipboard, "copyToClipboard( $(this).parent().next().next().html() )",
                                                        ""
                                                        )
        tCell.VerticalAlign = VerticalAlign.Top

        tCell = New TableCell
        tRow.Cells.Add(tCell)
        tCell.Text = HelpersBrileVia.HTML.LinkTag(fetchUrl, HelpersBrileVia.HTML.ImageTag(Consts.URLs.Images.Icons.x16.link, _t_link, "", ""), "", HelpersBrileVia.HTML.LinkTarget.blank)
        tCell.VerticalAlign = VerticalAlign.Top

        tCell = New TableCell
        tCell.Text = fetchUrl
        tCell.VerticalAlign = VerticalAlign.Top
        ' Long URLs have no spaces, so break-all lets them wrap inside the cell.
        tCell.Style.Add("word-break", "break-all")
        tRow.Cells.Add(tCell)

        ' Line 2
        tRow = New TableRow
        table.Rows.Add(tRow)

        tCell = New TableCell
        tRow.Cells.Add(tCell)
        ' This label spans the icon columns, so the encoded URL lines up under the raw URL.
        tCell.Text = "HTTP Encoded:"
        tCell.Style.Add("font-weight", "bold")
        tCell.ColumnSpan = 2
        tCell.VerticalAlign = VerticalAlign.Top

        tCell = New TableCell
        tRow.Cells.Add(tCell)
        tCell.Text = HttpUtility.UrlEncode(fetchUrl)
        tCell.Style.Add("word-break", "break-all")
        tCell.VerticalAlign = VerticalAlign.Top

        tRes = HelpersBrileVia.HTML.RenderControl(table)

        Return tRes
    End Function
    ''' <summary>
    ''' Reads the scheme and its parameters, builds the APR buffer, then runs the ZIP or full build;
    ''' on success of the full build it writes the link into val_Link, and any error goes there in
    ''' red.
    ''' </summary>
    Private Sub GenerateSoftware(ByVal generateZIP As Boolean)

        val_Link.CssClass = "alertGreen"

        Dim schemeRow As DataRow = Nothing
        If getScheme(schemeRow) Then

            ' *** MODIFIKACE [07.11.2013] *** - generovani ze zmenenych templatu, pokud jich je vice!

            Dim schemeGUID As String = schemeRow("GUID")
            ' ACS is used only when both the scheme flag and the license module are on.
            Dim aCS_active As Boolean = schemeRow("ACSActive") And XLicense.ModuleIsenabled(_license, XLicense.Enums.Modules.acsActive)
            Dim fetchUrlSequence As AutoprovConsts.fetchUrlSequence = schemeRow("fetchUrlSequence")
            ' Branding needs both the scheme's isBrand flag and branding enabled in the license.
            Dim isBrand As Boolean = CBool(schemeRow("isBrand")) And _license.enableBranding
            Dim schemeBrandID As Integer = schemeRow("brandId")
            Dim checkExeName As String = ""
            Dim aName As String = ""
            Dim bName As String = ""
            Dim webAppParamSalt As String = Nothing
            Dim skipSipUserData As Boolean
            Dim skipSIPUserPWD As Boolean
            Dim licenseValidation As Boolean

            Dim dsParams As String = Queries2.Params.getParams(schemeGUID, AutoprovConsts.ParamsTypes.Scheme)


            ' tady musel byt EXE
            If (isBrand) Then

                checkExeName = Params.GetParamValue(dsParams, "\Brand\CheckExeName", Params.paramsListDelimiter.NewLine)

                ' Strips a three-letter extension: "Setup.exe" gives Ext ".exe" of length 4 and
                ' becomes "Setup", while "Setup.conf" gives ".conf" of length 5 and stays
                ' unchanged.
                If checkExeName > "" AndAlso checkExeName.IndexOf(".") > -1 Then

                    Dim Ext As String = Right(checkExeName, checkExeName.Length - checkExeName.LastIndexOf("."))
                    If Ext > "" AndAlso Ext.Length = 4 Then
                        checkExeName = Left(checkExeName, checkExeName.LastIndexOf("."))
                    End If
                End If

            Else
                ' For a non-brand scheme the BrandFileName value also gives bName, for example
                ' "Client" becomes "Client.exe", which is passed to getAPR.
                checkExeName = Params.GetParamValue(dsParams, "\CompilerValue\BrandFileName", Params.paramsListDelimiter.NewLine)

                If checkExeName > "" Then
                    bName = String.Format("{0}.exe", checkExeName)
                End If

            End If

            aName = Params.GetParamValue(dsParams, "\CompilerValue\ArchiveName", Params.paramsListDelimiter.NewLine)
            webAppParamSalt = Params.GetParamValue(dsParams, "\WebApp\ParamSalt", Params.paramsListDelimiter.NewLine)

            ' Each of these flags is True only when its parameter is exactly "1"; a missing or
            ' other value gives False.
            skipSipUserData = ("1" = Params.GetParamValue(dsParams, "\CompilerValue\SkipSIPUserDatainFetchURL", Params.paramsListDelimiter.NewLine))
            skipSIPUserPWD = ("1" = Params.GetParamValue(dsParams, "\CompilerValue\SkipSIPUserPWDinFetchURL", Params.paramsListDelimiter.NewLine))
            licenseValidation = ("1" = Params.GetParamValue(dsParams, "\CompilerValue\LicenseValidation\Enabled", Params.paramsListDelimiter.NewLine))

            ' MODIF 22.04.2015 - JTAPI
            Dim usedSetting As AutoprovConsts.Intern.SettingType = AutoprovConsts.Intern.SettingType._brand0_jtapi
            Dim tBrandName As String = ""
            Dim tTemplateURL As String = ""

            ' Brand 0 is matched first; brand 1 is matched only when _enableBrand1 is set. With no
            ' match the brand 0 setting type stays but the brand name stays empty.
            If schemeBrandID = _license.Brands(0).BrandID Then
                usedSetting = AutoprovConsts.Intern.SettingType._brand0_jtapi
                tBrandName = _license.Brands(0).BrandName
                tTemplateURL = _license.Brands(0).TemplateURL

            ElseIf _enableBrand1 AndAlso schemeBrandID = _license.Brands(1).BrandID Then
                usedSetting = AutoprovConsts.Intern.SettingType._brand1_jtapi
                tBrandName = _license.Brands(1).BrandName
                tTemplateURL = _license.Brands(1).TemplateURL
            End If

            ' Empty exe or archive names fall back to the matched brand name, which may itself be
            ' empty.
            If checkExeName = "" Then checkExeName = tBrandName
            If aName = "" Then aName = tBrandName

            Dim cErr As String = ""
            Dim apr As Byte() = getAPR(cErr, schemeGUID, isBrand, schemeBrandID, skipSipUserData, skipSIPUserPWD, aCS_active _
                                       , fetchUrlSequence, bName, webAppParamSalt, licenseValidation)

            ' An empty or missing buffer ends the method early, so hid_update is not set and
            ' LoadValues does not run again.
            If apr Is Nothing OrElse apr.Length = 0 Then
                HelpersBrileVia.InfoBox.ShowInfobox("Empty APR buffer", HelpersBrileVia.InfoBox.InfoBoxType.WarningBox, 5)
                Exit Sub

            Else


                Dim location As String = ""
                Dim tBuildsUrl As String = ""

                If generateZIP Then
                    ' GENERATE ZIP
                    If Not Software.GenerateNinjaEnterpriseZip(cErr, checkExeName, apr) Then
                        HelpersBrileVia.Scripts.SetInnerHTML(val_Link.ClientID, cErr, "alertRed", True, 0)
                    End If
                Else

                    ' The destination folder comes from the setting chosen by the brand match
                    ' above, and the scheme's files are passed to the full build.
                    Dim tDestinationFolder As String = Queries2.Settings.GetSettingValue(usedSetting)
                    Dim tFiles As DataTable = Queries2.Files.GetFiles(schemeGUID, True)

                    ' MODIF 25.05.2015 - JTAPI
                    ' GENERATE "FULL"
                    Software.GenerateNinjaEnterprise_FULL(cErr, tBuildsUrl, location, apr, vars.sys_softwareFolderPath, tDestinationFolder, schemeGUID, _
                                                                  tBrandName, isBrand, checkExeName, aName, dsParams, tFiles, False, Nothing)

                    ' The full build reports failure only through cErr, so an empty cErr is taken
                    ' as success and the new link is shown.
                    If cErr = "" Then

                        val_Link.Text = GenerateLink(".exe")

                    Else
                        HelpersBrileVia.Scripts.SetInnerHTML(val_Link.ClientID, cErr, "alertRed", True, 0)
                    End If
                End If
            End If

        End If


        ' Sets the master page's hid_update field to "1"; this also runs when the scheme row was
        ' not found.
        CType(Master.FindControl("hid_update"), HiddenField).Value = "1"

        ' Runs LoadValues again so the version text and the link and GPO buttons reflect the build
        ' just made.
        LoadValues()

    End Sub
    ''' <summary>
    ''' Reads the last build file, builds a GPO package from it with names and silent flags taken
    ''' from scheme parameters, and sends it as a ZIP download in the response.
    ''' </summary>
    Private Sub GenerateGPO()
        Dim zip As String
        Dim exe As String
        Dim deployParam As String
        Dim src As String
        Dim cmd As String

        Dim cErr As String = ""
        ' Called only to refresh LastBuildPath for this scheme; the returned text is not used.
        Helpers.BrandSetups.getBuildVersionNumber(vars.sys_softwareFolderPath, hid_SchemeGUID.Value, False)
        Dim apr As Byte() = HelpersBrileVia.InOut.FileToByteArray(cErr, Helpers.BrandSetups.LastBuildPath)
        ' A read error is shown in red and nothing is sent to the response.
        If cErr > "" Then
            HelpersBrileVia.Scripts.SetInnerHTML(val_Link.ClientID, cErr, "alertRed", True, 0)
            Exit Sub
        End If

        zip = Queries2.Params.getParamValue(hid_SchemeGUID.Value, "\CompilerValue\ArchiveName", False)
        src = Queries2.Params.getParamValue(hid_SchemeGUID.Value, "\CompilerValue\Dir", False)

        deployParam = Queries2.Params.getParamValue(hid_SchemeGUID.Value, "\CompilerValue\Deployment", False)
        ' Deployment "1" gives "/silent", "2" gives "/verysilent", and any other value, empty
        ' included, gives no switch.
        If deployParam = "1" Then
            cmd = "/silent"
        ElseIf deployParam = "2" Then
            cmd = "/verysilent"
        Else
            cmd = ""
        End If

        exe = String.Format("{0}.zip", zip)
        zip = String.Format("{0}.exe", zip)
        Dim gpo As Byte() = Software.GenerateNinjaEnterpriseGPO(exe, apr, zip, src, cmd)
        HelpersBrileVia.HTTP.ResponseBYTE(gpo, exe, HelpersBrileVia.HTTP.ResponseType.zip, False)
    End Sub


    ' GetSchemeRow function from link_exe.aspx
    Private Function getScheme(ByRef schemeRow As DataRow) As Boolean

        ' Returns True and fills schemeRow through ByRef when the GUID exists in the schemes
        ' table; otherwise it writes a red message into val_Link and returns False.
        Dim noError As Boolean = True

        val_Link.CssClass = "alertGreen"

        Dim schemeGUID As String = hid_SchemeGUID.Value

        schemeRow = Queries2.Common.GetDataRow(AutoprovConsts.dbTables.ninja_schemes, schemeGUID, "GUID")

        If schemeRow Is Nothing Then
            HelpersBrileVia.Scripts.SetInnerHTML(val_Link.ClientID, "Can not find scheme in the DB!", "alertRed", False, 0)
            noError = False
        End If
        If Not noError Then
            val_Link.CssClass = "alertRed"
        End If

        Return noError
    End Function
    ''' <summary>
    ''' Branded schemes get an APR built from the parameter list taken from the scheme and phone
    ''' parameters in the DB. Other schemes get the full parameter set built from the scheme's
    ''' flags. err is passed on ByRef to GenerateAPR.
    ''' </summary>
    Private Function getAPR(ByRef err As String _
        , schemeGUID As String, isBrand As Boolean, schemeBrandID As Integer, skipSIPUserData As Boolean, skipSIPUserPWD As Boolean _
        , acsActive As Boolean, fetchUrlSequence As AutoprovConsts.fetchUrlSequence, checkExeName As String, webAppParamSalt As String, licenseValidation As Boolean) As Byte()

        ' MODIF 27.05.2015 - dodelal jsem z getAPR2 mozny preload z DB, PCA, UID a HostIP
        Dim apr As Byte() = Nothing
        If (_license.enableBranding And isBrand) Then
            Dim dsParams As String = Queries2.Params.getParams(schemeGUID, AutoprovConsts.ParamsTypes.Scheme)
            Dim dsPhoneParams As String = Queries2.Params.getParams(schemeGUID, AutoprovConsts.ParamsTypes.Phone)

            ' vars.usedApr sem nedelam. Pokud brand, budu se ptat DB params na USER a HostIP a PCA
            Dim dict As List(Of PhoneParams.AprParam) = PhoneParams.GetDbAprParams(dsParams, dsPhoneParams, "")
            apr = Software.GenerateAPR(err, False, schemeGUID, dict, _license, Consts.ConfigManager.LICENSING_USE_FORM_2)
        Else
            ' tady se plni normálne podle skemy. Tzn. že se generuje plný set bez pozadí.
            apr = Software.GenerateAPR(err, False, schemeGUID, schemeBrandID, _license, fetchUrlSequence, checkExeName, licenseValidation, webAppParamSalt _
                                       , skipSIPUserData, skipSIPUserPWD, acsActive, "", "", False, "")
        End If

        ' May return Nothing or an empty array; GenerateSoftware checks for both before building.
        Return apr

    End Function


#End Region


End Class
