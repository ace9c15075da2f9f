' Builds the controls of an editor page that exports and imports data. Its content goes into the
' "cph_01" placeholder of the editor master page. The constructor fills three shared fields once,
' and FrameworkInitialize then builds the tree on every request. That tree runs from
' __BuildControlTree through __BuildControlContent1 down to a small builder for each control,
' called in on-screen order. Each builder creates one control, stores it in the page field of the
' same name and returns it for its parent to add. The page shows an export panel with four check
' boxes, an upload panel, two panels of paired import and export buttons, and a progress area.
Imports System.Runtime.CompilerServices
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Namespace ASP
    ''' <summary>
    ''' The page type that ASP.NET creates for this URL; the fields it fills, such as btn_Export or
    ''' upl_Import, are not declared here and so come from the inherited class.
    ''' </summary>
    <CompilerGlobalScope()>
    Public Class editor_system_importexport_aspx
        Inherits Global.editor_system_importExport

        ''' <summary>
        ''' Shared by every instance of the page; the first construction sets it to True, so the
        ''' string resource and dependency list are built only once and later instances reuse them.
        ''' </summary>
        Private Shared __initialized As Boolean
        ''' <summary>
        ''' Read by the first instance only, then handed to SetStringResourcePointer in
        ''' FrameworkInitialize on every request.
        ''' </summary>
        Private Shared __stringResource As Object
        ''' <summary>
        ''' Wrapped form of the four dependency paths, built once in the constructor and registered
        ''' on each instance in FrameworkInitialize.
        ''' </summary>
        Private Shared __fileDependencies As Object

        ''' <summary>
        ''' Sets the virtual path on every instance, fills the shared fields on the first instance
        ''' only, and raises the script timeout for each request.
        ''' </summary>
        <DebuggerNonUserCode()>
        Public Sub New()
            ' This path is the same as dependency index 0, so the page and its own dependency
            ' entry name the same file.
            Me.AppRelativeVirtualPath = "~/editor/system/importExport.aspx"
            If Not __initialized Then
                __stringResource = Me.ReadStringResource()
                ' VB arrays take an upper bound, so dependencies(3) holds four paths at indices 0
                ' to 3; adding a fifth path needs the bound raised to 4 as well.
                Dim dependencies(3) As String
                dependencies(0) = "~/editor/system/importExport.aspx"
                dependencies(1) = "~/editor/builder/mp_editor.master"
                dependencies(2) = "~/editor/builder/mp_editor.master.vb"
                dependencies(3) = "~/editor/system/importExport.aspx.vb"
                ' Must be assigned before __initialized becomes True, because later instances skip
                ' this block and FrameworkInitialize reads this field on every request.
                __fileDependencies = GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
            ' ScriptTimeout is in seconds, so 30,000,000 lets one request run for about 347 days
            ' (30,000,000 / 86,400) before ASP.NET ends it; unlike the block above, this runs on
            ' every construction.
            Server.ScriptTimeout = 30000000
        End Sub

        ''' <summary>
        ''' Returning False stops ASP.NET from binding handlers by name, such as Page_Load, so only
        ''' handlers that are wired explicitly will run.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' The Telerik RadProgressArea built further down reports progress through a
        ''' RadProgressManager on the page, so this control is the first one added to the content.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlrPogressManager() As Telerik.Web.UI.RadProgressManager
            Dim ctrl As New Telerik.Web.UI.RadProgressManager()
            rPogressManager = ctrl
            ctrl.TemplateControl = Me
            ' The theme skin is applied before the ID is set; every skinned builder below keeps
            ' this same order: create, store field, skin, ID, return.
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "rPogressManager"
            Return ctrl
        End Function

        ''' <summary>
        ''' The heading label of the export panel, placed in a row that spans all four check box
        ''' columns.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControllbl_Export() As Label
            Dim ctrl As New Label()
            lbl_Export = ctrl
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "lbl_Export"
            Return ctrl
        End Function

        ''' <summary>
        ''' The first of four check boxes that share one table row, one per cell;
        ''' __BuildControlContent1 fixes their order.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlcBox_Agents() As CheckBox
            Dim ctrl As New CheckBox()
            cBox_Agents = ctrl
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "cBox_Agents"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlcBox_Schemes() As CheckBox
            Dim ctrl As New CheckBox()
            cBox_Schemes = ctrl
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "cBox_Schemes"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlcBox_ParamsError() As CheckBox
            Dim ctrl As New CheckBox()
            cBox_ParamsError = ctrl
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "cBox_ParamsError"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlcBox_Messages() As CheckBox
            Dim ctrl As New CheckBox()
            cBox_Messages = ctrl
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "cBox_Messages"
            Return ctrl
        End Function

        ''' <summary>
        ''' The export button sits in its own row under the check boxes, spanning the same four
        ''' columns.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlbtn_Export() As ImageButton
            Dim ctrl As New ImageButton()
            btn_Export = ctrl
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "btn_Export"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControllbl_Import() As Label
            Dim ctrl As New Label()
            lbl_Import = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "lbl_Import"
            Return ctrl
        End Function

        ''' <summary>
        ''' The file input gets no skin; the explicit type attribute makes it render as a file
        ''' upload field.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlupl_Import() As HtmlInputFile
            Dim ctrl As New HtmlInputFile()
            upl_Import = ctrl
            ctrl.ID = "upl_Import"
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "file")
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlbtn_Import() As ImageButton
            Dim ctrl As New ImageButton()
            btn_Import = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "btn_Import"
            Return ctrl
        End Function

        ''' <summary>
        ''' Builds the upload panel: a div with class div_holder that holds a one-column table with
        ''' three rows, for the label, the file input and the import button.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControldiv_import() As HtmlGenericControl
            Dim ctrl As New HtmlGenericControl("div")
            div_import = ctrl
            ctrl.TemplateControl = Me
            CType(ctrl, IAttributeAccessor).SetAttribute("class", "div_holder")
            ctrl.ID = "div_import"
            Dim parser As IParserAccessor = ctrl
            ' Literal markup and controls alternate here, and each literal closes the cell that
            ' the one before it opened; moving a control means moving the literals around it too,
            ' or the table markup breaks.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        <table cellpadding=""2"" cellspacing=""0"" style=""width:100%"">" & vbCrLf & "            <tr>" & vbCrLf & "                <td>"))
            Dim importLabel As Label = __BuildControllbl_Import()
            parser.AddParsedSubObject(importLabel)
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "            </tr>" & vbCrLf & "            <tr>" & vbCrLf & "                <td>"))
            Dim importFile As HtmlInputFile = __BuildControlupl_Import()
            parser.AddParsedSubObject(importFile)
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "            </tr>" & vbCrLf & "            <tr>" & vbCrLf & "                <td>"))
            Dim importButton As ImageButton = __BuildControlbtn_Import()
            parser.AddParsedSubObject(importButton)
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "            </tr>" & vbCrLf & "        </table>" & vbCrLf & "    "))
            Return ctrl
        End Function

        ''' <summary>
        ''' The info label of the primary panel, alone in the first row next to an empty cell.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlinfo_AutobackupPrimary() As Label
            Dim ctrl As New Label()
            info_AutobackupPrimary = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "info_AutobackupPrimary"
            Return ctrl
        End Function

        ''' <summary>
        ''' The import and export buttons of the primary panel share a row, and their labels (built
        ''' below) sit in the row beneath, in the same columns.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlbtn_ImportFromPrimary() As ImageButton
            Dim ctrl As New ImageButton()
            btn_ImportFromPrimary = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "btn_ImportFromPrimary"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlbtn_ExportToPrimary() As ImageButton
            Dim ctrl As New ImageButton()
            btn_ExportToPrimary = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "btn_ExportToPrimary"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControllbl_ImportFromPrimary() As Label
            Dim ctrl As New Label()
            lbl_ImportFromPrimary = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "lbl_ImportFromPrimary"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControllbl_ExportToPrimary() As Label
            Dim ctrl As New Label()
            lbl_ExportToPrimary = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "lbl_ExportToPrimary"
            Return ctrl
        End Function

        ''' <summary>
        ''' Builds a two-column table: an info label beside an empty cell, then the import and
        ''' export buttons side by side, then a label under each button.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControldiv_primary() As HtmlGenericControl
            Dim ctrl As New HtmlGenericControl("div")
            div_primary = ctrl
            ctrl.TemplateControl = Me
            CType(ctrl, IAttributeAccessor).SetAttribute("class", "div_holder")
            ctrl.ID = "div_primary"
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        <table cellpadding=""2"" cellspacing=""0"" style=""width:100%"">" & vbCrLf & "            <tr>" & vbCrLf & "                <td>"))
            Dim infoLabel As Label = __BuildControlinfo_AutobackupPrimary()
            parser.AddParsedSubObject(infoLabel)
            ' The empty second cell keeps the first row at two columns, so it lines up with the
            ' button and label rows below.
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                <td></td>" & vbCrLf & "            </tr>" & vbCrLf & "            <tr>" & vbCrLf & "                <td>"))
            Dim importButton As ImageButton = __BuildControlbtn_ImportFromPrimary()
            parser.AddParsedSubObject(importButton)
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                <td>"))
            Dim exportButton As ImageButton = __BuildControlbtn_ExportToPrimary()
            parser.AddParsedSubObject(exportButton)
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "            </tr>" & vbCrLf & "            <tr>" & vbCrLf & "                <td>"))
            Dim importLabel As Label = __BuildControllbl_ImportFromPrimary()
            parser.AddParsedSubObject(importLabel)
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                <td>"))
            Dim exportLabel As Label = __BuildControllbl_ExportToPrimary()
            parser.AddParsedSubObject(exportLabel)
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "            </tr>" & vbCrLf & "        </table>" & vbCrLf & "    "))
            Return ctrl
        End Function

        ''' <summary>
        ''' The fallback controls repeat the primary set one for one, so each has its own field and
        ''' ID.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlinfo_AutobackupFallback() As Label
            Dim ctrl As New Label()
            info_AutobackupFallback = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "info_AutobackupFallback"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlbtn_ImportFromFallback() As ImageButton
            Dim ctrl As New ImageButton()
            btn_ImportFromFallback = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "btn_ImportFromFallback"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlbtn_ExportToFallback() As ImageButton
            Dim ctrl As New ImageButton()
            btn_ExportToFallback = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "btn_ExportToFallback"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControllbl_ImportFromFallback() As Label
            Dim ctrl As New Label()
            lbl_ImportFromFallback = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "lbl_ImportFromFallback"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControllbl_ExportToFallback() As Label
            Dim ctrl As New Label()
            lbl_ExportToFallback = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "lbl_ExportToFallback"
            Return ctrl
        End Function

        ''' <summary>
        ''' Same layout as div_primary but with the fallback controls; the two panels are built
        ''' separately, so a layout change in one does not carry over to the other.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControldiv_fallback() As HtmlGenericControl
            Dim ctrl As New HtmlGenericControl("div")
            div_fallback = ctrl
            ctrl.TemplateControl = Me
            CType(ctrl, IAttributeAccessor).SetAttribute("class", "div_holder")
            ctrl.ID = "div_fallback"
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        <table cellpadding=""2"" cellspacing=""0"" style=""width:100%"">" & vbCrLf & "            <tr>" & vbCrLf & "                <td>"))
            Dim infoLabel As Label = __BuildControlinfo_AutobackupFallback()
            parser.AddParsedSubObject(infoLabel)
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                <td></td>" & vbCrLf & "            </tr>" & vbCrLf & "            <tr>" & vbCrLf & "                <td>"))
            Dim importButton As ImageButton = __BuildControlbtn_ImportFromFallback()
            parser.AddParsedSubObject(importButton)
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                <td>"))
            Dim exportButton As ImageButton = __BuildControlbtn_ExportToFallback()
            parser.AddParsedSubObject(exportButton)
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "            </tr>" & vbCrLf & "            <tr>" & vbCrLf & "                <td>"))
            Dim importLabel As Label = __BuildControllbl_ImportFromFallback()
            parser.AddParsedSubObject(importLabel)
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                <td>"))
            Dim exportLabel As Label = __BuildControllbl_ExportToFallback()
            parser.AddParsedSubObject(exportLabel)
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "            </tr>" & vbCrLf & "        </table>" & vbCrLf & "    "))
            Return ctrl
        End Function

        ''' <summary>
        ''' The progress area stores itself in rPogressArea and is skinned like the other controls;
        ''' its only parent is div_progressArea.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlrPogressArea() As Telerik.Web.UI.RadProgressArea
            Dim ctrl As New Telerik.Web.UI.RadProgressArea()
            rPogressArea = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "rPogressArea"
            Return ctrl
        End Function

        ''' <summary>
        ''' Wraps the progress area in a div without the div_holder class, unlike the three panels
        ''' before it, and it is the last child inside the master holder.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControldiv_progressArea() As HtmlGenericControl
            Dim ctrl As New HtmlGenericControl("div")
            div_progressArea = ctrl
            ctrl.TemplateControl = Me
            ctrl.ID = "div_progressArea"
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            Dim progressArea As Telerik.Web.UI.RadProgressArea = __BuildControlrPogressArea()
            parser.AddParsedSubObject(progressArea)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            Return ctrl
        End Function

        ''' <summary>
        ''' Fills the cph_01 content container passed in as __ctrl. It adds the progress manager,
        ''' then a div_masterHolder div holding the export, upload, primary, fallback and progress
        ''' panels, in that render order.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Sub __BuildControlContent1(ByVal __ctrl As Control)
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf))
            Dim progressManager As Telerik.Web.UI.RadProgressManager = __BuildControlrPogressManager()
            parser.AddParsedSubObject(progressManager)
            ' Opens div_masterHolder and the export table; the div is closed only by the final
            ' literal, so every panel added in between renders inside it.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<div class=""div_masterHolder"">" & vbCrLf & vbCrLf & "    <div class=""div_holder"">" & vbCrLf & "        <table cellpadding=""2"" cellspacing=""0"" style=""width:100%"">" & vbCrLf & "            <tr>" & vbCrLf & "                <td colspan=""4"">"))
            Dim exportLabel As Label = __BuildControllbl_Export()
            parser.AddParsedSubObject(exportLabel)
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "            </tr>" & vbCrLf & "            <tr>" & vbCrLf & "                <td>"))
            Dim agentsBox As CheckBox = __BuildControlcBox_Agents()
            parser.AddParsedSubObject(agentsBox)
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                <td>"))
            Dim schemesBox As CheckBox = __BuildControlcBox_Schemes()
            parser.AddParsedSubObject(schemesBox)
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                <td>"))
            Dim paramsErrorBox As CheckBox = __BuildControlcBox_ParamsError()
            parser.AddParsedSubObject(paramsErrorBox)
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                <td>"))
            Dim messagesBox As CheckBox = __BuildControlcBox_Messages()
            parser.AddParsedSubObject(messagesBox)
            ' colspan 4 matches the four check box cells above; adding or removing a check box
            ' means changing both colspan values.
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "            </tr>" & vbCrLf & "            <tr>" & vbCrLf & "                <td colspan=""4"">"))
            Dim exportButton As ImageButton = __BuildControlbtn_Export()
            parser.AddParsedSubObject(exportButton)
            ' Closes the export table and its div_holder wrapper before the separately built
            ' panels are added as siblings.
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "            </tr>" & vbCrLf & "        </table>" & vbCrLf & "    </div>" & vbCrLf & "    "))
            Dim importDiv As HtmlGenericControl = __BuildControldiv_import()
            parser.AddParsedSubObject(importDiv)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            Dim primaryDiv As HtmlGenericControl = __BuildControldiv_primary()
            parser.AddParsedSubObject(primaryDiv)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            Dim fallbackDiv As HtmlGenericControl = __BuildControldiv_fallback()
            parser.AddParsedSubObject(fallbackDiv)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    " & vbCrLf & "    "))
            Dim progressDiv As HtmlGenericControl = __BuildControldiv_progressArea()
            parser.AddParsedSubObject(progressDiv)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "</div>" & vbCrLf & vbCrLf))
        End Sub

        ''' <summary>
        ''' Sets the master page and records the content template. FrameworkInitialize calls this,
        ''' which happens before PreInit, the last point at which ASP.NET accepts a MasterPageFile.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ByVal __ctrl As editor_system_importexport_aspx)
            __ctrl.MasterPageFile = "~/editor/builder/mp_editor.master"
            InitializeCulture()
            ' The key must match a ContentPlaceHolder ID in the master page; the template delegate
            ' runs only later, when the master creates that placeholder.
            AddContentTemplate("cph_01", New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControlContent1)))
            Dim parser As IParserAccessor = __ctrl
            ' Only whitespace is added to the page directly, because a page with a master page may
            ' hold only Content controls at its top level.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf))
        End Sub

        ''' <summary>
        ''' Runs the base setup first, then points literal text at the shared resource, builds the
        ''' control tree and registers the file dependencies, so every control exists before Init.
        ''' </summary>
        <DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            ' Depends on the constructor having set __stringResource; the constructor always runs
            ' before this method on the same instance.
            Me.SetStringResourcePointer(__stringResource, 0)
            __BuildControlTree(Me)
            AddWrappedFileDependencies(__fileDependencies)
        End Sub

        ''' <summary>
        ''' Returns the same constant for every instance; ASP.NET uses a page's type hash code when
        ''' it checks view state, so the value must not change between requests.
        ''' </summary>
        <DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            Return 1260233675
        End Function

        ''' <summary>
        ''' Hands the request to the base Page, which runs the full page lifecycle, including
        ''' FrameworkInitialize above.
        ''' </summary>
        <DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As HttpContext)
            MyBase.ProcessRequest(context)
        End Sub

    End Class
End Namespace
