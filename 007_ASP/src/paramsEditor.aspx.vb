Imports HelpersBrileVia

''' <summary>
''' Params editor of one scheme (query string sid): one tab and one paramsEditorGroup control per group of the params
''' template; Save stores the edited values in the scheme's active params (ParamsTypes.tParams).
''' </summary>
Public Class editor_phone_params_paramsEditor
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents hid_SchemeGUID As HiddenField
    Protected WithEvents hid_MaxProxies As HiddenField
    Protected WithEvents hid_MaxProxiesTemplate As HiddenField
    Protected WithEvents hid_ParamsGUID As HiddenField
    Protected WithEvents rStrip As Telerik.Web.UI.RadTabStrip
    Protected WithEvents btn_Save As ImageButton
    Protected WithEvents img_loading As System.Web.UI.WebControls.Image
    Protected WithEvents rMultiPage As Telerik.Web.UI.RadMultiPage

    Protected vars As SessionVars

    Private _rightEdit As Boolean
    Private _params As String = ""
    Private _paramsGUID As String = ""
    Private _groups As New List(Of editor_phone_params_paramsEditorGroup)

    Private _a_dataSaved As String

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        vars = Session("SessionVariables")
        If vars Is Nothing OrElse vars.agent.GUID = "" Then Response.Redirect("../../editor/builder/error.aspx")

        _rightEdit = PageRights.HasRight(vars.agent, Consts.Rights.Params_Editor)
        PageRights.HasPageRights(vars.agent, _rightEdit, _rightEdit, "You are not allowed to see this page!")
        LoadLabels()

        'the scheme's active params
        For Each DR As DataRow In Queries2.Params.getParams_DT(Request.QueryString("sid") & "", AutoprovConsts.ParamsTypes.tParams, True).Select("active=1")
            _paramsGUID = CStr(DR("GUID"))
            _params = DR("params") & ""
        Next
        If _paramsGUID = "" Then _paramsGUID = Common.NewGUID(32)

        'tabs and controls are built on every request, so that the posted values find them
        Dim err As String = ""
        Dim DT_Groups As DataTable = HelpersAutoprov.XmlParams2.getGroups(True, err)
        If DT_Groups Is Nothing Then
            InfoBox.ShowInfobox(err, InfoBox.InfoBoxType.Error, 0)
            Exit Sub
        End If
        For Each DR As DataRow In DT_Groups.Select("enabled=1")
            Dim pageView As New Telerik.Web.UI.RadPageView
            pageView.ID = "pv_" & CStr(DR("groupId"))
            rMultiPage.PageViews.Add(pageView)
            rStrip.Tabs.Add(New Telerik.Web.UI.RadTab With {.Text = DR("label") & "", .PageViewID = pageView.ID})

            Dim groupControl As editor_phone_params_paramsEditorGroup = LoadControl("~/editor/phone_params/paramsEditorGroup.ascx")
            groupControl.ID = "grp_" & CStr(DR("groupId"))
            pageView.Controls.Add(groupControl)
            groupControl.LoadParams(CStr(DR("groupId")), _params)
            _groups.Add(groupControl)
        Next
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            hid_SchemeGUID.Value = Request.QueryString("sid")
            hid_ParamsGUID.Value = _paramsGUID
            If hid_SchemeGUID.Value = "" Then PageRights.ClearPageControls("")

            btn_Save.ImageUrl = Consts.URLs.Images.Icons.x48.save
            btn_Save.Visible = _rightEdit
            btn_Save.OnClientClick = String.Format("$('#{0}').show();", img_loading.ClientID)
            img_loading.ImageUrl = Consts.URLs.Images.Others.loading16
            img_loading.Style.Add("display", "none")
        End If
    End Sub

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        If vars IsNot Nothing Then Session("SessionVariables") = vars
    End Sub

    Private Sub LoadLabels()
        Dim rm As System.Resources.ResourceManager = Resources.GetResourceManager(vars.Language)
        Dim resFile As String = "editor_builder_phone_params_paramsEditor"
        Resources.GetControlString(rm, resFile, "", True, btn_Save)
        _a_dataSaved = Resources.GetString(rm, resFile, "", 1, False)
    End Sub

    Protected Sub btn_Save_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btn_Save.Click
        If Not _rightEdit Then Exit Sub
        Dim schemeParams As New Text.StringBuilder(_params)
        For Each groupControl As editor_phone_params_paramsEditorGroup In _groups
            groupControl.SetParams(schemeParams)
        Next
        If Queries2.Params.Save(hid_ParamsGUID.Value, hid_SchemeGUID.Value, 1, AutoprovConsts.ParamsTypes.tParams, "0", schemeParams.ToString, 0, 0, False) Then
            _params = schemeParams.ToString
            InfoBox.ShowInfobox(_a_dataSaved, InfoBox.InfoBoxType.Info, 3)
        End If
    End Sub

End Class
