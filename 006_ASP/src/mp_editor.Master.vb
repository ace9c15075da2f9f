''' <summary>
''' Master page for the editor pages. On Init it checks the session's agent and the application
''' license, and redirects to the error page when either is missing. It then registers shared
''' scripts and styles, loads localized labels and builds the top banner: icon navigation filtered
''' by rights, help links, a logout button and an optional session countdown. InitPage is guarded so
''' it runs once even though two Init handlers call it. Page_Load wires the AJAX manager to a grid
''' named rGrid, and the client script from LoadJS turns a popup close into an AJAX request that
''' rebinds that grid. The SessionVars object read at start is written back to session on Unload.
''' </summary>
Public Class editor_builder_mp_editor
    Inherits System.Web.UI.MasterPage

    ''' <summary>
    ''' The client script reads this field's value when the shared popup closes with changes and
    ''' sends it as the AJAX request argument, which rAjaxManager_AjaxRequest treats as the ID of
    ''' the control to rebind.
    ''' </summary>
    Protected WithEvents hid_AjaxRequestArgs As Global.System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Receives the alphaIndex query-string value in InitPage, so it carries that value into the
    ''' rendered page.
    ''' </summary>
    Protected WithEvents hid_AlphaIndex As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents sm As Global.System.Web.UI.ScriptManager
    Protected WithEvents rAjaxManager As Global.Telerik.Web.UI.RadAjaxManager
    Protected WithEvents rAjaxLoadPanel As Global.Telerik.Web.UI.RadAjaxLoadingPanel
    Protected WithEvents rAjaxLoadPanelSmall As Global.Telerik.Web.UI.RadAjaxLoadingPanel
    Protected WithEvents rWinManager As Global.Telerik.Web.UI.RadWindowManager
    Protected WithEvents div_topBanner As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents div_pageTitle As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents cph_01 As Global.System.Web.UI.WebControls.ContentPlaceHolder
    Protected WithEvents div_serverInfo As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents div_autoReloader As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Per-user session state, read from Session("SessionVariables") in InitPage and stored back in
    ''' Page_Unload; the drawing methods read the agent, language and page title from it, so
    ''' InitPage must have run before any of them.
    ''' </summary>
    Protected vars As SessionVars

    ''' <summary>
    ''' Declaration order is the order in which DrawTopBanner renders the icons, and each member's
    ''' name is put into the menu icon URL format in DrawNavItem, so renaming a member changes the
    ''' icon file it needs.
    ''' </summary>
    Private Enum NavItems
        Schemes
        LicenseKeys
        LicenseCalculation
        ErrorParams
        Messages
        Logs
        PollStats
        Agents
        ImportExport
        System
        Software
        License
    End Enum

    ''' <summary>
    ''' Lets InitPage be called from several Init handlers while doing its work only once per page
    ''' instance.
    ''' </summary>
    Private _pageInitialized As Boolean = False
    ''' <summary>
    ''' Application-wide license read in InitPage; it decides the server info panel, the demo marker
    ''' and whether the licensing navigation items are offered.
    ''' </summary>
    Private _license As HelpersAutoprov.XLicense.Lic

    'labels
    Private _t_schemes As String
    ''' <summary>
    ''' Localized texts filled by LoadLabels; the _t_ fields are visible labels and tooltips, and
    ''' _a_logout is the text handed to the logout confirmation dialog.
    ''' </summary>
    Private _t_licenseKeys As String
    Private _t_licenseCalculation As String
    Private _t_errorparams As String
    Private _t_messages As String
    Private _t_logs As String
    Private _t_pollStats As String
    Private _t_agents As String
    Private _t_importexport As String
    Private _t_system As String
    Private _t_software As String
    Private _t_license As String
    Private _t_logout As String
    Private _a_logout As String
    Private _t_helpEnglish As String
    Private _t_helpGerman As String
    Private _t_ok As String
    Private _t_cancel As String
    Private _t_sessionTimeout As String

    'css classes
    Private Const _css_div_sessionTimeout As String = "div_sessionTimeout"

    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property

    ''' <summary>
    ''' Called from both rWinManager_Init and Page_Init because ASP.NET raises Init on child
    ''' controls before the master page itself, so whichever handler fires first does the setup.
    ''' </summary>
    Protected Sub InitPage()
        If Not _pageInitialized Then
            'Initialize variables only once
            _pageInitialized = True

            'Check site access
            Try
                ' A missing entry or a failed cast leaves vars as Nothing, and the check below
                ' turns that into a redirect.
                vars = CType(Session("SessionVariables"), SessionVars)
            Catch
            End Try
            ' An agent with an empty GUID counts as not logged in; Response.Redirect with one
            ' argument ends the request, so nothing after it runs for such a user.
            If vars Is Nothing OrElse vars.agent.GUID = "" Then
                Response.Redirect("../../editor/builder/error.aspx")
            End If

            'LICENSE
            _license = CType(Application("Application_License"), HelpersAutoprov.XLicense.Lic)
            If _license Is Nothing Then
                Response.Redirect("../../editor/builder/error.aspx")
            End If

            'Register common JS files
            HelpersBrileVia.Scripts.RegisterFileHeader("../../js/jquery-1.8.2.min.js", "")
            HelpersBrileVia.Scripts.RegisterFileHeader("../../js/jquery-ui.js", "")
            HelpersBrileVia.Scripts.RegisterFileHeader("../../js/jquery.ak.js", "")
            HelpersBrileVia.Scripts.RegisterFileHeader("../../js/jquery.zclip.js", "")

            'Register common CSS files
            HelpersBrileVia.Styles.RegisterStyleFile(Consts.URLs.CSS.Common, "")
            HelpersBrileVia.Styles.RegisterStyleFile(Consts.URLs.CSS.Master, "")
            HelpersBrileVia.Styles.RegisterStyleFile(Consts.URLs.CSS.jQueryUI, "")

            'Register favicon
            HelpersBrileVia.Styles.RegisterFavIcon(Consts.URLs.Images.Others.favicon)

            'Set infobox parameters
            HelpersBrileVia.InfoBox.Init( _
            1.0, _
            "infobox", _
            "info", _
            "error", _
            Consts.URLs.Images.Icons.x48.info, _
            Consts.URLs.Images.Icons.x48.alert)

            ' Labels must be loaded before Page_Init goes on to DrawTopBanner, because the banner,
            ' buttons and countdown copy these texts into controls and script.
            LoadLabels()

            'save the Alpha index
            hid_AlphaIndex.Value = Request.QueryString("alphaIndex")
        End If
    End Sub

    ''' <summary>
    ''' Order matters: InitPage fills vars, _license and the labels that HeaderTitle and
    ''' DrawTopBanner read. LoadJS reads rWinManager.Windows(0), which rWinManager_Init has already
    ''' added because child Init fires first.
    ''' </summary>
    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        InitPage()
        HeaderTitle()
        DrawTopBanner()
        LoadJS()
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        rAjaxLoadPanel.EnableEmbeddedSkins = True
        rAjaxLoadPanel.Skin = "Default"

        ' Replaces the small loading panel's default content with a single 16px loading image.
        Dim img As New System.Web.UI.WebControls.Image
        img.ImageUrl = Consts.URLs.Images.Others.loading16
        rAjaxLoadPanelSmall.Skin = "Default"
        rAjaxLoadPanelSmall.Controls.Clear()
        rAjaxLoadPanelSmall.Controls.Add(img)

        'Ajax
        Dim rg As Telerik.Web.UI.RadGrid = CType(cph_01.FindControl("rGrid"), Telerik.Web.UI.RadGrid)
        If rg IsNot Nothing Then
            rAjaxManager.AjaxSettings.AddAjaxSetting(rAjaxManager, rg, rAjaxLoadPanel)
        End If
        ' Points at the client function emitted by LoadJS, which calls start_countdown after each
        ' AJAX response and so resets the session countdown.
        rAjaxManager.ClientEvents.OnResponseEnd = "rAjaxManager_OnResponseEnd"

        AddAutoReloader()
        ShowServerInfo()
    End Sub

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        ' Writes the SessionVars object back so that changes made during this request persist; it
        ' is skipped when InitPage never obtained one.
        If vars IsNot Nothing Then
            Session("SessionVariables") = vars
        End If
    End Sub

    Protected Sub sm_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles sm.Init
        'just in case the child pages forgets to set this on:
        sm.EnablePartialRendering = True
    End Sub

    ''' <summary>
    ''' Adds the single shared popup window rWin_mp. DestroyOnClose is False, so the window stays in
    ''' the manager after closing and LoadJS's resize script can still find it as Windows(0). Its
    ''' BeforeClose hook is the LoadJS function that triggers grid rebinding.
    ''' </summary>
    Protected Sub rWinManager_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles rWinManager.Init
        InitPage()

        'create and add a RadWindow
        Dim rWin As New Telerik.Web.UI.RadWindow()

        With rWin
            .ID = "rWin_mp"
            .DestroyOnClose = False
            .ReloadOnShow = False
            .VisibleOnPageLoad = False
            .Modal = True
            .ShowContentDuringLoad = True
            .VisibleStatusbar = False
            .Animation = Telerik.Web.UI.WindowAnimation.None
            .Behaviors = Telerik.Web.UI.WindowBehaviors.Close Or Telerik.Web.UI.WindowBehaviors.Reload
            .EnableEmbeddedSkins = False
            .Skin = "Default"
            .OnClientBeforeClose = "rWinManager_BeforeClose"
        End With

        rWinManager.Windows.Add(rWin)

        HelpersLanbeVia.RadWindow.SetOpenWindowScript()
    End Sub

    ''' <summary>
    ''' Receives the client ajaxRequest sent by rWinManager_BeforeClose; the argument is the control
    ''' ID taken from hid_AjaxRequestArgs.
    ''' </summary>
    Protected Sub rAjaxManager_AjaxRequest(ByVal sender As Object, ByVal e As Telerik.Web.UI.AjaxRequestEventArgs) Handles rAjaxManager.AjaxRequest
        Dim controlToBind As String = e.Argument
        ' In VB, Nothing compares equal to "", so neither Nothing nor an empty argument is greater
        ' than "" and only a non-empty ID leads to a lookup.
        If controlToBind > "" Then
            Dim o As Object = cph_01.Page.FindControl(controlToBind)
            'Implement other radcontrols if needed
            If TypeOf o Is Telerik.Web.UI.RadGrid Then
                DirectCast(o, Telerik.Web.UI.RadGrid).Rebind()
            End If
        End If
        'reset the timer
        If Consts.ConfigManager.SESSION_TIMEOUT_MINUTES > 0 Then
            Dim sb As New System.Text.StringBuilder
            With sb
                Dim cr As String = Environment.NewLine
                .Append(cr & "$(document).ready(function(){")
                .Append(cr & "    clearInterval(countdown_interval);")
                .Append(cr & "});")
            End With
            HelpersBrileVia.Scripts.RegStartupScript(sb.ToString, "")
        End If
    End Sub

    Private Sub LoadLabels()
        ' Each specific string is looked up by this class's name and a numeric index. Indexes 1 to
        ' 4 hold the logout and help texts and 11 to 23 the navigation and timeout texts, so a new
        ' label needs a resource under a new index.
        Dim rm As System.Resources.ResourceManager = HelpersBrileVia.Resources.GetResourceManager(vars.Language)
        Dim r As String = "editor_builder_mp_editor"
        Dim c As String = ""
        'COMMON STRINGS
        _t_ok = HelpersBrileVia.Resources.GetGeneralString(rm, HelpersBrileVia.Resources.GeneralStrings.OK, "", True)
        _t_cancel = HelpersBrileVia.Resources.GetGeneralString(rm, HelpersBrileVia.Resources.GeneralStrings.Cancel, "", True)
        'SPECIFIC STRINGS
        'Only labels or strings specific to this webform
        _t_logout = HelpersBrileVia.Resources.GetString(rm, r, c, 1, True)
        _a_logout = HelpersBrileVia.Resources.GetString(rm, r, c, 2, False)
        _t_helpEnglish = HelpersBrileVia.Resources.GetString(rm, r, c, 3, True)
        _t_helpGerman = HelpersBrileVia.Resources.GetString(rm, r, c, 4, True)
        _t_schemes = HelpersBrileVia.Resources.GetString(rm, r, c, 11, True)
        _t_errorparams = HelpersBrileVia.Resources.GetString(rm, r, c, 12, True)
        _t_messages = HelpersBrileVia.Resources.GetString(rm, r, c, 13, True)
        _t_logs = HelpersBrileVia.Resources.GetString(rm, r, c, 14, True)
        _t_agents = HelpersBrileVia.Resources.GetString(rm, r, c, 15, True)
        _t_importexport = HelpersBrileVia.Resources.GetString(rm, r, c, 16, True)
        _t_system = HelpersBrileVia.Resources.GetString(rm, r, c, 17, True)
        _t_software = HelpersBrileVia.Resources.GetString(rm, r, c, 18, True)
        _t_license = HelpersBrileVia.Resources.GetString(rm, r, c, 19, True)
        _t_sessionTimeout = HelpersBrileVia.Resources.GetString(rm, r, c, 20, False)
        _t_pollStats = HelpersBrileVia.Resources.GetString(rm, r, c, 21, False)
        _t_licenseKeys = HelpersBrileVia.Resources.GetString(rm, r, c, 22, True)
        _t_licenseCalculation = HelpersBrileVia.Resources.GetString(rm, r, c, 23, True)
    End Sub

    ''' <summary>
    ''' Emits the shared client functions in one header block under the key js_master_page, so the
    ''' popup close handler and the resize handler exist before any popup is shown.
    ''' </summary>
    Private Sub LoadJS()
        Dim sb As New System.Text.StringBuilder
        With sb
            Dim cr As String = Environment.NewLine
            'rAjaxManager_OnResponseEnd()
            .Append(cr & "function rAjaxManager_OnResponseEnd() {")
            .Append(cr & "  try {")
            .Append(cr & "    start_countdown();")
            .Append(cr & "  } catch (e1) {}")
            .Append(cr & "}")
            'rWinManager_BeforeClose()
            .Append(cr & "function rWinManager_BeforeClose(sender, eventArgs) {")
            .Append(cr & "  var radWin = GetRadWindowManager().getActiveWindow();")
            .Append(cr & "  var content = radWin.get_contentFrame().contentWindow;")
            .Append(cr & "  try {")
            .AppendFormat(cr & "var hid_update = content.$('.{0}');", "hidUpdate")
            .Append(cr & "      var update = (hid_update && hid_update.val() && hid_update.val().length>0);")
            .Append(cr & "      var arg = eventArgs.get_argument();")
            .Append(cr & "      if (arg || update) {")
            .AppendFormat(cr & "    var ajaxRequestArgs = $('#{0}').val();", Me.hid_AjaxRequestArgs.ClientID)
            .AppendFormat(cr & "    $find('{0}').ajaxRequest(ajaxRequestArgs);", Me.rAjaxManager.ClientID)
            .Append(cr & "      }")
            .Append(cr & "  } catch (e2) {}")
            .AppendFormat(cr & "  radWin.setUrl('{0}');", "../../editor/builder/popupLoading.aspx")
            .Append(cr & "}")
            'rWin_Resize()
            .Append(cr & "function rWin_Resize(sender, eventArgs) {")
            .Append(cr & "        var radWM = GetRadWindowManager();")
            .Append(cr & "        if (!radWM) return;")
            .AppendFormat(cr & "  var radWin = radWM.getWindowById(""{0}"");", Me.rWinManager.Windows(0).ClientID)
            .Append(cr & "        if (!radWin) return;")
            .Append(cr & "        radWin.set_width(document.body.offsetWidth - 60);")
            .Append(cr & "}")
            'document.ready(. . .)
            .Append(cr & "$(document).ready(function(){")
            .Append(cr & "    $(window).resize(function(){")
            .Append(cr & "        rWin_Resize();")
            .Append(cr & "    });")
            .Append(cr & "});")
        End With
        HelpersBrileVia.Scripts.RegisterBlockHeader(sb.ToString, "js_master_page")
    End Sub

    Private Sub AddAutoReloader()
        ' Only when the configured session timeout is 0 does the page embed a hidden, zero-sized
        ' iframe that loads autoReloader.aspx; with a positive setting, DrawButtons draws the
        ' countdown instead.
        If Consts.ConfigManager.SESSION_TIMEOUT_MINUTES = 0 Then
            div_autoReloader.Style.Add("display", "none")
            div_autoReloader.InnerHtml = String.Format("<iframe border=""0"" width=""0"" height=""0"" name=""autoReload"" src=""{0}""></iframe>", "../../editor/builder/autoReloader.aspx")
        End If
    End Sub

    Private Sub ShowServerInfo()
        ' A StreamToPrimary server hides the panel; any other server type lists the license's
        ' autoprov URL followed by one line for each primary server in the license.
        If _license.serverType = HelpersAutoprov.XLicense.Enums.ServerType.StreamToPrimary Then
            div_serverInfo.Visible = False
        Else
            div_serverInfo.Attributes.Add("class", "div_serverInfo")

            ' The session's current primary server is compared by ServerGUID in the loop, so the
            ' matching entry renders green and every other entry gray.
            Dim primaryServerToStream As HelpersAutoprov.XLicense.LicPrimaryServer = DirectCast(Session("Session_PrimaryServer"), HelpersAutoprov.XLicense.LicPrimaryServer)

            Dim sb As New System.Text.StringBuilder
            sb.AppendFormat("autoprov url: {0}", _license.autoprovURL)

            For Each ps As HelpersAutoprov.XLicense.LicPrimaryServer In _license.PrimaryServers
                sb.Append("<br>")
                sb.AppendFormat("<span style='color:{0}'>", IIf(primaryServerToStream.ServerGUID = ps.ServerGUID, "green", "gray"))
                ' Each link points at the server's own autoprov URL with ?echo appended and opens
                ' in a new browser tab, with the server description as its text.
                sb.AppendFormat("Primary server: ""<b><a href='{0}?echo' target='_blank' title='{0}'>{1}</a></b>""", ps.AutoprovURL, ps.Description)
                sb.AppendFormat("</span>")
            Next

            div_serverInfo.InnerHtml = sb.ToString

            ' Once the DOM is ready, pads the bottom of the body by the panel height plus 10px (a
            ' 40px panel gives 50px), so the end of the page keeps room for the panel.
            Dim sb_js As New System.Text.StringBuilder
            sb_js.Append("$(document).ready(function(){")
            sb_js.AppendFormat("$('body').css('padding-bottom', $('#{0}').height() + 10);", div_serverInfo.ClientID)
            sb_js.Append("});")
            HelpersBrileVia.Scripts.RegStartupScript(sb_js.ToString, False)
        End If
    End Sub

    Private Sub HeaderTitle()
        Me.Page.Header.Title = vars.sys_pageTitle
    End Sub

    ''' <summary>
    ''' Builds a one-row, full-width table: a navigation cell, an optional demo cell, then a cell
    ''' for help, logout and countdown. The later cells have width 1, so they shrink to their
    ''' content and the navigation cell takes the rest.
    ''' </summary>
    Private Sub DrawTopBanner()
        Dim agent As HelpersBrileVia.Structures.Agent = vars.agent
        Dim div_nav As System.Web.UI.HtmlControls.HtmlGenericControl
        Dim isMelvaRexSuperAdmin As Boolean = HelpersAutoprov.Common.IsMelvaRexSuperAdmin(_license.customerGUID, agent.AgentType)

        Dim tbl_root As New System.Web.UI.WebControls.Table
        Dim tc As System.Web.UI.WebControls.TableCell
        Dim tr As New System.Web.UI.WebControls.TableRow

        div_topBanner.Controls.Add(tbl_root)
        div_topBanner.Attributes.Add("class", "div_topBanner")

        tbl_root.CellPadding = 0
        tbl_root.CellSpacing = 0
        tbl_root.Width = Web.UI.WebControls.Unit.Percentage(100)
        tbl_root.Rows.Add(tr)

        tc = New System.Web.UI.WebControls.TableCell
        tr.Cells.Add(tc)

        div_nav = New System.Web.UI.HtmlControls.HtmlGenericControl("div")
        Dim ul_nav As New System.Web.UI.HtmlControls.HtmlGenericControl("ul")

        Dim label As String = ""
        Dim url As String = ""

        tc.Controls.Add(div_nav)
        div_nav.Controls.Add(ul_nav)
        div_nav.Attributes.Add("class", "div_nav")

        Dim rightRequired As Boolean
        ' Enum.GetValues returns the members in ascending value order, which here is declaration
        ' order. Every current member has a Case that overrides the AgentType default; a member
        ' added without one would keep AgentType < 2 as its check and reuse the previous item's
        ' label and URL.
        For Each navItem As NavItems In [Enum].GetValues(GetType(NavItems))
            rightRequired = agent.AgentType < 2
            Select Case navItem
                Case NavItems.Schemes
                    label = _t_schemes
                    url = "../../editor/phone_params/schemes.aspx"
                    rightRequired = HelpersBrileVia.PageRights.HasRight(agent, 21, 22)
                Case NavItems.LicenseKeys
                    label = _t_licenseKeys
                    url = "../../editor/licensing/licenseKeys.aspx"
                    ' License keys also need licensing to be enabled in the license; license
                    ' calculation further needs the super-admin flag computed at the top of this
                    ' method.
                    rightRequired = _license.Licensing.Enabled And HelpersBrileVia.PageRights.HasRight(agent, 121, 122)
                Case NavItems.LicenseCalculation
                    label = _t_licenseCalculation
                    url = "../../editor/licensing/licenseCalculation.aspx"
                    rightRequired = _license.Licensing.Enabled And HelpersBrileVia.PageRights.HasRight(agent, 131, 132) And isMelvaRexSuperAdmin
                Case NavItems.ErrorParams
                    label = _t_errorparams
                    url = "../../editor/phone_params/errorParams.aspx"
                    rightRequired = HelpersBrileVia.PageRights.HasRight(agent, 45, 46)
                Case NavItems.Messages
                    label = _t_messages
                    url = "../../editor/phone_params/messages.aspx"
                    rightRequired = HelpersBrileVia.PageRights.HasRight(agent, 51, 52)
                Case NavItems.Logs
                    label = _t_logs
                    url = "../../editor/logs/logs.aspx"
                    rightRequired = HelpersBrileVia.PageRights.HasRight(agent, 61, 62)
                Case NavItems.PollStats
                    label = _t_pollStats
                    url = "../../editor/system/pollStats.aspx"
                    rightRequired = HelpersBrileVia.PageRights.HasRight(agent, 67, 67)
                Case NavItems.Agents
                    label = _t_agents
                    url = "../../editor/system/agents.aspx"
                    rightRequired = HelpersBrileVia.PageRights.HasRight(agent, 11, 12)
                Case NavItems.ImportExport
                    label = _t_importexport
                    url = "../../editor/system/importExport.aspx"
                    rightRequired = HelpersBrileVia.PageRights.HasRight(agent, 72, 72)
                Case NavItems.System
                    label = _t_system
                    url = "../../editor/system/configuration.aspx"
                    rightRequired = HelpersBrileVia.PageRights.HasRight(agent, 91, 92)
                Case NavItems.Software
                    label = _t_software
                    url = "../../editor/system/software.aspx"
                    rightRequired = HelpersBrileVia.PageRights.HasRight(agent, 81, 82)
                Case NavItems.License
                    label = _t_license
                    url = "../../editor/system/license.aspx"
                    rightRequired = HelpersBrileVia.PageRights.HasRight(agent, 95, 96)
            End Select
            If rightRequired Then
                DrawNavItem(ul_nav, navItem, label, url)
            End If
        Next

        'Add demo
        If _license.isDemoLicense Then
            ' Demo licenses get an extra narrow cell between the navigation and the buttons,
            ' showing the text demo with the demo CSS class.
            tc = New System.Web.UI.WebControls.TableCell
            tr.Cells.Add(tc)
            tc.Width = 1
            tc.Text = "demo"
            tc.CssClass = "demo"
        End If

        tc = New System.Web.UI.WebControls.TableCell
        tr.Cells.Add(tc)
        tc.Width = 1
        DrawButtons(tc)

        ' The ak_ plugins come from jquery.ak.js, which InitPage registers. The hover plugin
        ' targets the navigation icon images, whose title attributes carry the labels set in
        ' DrawNavItem.
        Dim sb As New System.Text.StringBuilder
        With sb
            Dim cr As String = Environment.NewLine
            .Append(cr & "$(document).ready(function(){")
            .AppendFormat(cr & "$('#{0}').ak_FixObjScroll();", div_topBanner.ClientID)
            .AppendFormat(cr & "$('div #{0} ul li img').ak_ImageTitleHover( {{", div_nav.ClientID)
            .AppendFormat(cr & "  $class_nav_wrapper: '{0}',", "nav_wrapper")
            .AppendFormat(cr & "  $class_nav_caption: '{0}',", "nav_caption")
            .Append(cr & "        $fade_opacity: 0.5,")
            .Append(cr & "        $fade_speed: 500,")
            .Append(cr & "        $caption_margin: 22,")
            .Append(cr & "        $caption_speed: 500")
            .Append(cr & "    });")
            .Append(cr & "});")
        End With
        HelpersBrileVia.Scripts.RegisterBlockHeader(sb.ToString(), "js_master_page_top_banner")
    End Sub

    ''' <summary>
    ''' Each item renders as li &gt; a &gt; img, and the label appears only as the image's title.
    ''' The icon URL fills the menu icon format with the enum name: NavItems.PollStats, for example,
    ''' supplies "PollStats".
    ''' </summary>
    Private Sub DrawNavItem(ByVal parentCtrl As System.Web.UI.Control, ByVal navItem As NavItems, ByVal navItemLabel As String, ByVal navItemURL As String)
        Dim li As New System.Web.UI.HtmlControls.HtmlGenericControl("li")
        Dim a As New System.Web.UI.WebControls.HyperLink
        Dim img As New System.Web.UI.WebControls.Image
        Dim imgURL As String = String.Format(Consts.URLs.Images.Icons.x48.menuIconsFormat, [Enum].GetName(GetType(NavItems), navItem))

        parentCtrl.Controls.Add(li)
        li.Controls.Add(a)
        a.Controls.Add(img)
        a.NavigateUrl = navItemURL
        img.ImageUrl = imgURL
        img.Attributes.Add("title", navItemLabel)
    End Sub

    ''' <summary>
    ''' Lays out an outer table with the help-icon table in its first cell and the logout image in
    ''' its second, adds it to the banner cell, and appends the countdown after it when a session
    ''' timeout is configured.
    ''' </summary>
    Private Sub DrawButtons(ByVal ctrlHolder As System.Web.UI.Control)
        Dim tbl_root As System.Web.UI.WebControls.Table
        Dim tbl_icons As New System.Web.UI.WebControls.Table
        Dim icon_logout As System.Web.UI.WebControls.Image
        Dim tr_root As System.Web.UI.WebControls.TableRow
        Dim tr_icons As New System.Web.UI.WebControls.TableRow
        Dim td As System.Web.UI.WebControls.TableCell

        tbl_icons.Rows.Add(tr_icons)
        tbl_icons.CellPadding = 0
        tbl_icons.CellSpacing = 0

        DrawHelpLink(tr_icons, HelpersBrileVia.Enums.Language.English)
        DrawHelpLink(tr_icons, HelpersBrileVia.Enums.Language.German)

        'Logout
        icon_logout = New System.Web.UI.WebControls.Image

        With icon_logout
            ' The fixed ID gives the logout image a stable identity for the confirm dialog
            ' registered below, which receives error.aspx as its target along with the OK and
            ' Cancel labels.
            .ID = "btn_logout"
            .ImageUrl = Consts.URLs.Images.Icons.x32.logout
            .AlternateText = _t_logout
            .Style.Add("cursor", "pointer")
        End With

        tbl_root = New System.Web.UI.WebControls.Table()
        tr_root = New System.Web.UI.WebControls.TableRow()

        tbl_root.CellPadding = 5
        tbl_root.CellSpacing = 0

        tbl_root.Rows.Add(tr_root)

        td = New System.Web.UI.WebControls.TableCell()
        td.Controls.Add(tbl_icons)
        tr_root.Cells.Add(td)

        td = New System.Web.UI.WebControls.TableCell()
        td.Controls.Add(icon_logout)
        tr_root.Cells.Add(td)

        'assign the root element to the controlholder
        ctrlHolder.Controls.Add(tbl_root)

        HelpersBrileVia.jQueryUI.RegisterDialogConfirm(icon_logout, _a_logout, _t_ok, _t_cancel, False, "../../editor/builder/error.aspx", True)

        If Consts.ConfigManager.SESSION_TIMEOUT_MINUTES > 0 Then
            DrawCountdown(ctrlHolder)
        End If
    End Sub

    ''' <summary>
    ''' Adds one help cell per call. German selects the german manual folder and the German label,
    ''' and any other language selects the english ones; the icon URL is filled with the language's
    ''' integer enum value.
    ''' </summary>
    Private Sub DrawHelpLink(ByRef tr As System.Web.UI.WebControls.TableRow, ByVal language As HelpersBrileVia.Enums.Language)
        Dim tc As New System.Web.UI.WebControls.TableCell
        Dim icon_help As New System.Web.UI.WebControls.HyperLink
        Dim UrlFormat As String = "https://docs.example/manual/{0}/index.html"
        Dim UrlLang As String = IIf(language = HelpersBrileVia.Enums.Language.German, "german", "english")
        tr.Cells.Add(tc)
        tc.Controls.Add(icon_help)
        tc.Style.Add("padding", "5px")
        icon_help.Text = IIf(language = HelpersBrileVia.Enums.Language.German, _t_helpGerman, _t_helpEnglish)
        icon_help.ImageUrl = String.Format(Consts.URLs.Images.Icons.x32.format_help, CType(language, Integer))
        icon_help.NavigateUrl = String.Format(UrlFormat, UrlLang)
        icon_help.Target = "_blank"
    End Sub

    ''' <summary>
    ''' The displayed count starts from Session.Timeout, not from the configured
    ''' SESSION_TIMEOUT_MINUTES, which only decides whether this method is called at all.
    ''' </summary>
    Private Sub DrawCountdown(ByRef ctrlHolder As System.Web.UI.Control)
        Dim div_countdown As New System.Web.UI.HtmlControls.HtmlGenericControl("div")
        ctrlHolder.Controls.Add(div_countdown)

        Dim sb As New System.Text.StringBuilder

        With sb
            Dim cr As String = Environment.NewLine
            'get_elapsed_time_string()
            .Append(cr & "function get_elapsed_time_string(total_seconds) {")
            .Append(cr & "    function pretty_time_string(num) {")
            .Append(cr & "        return ( num < 10 ? '0' : '') + num;")
            .Append(cr & "    }")
            .Append(cr & "    var hours = Math.floor(total_seconds / 3600);")
            .Append(cr & "    total_seconds = total_seconds % 3600;")
            .Append(cr & "    var minutes = Math.floor(total_seconds / 60);")
            .Append(cr & "    total_seconds = total_seconds % 60;")
            .Append(cr & "    var seconds = Math.floor(total_seconds);")
            .Append(cr & "    hours = pretty_time_string(hours);")
            .Append(cr & "    minutes = pretty_time_string(minutes);")
            .Append(cr & "    seconds = pretty_time_string(seconds);")
            .Append(cr & "    var currentTimeString = hours + ':' + minutes + ':' + seconds;")
            .Append(cr & "    return currentTimeString;")
            .Append(cr & "}")
            'stop_countdown()
            .Append(cr & "var countdown_interval;")
            .Append(cr & "function stop_countdown() {")
            .Append(cr & "    clearInterval(countdown_interval);")
            .Append(cr & "}")
            'start_countdown()
            .Append(cr & "    function start_countdown() {")
            .Append(cr & "        stop_countdown();")
            .AppendFormat(cr & "  var orig_seconds = {0};", Session.Timeout * 60)
            .Append(cr & "        var elapsed_seconds = orig_seconds;")
            .Append(cr & "        var div_timer = $('<div/>').text(get_elapsed_time_string(elapsed_seconds));")
            .Append(cr & "        var div_bar = $('<div/>').css({")
            .Append(cr & "            'text-align':'center',")
            .Append(cr & "            'width':'80px',")
            .Append(cr & "            'height':'4px',")
            .Append(cr & "            'border':'solid 1px gray',")
            .AppendFormat(cr & "      'background':'url({0}) no-repeat 0px 0px'", Consts.URLs.Images.Others.bgTimer_100)
            .Append(cr & "        });")
            .AppendFormat(cr & "  $('#{0}').empty().append(div_timer).append(div_bar).css({{", div_countdown.ClientID)
            .Append(cr & "            'text-align':'center',")
            .Append(cr & "            'width':'80px',")
            .Append(cr & "            'margin':'0px auto',")
            .Append(cr & "            'display':'table',")
            .Append(cr & "            'padding':'0px 3px 3px 3px'")
            .Append(cr & "        });")
            'Countdown
            .Append(cr & "        countdown_interval = setInterval(function() {")
            .Append(cr & "            elapsed_seconds -= 1;")
            .Append(cr & "            if (elapsed_seconds==0) {")
            .AppendFormat(cr & "          $('.{0}').dialog('open');", _css_div_sessionTimeout)
            .Append(cr & "                clearInterval(countdown_interval);")
            .Append(cr & "            }")
            .Append(cr & "            div_timer.text(get_elapsed_time_string(elapsed_seconds));")
            ' percent runs from 0 down to -1 as time passes. With a 20-minute timeout (1200 s),
            ' after 700 s elapsed_seconds is 500 and percent is about -0.583; that is below -0.5
            ' but not below -0.75, so the 033 image is shown, offset by about -46.7px of the 80px
            ' bar.
            .Append(cr & "            var percent = (elapsed_seconds-orig_seconds)/orig_seconds;")
            .Append(cr & "            if (percent<-0.75) {")
            .AppendFormat(cr & "          div_bar.css('background-image', 'url({0})')", Consts.URLs.Images.Others.bgTimer_000)
            .Append(cr & "            } else if (percent<-0.5) {")
            .AppendFormat(cr & "          div_bar.css('background-image', 'url({0})')", Consts.URLs.Images.Others.bgTimer_033)
            .Append(cr & "            } else if (percent<-0.25) {")
            .AppendFormat(cr & "          div_bar.css('background-image', 'url({0})')", Consts.URLs.Images.Others.bgTimer_066)
            .Append(cr & "            }")
            .Append(cr & "            div_bar.css('background-position', percent*80 +'px');")
            .Append(cr & "        }, 1000);")
            .Append(cr & "    }")
            'INITIALIZER
            .Append(cr & "$(document).ready(function(){")
            'start the timer, when a page is loading
            .Append(cr & "    start_countdown();")
            'Disabler screen
            .Append(cr & "    $('<div/>')")
            .Append(cr & "        .appendTo('body')")
            .Append(cr & "        .empty()")
            .AppendFormat(cr & "  .addClass('{0}')", _css_div_sessionTimeout)
            .Append(cr & "        .css({'text-align':'center'})")
            .AppendFormat(cr & "  .html('{0}')", _t_sessionTimeout)
            .Append(cr & "        .dialog({")
            .Append(cr & "            autoOpen: false,")
            .Append(cr & "            modal: true,")
            .Append(cr & "            bgiframe: true,")
            .Append(cr & "            draggable: false,")
            .Append(cr & "            zIndex: 10000,")
            .AppendFormat(cr & "      close: function(e, ui) {{ window.location.replace('{0}') }},", "../../editor/builder/error.aspx")
            .Append(cr & "            buttons: {")
            .Append(cr & "            OK: function() {")
            .AppendFormat(cr & "          window.location.replace('{0}');", "../../editor/builder/error.aspx")
            .Append(cr & "                $(this).dialog('close');")
            .Append(cr & "            }")
            .Append(cr & "            }")
            .Append(cr & "        });")
            .Append(cr & "});")

        End With
        HelpersBrileVia.Scripts.RegStartupScript(sb.ToString, "")
    End Sub

End Class
