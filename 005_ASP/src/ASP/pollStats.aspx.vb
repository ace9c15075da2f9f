' Builds the control tree of a popup page that shows a chart, license and period labels, a period
' radio list, a grid, an export button and a timer. The constructor computes the page's file
' dependencies once and stores them in shared fields. FrameworkInitialize then builds the tree and
' registers those dependencies on every instance. __BuildControlTree only sets the master page and
' registers a template; the master later runs that template, and __BuildControlContent1 lays out
' the controls between literal HTML. Each __BuildControl function creates one control and stores
' it in the matching inherited field, so the base class sees the instance that gets rendered.
Namespace ASP
<Global.System.Runtime.CompilerServices.CompilerGlobalScope()> _
Public Class editor_phone_params_pollstats_aspx
    Inherits Global.editor_phone_params_pollStats

    ''' <summary>
    ''' Shared by all instances of the page. It is set True only after __fileDependencies has been
    ''' filled, so the dependency list is built by the first constructor and reused afterwards.
    ''' </summary>
    Private Shared __initialized As Boolean

    ''' <summary>
    ''' Holds the result of GetWrappedFileDependencies. FrameworkInitialize passes it to
    ''' AddWrappedFileDependencies on each instance, so every page registers the same four paths.
    ''' </summary>
    Private Shared __fileDependencies As Object

    <Global.System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()
        Me.AppRelativeVirtualPath = "~/editor/phone_params/pollStats.aspx"
        ' Only the first instance takes this branch; later instances skip straight to setting the
        ' timeout.
        If (editor_phone_params_pollstats_aspx.__initialized = False) Then
            Dim dependencies() As String
            ' New String(3) gives an upper bound of 3, so there are four slots (indices 0 to 3),
            ' one for each path assigned below.
            dependencies = New String(3) {}
            dependencies(0) = "~/editor/phone_params/pollStats.aspx"
            dependencies(1) = "~/editor/builder/mp_popup.master"
            dependencies(2) = "~/editor/builder/mp_popup.master.vb"
            dependencies(3) = "~/editor/phone_params/pollStats.aspx.vb"
            editor_phone_params_pollstats_aspx.__fileDependencies = Me.GetWrappedFileDependencies(dependencies)
            editor_phone_params_pollstats_aspx.__initialized = True
        End If
        ' ScriptTimeout is in seconds, so 30,000,000 is about 347 days (30,000,000 / 86,400 ≈
        ' 347.2). It is set in every constructor, not only in the first-time branch.
        Me.Server.ScriptTimeout = 30000000
    End Sub

    ''' <summary>
    ''' Returning False means page event handlers are not found by method name, so any event
    ''' handling must be attached explicitly.
    ''' </summary>
    Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
        Get
            Return False
        End Get
    End Property

    <Global.System.Diagnostics.DebuggerNonUserCode()> _
    Private Function __BuildControlhid_SchemeGUID() As Global.System.Web.UI.WebControls.HiddenField
        ' The field is assigned before the control is returned, so the inherited member and the
        ' tree hold the same object. TemplateControl = Me makes the control resolve relative paths
        ' against this page. The hidden-field and timer builders do not apply a skin.
        Dim ctrl As Global.System.Web.UI.WebControls.HiddenField = New Global.System.Web.UI.WebControls.HiddenField()
        Me.hid_SchemeGUID = ctrl
        ctrl.TemplateControl = Me
        ctrl.ID = "hid_SchemeGUID"
        Return ctrl
    End Function

    <Global.System.Diagnostics.DebuggerNonUserCode()> _
    Private Function __BuildControlhid_ScreenWidth() As Global.System.Web.UI.WebControls.HiddenField
        Dim ctrl As Global.System.Web.UI.WebControls.HiddenField = New Global.System.Web.UI.WebControls.HiddenField()
        Me.hid_ScreenWidth = ctrl
        ctrl.TemplateControl = Me
        ctrl.ID = "hid_ScreenWidth"
        Return ctrl
    End Function

    <Global.System.Diagnostics.DebuggerNonUserCode()> _
    Private Function __BuildControlrChr_PollCount() As Global.Telerik.Web.UI.RadChart
        Dim ctrl As Global.Telerik.Web.UI.RadChart = New Global.Telerik.Web.UI.RadChart()
        Me.rChr_PollCount = ctrl
        ctrl.TemplateControl = Me
        ' The skin is applied before the ID is set and before the control joins the tree. The
        ' Label, RadioButtonList, RadGrid and ImageButton builders follow this same order.
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "rChr_PollCount"
        Return ctrl
    End Function

    <Global.System.Diagnostics.DebuggerNonUserCode()> _
    Private Function __BuildControllbl_maxLicenses() As Global.System.Web.UI.WebControls.Label
        Dim ctrl As Global.System.Web.UI.WebControls.Label = New Global.System.Web.UI.WebControls.Label()
        Me.lbl_maxLicenses = ctrl
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "lbl_maxLicenses"
        Return ctrl
    End Function

    <Global.System.Diagnostics.DebuggerNonUserCode()> _
    Private Function __BuildControlval_maxLicenses() As Global.System.Web.UI.WebControls.Label
        Dim ctrl As Global.System.Web.UI.WebControls.Label = New Global.System.Web.UI.WebControls.Label()
        Me.val_maxLicenses = ctrl
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "val_maxLicenses"
        Return ctrl
    End Function

    <Global.System.Diagnostics.DebuggerNonUserCode()> _
    Private Function __BuildControllbl_period() As Global.System.Web.UI.WebControls.Label
        Dim ctrl As Global.System.Web.UI.WebControls.Label = New Global.System.Web.UI.WebControls.Label()
        Me.lbl_period = ctrl
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "lbl_period"
        Return ctrl
    End Function

    <Global.System.Diagnostics.DebuggerNonUserCode()> _
    Private Function __BuildControlrad_period() As Global.System.Web.UI.WebControls.RadioButtonList
        Dim ctrl As Global.System.Web.UI.WebControls.RadioButtonList = New Global.System.Web.UI.WebControls.RadioButtonList()
        Me.rad_period = ctrl
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "rad_period"
        Return ctrl
    End Function

    <Global.System.Diagnostics.DebuggerNonUserCode()> _
    Private Function __BuildControlrGrid() As Global.Telerik.Web.UI.RadGrid
        Dim ctrl As Global.Telerik.Web.UI.RadGrid = New Global.Telerik.Web.UI.RadGrid()
        Me.rGrid = ctrl
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "rGrid"
        Return ctrl
    End Function

    <Global.System.Diagnostics.DebuggerNonUserCode()> _
    Private Function __BuildControlbtn_export() As Global.System.Web.UI.WebControls.ImageButton
        Dim ctrl As Global.System.Web.UI.WebControls.ImageButton = New Global.System.Web.UI.WebControls.ImageButton()
        Me.btn_export = ctrl
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "btn_export"
        Return ctrl
    End Function

    <Global.System.Diagnostics.DebuggerNonUserCode()> _
    Private Function __BuildControltimer01() As Global.System.Web.UI.Timer
        Dim ctrl As Global.System.Web.UI.Timer = New Global.System.Web.UI.Timer()
        Me.timer01 = ctrl
        ctrl.TemplateControl = Me
        ctrl.ID = "timer01"
        Return ctrl
    End Function

    <Global.System.Diagnostics.DebuggerNonUserCode()> _
    Private Sub __BuildControlContent1(ByVal __ctrl As Global.System.Web.UI.Control)
        Dim schemeGuidField As Global.System.Web.UI.WebControls.HiddenField
        Dim refreshTimer As Global.System.Web.UI.Timer
        Dim screenWidthField As Global.System.Web.UI.WebControls.HiddenField
        Dim pollChart As Global.Telerik.Web.UI.RadChart
        Dim maxLicensesLabel, maxLicensesValue, periodLabel As Global.System.Web.UI.WebControls.Label
        Dim periodList As Global.System.Web.UI.WebControls.RadioButtonList
        Dim grid As Global.Telerik.Web.UI.RadGrid
        Dim exportButton As Global.System.Web.UI.WebControls.ImageButton
        ' AddParsedSubObject adds each object as the next child of the container, the same way
        ' parsed markup would be added.
        Dim parser As Global.System.Web.UI.IParserAccessor = CType(__ctrl, Global.System.Web.UI.IParserAccessor)
        parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl(vbCrLf & vbCrLf))
        schemeGuidField = Me.__BuildControlhid_SchemeGUID()
        parser.AddParsedSubObject(schemeGuidField)
        parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl(vbCrLf))
        screenWidthField = Me.__BuildControlhid_ScreenWidth()
        parser.AddParsedSubObject(screenWidthField)
        ' Opens a full-width layout table; the chart goes into its left cell.
        parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl(vbCrLf & "<table cellpadding=""0"" cellspacing=""0"" style=""width:100%"">" & vbCrLf & "    <tr>" & vbCrLf & "        <td>"))
        pollChart = Me.__BuildControlrChr_PollCount()
        parser.AddParsedSubObject(pollChart)
        ' The right cell is top-aligned and holds a nested table: the two license labels share the
        ' first row, the period label sits in the second and the radio list in the third.
        parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "        <td style=""text-align:right; vertical-align:top;"">" & vbCrLf & "            <table cellpadding=""0"" cellspacing=""0"">" & vbCrLf & "                <tr>" & vbCrLf & "                    <td style=""text-align:left;"">"))
        maxLicensesLabel = Me.__BuildControllbl_maxLicenses()
        parser.AddParsedSubObject(maxLicensesLabel)
        maxLicensesValue = Me.__BuildControlval_maxLicenses()
        parser.AddParsedSubObject(maxLicensesValue)
        parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                </tr>" & vbCrLf & "                <tr>" & vbCrLf & "                    <td style=""text-align:left; font-weight:bold; font-size:150%; padding-top:16px;"">"))
        periodLabel = Me.__BuildControllbl_period()
        parser.AddParsedSubObject(periodLabel)
        parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                </tr>" & vbCrLf & "                <tr>" & vbCrLf & "                    <td style=""text-align:left"">"))
        periodList = Me.__BuildControlrad_period()
        parser.AddParsedSubObject(periodList)
        ' Closes both layout tables and opens a centered second table, whose two top-aligned cells
        ' hold the grid and the export button side by side.
        parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                </tr>" & vbCrLf & "            </table>" & vbCrLf & "        </td>" & vbCrLf & "    </tr>" & vbCrLf & "</table>" & vbCrLf & "<table cellpadding=""10"" cellspacing=""0"" align=""center"">" & vbCrLf & "    <tr>" & vbCrLf & "        <td style=""vertical-align:top"">"))
        grid = Me.__BuildControlrGrid()
        parser.AddParsedSubObject(grid)
        parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "        <td style=""vertical-align:top"">"))
        exportButton = Me.__BuildControlbtn_export()
        parser.AddParsedSubObject(exportButton)
        parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "    </tr>" & vbCrLf & "</table>" & vbCrLf))
        ' The timer is added after both tables, outside the layout markup.
        refreshTimer = Me.__BuildControltimer01()
        parser.AddParsedSubObject(refreshTimer)
        parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl(vbCrLf & vbCrLf))
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCode()> _
    Private Sub __BuildControlTree(ByVal __ctrl As editor_phone_params_pollstats_aspx)
        ' MasterPageFile has to be set before PreInit ends, and FrameworkInitialize runs earlier
        ' than that, so setting it here is in time.
        __ctrl.Title = ""
        __ctrl.MasterPageFile = "~/editor/builder/mp_popup.master"
        Me.InitializeCulture()
        ' The template does not run at this point. The master instantiates it into its "cph_01"
        ' placeholder, and only then does __BuildControlContent1 run. If the master has no
        ' placeholder with that ID, ASP.NET throws.
        Me.AddContentTemplate("cph_01", New Global.System.Web.UI.CompiledTemplateBuilder(New Global.System.Web.UI.BuildTemplateMethod(AddressOf Me.__BuildControlContent1)))
        Dim parser As Global.System.Web.UI.IParserAccessor = CType(__ctrl, Global.System.Web.UI.IParserAccessor)
        ' Only whitespace is added directly to the page, because a page that uses a master may
        ' hold content only inside Content templates.
        parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl(vbCrLf & vbCrLf))
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub FrameworkInitialize()
        ' The base setup runs first, then the tree is built, and the shared dependency list is
        ' attached last; that list was filled by the constructor before this method runs.
        MyBase.FrameworkInitialize()
        Me.__BuildControlTree(Me)
        Me.AddWrappedFileDependencies(editor_phone_params_pollstats_aspx.__fileDependencies)
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCode()> _
    Public Overrides Function GetTypeHashCode() As Integer
        Return 1134651452
    End Function

    <Global.System.Diagnostics.DebuggerNonUserCode()> _
    Public Overrides Sub ProcessRequest(ByVal context As Global.System.Web.HttpContext)
        MyBase.ProcessRequest(context)
    End Sub
End Class
End Namespace
