' Defines the page object for "~/editor/system/license.aspx". It builds the page's controls inside
' the "mp_editor.master" master page: a div holding a license info label, and a div holding a
' three-row table with an upload label, a file upload box and a button. The first constructor call
' reads the string resource and the file dependency list into shared fields. FrameworkInitialize
' later applies both to each instance, so construction must come before it. Each control builder
' stores the control it creates in a field of the inherited page class, where the page's own code
' can reach it.
Namespace ASP

    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class editor_system_license_aspx
        Inherits Global.editor_system_license

        ''' <summary>
        ''' Shared by every instance of the page, and set True only after both __stringResource and
        ''' __fileDependencies have been filled, so later constructions skip that one-time work.
        ''' </summary>
        Private Shared __initialized As Boolean

        ''' <summary>
        ''' Read once in the constructor, then handed to SetStringResourcePointer at offset 0 for
        ''' each instance in FrameworkInitialize.
        ''' </summary>
        Private Shared __stringResource As Object

        ''' <summary>
        ''' Wrapped form of the four source paths listed in the constructor, attached to every
        ''' instance by AddWrappedFileDependencies.
        ''' </summary>
        Private Shared __fileDependencies As Object

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Sub New()
            MyBase.New()
            ' The path is set before ReadStringResource and GetWrappedFileDependencies run.
            Me.AppRelativeVirtualPath = "~/editor/system/license.aspx"
            If Not __initialized Then
                __stringResource = Me.ReadStringResource()
                ' Declared with an upper bound of 3, so the array holds four entries, indexes 0
                ' through 3.
                Dim dependencies(3) As String
                dependencies(0) = "~/editor/system/license.aspx"
                dependencies(1) = "~/editor/builder/mp_editor.master"
                dependencies(2) = "~/editor/builder/mp_editor.master.vb"
                dependencies(3) = "~/editor/system/license.aspx.vb"
                __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
            ' Runs on every construction, not only the first. ScriptTimeout is measured in
            ' seconds.
            Me.Server.ScriptTimeout = 30000000
        End Sub

        ''' <summary>
        ''' Returning False means page event handlers are not hooked up by method name, so handlers
        ''' must be attached explicitly.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
            Get
                Return False
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControllbl_licenseInfo() As Global.System.Web.UI.WebControls.Label
            Dim label As Global.System.Web.UI.WebControls.Label = New Global.System.Web.UI.WebControls.Label()
            ' Storing the label in the inherited field lets the page code set its text later.
            Me.lbl_licenseInfo = label
            label.TemplateControl = Me
            label.ApplyStyleSheetSkin(Me)
            label.ID = "lbl_licenseInfo"
            Return label
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControllbl_Upload() As Global.System.Web.UI.WebControls.Label
            Dim label As Global.System.Web.UI.WebControls.Label = New Global.System.Web.UI.WebControls.Label()
            Me.lbl_Upload = label
            label.ApplyStyleSheetSkin(Me)
            label.ID = "lbl_Upload"
            Return label
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control5() As Global.System.Web.UI.HtmlControls.HtmlTableCell
            ' The label is added through IParserAccessor, which makes it a child control of the td
            ' cell.
            Dim cell As Global.System.Web.UI.HtmlControls.HtmlTableCell = New Global.System.Web.UI.HtmlControls.HtmlTableCell("td")
            Dim label As Global.System.Web.UI.WebControls.Label = Me.__BuildControllbl_Upload()
            Dim parser As Global.System.Web.UI.IParserAccessor = cell
            parser.AddParsedSubObject(label)
            Return cell
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControl__control4(ByVal __ctrl As Global.System.Web.UI.HtmlControls.HtmlTableCellCollection)
            Dim cell As Global.System.Web.UI.HtmlControls.HtmlTableCell = Me.__BuildControl__control5()
            __ctrl.Add(cell)
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control3() As Global.System.Web.UI.HtmlControls.HtmlTableRow
            Dim row As Global.System.Web.UI.HtmlControls.HtmlTableRow = New Global.System.Web.UI.HtmlControls.HtmlTableRow()
            Me.__BuildControl__control4(row.Cells)
            Return row
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlupl_Upload() As Global.System.Web.UI.WebControls.FileUpload
            Dim upload As Global.System.Web.UI.WebControls.FileUpload = New Global.System.Web.UI.WebControls.FileUpload()
            Me.upl_Upload = upload
            upload.ApplyStyleSheetSkin(Me)
            upload.ID = "upl_Upload"
            Return upload
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control8() As Global.System.Web.UI.HtmlControls.HtmlTableCell
            Dim cell As Global.System.Web.UI.HtmlControls.HtmlTableCell = New Global.System.Web.UI.HtmlControls.HtmlTableCell("td")
            Dim upload As Global.System.Web.UI.WebControls.FileUpload = Me.__BuildControlupl_Upload()
            Dim parser As Global.System.Web.UI.IParserAccessor = cell
            parser.AddParsedSubObject(upload)
            Return cell
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControl__control7(ByVal __ctrl As Global.System.Web.UI.HtmlControls.HtmlTableCellCollection)
            Dim cell As Global.System.Web.UI.HtmlControls.HtmlTableCell = Me.__BuildControl__control8()
            __ctrl.Add(cell)
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control6() As Global.System.Web.UI.HtmlControls.HtmlTableRow
            Dim row As Global.System.Web.UI.HtmlControls.HtmlTableRow = New Global.System.Web.UI.HtmlControls.HtmlTableRow()
            Me.__BuildControl__control7(row.Cells)
            Return row
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlbtn_Load() As Global.System.Web.UI.WebControls.Button
            Dim button As Global.System.Web.UI.WebControls.Button = New Global.System.Web.UI.WebControls.Button()
            Me.btn_Load = button
            button.ApplyStyleSheetSkin(Me)
            button.ID = "btn_Load"
            Return button
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control11() As Global.System.Web.UI.HtmlControls.HtmlTableCell
            Dim cell As Global.System.Web.UI.HtmlControls.HtmlTableCell = New Global.System.Web.UI.HtmlControls.HtmlTableCell("td")
            Dim button As Global.System.Web.UI.WebControls.Button = Me.__BuildControlbtn_Load()
            Dim parser As Global.System.Web.UI.IParserAccessor = cell
            parser.AddParsedSubObject(button)
            Return cell
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControl__control10(ByVal __ctrl As Global.System.Web.UI.HtmlControls.HtmlTableCellCollection)
            Dim cell As Global.System.Web.UI.HtmlControls.HtmlTableCell = Me.__BuildControl__control11()
            __ctrl.Add(cell)
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control9() As Global.System.Web.UI.HtmlControls.HtmlTableRow
            Dim row As Global.System.Web.UI.HtmlControls.HtmlTableRow = New Global.System.Web.UI.HtmlControls.HtmlTableRow()
            Me.__BuildControl__control10(row.Cells)
            Return row
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControl__control2(ByVal __ctrl As Global.System.Web.UI.HtmlControls.HtmlTableRowCollection)
            ' Rows are added in this order, so they render top to bottom as upload label, file
            ' box, then button.
            Dim firstRow As Global.System.Web.UI.HtmlControls.HtmlTableRow = Me.__BuildControl__control3()
            __ctrl.Add(firstRow)
            Dim secondRow As Global.System.Web.UI.HtmlControls.HtmlTableRow = Me.__BuildControl__control6()
            __ctrl.Add(secondRow)
            Dim thirdRow As Global.System.Web.UI.HtmlControls.HtmlTableRow = Me.__BuildControl__control9()
            __ctrl.Add(thirdRow)
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControltbl_upload() As Global.System.Web.UI.HtmlControls.HtmlTable
            Dim table As Global.System.Web.UI.HtmlControls.HtmlTable = New Global.System.Web.UI.HtmlControls.HtmlTable()
            Me.tbl_upload = table
            table.TemplateControl = Me
            ' CellPadding 3 and CellSpacing 0 render as attributes on the table tag.
            table.CellPadding = 3
            table.CellSpacing = 0
            table.ID = "tbl_upload"
            ' The style is written as a raw attribute string, so it renders verbatim as
            ' style="margin:10px;".
            CType(table, Global.System.Web.UI.IAttributeAccessor).SetAttribute("style", "margin:10px;")
            Me.__BuildControl__control2(table.Rows)
            Return table
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControlContent1(ByVal __ctrl As Global.System.Web.UI.Control)
            Dim infoLabel As Global.System.Web.UI.WebControls.Label
            Dim uploadTable As Global.System.Web.UI.HtmlControls.HtmlTable
            Dim parser As Global.System.Web.UI.IParserAccessor = __ctrl
            parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl(vbCrLf & vbCrLf & "<div class=""div_holder"">" & vbCrLf & "    "))
            infoLabel = Me.__BuildControllbl_licenseInfo()
            parser.AddParsedSubObject(infoLabel)
            parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl(vbCrLf & "</div>" & vbCrLf & vbCrLf & "<div class=""div_holder"">" & vbCrLf & "    "))
            uploadTable = Me.__BuildControltbl_upload()
            parser.AddParsedSubObject(uploadTable)
            parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl(vbCrLf & "</div>" & vbCrLf & vbCrLf))
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ByVal __ctrl As editor_system_license_aspx)
            ' The master page is assigned while the control tree is built, which is early enough
            ' for the page to accept it.
            __ctrl.MasterPageFile = "~/editor/builder/mp_editor.master"
            Me.InitializeCulture()
            ' The ID "cph_01" must match a content placeholder in the master. The template method
            ' runs only when the master instantiates that placeholder.
            Me.AddContentTemplate("cph_01", New Global.System.Web.UI.CompiledTemplateBuilder(New Global.System.Web.UI.BuildTemplateMethod(AddressOf Me.__BuildControlContent1)))
            Dim parser As Global.System.Web.UI.IParserAccessor = __ctrl
            ' Only whitespace is added directly to the page. All visible markup comes through the
            ' "cph_01" template.
            parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl(vbCrLf & vbCrLf))
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            ' The resource pointer is set before the tree is built, so any resource text used
            ' while building is available.
            Me.SetStringResourcePointer(__stringResource, 0)
            Me.__BuildControlTree(Me)
            ' Dependencies are attached after the tree exists.
            Me.AddWrappedFileDependencies(__fileDependencies)
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            Return 1843239298
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As Global.System.Web.HttpContext)
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
