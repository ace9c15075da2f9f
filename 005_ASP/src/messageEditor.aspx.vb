Imports HelpersBrileVia

''' <summary>
''' Popup message for the phones of a scheme, a group or an account (query string sid, gid, aid: the deepest one given
''' sets the message level). Next stores it through Queries2.PollMessages for the phones to poll.
''' </summary>
Public Class editor_phone_params_messageEditor
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents lbl_Width As Label
    Protected WithEvents lbl_Height As Label
    Protected WithEvents lbl_Modal As Label
    Protected WithEvents lbl_FadeInMS As Label
    Protected WithEvents lbl_FormBorder As Label
    Protected WithEvents lbl_Position As Label
    Protected WithEvents lbl_TopMost As Label
    Protected WithEvents lbl_MessageDateLimit As Label
    Protected WithEvents tBox_Width As TextBox
    Protected WithEvents tBox_Height As TextBox
    Protected WithEvents tBox_FadeInMS As TextBox
    Protected WithEvents cBox_Modal As CheckBox
    Protected WithEvents cBox_FormBorder As CheckBox
    Protected WithEvents cBox_TopMost As CheckBox
    Protected WithEvents dd_Position As DropDownList
    Protected WithEvents rDatePick_DateLimit As Telerik.Web.UI.RadDatePicker
    Protected WithEvents tBox_MessageDateLimitHour As TextBox
    Protected WithEvents tBox_MessageDateLimitMinutes As TextBox
    Protected WithEvents btn_Next As ImageButton
    Protected WithEvents rEditor As Telerik.Web.UI.RadEditor

    Protected vars As SessionVars

    Private _schemeGUID, _groupGUID, _accountGUID As String
    Private _messageLevel As AutoprovConsts.Intern.MessageLevel

    Private _e_checkInput, _a_messageSent As String

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        vars = Session("SessionVariables")
        If vars Is Nothing OrElse vars.agent.GUID = "" Then Response.Redirect("../../editor/builder/error.aspx")

        Dim rightEdit As Boolean = PageRights.HasRight(vars.agent, Consts.Rights.Scheme_Edit)
        PageRights.HasPageRights(vars.agent, rightEdit, rightEdit, "You are not allowed to see this page!")

        _schemeGUID = Request.QueryString("sid") & ""
        _groupGUID = Request.QueryString("gid") & ""
        _accountGUID = Request.QueryString("aid") & ""
        _messageLevel = AutoprovConsts.Intern.MessageLevel.tSchemeLevel
        If _groupGUID > "" Then _messageLevel = AutoprovConsts.Intern.MessageLevel.tGroupLevel
        If _accountGUID > "" Then _messageLevel = AutoprovConsts.Intern.MessageLevel.tAccountLevel

        LoadLabels()
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then LoadValues()
    End Sub

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        If vars IsNot Nothing Then Session("SessionVariables") = vars
    End Sub

    Private Sub LoadLabels()
        Dim rm As System.Resources.ResourceManager = Resources.GetResourceManager(vars.Language)
        Dim resFile As String = "editor_builder_phone_params_messageEditor"
        For Each ctrl As System.Web.UI.Control In New System.Web.UI.Control() {lbl_Width, lbl_Height, lbl_Modal, lbl_FadeInMS, lbl_FormBorder, lbl_Position, lbl_TopMost, lbl_MessageDateLimit, btn_Next}
            Resources.GetControlString(rm, resFile, "", True, ctrl)
        Next
        _e_checkInput = Resources.GetString(rm, resFile, "", 1, False)
        _a_messageSent = Resources.GetString(rm, resFile, "", 3, False)
    End Sub

    Private Sub LoadValues()
        btn_Next.ImageUrl = Consts.URLs.Images.Icons.x48.save
        For Each position As AutoprovConsts.Intern.MessagePosition In [Enum].GetValues(GetType(AutoprovConsts.Intern.MessagePosition))
            dd_Position.Items.Add(New ListItem(position.ToString, CStr(CInt(position))))
        Next
        tBox_Width.Text = "400"
        tBox_Height.Text = "200"
        tBox_FadeInMS.Text = "0"
        rDatePick_DateLimit.SelectedDate = Today.AddDays(1)
        tBox_MessageDateLimitHour.Text = "00"
        tBox_MessageDateLimitMinutes.Text = "00"

        'the last message of this level is the starting point
        Dim DR As DataRow = Queries2.PollMessages.GetLastMessage(_messageLevel, _schemeGUID, _groupGUID, _accountGUID)
        If DR IsNot Nothing Then
            rEditor.Content = CStr(DR("Message"))
            tBox_Width.Text = CStr(DR("Width"))
            tBox_Height.Text = CStr(DR("Height"))
            tBox_FadeInMS.Text = CStr(DR("FadeInMS"))
            cBox_Modal.Checked = CInt(DR("Modal")) = 1
            cBox_FormBorder.Checked = CInt(DR("FormBorder")) = 1
            cBox_TopMost.Checked = CInt(DR("TopMost")) = 1
            dd_Position.SelectedValue = CStr(DR("Position"))
        End If
    End Sub

    Protected Sub btn_Next_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btn_Next.Click
        Dim width, height, fadeInMS, hour, minutes As Integer
        Dim ok As Boolean = Integer.TryParse(tBox_Width.Text, width) And Integer.TryParse(tBox_Height.Text, height) And Integer.TryParse(tBox_FadeInMS.Text, fadeInMS) _
            And Integer.TryParse(tBox_MessageDateLimitHour.Text, hour) And Integer.TryParse(tBox_MessageDateLimitMinutes.Text, minutes)
        ok = ok AndAlso width > 0 AndAlso height > 0 AndAlso fadeInMS >= 0 AndAlso hour >= 0 AndAlso hour < 24 AndAlso minutes >= 0 AndAlso minutes < 60 _
            AndAlso rDatePick_DateLimit.SelectedDate.HasValue
        If Not ok Then
            InfoBox.ShowInfobox(_e_checkInput, InfoBox.InfoBoxType.Error, 0)
            Exit Sub
        End If

        Dim messageDateLimit As Date = rDatePick_DateLimit.SelectedDate.Value.Date.AddHours(hour).AddMinutes(minutes)

        If Queries2.PollMessages.SendMessage(_schemeGUID, _groupGUID, _accountGUID, _messageLevel, messageDateLimit, rEditor.Content, width, height,
                                             CInt(IIf(cBox_Modal.Checked, 1, 0)), fadeInMS, CInt(IIf(cBox_FormBorder.Checked, 1, 0)),
                                             CType(CInt(dd_Position.SelectedValue), AutoprovConsts.Intern.MessagePosition), CInt(IIf(cBox_TopMost.Checked, 1, 0))) Then
            InfoBox.ShowInfobox(_a_messageSent, InfoBox.InfoBoxType.Info, 3)
        End If
    End Sub

End Class
