' Builds the server-control tree for the license-key page and serves requests through the base
' page class. The constructor records the page's virtual path and, once per application domain,
' the wrapped list of files the page depends on. FrameworkInitialize then calls
' __BuildControlTree, which picks the master page and registers __BuildControlContent1 as the
' template for the "cph_01" placeholder. When that template runs, it builds hidden fields, a
' hidden date-picker div, a one-row filter table and a grid, mixed with literal markup in document
' order. Each named builder stores its new control in the matching field inherited from
' editor_licensing_licenseKeys before returning it, so the base class works with these instances.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Namespace ASP
    ''' <summary>
    ''' Page type bound to licenseKeys.aspx; it inherits editor_licensing_licenseKeys, whose control
    ''' fields are filled by the builder functions below during FrameworkInitialize.
    ''' </summary>
    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class editor_licensing_licensekeys_aspx
        Inherits Global.editor_licensing_licenseKeys

        ''' <summary>
        ''' Shared flag so the dependency list is computed by the first constructed instance only;
        ''' later instances reuse __fileDependencies.
        ''' </summary>
        Private Shared __initialized As Boolean

        ''' <summary>
        ''' Wrapped dependency list from GetWrappedFileDependencies, kept opaque as Object and
        ''' handed back to AddWrappedFileDependencies on every FrameworkInitialize.
        ''' </summary>
        Private Shared __fileDependencies As Object

        <DebuggerNonUserCode()>
        Public Sub New()
            MyBase.New()
            ' Set on every instance, before the control tree is built, so relative paths such as
            ' the master page resolve against the page's own location.
            Me.AppRelativeVirtualPath = "~/editor/licensing/licenseKeys.aspx"
            If Not __initialized Then
                ' A VB bound of 3 gives four slots, indices 0 to 3, one for each path assigned
                ' below.
                Dim dependencies(3) As String
                dependencies(0) = "~/editor/licensing/licenseKeys.aspx"
                dependencies(1) = "~/editor/builder/mp_editor.master"
                dependencies(2) = "~/editor/builder/mp_editor.master.vb"
                dependencies(3) = "~/editor/licensing/licenseKeys.aspx.vb"
                ' The markup, the master page, the master's code file and the page's code file are
                ' all registered, so a change to any of them is tied to this page.
                __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
            ' ASP.NET measures ScriptTimeout in seconds; the value is reassigned on every
            ' construction, not just inside the one-time block.
            Me.Server.ScriptTimeout = 30000000
        End Sub

        ''' <summary>
        ''' Returning False turns off automatic binding of handlers by method name, so any page
        ''' event handling in the base class must be wired explicitly.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Creates the hidden field, stores it in hid_gridExpands and ties it to this page through
        ''' TemplateControl; it is placed in the tree by __BuildControlContent1.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlhid_gridExpands() As HiddenField
            Dim ctrl As HiddenField = New HiddenField()
            Me.hid_gridExpands = ctrl
            ctrl.TemplateControl = Me
            ctrl.ID = "hid_gridExpands"
            Return ctrl
        End Function

        ''' <summary>
        ''' Same pattern as hid_gridExpands, filling the hid_guid field.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlhid_guid() As HiddenField
            Dim ctrl As HiddenField = New HiddenField()
            Me.hid_guid = ctrl
            ctrl.TemplateControl = Me
            ctrl.ID = "hid_guid"
            Return ctrl
        End Function

        ''' <summary>
        ''' The calendar gets the theme's stylesheet skin but, unlike the hidden fields, no explicit
        ''' TemplateControl; its parent div sets TemplateControl for itself.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlrCal_ValidUntil() As Global.Telerik.Web.UI.RadCalendar
            Dim ctrl As Global.Telerik.Web.UI.RadCalendar = New Global.Telerik.Web.UI.RadCalendar()
            Me.rCal_ValidUntil = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "rCal_ValidUntil"
            Return ctrl
        End Function

        ''' <summary>
        ''' Builds the hidden container for the calendar; the nested __BuildControlrCal_ValidUntil
        ''' call runs here, so rCal_ValidUntil is set only once this div is built.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControldiv_datePicker() As HtmlGenericControl
            Dim ctrl As HtmlGenericControl = New HtmlGenericControl("div")
            Me.div_datePicker = ctrl
            ctrl.TemplateControl = Me
            ctrl.ID = "div_datePicker"
            ' The inline style keeps the div and its calendar hidden when the page first renders.
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "display:none")
            Dim calendar As Global.Telerik.Web.UI.RadCalendar
            Dim parser As IParserAccessor = ctrl
            ' The newline and indent literals carry the markup's whitespace into the output around
            ' the calendar; they add no behaviour.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            calendar = Me.__BuildControlrCal_ValidUntil()
            parser.AddParsedSubObject(calendar)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf))
            Return ctrl
        End Function

        ''' <summary>
        ''' Label for the scheme filter; like every label and input builder here, it applies the
        ''' stylesheet skin before the ID is assigned.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControllbl_FilterSchemes() As Label
            Dim ctrl As Label = New Label()
            Me.lbl_FilterSchemes = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "lbl_FilterSchemes"
            Return ctrl
        End Function

        ''' <summary>
        ''' Unnamed cell holding the scheme label; it gets no field, so code reaches it only through
        ''' the row's Cells collection.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControl__control5() As HtmlTableCell
            Dim cell As HtmlTableCell = New HtmlTableCell("td")
            Dim child As Label = Me.__BuildControllbl_FilterSchemes()
            Dim parser As IParserAccessor = cell
            parser.AddParsedSubObject(child)
            Return cell
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControldd_FilterSchemes() As DropDownList
            Dim ctrl As DropDownList = New DropDownList()
            Me.dd_FilterSchemes = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "dd_FilterSchemes"
            Return ctrl
        End Function

        ''' <summary>
        ''' Cell holding the scheme drop-down, the second column of the filter row.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControl__control6() As HtmlTableCell
            Dim cell As HtmlTableCell = New HtmlTableCell("td")
            Dim child As DropDownList = Me.__BuildControldd_FilterSchemes()
            Dim parser As IParserAccessor = cell
            parser.AddParsedSubObject(child)
            Return cell
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControllbl_FilterCustomerNumber() As Label
            Dim ctrl As Label = New Label()
            Me.lbl_FilterCustomerNumber = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "lbl_FilterCustomerNumber"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control7() As HtmlTableCell
            Dim cell As HtmlTableCell = New HtmlTableCell("td")
            ' A 16px left padding opens each filter group after the first, separating the
            ' customer-number group from the scheme drop-down.
            CType(cell, IAttributeAccessor).SetAttribute("style", "padding-left:16px")
            Dim child As Label = Me.__BuildControllbl_FilterCustomerNumber()
            Dim parser As IParserAccessor = cell
            parser.AddParsedSubObject(child)
            Return cell
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControltBox_FilterCustomerNumber() As TextBox
            Dim ctrl As TextBox = New TextBox()
            Me.tBox_FilterCustomerNumber = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "tBox_FilterCustomerNumber"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control8() As HtmlTableCell
            Dim cell As HtmlTableCell = New HtmlTableCell("td")
            Dim child As TextBox = Me.__BuildControltBox_FilterCustomerNumber()
            Dim parser As IParserAccessor = cell
            parser.AddParsedSubObject(child)
            ' After the text box comes a span with class filterResultCuNr holding only
            ' non-breaking spaces, so the slot takes up space even when empty.
            parser.AddParsedSubObject(New LiteralControl("&nbsp;<span class=""filterResultCuNr"">&nbsp;&nbsp;</span>"))
            Return cell
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControllbl_FilterInvoiceNumber() As Label
            Dim ctrl As Label = New Label()
            Me.lbl_FilterInvoiceNumber = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "lbl_FilterInvoiceNumber"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control9() As HtmlTableCell
            Dim cell As HtmlTableCell = New HtmlTableCell("td")
            ' Same 16px separation, this time opening the invoice-number group.
            CType(cell, IAttributeAccessor).SetAttribute("style", "padding-left:16px")
            Dim child As Label = Me.__BuildControllbl_FilterInvoiceNumber()
            Dim parser As IParserAccessor = cell
            parser.AddParsedSubObject(child)
            Return cell
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControltBox_FilterInvoiceNumber() As TextBox
            Dim ctrl As TextBox = New TextBox()
            Me.tBox_FilterInvoiceNumber = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "tBox_FilterInvoiceNumber"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control10() As HtmlTableCell
            Dim cell As HtmlTableCell = New HtmlTableCell("td")
            Dim child As TextBox = Me.__BuildControltBox_FilterInvoiceNumber()
            Dim parser As IParserAccessor = cell
            parser.AddParsedSubObject(child)
            ' Same trailing span pattern as the customer-number cell, using class
            ' filterResultInvNr.
            parser.AddParsedSubObject(New LiteralControl("&nbsp;<span class=""filterResultInvNr"">&nbsp;&nbsp;</span>"))
            Return cell
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControllbl_FilterLicenseKey() As Label
            Dim ctrl As Label = New Label()
            Me.lbl_FilterLicenseKey = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "lbl_FilterLicenseKey"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control11() As HtmlTableCell
            Dim cell As HtmlTableCell = New HtmlTableCell("td")
            ' Opens the license-key group with the same 16px padding.
            CType(cell, IAttributeAccessor).SetAttribute("style", "padding-left:16px")
            Dim child As Label = Me.__BuildControllbl_FilterLicenseKey()
            Dim parser As IParserAccessor = cell
            parser.AddParsedSubObject(child)
            Return cell
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControltBox_FilterLicenseKey() As TextBox
            Dim ctrl As TextBox = New TextBox()
            Me.tBox_FilterLicenseKey = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "tBox_FilterLicenseKey"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control12() As HtmlTableCell
            Dim cell As HtmlTableCell = New HtmlTableCell("td")
            Dim child As TextBox = Me.__BuildControltBox_FilterLicenseKey()
            Dim parser As IParserAccessor = cell
            parser.AddParsedSubObject(child)
            ' Trailing span with class filterResultLicenseKey after the license-key box.
            parser.AddParsedSubObject(New LiteralControl("&nbsp;<span class=""filterResultLicenseKey"">&nbsp;&nbsp;</span>"))
            Return cell
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControllbl_FilterPhoneID() As Label
            Dim ctrl As Label = New Label()
            Me.lbl_FilterPhoneID = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "lbl_FilterPhoneID"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control13() As HtmlTableCell
            Dim cell As HtmlTableCell = New HtmlTableCell("td")
            ' Opens the phone-ID group with the same 16px padding.
            CType(cell, IAttributeAccessor).SetAttribute("style", "padding-left:16px")
            Dim child As Label = Me.__BuildControllbl_FilterPhoneID()
            Dim parser As IParserAccessor = cell
            parser.AddParsedSubObject(child)
            Return cell
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControltBox_FilterPhoneID() As TextBox
            Dim ctrl As TextBox = New TextBox()
            Me.tBox_FilterPhoneID = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "tBox_FilterPhoneID"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control14() As HtmlTableCell
            Dim cell As HtmlTableCell = New HtmlTableCell("td")
            Dim child As TextBox = Me.__BuildControltBox_FilterPhoneID()
            Dim parser As IParserAccessor = cell
            parser.AddParsedSubObject(child)
            ' Trailing span with class filterResultPhoneID after the phone-ID box.
            parser.AddParsedSubObject(New LiteralControl("&nbsp;<span class=""filterResultPhoneID"">&nbsp;&nbsp;</span>"))
            Return cell
        End Function

        ''' <summary>
        ''' Radio list stored in rad_TestKey; it has no label cell of its own.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlrad_TestKey() As RadioButtonList
            Dim ctrl As RadioButtonList = New RadioButtonList()
            Me.rad_TestKey = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "rad_TestKey"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control15() As HtmlTableCell
            ' Padded cell for the radio list, keeping it separate from the phone-ID group.
            Dim cell As HtmlTableCell = New HtmlTableCell("td")
            CType(cell, IAttributeAccessor).SetAttribute("style", "padding-left:16px")
            Dim child As RadioButtonList = Me.__BuildControlrad_TestKey()
            Dim parser As IParserAccessor = cell
            parser.AddParsedSubObject(child)
            Return cell
        End Function

        ''' <summary>
        ''' Image button stored in btn_FilterSet; any click handling has to be wired by the base
        ''' class, since automatic event binding is off.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlbtn_FilterSet() As ImageButton
            Dim ctrl As ImageButton = New ImageButton()
            Me.btn_FilterSet = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "btn_FilterSet"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control16() As HtmlTableCell
            ' The 16px padding separates the two buttons from the radio list; the clear button's
            ' cell that follows has none, so the buttons sit close together.
            Dim cell As HtmlTableCell = New HtmlTableCell("td")
            CType(cell, IAttributeAccessor).SetAttribute("style", "padding-left:16px")
            Dim child As ImageButton = Me.__BuildControlbtn_FilterSet()
            Dim parser As IParserAccessor = cell
            parser.AddParsedSubObject(child)
            Return cell
        End Function

        ''' <summary>
        ''' Image button stored in btn_FilterClear, sharing a cell pattern with btn_FilterSet.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlbtn_FilterClear() As ImageButton
            Dim ctrl As ImageButton = New ImageButton()
            Me.btn_FilterClear = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "btn_FilterClear"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control17() As HtmlTableCell
            Dim cell As HtmlTableCell = New HtmlTableCell("td")
            Dim child As ImageButton = Me.__BuildControlbtn_FilterClear()
            Dim parser As IParserAccessor = cell
            parser.AddParsedSubObject(child)
            Return cell
        End Function

        ''' <summary>
        ''' The order of the Add calls sets the column order of the single filter row: 13 cells,
        ''' from the scheme label and drop-down through the customer, invoice, license-key and
        ''' phone-ID pairs, then the radio list, the set button and the clear button.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Sub __BuildControl__control4(ByVal __ctrl As HtmlTableCellCollection)
            Dim cell1 As HtmlTableCell = Me.__BuildControl__control5()
            __ctrl.Add(cell1)
            Dim cell2 As HtmlTableCell = Me.__BuildControl__control6()
            __ctrl.Add(cell2)
            Dim cell3 As HtmlTableCell = Me.__BuildControl__control7()
            __ctrl.Add(cell3)
            Dim cell4 As HtmlTableCell = Me.__BuildControl__control8()
            __ctrl.Add(cell4)
            Dim cell5 As HtmlTableCell = Me.__BuildControl__control9()
            __ctrl.Add(cell5)
            Dim cell6 As HtmlTableCell = Me.__BuildControl__control10()
            __ctrl.Add(cell6)
            Dim cell7 As HtmlTableCell = Me.__BuildControl__control11()
            __ctrl.Add(cell7)
            Dim cell8 As HtmlTableCell = Me.__BuildControl__control12()
            __ctrl.Add(cell8)
            Dim cell9 As HtmlTableCell = Me.__BuildControl__control13()
            __ctrl.Add(cell9)
            Dim cell10 As HtmlTableCell = Me.__BuildControl__control14()
            __ctrl.Add(cell10)
            Dim cell11 As HtmlTableCell = Me.__BuildControl__control15()
            __ctrl.Add(cell11)
            Dim cell12 As HtmlTableCell = Me.__BuildControl__control16()
            __ctrl.Add(cell12)
            Dim cell13 As HtmlTableCell = Me.__BuildControl__control17()
            __ctrl.Add(cell13)
        End Sub

        ''' <summary>
        ''' The row is created first and its Cells collection is filled in place by
        ''' __BuildControl__control4.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControl__control3() As HtmlTableRow
            Dim row As HtmlTableRow = New HtmlTableRow()
            Me.__BuildControl__control4(row.Cells)
            Return row
        End Function

        ''' <summary>
        ''' Adds the single row to the table's row collection; the filter table has no other rows.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Sub __BuildControl__control2(ByVal __ctrl As HtmlTableRowCollection)
            Dim row As HtmlTableRow = Me.__BuildControl__control3()
            __ctrl.Add(row)
        End Sub

        ''' <summary>
        ''' Cell padding 5 and spacing 0 are set as properties, the filterBox class as a raw
        ''' attribute; the rows are built last, after the ID is assigned.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControltbl_filterBox() As HtmlTable
            Dim ctrl As HtmlTable = New HtmlTable()
            Me.tbl_filterBox = ctrl
            ctrl.TemplateControl = Me
            ctrl.CellPadding = 5
            ctrl.CellSpacing = 0
            CType(ctrl, IAttributeAccessor).SetAttribute("class", "filterBox")
            ctrl.ID = "tbl_filterBox"
            Me.__BuildControl__control2(ctrl.Rows)
            Return ctrl
        End Function

        ''' <summary>
        ''' The grid is stored in rGrid and gets both TemplateControl and the stylesheet skin;
        ''' columns, data and events are not configured here.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlrGrid() As Global.Telerik.Web.UI.RadGrid
            Dim ctrl As Global.Telerik.Web.UI.RadGrid = New Global.Telerik.Web.UI.RadGrid()
            Me.rGrid = ctrl
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "rGrid"
            Return ctrl
        End Function

        ''' <summary>
        ''' Template body for the "cph_01" placeholder, run against the container supplied by the
        ''' master page. Children are added in document order: the two hidden fields, the hidden
        ''' date-picker div, then a literal holderContent table whose first row holds the filter box
        ''' and whose second row holds the grid.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Sub __BuildControlContent1(ByVal __ctrl As Control)
            Dim gridExpands As HiddenField
            Dim guid As HiddenField
            Dim datePicker As HtmlGenericControl
            Dim filterBox As HtmlTable
            Dim grid As Global.Telerik.Web.UI.RadGrid
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf))
            gridExpands = Me.__BuildControlhid_gridExpands()
            parser.AddParsedSubObject(gridExpands)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf))
            guid = Me.__BuildControlhid_guid()
            parser.AddParsedSubObject(guid)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf))
            datePicker = Me.__BuildControldiv_datePicker()
            parser.AddParsedSubObject(datePicker)
            ' This literal opens the outer table, its first row and its cell; the literals at the
            ' next two steps close that cell and open the grid's row, then close everything. The
            ' three strings must stay balanced together.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<table cellpadding=""0"" cellspacing=""0"" class=""holderContent"">" & vbCrLf & "    <tr>" & vbCrLf & "        <td>" & vbCrLf & "            "))
            filterBox = Me.__BuildControltbl_filterBox()
            parser.AddParsedSubObject(filterBox)
            ' Closes the filter-box cell and row and opens the row and cell that hold the grid; no
            ' whitespace follows, so the grid starts right after the td tag.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        </td>" & vbCrLf & "    </tr>" & vbCrLf & "    <tr>" & vbCrLf & "        <td>"))
            grid = Me.__BuildControlrGrid()
            parser.AddParsedSubObject(grid)
            ' Closes the grid cell, the row and the outer holderContent table.
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "    </tr>" & vbCrLf & "</table>" & vbCrLf & vbCrLf))
        End Sub

        <DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ByVal __ctrl As editor_licensing_licensekeys_aspx)
            ' An empty title is assigned here; any other title must be set later by the base class
            ' or the master page.
            __ctrl.Title = ""
            ' The master page must be chosen here, before it is loaded, because a later assignment
            ' is not allowed.
            __ctrl.MasterPageFile = "~/editor/builder/mp_editor.master"
            ' Culture is initialized before the content template is registered and before any
            ' controls are built.
            Me.InitializeCulture()
            ' The key "cph_01" must match a placeholder ID in mp_editor.master; the builder is
            ' deferred and runs only when the master page instantiates that template.
            Me.AddContentTemplate("cph_01", New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControlContent1)))
            Dim parser As IParserAccessor = __ctrl
            ' Only whitespace is added directly to the page; all visible content comes through the
            ' master page and its placeholder.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf))
        End Sub

        <DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            Me.__BuildControlTree(Me)
            Me.AddWrappedFileDependencies(__fileDependencies)
        End Sub

        <DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            Return 2021282487
        End Function

        <DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As HttpContext)
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
