' Shows the licence held in application state as an HTML summary and lets a user with the edit
' right upload a replacement ".lic" file. Page_Init checks the session and rights, then loads
' labels and the styling script. On the first request Page_Load sets up the upload controls and
' builds the summary in LoadLicense, which writes two-column rows through licenseInfoAppend and
' nested tables from the draw helpers. The upload postback goes to btn_Load_Click, which saves the
' file, replaces the application licence under a lock, asks the autoprov service to reload and
' then shows a dialog that leads to the login page. The session variables are read in Page_Init
' and written back in Page_Unload.
Imports System.IO
Imports System.Net
Imports System.Resources
Imports System.Text
Imports System.Web
Imports System.Web.UI.WebControls

Imports HelpersAutoprov
Imports HelpersAutoprov.Common
Imports HelpersBrileVia.Constants
Imports HelpersBrileVia.Scripts
Imports HelpersBrileVia.Common
Imports HelpersBrileVia.Enums
Imports HelpersBrileVia.HTML
Imports HelpersBrileVia.InfoBox
Imports HelpersBrileVia.Resources
Imports HelpersBrileVia.FileIO
Imports HelpersBrileVia.HTTP
Imports HelpersBrileVia.PageRights
Imports HelpersBrileVia.Structures
Imports HelpersBrileVia.SQL2
Imports HelpersBrileVia.XmlConf

Partial Class editor_system_license
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState


    ''' <summary>
    ''' Session state for the current agent, taken from Session("SessionVariables") in Page_Init and
    ''' stored back in Page_Unload.
    ''' </summary>
    Protected vars As SessionVars

    ''' <summary>
    ''' Rights 95 (show) and 96 (edit). The edit right decides whether the upload table is visible
    ''' and the load button enabled.
    ''' </summary>
    Dim _rightShow, _rightEdit As Boolean
    Dim _t_pageTitle As String

    ''' <summary>
    ''' CSS class names shared by the jQuery styling in LoadJS and the cells written by
    ''' licenseInfoAppend, drawLicBrandTR and drawLicDalmetroTR, so the names must match in both
    ''' places.
    ''' </summary>
    Dim _css_license_info_name As String = "lic_nfo_name"
    Dim _css_license_info_value As String = "lic_nfo_value"

    Protected Sub Page_Init(sender As Object, e As System.EventArgs) Handles Me.Init

        vars = CType(Session("SessionVariables"), SessionVars)
        ' A missing session object, or an agent with an empty GUID, sends the request to the error
        ' page. The single-argument Response.Redirect also ends the response, so the later lines
        ' never see a missing vars.
        If (vars Is Nothing) OrElse (vars.agent.GUID = "") Then Response.Redirect("../../editor/builder/error.aspx")

        ' Both rights are worked out before the page-rights check so that the check and
        ' LoadObjects use the same values.
        _rightShow = HasRight(vars.agent, 95)
        _rightEdit = HasRight(vars.agent, 96)
        HasPageRights(vars.agent, _rightShow, _rightEdit, "You are not allowed to see this page!")


        ' LoadLabels must run before SetPageTitle because it is what fills _t_pageTitle.
        LoadLabels()
        Helpers.Common.SetPageTitle(_t_pageTitle)
        LoadJS()
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, _
                            ByVal e As System.EventArgs _
                            ) Handles Me.Load

        ' Both steps run only on the first request. On the upload postback the controls and
        ' summary are not rebuilt, and btn_Load_Click shows its report dialog instead.
        If Not IsPostBack Then LoadObjects()
        If Not IsPostBack Then LoadLicense()
    End Sub

    Protected Sub Page_Unload(ByVal sender As Object, _
                              ByVal e As System.EventArgs _
                              ) Handles Me.Unload

        ' Writes the session object back at the end of every request that got past the session
        ' check.
        If vars IsNot Nothing Then Session("SessionVariables") = vars
    End Sub

    Private Sub LoadJS()

        Dim JS As New StringBuilder
        Dim CrLf As String = Environment.NewLine

        ' The styling is applied on the client once the document is ready, rather than through
        ' server-side style attributes.
        JS.Append(CrLf & "$(document).ready(function(){")
        JS.Append(CrLf & "    $('.div_holder').css({ 'width':'720px', 'padding':'10px', 'margin':'10px', 'border':'solid 1px gray', '-webkit-border-radius':'7px', '-moz-border-radius':'7px', 'border-radius':'7px','background':'#ddd' });")

        ' The doubled braces escape literal "{" and "}" for AppendFormat, so only {0} is replaced
        ' by the class name.
        JS.AppendFormat(CrLf & "  $('.{0}').css({{ 'padding-left':'8px', 'padding-right':'4px', 'font-weight':'bold' }})", _css_license_info_name)
        JS.AppendFormat(CrLf & "  $('.{0}').css({{ 'padding-left':'16px' }})", _css_license_info_value)

        JS.Append(CrLf & "});")
        RegisterBlockHeader(JS.ToString, "")
    End Sub

    Private Sub LoadLabels()

        ' One resource name, "editor_builder_system_licenseInfo", supplies the page title, the
        ' upload label text and the button text.
        Dim rm As ResourceManager = GetResourceManager(vars.Language)
        Const resPrefix As String = "editor_builder_system_"
        Dim resName As String

        resName = resPrefix & "licenseInfo"
        _t_pageTitle = GetString(rm, resName, "", 2, False)

        GetControlString(rm, resName, "", True, lbl_Upload)
        GetControlString(rm, resName, "", False, btn_Load)
    End Sub

    Private Sub LoadObjects()

        upl_Upload.Attributes.Add("accept", "*.lic")
        upl_Upload.Attributes.Add("size", "70")

        ' Returning false from the client click cancels the postback while no file is chosen.
        ' btn_Load_Click still checks the file count and name on the server.
        btn_Load.OnClientClick = String.Format("return $('#{0}').val().length>0", upl_Upload.ClientID)

        ' Without the edit right the upload table is hidden and the button is disabled as well.
        tbl_upload.Visible = _rightEdit
        btn_Load.Enabled = _rightEdit
    End Sub

    Private Sub LoadLicense()

        Dim license As XLicense.Lic
        Dim sb As New StringBuilder()

        ' The licence object is read from application state, where btn_Load_Click stores a newly
        ' uploaded one.
        license = CType(Application("Application_License"), XLicense.Lic)

        sb.Append("<b><u><i>License information:</i></u></b>")
        sb.Append("<br /><br />")


        ' A licence counts as invalid when either CPU id is empty or the seats or poll timer are
        ' negative. Only then is the demo banner shown, together with this machine's CPU ids
        ' joined by ";".
        If license.cpuID = "" Or license.holderCpuID = "" Or license.seats < 0 Or license.pollTimer < 0 Then

            sb.AppendFormat("<span class=""isDemo"">{0}</span>", "DEMO&nbsp;VERSION")
            sb.Append("<br /><i><span style=""color:red"">License is not valid or can't be found!</span></i>")
            sb.AppendFormat("<br /><span style=""color:red;font-size:9px"">(CPU id: {0})</span>", ArrayToString(GetCPUID(), ";"))

        Else ' valid license

            ' Seats are shown as their number. For example, 25 seats prints "25", while 0 is
            ' replaced by the green "Unlimited license" text.
            Dim _seats As String = license.seats, _
                _CPUID, _licenseDate, _pollTimer, _AllowDisablePolling As String

            If license.seats = 0 Then _seats = "<span style=""color:green"">Unlimited license</span>"

            ' check valid CPU
            _CPUID = ""
            ' _CPUID is left empty unless IsValidCpuId accepts the pair of ids. The following
            ' empty test then turns an empty value into the "Blocked CPU" icon.
            If IsValidCpuId(license.cpuID, license.holderCpuID) Then _
               _CPUID = String.Format("<img src=""{0}"" title=""Authorised CPU"">", Consts.URLs.Images.Icons.x16.true)
            If Not _CPUID > "" Then _
               _CPUID = String.Format("<img src=""{0}"" title=""Blocked CPU"">", Consts.URLs.Images.Icons.x16.false)

            ' check license date
            _licenseDate = "~"
            ' The date shows in red when it is more than one year before the application's
            ' compilation date. For example, with a compilation date of 1 March 2024, any licence
            ' date before 1 March 2023 is red and the rest are green.
            If license.licenseDate < AutoprovConsts.Intern.Application.CompilationDate.AddYears(-1) Then
                _licenseDate = "<span style=""color:red"">" + FormatDate(license.licenseDate, False) + "</span>"
            Else
                _licenseDate = "<span style=""color:green"">" + FormatDate(license.licenseDate, False) + "</span>"
            End If

            ' check polltimer
            _pollTimer = String.Format("{0}&quot;", license.pollTimer)
            ' An inactive poll timer replaces the seconds value (number followed by &quot;) with
            ' the "not activated" icon.
            If Not license.activatePollTimer Then _
               _pollTimer = String.Format("<img src=""{0}"" title=""PollTimer not activated"">", Consts.URLs.Images.Icons.x16.false)


            sb.Append("<table cellpadding=0 cellspacing=0 border=0>")

            ' The demo row can appear even on a licence that passed the validity test above,
            ' because it depends only on isDemoLicense.
            If license.isDemoLicense Then _
               sb.AppendFormat("<tr><td colspan=""2"" style=""font:bold 24px arial;color:red;"">{0}</td></tr>", "DEMO&nbsp;VERSION")
            If license.enableBranding Then
                Dim _enableBranding As String = String.Format("<img src=""{0}"" title=""Branding enabled"">", Consts.URLs.Images.Icons.x16.true)
                licenseInfoAppend(sb, "Enable branding", _enableBranding)
            End If

            licenseInfoAppend(sb, "CPU ID checked", _CPUID)

            ' The server type row appears only for a Slave, or for a Master with fallback enabled.
            ' The list of primary servers follows only for a Slave.
            If license.serverType = XLicense.Enums.ServerType.Slave Or _
               (license.serverType = XLicense.Enums.ServerType.Master And license.enableFallback) Then
                licenseInfoAppend(sb, "Server type", [Enum].GetName(GetType(XLicense.Enums.ServerType), _
                                                                    license.serverType))
                If license.serverType = XLicense.Enums.ServerType.Slave Then
                    licenseInfoAppend(sb, "Primary servers", "")
                    licenseInfoAppend(sb, "", drawLicPrimaryServers(license.PrimaryServers))
                End If
            End If

            licenseInfoAppend(sb, "Number of seats", _seats)
            licenseInfoAppend(sb, "License date", _licenseDate)

            If license.allowDisablePolling Then
                _AllowDisablePolling = String.Format("<img src=""{0}"" title=""Allow disable polling"">", Consts.URLs.Images.Icons.x16.true)
                licenseInfoAppend(sb, "Allow disable polling", _AllowDisablePolling)
            End If

            licenseInfoAppend(sb, "Poll timer", _pollTimer)
            licenseInfoAppend(sb, "Salt key", license.saltKey)

            licenseInfoAppend(sb, "Autoprov. URL", license.autoprovURL)
            If license.enableFallback Then _
               licenseInfoAppend(sb, "Autoprov. fallback URL", license.fallbackAutoprovURL)

            ' Licensing
            If license.Licensing.Enabled Then

                Dim LicensingRequestURL As String
                Dim sbLicensing As New StringBuilder
                Dim sbRequestRemoteIPs As New StringBuilder

                ' Either a fixed text for the internal request or the configured request URL is
                ' shown next to a "true" icon.
                LicensingRequestURL = IIf(license.Licensing.UseInternRequest, _
                                          "Use intern license request", _
                                          license.Licensing.RequestURL)

                sbLicensing.Append(CStr("<table cellpadding=""0"" cellspacing=""0"">"))
                sbLicensing.AppendFormat("<tr><td><img src=""{0}"" /></td><td style=""padding-left:8px"">{1}</td></tr>", _
                                         Consts.URLs.Images.Icons.x16.true, _
                                         LicensingRequestURL)
                sbLicensing.Append(CStr("</table>"))

                licenseInfoAppend(sb, "Licensing", sbLicensing.ToString)

                ' Each remote IP gets its own row with an empty 16px first cell, so the addresses
                ' line up under the text that follows the icon in the licensing table above.
                If license.Licensing.RequestRemoteIPs.Count > 0 Then

                    Dim RequestRemoteIP As String

                    sbRequestRemoteIPs.Append("<table cellpadding=""0"" cellspacing=""0"">")
                    For Each RequestRemoteIP In license.Licensing.RequestRemoteIPs
                        sbRequestRemoteIPs.AppendFormat("<tr><td style=""width:16px""></td><td style=""padding-left:8px;font-weight:bold"">{0}</td></tr>", _
                                                        RequestRemoteIP)
                    Next
                    sbRequestRemoteIPs.Append("</table>")

                    licenseInfoAppend(sb, "", sbRequestRemoteIPs.ToString)
                End If
            End If

            ' Branding
            licenseInfoAppend(sb, "Brands", "")
            ' The brands table is always written, even with no brands. In that case only the
            ' "Brands" heading row and an empty table appear.
            Dim brandsbuilder As New StringBuilder
            brandsbuilder.Append("<table cellpadding='0' cellspacing='0'>")
            For Each brand As XLicense.LicBrand In license.Brands
                brandsbuilder.Append(drawLicBrandTR(brand))
            Next
            brandsbuilder.Append("</table>")
            licenseInfoAppend(sb, "", brandsbuilder.ToString)

            ' Modules
            Dim licModuleEnabled As Boolean = False
            ' The modules section is shown only when at least one module is enabled. Once shown,
            ' drawLicModules lists every module, disabled ones included.
            For Each licMod As XLicense.LicModule In license.Modules
                If licMod.Enabled Then
                    licModuleEnabled = True
                    Exit For
                End If
            Next
            If licModuleEnabled Then
                licenseInfoAppend(sb, "Modules", "")
                licenseInfoAppend(sb, "", drawLicModules(license.Modules))
                licenseInfoAppend(sb, "", "")
            End If

            ' Params
            licenseInfoAppend(sb, "Params", "")
            licenseInfoAppend(sb, "", drawLicParams(license.Params))
            licenseInfoAppend(sb, "", "")

            ' dalmeTro
            If license.dalmeTro.Count > 0 Then
                licenseInfoAppend(sb, "dalmeTro Licensing Redirections", "")
                Dim dalmeTroBuilder As New StringBuilder
                dalmeTroBuilder.Append("<table cellpadding='0' cellspacing='0'>")
                For Each _dalmeTro As XLicense.LicDalmetro In license.dalmeTro
                    dalmeTroBuilder.Append(drawLicDalmetroTR(_dalmeTro))
                Next
                dalmeTroBuilder.Append("</table>")
                licenseInfoAppend(sb, "", dalmeTroBuilder.ToString)
                licenseInfoAppend(sb, "", "")
            End If

            ' The CPU ids read from this machine are shown next to the licence data. The server
            ' GUID row appears only when the GUID is not empty.
            licenseInfoAppend(sb, "CPU-ID", ArrayToString(GetCPUID(), ";"))
            If license.serverGUID > "" Then _
               licenseInfoAppend(sb, "Server-GUID", license.serverGUID)

            sb.Append("</table>")
        End If

        ' The label receives the raw HTML, so every value built above is written into the page as
        ' markup.
        lbl_licenseInfo.Text = sb.ToString()
    End Sub

    ''' <summary>
    ''' Each call adds one two-column row to the table. An empty name with HTML in text2 is how
    ''' nested tables are placed under a heading row, and two empty texts give a spacer row.
    ''' </summary>
    Private Sub licenseInfoAppend(ByRef licInfo As StringBuilder, ByVal text1 As String, ByVal text2 As String)

        ' An empty label becomes &nbsp; so the name cell keeps its height. Otherwise a colon is
        ' appended, so "Poll timer" becomes "Poll timer&nbsp;:".
        text1 = IIf(text1 = "", "&nbsp;", String.Format("{0}&nbsp;:", text1))

        licInfo.Append("<tr>")

        licInfo.AppendFormat("<td class='{0}'>{1}</td>", _css_license_info_name, text1)
        licInfo.AppendFormat("<td class='{0}'>{1}</td>", _css_license_info_value, text2)

        licInfo.Append("</tr>")
    End Sub

    ''' <summary>
    ''' Builds one brand row. The icon URL comes from formatting the true_false pattern with "True"
    ''' or "False", taken from brand.Enabled.
    ''' </summary>
    Private Function drawLicBrandTR(ByVal brand As XLicense.LicBrand) As String
        Dim sb As New StringBuilder()

        sb.Append("<tr>")
        sb.AppendFormat("<td><img src=""{0}""></td>", String.Format(Consts.URLs.Images.Icons.x16.true_false, _
                                                                   brand.Enabled.ToString))
        sb.AppendFormat("<td class='{0}'>BID:</td>", _css_license_info_name)
        sb.AppendFormat("<td>{0}</td>", brand.BrandID)
        sb.AppendFormat("<td class='{0}'>Name:</td>", _css_license_info_name)
        sb.AppendFormat("<td>{0}</td>", brand.BrandName)
        sb.AppendFormat("<td class='{0}'>URL:</td>", _css_license_info_name)
        sb.AppendFormat("<td>{0}</td>", brand.TemplateURL)
        sb.Append("</tr>")

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Writes two rows for each primary server: its enabled icon and autoprov URL, then a blank
    ''' cell and the server GUID in parentheses. A server control Table is built and then rendered
    ''' to a string through RenderControl.
    ''' </summary>
    Private Function drawLicPrimaryServers(ByVal primaryServers As List(Of XLicense.LicPrimaryServer)) As String

        Dim t As New Table
        Dim tr As TableRow = Nothing
        Dim tc As TableCell = Nothing

        For Each primaryServer As XLicense.LicPrimaryServer In primaryServers

            ' draw autoprovURL
            tr = New TableRow
            tc = New TableCell

            tc.Text = String.Format("<img src=""{0}"">", _
                                    String.Format(Consts.URLs.Images.Icons.x16.true_false, _
                                                  primaryServer.Enabled.ToString))
            tr.Cells.Add(tc)
            tc = New TableCell
            tc.Text = primaryServer.AutoprovURL
            tc.Style.Add("padding-left", "16px")
            tr.Cells.Add(tc)
            t.Rows.Add(tr)

            ' draw ServerGUID
            tr = New TableRow
            tc = New TableCell

            tc.Text = "&nbsp;"
            tr.Cells.Add(tc)
            tc = New TableCell
            tc.Text = String.Format("({0})", primaryServer.ServerGUID)
            tc.Style.Add("padding-left", "16px")
            tr.Cells.Add(tc)
            t.Rows.Add(tr)
        Next

        With t
            .CellPadding = 0
            .CellSpacing = 0
        End With

        Return HelpersBrileVia.HTML.RenderControl(t)
    End Function

    ''' <summary>
    ''' One row per module, with an enabled or disabled icon followed by the module name.
    ''' </summary>
    Private Function drawLicModules(ByVal licModules As List(Of XLicense.LicModule)) As String

        Dim t As New Table
        Dim tr As TableRow = Nothing
        Dim tc As TableCell = Nothing

        For Each licMod As XLicense.LicModule In licModules
            tr = New TableRow
            tc = New TableCell

            tc.Text = String.Format("<img src=""{0}"">", _
                                    String.Format(Consts.URLs.Images.Icons.x16.true_false, _
                                                  licMod.Enabled.ToString))
            tr.Cells.Add(tc)
            tc = New TableCell
            tc.Text = licMod.Name
            tc.Style.Add("padding-left", "4px")
            tr.Cells.Add(tc)
            t.Rows.Add(tr)
        Next

        With t
            .CellPadding = 0
            .CellSpacing = 0
        End With

        Return HelpersBrileVia.HTML.RenderControl(t)
    End Function

    Private Function drawLicParams(ByVal licParams As List(Of XLicense.LicParam)) As String

        Dim t As New Table
        Dim tr As TableRow = Nothing
        Dim tc As TableCell = Nothing
        ' Parameter names, matched exactly and case-sensitively, whose values of 0 or 1 are shown
        ' as icons instead of numbers.
        Dim cols As String() = New String() {"\OutlookPlugin\IsLicensed", _
                                             "\Tapi\Enabled", _
                                             "\P2PEncryption\Enabled", _
                                             "\DesktopSharing\Enabled", _
                                             "\System\Codecs\1080", _
                                             "\System\Videocodecs\1001", _
                                             "\System\Videocodecs\1002"}

        For Each licParam As XLicense.LicParam In licParams
            Dim val As String = licParam.Value

            ' The value must be numeric and equal to 0 or 1. For example, "\Tapi\Enabled" = "1"
            ' gives CBool("1") = True, which formats the "True" icon. A value of "2", or a name
            ' not in the list, stays as plain text.
            If Array.IndexOf(cols, licParam.Name) > -1 _
            AndAlso IsNumeric(val) _
            AndAlso (CDbl(val) = 0 Or CDbl(val) = 1) Then _
               val = String.Format("<img src=""{0}"">", _
                                   String.Format(Consts.URLs.Images.Icons.x16.true_false, _
                                                 CBool(val)))
            tr = New TableRow
            tc = New TableCell
            tc.Text = licParam.Name
            tr.Cells.Add(tc)
            tc = New TableCell
            tc.Text = val
            tc.Style.Add("padding-left", "16px")
            tc.Style.Add("font-weight", "bold")
            tc.Style.Add("text-align", "center")
            tr.Cells.Add(tc)
            t.Rows.Add(tr)
        Next

        With t
            .CellPadding = 0
            .CellSpacing = 0
        End With

        Return HelpersBrileVia.HTML.RenderControl(t)
    End Function

    ''' <summary>
    ''' One row per dalmeTro entry: the scheme GUID, then the description styled like a name cell.
    ''' </summary>
    Private Function drawLicDalmetroTR(ByVal dalmetro As XLicense.LicDalmetro) As String
        Dim sb As New StringBuilder()

        sb.Append("<tr>")
        sb.AppendFormat("<td>{0}</td>", dalmetro.SchemeGUID)
        sb.AppendFormat("<td class='{0}'>{1}</td>", _css_license_info_name, dalmetro.Description)
        sb.Append("</tr>")

        Return sb.ToString
    End Function

    Protected Sub btn_Load_Click(ByVal sender As Object, _
                                 ByVal e As System.EventArgs _
                                 ) Handles btn_Load.Click

        Dim file As HttpPostedFile
        Dim files As HttpFileCollection
        Dim fileName, filePath, fileExt As String
        Dim license As XLicense.Lic
        Dim sqlConnectionInfos As ArrayList
        Dim sqlConnectionInfo As DB_Connection

        files = Request.Files

        ' Only the first posted file is used, and only when its client-side name is not empty.
        If files.Count > 0 AndAlso files.Item(0).FileName > "" Then

            file = files.Item(0)
            fileName = Path.GetFileName(file.FileName)
            ' The extension is lowercased, so "KEY.LIC" passes the check. Nothing else about the
            ' file is checked before it is saved.
            fileExt = Path.GetExtension(file.FileName).ToLower

            If fileExt <> ".lic" Then
                ShowInfobox("Select a valid "".lic"" file to upload!", _
                            InfoBoxType.Error, 5)
            Else

                ' The upload is always saved as "licence.lic" in the app data folder, whatever its
                ' original name. fileName is not used for the path.
                filePath = Path.Combine(HelpersAutoprov.INI.AppDataFolder, "licence.lic")
                file.SaveAs(filePath)

                ' Other requests that use Application state wait until UnLock. This covers
                ' building the licence, saving the connections, the INI update and publishing the
                ' new licence.
                Application.Lock()
                ' The licence object is built only after the uploaded file has been written.
                license = New XLicense.Lic(True, True, "")

                ' save dbconnectionstrings if it's a master license
                If license.serverType = XLicense.Enums.ServerType.Master Then

                    sqlConnectionInfos = New ArrayList
                    For Each _sqlConnectionInfo As DB_Connection In CType(Application("AppDbConnections"), Collections.IEnumerable)
                        sqlConnectionInfo = _sqlConnectionInfo

                        sqlConnectionInfos.Add(New DB_Connection(0, _
                                                                 license.serverGUID, _
                                                                 sqlConnectionInfo.DBType, _
                                                                 sqlConnectionInfo.ConnectionString))
                        Exit For
                    Next

                    SaveDbConnections(INI.GetIniFilePath, "NinjaAutoprov", sqlConnectionInfos)
                End If

                ' The INI IsSetup value is stored as 0 before the new licence is published.
                INI.SetValue(INI.VarTypes.IsSetup, 0)


                ' Replacing the application entry is what makes later LoadLicense calls, from any
                ' session, show the new licence.
                Application("Application_License") = license
                Application.UnLock()

                ' The cache reset goes to the autoprov URL of the newly loaded licence, with a
                ' timeout of 30. The report below is shown whatever status or content comes back.
                ' A licence that can't be read names no autoprov URL: then this machine's autoprov URL.
                Dim autoprovURL As String = license.autoprovURL
                If autoprovURL = "" Then autoprovURL = Common.GetAutoprovURL(Common.GetAutoprovUrlCaller.NinjaAutoprovEditor)
                Dim url As String = Services.BuildServiceURL(autoprovURL, _
                                                    Services.Service.reload_license, _
                                                    "", _
                                                    "")
                Dim statusCode As HttpStatusCode = HttpStatusCode.OK
                Dim content As String = ReadFromURL(statusCode, url, 30)

                ShowReport("License loaded successfuly!<br><br>You will be redirected...")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the report in a modal jQuery UI dialog. Both the OK button and closing the dialog go
    ''' to the login page with location.replace, so the upload page is not left in the browser
    ''' history.
    ''' </summary>
    Private Sub ShowReport(ByVal report As String)
        Dim JS As New StringBuilder
        Dim CrLf As String = Environment.NewLine

        JS.Append(CrLf & "$(document).ready(function(){")
        JS.Append(CrLf & "        $('<div></div>')")
        JS.Append(CrLf & "        .appendTo('body')")
        JS.Append(CrLf & "        .empty()")
        JS.Append(CrLf & "        .css({'text-align':'center'})")
        ' The report is placed inside a single-quoted JavaScript string without escaping, so it
        ' must not contain a single quote or a line break.
        JS.AppendFormat(CrLf & "  .html('{0}')", report)
        JS.Append(CrLf & "        .dialog({")
        JS.Append(CrLf & "            bgiframe: true,")
        JS.Append(CrLf & "            autoOpen: true,")
        JS.Append(CrLf & "            modal: true,")
        JS.AppendFormat(CrLf & "      close: function() {{ window.location.replace('{0}') }},", "../../editor/builder/login.aspx")
        JS.Append(CrLf & "            buttons: {")
        JS.AppendFormat(CrLf & "          OK: function() {{ window.location.replace('{0}') }}", "../../editor/builder/login.aspx")
        JS.Append(CrLf & "            }")
        JS.Append(CrLf & "        });")
        JS.Append(CrLf & "});")

        RegisterBlockHeader(JS.ToString, False)
    End Sub
End Class
