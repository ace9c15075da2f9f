' Builds the server-control tree for the page at "~/editor/phone_params/accounts.aspx", which uses
' the "~/editor/builder/mp_popup.master" master page. FrameworkInitialize calls
' __BuildControlTree, which registers __BuildControlContent1 as the content for placeholder
' "cph_01". That method builds and appends the page's controls in render order: hidden fields, a
' filter bar, a reassign panel, an import table, the alphaIndex user control and the RadGrid. Each
' builder stores its new control in the inherited field of the same name, so the code-behind can
' reach it after the tree exists. The constructor also records, once across all instances, the
' files this page depends on.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Namespace ASP
''' <summary>
''' Concrete page type that extends editor_phone_params_accounts and fills the control fields that
''' base class uses, so request handling runs through the base class code.
''' </summary>
<System.Runtime.CompilerServices.CompilerGlobalScope>
Public Class editor_phone_params_accounts_aspx
    Inherits Global.editor_phone_params_accounts

    ''' <summary>
    ''' Shared across every instance. It is set after the first constructor builds the dependency
    ''' list, so later instances skip that work.
    ''' </summary>
    Private Shared __initialized As Boolean
    ''' <summary>
    ''' Holds the wrapped dependency list built in the constructor. FrameworkInitialize passes it to
    ''' AddWrappedFileDependencies on every instance, so it must be set before the first
    ''' FrameworkInitialize runs.
    ''' </summary>
    Private Shared __fileDependencies As Object

    <System.Diagnostics.DebuggerNonUserCode>
    Public Sub New()
        ' Sets the page's virtual path relative to the application root. The page's relative URLs
        ' resolve against this path.
        Me.AppRelativeVirtualPath = "~/editor/phone_params/accounts.aspx"
        ' Runs only for the first instance, because __initialized is shared. Both shared fields
        ' are written here and nowhere else in this class.
        If Not __initialized Then
            ' New String(5) gives indices 0 to 5, so the array holds exactly the six paths below:
            ' this page, the master page, the alphaIndex user control, and the code-behind file of
            ' each.
            Dim dependencies As String() = New String(5) {}
            dependencies(0) = "~/editor/phone_params/accounts.aspx"
            dependencies(1) = "~/editor/builder/mp_popup.master"
            dependencies(2) = "~/editor/builder/mp_popup.master.vb"
            dependencies(3) = "~/editor/phone_params/accounts.aspx.vb"
            dependencies(4) = "~/editor/builder/alphaIndex.ascx"
            dependencies(5) = "~/editor/builder/alphaIndex.ascx.vb"
            ' Stores the list in the wrapped form that AddWrappedFileDependencies expects. A
            ' change to any listed file invalidates this page's cached build.
            __fileDependencies = GetWrappedFileDependencies(dependencies)
            __initialized = True
        End If
        ' ScriptTimeout is in seconds, so 30000000 allows about 347 days (30000000 / 86400) before
        ' ASP.NET ends a request on this page.
        Server.ScriptTimeout = 30000000
    End Sub

    ''' <summary>
    ''' Returning False turns off automatic wiring of Page_Load-style handlers by method name. Page
    ''' events reach the code-behind only through explicitly attached handlers.
    ''' </summary>
    Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
        Get
            Dim result As Boolean = False
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Each hid_ builder follows the same steps: create the control, store it in the inherited
    ''' field, set TemplateControl so naming and resource lookups use this page, and assign the ID
    ''' that postback data is matched against.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode>
    Private Function __BuildControlhid_SchemeGUID() As HiddenField
        Dim result As HiddenField
        Dim ctl As New HiddenField()
        ' Stores the control in the field before the ID is set. The code-behind reads and writes
        ' the field's Value after the tree is built.
        hid_SchemeGUID = ctl
        ctl.TemplateControl = Me
        ctl.ID = "hid_SchemeGUID"
        result = ctl
        Return result
    End Function

    <System.Diagnostics.DebuggerNonUserCode>
    Private Function __BuildControlhid_AlphaIndex() As HiddenField
        Dim result As HiddenField
        Dim ctl As New HiddenField()
        hid_AlphaIndex = ctl
        ctl.TemplateControl = Me
        ctl.ID = "hid_AlphaIndex"
        result = ctl
        Return result
    End Function

    <System.Diagnostics.DebuggerNonUserCode>
    Private Function __BuildControlhid_gridExpands() As HiddenField
        Dim result As HiddenField
        Dim ctl As New HiddenField()
        hid_gridExpands = ctl
        ctl.TemplateControl = Me
        ctl.ID = "hid_gridExpands"
        result = ctl
        Return result
    End Function

    <System.Diagnostics.DebuggerNonUserCode>
    Private Function __BuildControlhid_AvailableGroups() As HiddenField
        Dim result As HiddenField
        Dim ctl As New HiddenField()
        hid_AvailableGroups = ctl
        ctl.TemplateControl = Me
        ctl.ID = "hid_AvailableGroups"
        result = ctl
        Return result
    End Function

    <System.Diagnostics.DebuggerNonUserCode>
    Private Function __BuildControlhid_AccountGUID() As HiddenField
        Dim result As HiddenField
        Dim ctl As New HiddenField()
        hid_AccountGUID = ctl
        ctl.TemplateControl = Me
        ctl.ID = "hid_AccountGUID"
        result = ctl
        Return result
    End Function

    <System.Diagnostics.DebuggerNonUserCode>
    Private Function __BuildControlhid_AccountImportGroupGUID() As HiddenField
        Dim result As HiddenField
        Dim ctl As New HiddenField()
        hid_AccountImportGroupGUID = ctl
        ctl.TemplateControl = Me
        ctl.ID = "hid_AccountImportGroupGUID"
        result = ctl
        Return result
    End Function

    <System.Diagnostics.DebuggerNonUserCode>
    Private Function __BuildControlhid_GridExpandedIndexes() As HiddenField
        Dim result As HiddenField
        Dim ctl As New HiddenField()
        hid_GridExpandedIndexes = ctl
        ctl.TemplateControl = Me
        ctl.ID = "hid_GridExpandedIndexes"
        result = ctl
        Return result
    End Function

    ''' <summary>
    ''' The filter controls below also call ApplyStyleSheetSkin(Me). This applies any skin from the
    ''' page's style-sheet theme before other properties are set, so values assigned afterwards take
    ''' precedence over the skin.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode>
    Private Function __BuildControllbl_filter() As Label
        Dim result As Label
        Dim ctl As New Label()
        lbl_filter = ctl
        ctl.TemplateControl = Me
        ctl.ApplyStyleSheetSkin(Me)
        ctl.ID = "lbl_filter"
        result = ctl
        Return result
    End Function

    <System.Diagnostics.DebuggerNonUserCode>
    Private Function __BuildControldd_filter() As DropDownList
        Dim result As DropDownList
        Dim ctl As New DropDownList()
        dd_filter = ctl
        ctl.TemplateControl = Me
        ctl.ApplyStyleSheetSkin(Me)
        ctl.ID = "dd_filter"
        result = ctl
        Return result
    End Function

    <System.Diagnostics.DebuggerNonUserCode>
    Private Function __BuildControltBox_filter() As TextBox
        Dim result As TextBox
        Dim ctl As New TextBox()
        tBox_filter = ctl
        ctl.TemplateControl = Me
        ctl.ApplyStyleSheetSkin(Me)
        ctl.ID = "tBox_filter"
        result = ctl
        Return result
    End Function

    <System.Diagnostics.DebuggerNonUserCode>
    Private Function __BuildControlbtn_setFilter() As ImageButton
        Dim result As ImageButton
        Dim ctl As New ImageButton()
        btn_setFilter = ctl
        ctl.TemplateControl = Me
        ctl.ApplyStyleSheetSkin(Me)
        ctl.ID = "btn_setFilter"
        result = ctl
        Return result
    End Function

    <System.Diagnostics.DebuggerNonUserCode>
    Private Function __BuildControlbtn_clearFilter() As ImageButton
        Dim result As ImageButton
        Dim ctl As New ImageButton()
        btn_clearFilter = ctl
        ctl.TemplateControl = Me
        ctl.ApplyStyleSheetSkin(Me)
        ctl.ID = "btn_clearFilter"
        result = ctl
        Return result
    End Function

    ''' <summary>
    ''' The three controls placed inside div_reassign are built without a TemplateControl
    ''' assignment. Their position in the tree comes from the div's builder, which adds them.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode>
    Private Function __BuildControllbl_Groups() As Label
        Dim result As Label
        Dim ctl As New Label()
        lbl_Groups = ctl
        ctl.ApplyStyleSheetSkin(Me)
        ctl.ID = "lbl_Groups"
        result = ctl
        Return result
    End Function

    <System.Diagnostics.DebuggerNonUserCode>
    Private Function __BuildControldd_Groups() As DropDownList
        Dim result As DropDownList
        Dim ctl As New DropDownList()
        dd_Groups = ctl
        ctl.ApplyStyleSheetSkin(Me)
        ctl.ID = "dd_Groups"
        result = ctl
        Return result
    End Function

    <System.Diagnostics.DebuggerNonUserCode>
    Private Function __BuildControlbtn_ReassignAccount() As ImageButton
        Dim result As ImageButton
        Dim ctl As New ImageButton()
        btn_ReassignAccount = ctl
        ctl.ApplyStyleSheetSkin(Me)
        ctl.ID = "btn_ReassignAccount"
        result = ctl
        Return result
    End Function

    ''' <summary>
    ''' Builds the reassign panel as a div holding a one-row, three-cell HTML table: lbl_Groups,
    ''' then dd_Groups, then btn_ReassignAccount. The literal markup strings open and close each
    ''' cell around the controls.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode>
    Private Function __BuildControldiv_reassign() As HtmlGenericControl
        Dim result As HtmlGenericControl
        Dim ctl As New HtmlGenericControl("div")
        div_reassign = ctl
        ctl.TemplateControl = Me
        ctl.ID = "div_reassign"
        Dim groupsLabel As Label
        Dim groupsList As DropDownList
        Dim reassignButton As ImageButton
        ' AddParsedSubObject appends children in call order, and that order is the render order.
        ' The literal strings and controls must stay interleaved exactly so the table's td and tr
        ' tags stay balanced.
        Dim parser As IParserAccessor = ctl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    <table cellpadding=""5"" cellspacing=""0"">" & vbCrLf & "        <tr>" & vbCrLf & "            <td>"))
        groupsLabel = __BuildControllbl_Groups()
        parser.AddParsedSubObject(groupsLabel)
        parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "            <td>"))
        groupsList = __BuildControldd_Groups()
        parser.AddParsedSubObject(groupsList)
        parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "            <td>"))
        reassignButton = __BuildControlbtn_ReassignAccount()
        parser.AddParsedSubObject(reassignButton)
        parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "        </tr>" & vbCrLf & "    </table>" & vbCrLf))
        result = ctl
        Return result
    End Function

    <System.Diagnostics.DebuggerNonUserCode>
    Private Function __BuildControlupl_import() As FileUpload
        Dim result As FileUpload
        Dim ctl As New FileUpload()
        upl_import = ctl
        ctl.ApplyStyleSheetSkin(Me)
        ctl.ID = "upl_import"
        result = ctl
        Return result
    End Function

    ''' <summary>
    ''' Wraps upl_import in its own td cell. This is the first of the three cells in the import
    ''' table's first row.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode>
    Private Function __BuildControl__control5() As HtmlTableCell
        Dim result As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        Dim upload As FileUpload = __BuildControlupl_import()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(upload)
        result = cell
        Return result
    End Function

    <System.Diagnostics.DebuggerNonUserCode>
    Private Function __BuildControlcBox_removeExisting() As CheckBox
        Dim result As CheckBox
        Dim ctl As New CheckBox()
        cBox_removeExisting = ctl
        ctl.ApplyStyleSheetSkin(Me)
        ctl.ID = "cBox_removeExisting"
        result = ctl
        Return result
    End Function

    <System.Diagnostics.DebuggerNonUserCode>
    Private Function __BuildControl__control6() As HtmlTableCell
        Dim result As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        Dim removeExisting As CheckBox = __BuildControlcBox_removeExisting()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(removeExisting)
        result = cell
        Return result
    End Function

    <System.Diagnostics.DebuggerNonUserCode>
    Private Function __BuildControlbtn_import() As ImageButton
        Dim result As ImageButton
        Dim ctl As New ImageButton()
        btn_import = ctl
        ctl.ApplyStyleSheetSkin(Me)
        ctl.ID = "btn_import"
        result = ctl
        Return result
    End Function

    <System.Diagnostics.DebuggerNonUserCode>
    Private Function __BuildControl__control7() As HtmlTableCell
        Dim result As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        Dim importButton As ImageButton = __BuildControlbtn_import()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(importButton)
        result = cell
        Return result
    End Function

    ''' <summary>
    ''' Fills the first import row with cells in this order: the file upload, the
    ''' cBox_removeExisting check box, and the btn_import button.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode>
    Private Sub __BuildControl__control4(__ctrl As HtmlTableCellCollection)
        Dim uploadCell As HtmlTableCell = __BuildControl__control5()
        __ctrl.Add(uploadCell)
        Dim removeExistingCell As HtmlTableCell = __BuildControl__control6()
        __ctrl.Add(removeExistingCell)
        Dim importCell As HtmlTableCell = __BuildControl__control7()
        __ctrl.Add(importCell)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode>
    Private Function __BuildControl__control3() As HtmlTableRow
        Dim result As HtmlTableRow
        Dim row As New HtmlTableRow()
        __BuildControl__control4(row.Cells)
        result = row
        Return result
    End Function

    <System.Diagnostics.DebuggerNonUserCode>
    Private Function __BuildControllbl_ImportAccountsInfo() As Label
        Dim result As Label
        Dim ctl As New Label()
        lbl_ImportAccountsInfo = ctl
        ctl.ApplyStyleSheetSkin(Me)
        ctl.ID = "lbl_ImportAccountsInfo"
        result = ctl
        Return result
    End Function

    <System.Diagnostics.DebuggerNonUserCode>
    Private Function __BuildControl__control10() As HtmlTableCell
        Dim result As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        ' ColSpan = 3 lets this single cell span the three cells of the row above (upload, check
        ' box, button), so lbl_ImportAccountsInfo runs the full width of the import table.
        cell.ColSpan = 3
        Dim infoLabel As Label = __BuildControllbl_ImportAccountsInfo()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(infoLabel)
        result = cell
        Return result
    End Function

    <System.Diagnostics.DebuggerNonUserCode>
    Private Sub __BuildControl__control9(__ctrl As HtmlTableCellCollection)
        Dim infoCell As HtmlTableCell = __BuildControl__control10()
        __ctrl.Add(infoCell)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode>
    Private Function __BuildControl__control8() As HtmlTableRow
        Dim result As HtmlTableRow
        Dim row As New HtmlTableRow()
        __BuildControl__control9(row.Cells)
        result = row
        Return result
    End Function

    <System.Diagnostics.DebuggerNonUserCode>
    Private Sub __BuildControl__control2(__ctrl As HtmlTableRowCollection)
        Dim importRow As HtmlTableRow = __BuildControl__control3()
        __ctrl.Add(importRow)
        Dim infoRow As HtmlTableRow = __BuildControl__control8()
        __ctrl.Add(infoRow)
    End Sub

    ''' <summary>
    ''' Builds tbl_import as an HtmlTable with two rows. The rows are added through the Rows
    ''' collection, not AddParsedSubObject, so the table renders its own tr and td tags.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode>
    Private Function __BuildControltbl_import() As HtmlTable
        Dim result As HtmlTable
        Dim ctl As New HtmlTable()
        tbl_import = ctl
        ctl.CellPadding = 0
        ctl.CellSpacing = 0
        ctl.ID = "tbl_import"
        __BuildControl__control2(ctl.Rows)
        result = ctl
        Return result
    End Function

    ''' <summary>
    ''' Puts tbl_import inside div_import with whitespace literals around it. div_import gets an ID
    ''' and TemplateControl, so it can be shown or hidden as a unit.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode>
    Private Function __BuildControldiv_import() As HtmlGenericControl
        Dim result As HtmlGenericControl
        Dim ctl As New HtmlGenericControl("div")
        div_import = ctl
        ctl.TemplateControl = Me
        ctl.ID = "div_import"
        Dim importTable As HtmlTable
        Dim parser As IParserAccessor = ctl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
        importTable = __BuildControltbl_import()
        parser.AddParsedSubObject(importTable)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf))
        result = ctl
        Return result
    End Function

    ''' <summary>
    ''' Creates the alphaIndex user control from its class rather than through LoadControl, so it
    ''' must be initialized against this page before it joins the tree.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode>
    Private Function __BuildControlalphaIndex() As editor_builder_alphaindex_ascx
        Dim result As editor_builder_alphaindex_ascx
        Dim ctl As New editor_builder_alphaindex_ascx()
        alphaIndex = ctl
        ' InitializeAsUserControl attaches the control to Me.Page and runs the user control's own
        ' initialization, which builds its internal controls. Without this call its children and
        ' page reference would not be set up.
        ctl.InitializeAsUserControl(Me.Page)
        ctl.ID = "alphaIndex"
        result = ctl
        Return result
    End Function

    ''' <summary>
    ''' Creates the Telerik RadGrid. It gets only TemplateControl, the theme skin and its ID here;
    ''' columns, data and events are left to other code.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode>
    Private Function __BuildControlrGrid() As Telerik.Web.UI.RadGrid
        Dim result As Telerik.Web.UI.RadGrid
        Dim ctl As New Telerik.Web.UI.RadGrid()
        rGrid = ctl
        ctl.TemplateControl = Me
        ctl.ApplyStyleSheetSkin(Me)
        ctl.ID = "rGrid"
        result = ctl
        Return result
    End Function

    ''' <summary>
    ''' Content for placeholder "cph_01", run when the master page instantiates its content. __ctrl
    ''' is the container the master supplies, and everything appended to it renders inside that
    ''' placeholder.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode>
    Private Sub __BuildControlContent1(__ctrl As Control)
        Dim schemeGuidField As HiddenField
        Dim filterTextBox As TextBox
        Dim setFilterButton, clearFilterButton As ImageButton
        Dim reassignDiv, importDiv As HtmlGenericControl
        Dim alphaIndexControl As editor_builder_alphaindex_ascx
        Dim grid As Telerik.Web.UI.RadGrid
        Dim alphaIndexField, gridExpandsField, availableGroupsField, accountGuidField, accountImportGroupGuidField, gridExpandedIndexesField As HiddenField
        Dim filterLabel As Label
        Dim filterList As DropDownList
        ' Appends the seven hidden fields first, each separated by a line break. They render
        ' before any visible markup and carry values between client and server on postback.
        Dim parser As IParserAccessor = __ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf))
        schemeGuidField = __BuildControlhid_SchemeGUID()
        parser.AddParsedSubObject(schemeGuidField)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf))
        alphaIndexField = __BuildControlhid_AlphaIndex()
        parser.AddParsedSubObject(alphaIndexField)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf))
        gridExpandsField = __BuildControlhid_gridExpands()
        parser.AddParsedSubObject(gridExpandsField)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf))
        availableGroupsField = __BuildControlhid_AvailableGroups()
        parser.AddParsedSubObject(availableGroupsField)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf))
        accountGuidField = __BuildControlhid_AccountGUID()
        parser.AddParsedSubObject(accountGuidField)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf))
        accountImportGroupGuidField = __BuildControlhid_AccountImportGroupGUID()
        parser.AddParsedSubObject(accountImportGroupGuidField)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf))
        gridExpandedIndexesField = __BuildControlhid_GridExpandedIndexes()
        parser.AddParsedSubObject(gridExpandedIndexesField)
        ' Opens the filter bar table with class "filterBox". The next five controls each sit in
        ' their own td, in this order: lbl_filter, dd_filter, tBox_filter, btn_setFilter,
        ' btn_clearFilter.
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<table cellpadding=""5"" cellspacing=""0"" class=""filterBox"">" & vbCrLf & "    <tr>" & vbCrLf & "        <td>"))
        filterLabel = __BuildControllbl_filter()
        parser.AddParsedSubObject(filterLabel)
        parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "        <td>"))
        filterList = __BuildControldd_filter()
        parser.AddParsedSubObject(filterList)
        parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "        <td>"))
        filterTextBox = __BuildControltBox_filter()
        parser.AddParsedSubObject(filterTextBox)
        parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "        <td>"))
        setFilterButton = __BuildControlbtn_setFilter()
        parser.AddParsedSubObject(setFilterButton)
        parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "        <td>"))
        clearFilterButton = __BuildControlbtn_clearFilter()
        parser.AddParsedSubObject(clearFilterButton)
        parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "    </tr>" & vbCrLf & "</table>" & vbCrLf & vbCrLf))
        ' The reassign panel and the import panel come after the filter bar, in that order, as
        ' sibling divs.
        reassignDiv = __BuildControldiv_reassign()
        parser.AddParsedSubObject(reassignDiv)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf))
        importDiv = __BuildControldiv_import()
        parser.AddParsedSubObject(importDiv)
        ' Opens the "holderContent" table. Its first row holds the alphaIndex control with 3px
        ' bottom padding, and its second row holds rGrid, so the index renders directly above the
        ' grid.
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<table cellpadding=""0"" cellspacing=""0"" class=""holderContent"">" & vbCrLf & "    <tr>" & vbCrLf & "        <td style=""padding-bottom:3px;"">" & vbCrLf & "            "))
        alphaIndexControl = __BuildControlalphaIndex()
        parser.AddParsedSubObject(alphaIndexControl)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        </td>" & vbCrLf & "    </tr>" & vbCrLf & "    <tr>" & vbCrLf & "        <td>"))
        grid = __BuildControlrGrid()
        parser.AddParsedSubObject(grid)
        parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "    </tr>" & vbCrLf & "</table>" & vbCrLf & vbCrLf))
    End Sub

    ''' <summary>
    ''' Sets page-level options and registers the content template. It does not build the content
    ''' controls itself; the master page calls __BuildControlContent1 later.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode>
    Private Sub __BuildControlTree(__ctrl As editor_phone_params_accounts_aspx)
        ' The master page file must be set before the master is created during page
        ' initialization, which is why it is assigned here inside FrameworkInitialize.
        __ctrl.MasterPageFile = "~/editor/builder/mp_popup.master"
        ' With event validation off, the page does not check postback and callback arguments
        ' against the values it registered while rendering.
        __ctrl.EnableEventValidation = False
        ' Runs InitializeCulture before any content is registered, so culture settings apply
        ' before controls are created.
        InitializeCulture()
        ' Binds the template to placeholder "cph_01" in mp_popup.master. The delegate wraps
        ' __BuildControlContent1, so that method runs only when the master instantiates the
        ' placeholder.
        AddContentTemplate("cph_01", New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControlContent1)))
        Dim parser As IParserAccessor = __ctrl
        ' Adds line-break whitespace directly to the page. With a master page, this is the only
        ' top-level child this method adds besides the registered content.
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf))
    End Sub

    ''' <summary>
    ''' Runs once per request before any page life-cycle event. It builds the whole control tree, so
    ''' the code-behind can use its control fields from Init onward.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode>
    Protected Overrides Sub FrameworkInitialize()
        MyBase.FrameworkInitialize()
        ' Runs after the base initialization and before the dependencies are attached. The tree
        ' must exist before event handlers that read the control fields run.
        __BuildControlTree(Me)
        ' Attaches the shared dependency list from the constructor to this instance, so a change
        ' to any listed file invalidates the cached page.
        AddWrappedFileDependencies(__fileDependencies)
    End Sub

    ''' <summary>
    ''' Returns a fixed value for this page type. View state handling uses it, so every instance
    ''' reports the same hash.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode>
    Public Overrides Function GetTypeHashCode() As Integer
        Dim result As Integer = -1358682873
        Return result
    End Function

    ''' <summary>
    ''' Passes the request straight to the base Page pipeline, which calls FrameworkInitialize and
    ''' raises the page events.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode>
    Public Overrides Sub ProcessRequest(context As System.Web.HttpContext)
        MyBase.ProcessRequest(context)
    End Sub
End Class
End Namespace
