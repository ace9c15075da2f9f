Imports HelpersBrileVia.Structures

''' <summary>
''' The start page ~/editor/builder/login.aspx: checks the agent's login name and password, keeps
''' the agent in SessionVars under Session("SessionVariables") and goes on to the first menu page
''' its rights allow. After a failed try the captcha (captcha.aspx) must be typed as well.
''' </summary>
Public Class editor_builder_login
    Inherits System.Web.UI.Page

    Protected WithEvents tBox_LoginName As System.Web.UI.WebControls.TextBox
    Protected WithEvents tBox_LoginPsw As System.Web.UI.WebControls.TextBox
    Protected WithEvents tBox_Captcha As System.Web.UI.WebControls.TextBox
    Protected WithEvents tr_Captcha As System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents btn_Login As System.Web.UI.WebControls.Button
    Protected WithEvents lbl_Error As System.Web.UI.WebControls.Label

    ' The menu pages in menu order with their show/edit rights (see mp_editor's DrawTopBanner).
    Private Shared ReadOnly _startPages As Object()() = {
        New Object() {"../../editor/phone_params/schemes.aspx", 21, 22},
        New Object() {"../../editor/system/configuration.aspx", 91, 92},
        New Object() {"../../editor/system/software.aspx", 81, 82},
        New Object() {"../../editor/system/license.aspx", 95, 96}}

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Page.Title = Consts.ConfigManager.DEFAULT_PAGE_TITLE
        tr_Captcha.Visible = Session("SessionLoginCaptcha") IsNot Nothing
    End Sub

    Protected Sub btn_Login_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_Login.Click
        Dim captcha As String = Session("SessionLoginCaptcha")
        Dim dr As DataRow = Nothing
        If captcha Is Nothing OrElse String.Equals(captcha, tBox_Captcha.Text.Trim, StringComparison.OrdinalIgnoreCase) Then
            dr = Queries2.Agents.GetAgent(tBox_LoginName.Text.Trim, tBox_LoginPsw.Text)
        End If
        If dr Is Nothing Then
            lbl_Error.Text = "Wrong login name, password or code!"
            Session("SessionLoginCaptcha") = HelpersBrileVia.Common.GetRandomString(5, HelpersBrileVia.Enums.RamdomType.Numeric)
            tr_Captcha.Visible = True
            tBox_Captcha.Text = ""
            Exit Sub
        End If

        Dim vars As New SessionVars
        Dim agentType As HelpersBrileVia.Enums.AgentType = IIf(CInt(dr("IsSuperAdmin")) = 1, HelpersBrileVia.Enums.AgentType.superAdminGlobal, HelpersBrileVia.Enums.AgentType.Agent)
        vars.agent = New Agent(dr("GUID"), agentType, HelpersBrileVia.Common.NotNullValue(dr("Rights"), GetType(String)), HelpersBrileVia.Common.NotNullValue(dr("Schemes"), GetType(String)),
                               HelpersBrileVia.Common.NotNullValue(dr("Firstname"), GetType(String)), HelpersBrileVia.Common.NotNullValue(dr("Lastname"), GetType(String)), HelpersBrileVia.Common.NotNullValue(dr("Email"), GetType(String)), Now)
        Session("SessionVariables") = vars
        Session.Remove("SessionLoginCaptcha")

        ' The primary server the master marks as the one this session streams to.
        Dim lic As HelpersAutoprov.XLicense.Lic = Application("Application_License")
        If lic IsNot Nothing AndAlso lic.PrimaryServers IsNot Nothing Then
            Session("Session_PrimaryServer") = lic.PrimaryServers.FirstOrDefault(Function(ps) ps.Enabled)
        End If

        For Each p As Object() In _startPages
            If HelpersBrileVia.PageRights.HasRight(vars.agent, p(1), p(2)) Then Response.Redirect(p(0))
        Next
        lbl_Error.Text = "You are not allowed to see any page!"
    End Sub
End Class

''' <summary>~/editor/builder/error.aspx: ends the session (logout, timeout, no session) and links to the login.</summary>
Public Class editor_builder_error
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Session.Abandon()
    End Sub
End Class
