''' <summary>
''' Code-behind of the popup master (ASP.editor_builder_mp_popup_master): the scripts and styles
''' of the popup pages, the infobox, and hid_update, which mp_editor's window close handler reads
''' through the class hidUpdate to rebind its grid; and, as mp_editor, its own window for the pages it opens
''' (radWin_Open), whose closing rebinds the grid named in hid_AjaxRequestArgs when the opened page set its hid_update.
''' </summary>
Public Class editor_builder_mp_popup
    Inherits System.Web.UI.MasterPage

    Protected WithEvents sm As Global.System.Web.UI.ScriptManager
    Protected WithEvents hid_update As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hid_AjaxRequestArgs As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents rAjaxManager As Global.Telerik.Web.UI.RadAjaxManager
    Protected WithEvents rAjaxLoadPanel As Global.Telerik.Web.UI.RadAjaxLoadingPanel
    Protected WithEvents rAjaxLoadPanelSmall As Global.Telerik.Web.UI.RadAjaxLoadingPanel
    Protected WithEvents rWinManager As Global.Telerik.Web.UI.RadWindowManager
    Protected WithEvents cph_01 As Global.System.Web.UI.WebControls.ContentPlaceHolder
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        HelpersBrileVia.Scripts.RegisterFileHeader("../../js/jquery-1.8.2.min.js", "")
        HelpersBrileVia.Scripts.RegisterFileHeader("../../js/jquery-ui.js", "")
        HelpersBrileVia.Scripts.RegisterFileHeader("../../js/jquery.ak.js", "")
        HelpersBrileVia.Scripts.RegisterFileHeader("../../js/jquery.zclip.js", "")
        HelpersBrileVia.Styles.RegisterStyleFile(Consts.URLs.CSS.Common, "")
        HelpersBrileVia.Styles.RegisterStyleFile(Consts.URLs.CSS.Master, "")
        HelpersBrileVia.Styles.RegisterStyleFile(Consts.URLs.CSS.jQueryUI, "")
        HelpersBrileVia.InfoBox.Init(1.0, "infobox", "info", "error", Consts.URLs.Images.Icons.x48.info, Consts.URLs.Images.Icons.x48.alert)
        ' resizeFrame() fits the window's frame to the page (brandSetup calls it after adding text).
        HelpersBrileVia.Scripts.RegisterBlockHeader("function resizeFrame() { var f = window.frameElement; if (f) f.style.height = (document.body.scrollHeight + 20) + 'px'; }", "js_popup_master")
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A HiddenField renders no class attribute, so the class is set on the client.
        HelpersBrileVia.Scripts.RegStartupScript(String.Format("$('#{0}').addClass('hidUpdate');", hid_update.ClientID), "js_hidUpdate")
        HelpersBrileVia.Scripts.RegisterBlockHeader(String.Format("function rWinManager_BeforeClose(sender, eventArgs) {{ var radWin = GetRadWindowManager().getActiveWindow();" &
            " try {{ var hid_update = radWin.get_contentFrame().contentWindow.$('.hidUpdate'); if (eventArgs.get_argument() || (hid_update && hid_update.val()))" &
            " $find('{0}').ajaxRequest($('#{1}').val()); }} catch (e2) {{}} radWin.setUrl('../../editor/builder/popupLoading.aspx'); }}",
            rAjaxManager.ClientID, hid_AjaxRequestArgs.ClientID), "js_popup_window")
    End Sub

    Protected Sub rWinManager_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles rWinManager.Init
        rWinManager.Windows.Add(New Telerik.Web.UI.RadWindow With {.ID = "rWin_mp", .Modal = True, .OnClientBeforeClose = "rWinManager_BeforeClose"})
        HelpersLanbeVia.RadWindow.SetOpenWindowScript()
    End Sub

    Protected Sub rAjaxManager_AjaxRequest(ByVal sender As Object, ByVal e As Telerik.Web.UI.AjaxRequestEventArgs) Handles rAjaxManager.AjaxRequest
        Dim o As Object = If(e.Argument > "", cph_01.Page.FindControl(e.Argument), Nothing)
        If TypeOf o Is Telerik.Web.UI.RadGrid Then DirectCast(o, Telerik.Web.UI.RadGrid).Rebind()
    End Sub

    ''' <summary>Shows the popup sized to its content.</summary>
    Public Sub show_Popup()
        HelpersBrileVia.Scripts.RegStartupScript("$(document).ready(function(){ resizeFrame(); });", "js_show_popup")
    End Sub
End Class
