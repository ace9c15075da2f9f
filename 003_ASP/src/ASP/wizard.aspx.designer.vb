Namespace ASP

	<System.Runtime.CompilerServices.CompilerGlobalScope()>
	Public Class editor_wizard_wizard_aspx
		Inherits Global.editor_wizard_wizard

		Private Shared _initialized As Boolean
		Private Shared _fileDependencies As Object

		<System.Diagnostics.DebuggerNonUserCode()>
		Public Sub New()
			MyBase.New()
			Me.AppRelativeVirtualPath = "~/editor/wizard/wizard.aspx"
			If Not _initialized Then
				Dim dependencies(5) As String
				dependencies(0) = "~/editor/wizard/wizard.aspx"
				dependencies(1) = "~/editor/builder/mp_wizard.master"
				dependencies(2) = "~/editor/builder/mp_wizard.master.vb"
				dependencies(3) = "~/editor/wizard/wizard.aspx.vb"
				dependencies(4) = "~/editor/system/dbConnection.ascx"
				dependencies(5) = "~/editor/system/dbConnection.ascx.vb"
				_fileDependencies = Me.GetWrappedFileDependencies(dependencies)
				_initialized = True
			End If
			Me.Server.ScriptTimeout = 30000000
		End Sub

		Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
			Get
				Return False
			End Get
		End Property

		<System.Diagnostics.DebuggerNonUserCode()>
		Private Function BuildControl_hid_dbType() As System.Web.UI.WebControls.HiddenField
			Dim ctrl As New System.Web.UI.WebControls.HiddenField()
			Me.hid_dbType = ctrl
			ctrl.TemplateControl = Me
			ctrl.ID = "hid_dbType"
			Return ctrl
		End Function

		<System.Diagnostics.DebuggerNonUserCode()>
		Private Function BuildControl_div_wizardHolder() As System.Web.UI.HtmlControls.HtmlGenericControl
			Dim ctrl As New System.Web.UI.HtmlControls.HtmlGenericControl("div")
			Me.div_wizardHolder = ctrl
			ctrl.ID = "div_wizardHolder"
			CType(ctrl, System.Web.UI.IAttributeAccessor).SetAttribute("class", "wizardBox")
			Return ctrl
		End Function

		<System.Diagnostics.DebuggerNonUserCode()>
		Private Function BuildControl_holderCell() As System.Web.UI.HtmlControls.HtmlTableCell
			Dim cell As New System.Web.UI.HtmlControls.HtmlTableCell("td")
			Dim holder As System.Web.UI.HtmlControls.HtmlGenericControl = BuildControl_div_wizardHolder()
			Dim parser As System.Web.UI.IParserAccessor = cell
			parser.AddParsedSubObject(holder)
			Return cell
		End Function

		<System.Diagnostics.DebuggerNonUserCode()>
		Private Sub BuildControl_holderCells(ByVal cells As System.Web.UI.HtmlControls.HtmlTableCellCollection)
			Dim cell As System.Web.UI.HtmlControls.HtmlTableCell = BuildControl_holderCell()
			cells.Add(cell)
		End Sub

		<System.Diagnostics.DebuggerNonUserCode()>
		Private Function BuildControl_holderRow() As System.Web.UI.HtmlControls.HtmlTableRow
			Dim row As New System.Web.UI.HtmlControls.HtmlTableRow()
			BuildControl_holderCells(row.Cells)
			Return row
		End Function

		<System.Diagnostics.DebuggerNonUserCode()>
		Private Sub BuildControl_holderRows(ByVal rows As System.Web.UI.HtmlControls.HtmlTableRowCollection)
			Dim row As System.Web.UI.HtmlControls.HtmlTableRow = BuildControl_holderRow()
			rows.Add(row)
		End Sub

		<System.Diagnostics.DebuggerNonUserCode()>
		Private Function BuildControl_tbl_holder() As System.Web.UI.HtmlControls.HtmlTable
			Dim table As New System.Web.UI.HtmlControls.HtmlTable()
			Me.tbl_holder = table
			table.TemplateControl = Me
			table.CellPadding = 5
			table.CellSpacing = 0
			table.ID = "tbl_holder"
			CType(table, System.Web.UI.IAttributeAccessor).SetAttribute("style", "width:100%; margin-top:120px;")
			BuildControl_holderRows(table.Rows)
			Return table
		End Function

		<System.Diagnostics.DebuggerNonUserCode()>
		Private Function BuildControl_btn_save() As System.Web.UI.WebControls.Button
			Dim button As New System.Web.UI.WebControls.Button()
			Me.btn_save = button
			button.ApplyStyleSheetSkin(Me)
			button.ID = "btn_save"
			Return button
		End Function

		<System.Diagnostics.DebuggerNonUserCode()>
		Private Function BuildControl_saveCell() As System.Web.UI.HtmlControls.HtmlTableCell
			Dim cell As New System.Web.UI.HtmlControls.HtmlTableCell("td")
			CType(cell, System.Web.UI.IAttributeAccessor).SetAttribute("style", "text-align:center")
			Dim button As System.Web.UI.WebControls.Button = BuildControl_btn_save()
			Dim parser As System.Web.UI.IParserAccessor = cell
			parser.AddParsedSubObject(button)
			Return cell
		End Function

		<System.Diagnostics.DebuggerNonUserCode()>
		Private Sub BuildControl_saveCells(ByVal cells As System.Web.UI.HtmlControls.HtmlTableCellCollection)
			Dim cell As System.Web.UI.HtmlControls.HtmlTableCell = BuildControl_saveCell()
			cells.Add(cell)
		End Sub

		<System.Diagnostics.DebuggerNonUserCode()>
		Private Function BuildControl_saveRow() As System.Web.UI.HtmlControls.HtmlTableRow
			Dim row As New System.Web.UI.HtmlControls.HtmlTableRow()
			BuildControl_saveCells(row.Cells)
			Return row
		End Function

		<System.Diagnostics.DebuggerNonUserCode()>
		Private Sub BuildControl_saveRows(ByVal rows As System.Web.UI.HtmlControls.HtmlTableRowCollection)
			Dim row As System.Web.UI.HtmlControls.HtmlTableRow = BuildControl_saveRow()
			rows.Add(row)
		End Sub

		<System.Diagnostics.DebuggerNonUserCode()>
		Private Function BuildControl_tbl_save() As System.Web.UI.HtmlControls.HtmlTable
			Dim table As New System.Web.UI.HtmlControls.HtmlTable()
			Me.tbl_save = table
			table.TemplateControl = Me
			table.CellPadding = 0
			table.CellSpacing = 0
			table.ID = "tbl_save"
			CType(table, System.Web.UI.IAttributeAccessor).SetAttribute("style", "margin:10px 0px;")
			table.Align = "center"
			BuildControl_saveRows(table.Rows)
			Return table
		End Function

		<System.Diagnostics.DebuggerNonUserCode()>
		Private Sub BuildControl_content1(ByVal container As System.Web.UI.Control)
			Dim hidden As System.Web.UI.WebControls.HiddenField
			Dim holderTable As System.Web.UI.HtmlControls.HtmlTable
			Dim saveTable As System.Web.UI.HtmlControls.HtmlTable
			Dim parser As System.Web.UI.IParserAccessor = container
			parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf & vbCrLf & "        "))
			hidden = BuildControl_hid_dbType()
			parser.AddParsedSubObject(hidden)
			parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf & "                " & vbCrLf & "        "))
			holderTable = BuildControl_tbl_holder()
			parser.AddParsedSubObject(holderTable)
			parser.AddParsedSubObject(New System.Web.UI.LiteralControl(" " & vbCrLf & "    " & vbCrLf & "        "))
			saveTable = BuildControl_tbl_save()
			parser.AddParsedSubObject(saveTable)
			parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf & vbCrLf))
		End Sub

		<System.Diagnostics.DebuggerNonUserCode()>
		Private Sub BuildControlTree(ByVal pageCtrl As editor_wizard_wizard_aspx)
			pageCtrl.MasterPageFile = "~/editor/builder/mp_wizard.master"
			Me.InitializeCulture()
			Me.AddContentTemplate("cph_01", New System.Web.UI.CompiledTemplateBuilder(AddressOf BuildControl_content1))
			Dim parser As System.Web.UI.IParserAccessor = pageCtrl
			parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf & vbCrLf))
		End Sub

		<System.Diagnostics.DebuggerNonUserCode()>
		Protected Overrides Sub FrameworkInitialize()
			MyBase.FrameworkInitialize()
			BuildControlTree(Me)
			Me.AddWrappedFileDependencies(_fileDependencies)
		End Sub

		<System.Diagnostics.DebuggerNonUserCode()>
		Public Overrides Function GetTypeHashCode() As Integer
			Return -1489075394
		End Function

		<System.Diagnostics.DebuggerNonUserCode()>
		Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
			MyBase.ProcessRequest(context)
		End Sub

	End Class

End Namespace
