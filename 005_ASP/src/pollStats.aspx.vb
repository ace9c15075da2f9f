Imports HelpersBrileVia, HelpersLanbeVia

''' <summary>
''' Poll counts of one scheme (query string sid) over the chosen period: chart, grid, export; the timer refreshes them.
''' </summary>
Public Class editor_phone_params_pollStats
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents hid_SchemeGUID As HiddenField
    Protected WithEvents hid_ScreenWidth As HiddenField
    Protected WithEvents rChr_PollCount As Telerik.Web.UI.RadChart
    Protected WithEvents lbl_maxLicenses As Label
    Protected WithEvents val_maxLicenses As Label
    Protected WithEvents lbl_period As Label
    Protected WithEvents rad_period As RadioButtonList
    Protected WithEvents rGrid As Telerik.Web.UI.RadGrid
    Protected WithEvents btn_export As ImageButton
    Protected WithEvents timer01 As System.Web.UI.Timer

    Protected vars As SessionVars

    Private _pageInitialized As Boolean = False
    Private _gridCols As New List(Of RadGrid.GridColumn)

    Private Const _i_CreatedDate As String = "CreatedDate"
    Private Const _i_PollCount As String = "PollCount"
    'period in days
    Private ReadOnly _periods() As Integer = {1, 7, 31, 365}

    Private _h_createdDate, _h_pollCount As String

    Private Sub _initPage()
        If _pageInitialized Then Exit Sub
        _pageInitialized = True

        vars = Session("SessionVariables")
        If vars Is Nothing OrElse vars.agent.GUID = "" Then Response.Redirect("../../editor/builder/error.aspx")

        Dim rightShow As Boolean = PageRights.HasRight(vars.agent, 67)
        PageRights.HasPageRights(vars.agent, rightShow, rightShow, "You are not allowed to see this page!")
        LoadLabels()
    End Sub

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        _initPage()
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            hid_SchemeGUID.Value = Request.QueryString("sid")
            hid_ScreenWidth.Value = Request.QueryString("top_width")
            If hid_SchemeGUID.Value = "" Then PageRights.ClearPageControls("")

            Dim maxLicenses As Integer = Queries2.Schemes.GetMaxLicenses(hid_SchemeGUID.Value)
            val_maxLicenses.Text = CStr(IIf(maxLicenses > 0, CStr(maxLicenses), "&infin;"))
            btn_export.ImageUrl = Consts.URLs.Images.Icons.x48.save
            rad_period.AutoPostBack = True
            rad_period.RepeatDirection = RepeatDirection.Horizontal
            rad_period.SelectedIndex = 0
            'the autoprov server stores the poll counters every Application_PollCounterTimer seconds
            timer01.Interval = CInt(HelpersAutoprov.Application.GetApplicationGlobalVariable("Application_PollCounterTimer")) * 1000
            If IsNumeric(hid_ScreenWidth.Value) Then rChr_PollCount.Width = Unit.Pixel(Math.Max(300, CInt(hid_ScreenWidth.Value) - 360))
        End If
    End Sub

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        'the chart keeps no state: it is drawn on every request, for the period chosen by then
        Dim series As New Telerik.Web.UI.ChartSeries
        series.Name = _h_pollCount
        For Each DR As DataRow In GetPollStats().Rows
            series.AddItem(CDbl(DR(_i_PollCount)), Format(DR(_i_CreatedDate), "dd.MM.yyyy HH:mm"))
        Next
        rChr_PollCount.Series.Add(series)
    End Sub

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        If vars IsNot Nothing Then Session("SessionVariables") = vars
    End Sub

    Private Sub LoadLabels()
        Dim rm As System.Resources.ResourceManager = Resources.GetResourceManager(vars.Language)
        Dim resFile As String = "editor_builder_phone_params_pollStats"
        Resources.GetControlString(rm, resFile, "", True, lbl_maxLicenses)
        Resources.GetControlString(rm, resFile, "", True, lbl_period)
        Resources.GetControlString(rm, resFile, "", True, btn_export)
        _h_createdDate = Resources.GetString(rm, resFile, "", 1, True)
        _h_pollCount = Resources.GetString(rm, resFile, "", 2, True)
        If Not IsPostBack Then
            For idx As Integer = 0 To _periods.Length - 1
                rad_period.Items.Add(New ListItem(Resources.GetString(rm, resFile, "", 11 + idx, True), CStr(_periods(idx))))
            Next
        End If
    End Sub

    Private Function GetPollStats() As DataTable
        Return Queries2.PollStats.GetPollStats(hid_SchemeGUID.Value, Date.Now.AddDays(-CInt(rad_period.SelectedValue)))
    End Function

    Protected Sub rad_period_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rad_period.SelectedIndexChanged
        rGrid.Rebind()
    End Sub

    Protected Sub timer01_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timer01.Tick
        rGrid.Rebind()
    End Sub

    Protected Sub btn_export_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btn_export.Click
        Dim sb As New Text.StringBuilder
        sb.AppendFormat("{0};{1}{2}", _i_CreatedDate, _i_PollCount, Environment.NewLine)
        For Each DR As DataRow In GetPollStats().Rows
            sb.AppendFormat("{0};{1}{2}", Format(DR(_i_CreatedDate), "yyyy-MM-dd HH:mm:ss"), DR(_i_PollCount), Environment.NewLine)
        Next
        HTTP.ResponseBYTE(sb, String.Format("pollStats_{0}.csv", Format(Now, "yyyyMMdd_HHmmss")), HTTP.ResponseType.attachment, True)
    End Sub

#Region "rGrid"
    Protected Sub rGrid_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles rGrid.Init
        _initPage()
        RadGrid.SetGeneralSettings(rGrid, True, "Default", 0, 0)
        HelpersLanbeVia.Style.RadGrid.SetStyle_Autoprov()

        _gridCols.Add(New RadGrid.GridColumn(_i_CreatedDate, True, _h_createdDate, 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
        _gridCols.Add(New RadGrid.GridColumn(_i_PollCount, True, _h_pollCount, 0, HorizontalAlign.Right, HorizontalAlign.Right))
        RadGrid.RenderTableView(rGrid.MasterTableView, _gridCols)
        rGrid.PageSize = vars.sys_recordsetCountLogs
        rGrid.MasterTableView.AllowPaging = True
    End Sub

    Protected Sub rGrid_NeedDataSource(ByVal source As Object, ByVal e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles rGrid.NeedDataSource
        rGrid.DataSource = GetPollStats()
    End Sub
#End Region

End Class
