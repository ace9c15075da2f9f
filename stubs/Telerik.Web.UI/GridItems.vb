' Stand-in for Telerik UI for ASP.NET AJAX (Telerik.Web.UI), which no package registry serves: the grid's rows
' (items), columns and column editors, written from this program's calls only; plain HTML, no skins.
Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Telerik.Web.UI

#Region "items"
    ''' <summary>A row of a grid table. Commands of the buttons inside it reach the grid's ItemCommand.</summary>
    Public Class GridItem
        Inherits TableRow
        Implements INamingContainer

        Public ReadOnly Property OwnerTableView As GridTableView
        Public ReadOnly Property ItemIndex As Integer
        Public Property Selected As Boolean
        Protected ReadOnly Columns As List(Of GridColumn)

        Friend Sub New(owner As GridTableView, columns As List(Of GridColumn), itemIndex As Integer)
            OwnerTableView = owner
            Me.Columns = columns
            Me.ItemIndex = itemIndex
        End Sub

        Public Overridable ReadOnly Property IsInEditMode As Boolean
            Get
                Return False
            End Get
        End Property

        Friend Overridable Sub BindCells(record As Object)
        End Sub

        ''' <summary>One cell over all visible columns.</summary>
        Protected Function AddSpanCell() As TableCell
            Dim cell As New TableCell With {.ColumnSpan = Math.Max(1, Columns.Where(Function(c) c.Visible).Count())}
            Cells.Add(cell)
            Return cell
        End Function

        Protected Overrides Function OnBubbleEvent(source As Object, args As EventArgs) As Boolean
            Dim command As CommandEventArgs = TryCast(args, CommandEventArgs)
            If command Is Nothing Then Return False
            ' As in the real grid, a column that is not visible offers no commands.
            Dim c As Control = TryCast(source, Control)
            Do While c IsNot Nothing AndAlso c.Parent IsNot Me : c = c.Parent : Loop
            Dim i As Integer = If(TypeOf c Is TableCell, Cells.GetCellIndex(CType(c, TableCell)), -1)
            If i >= 0 AndAlso Cells.Count = Columns.Count AndAlso Not Columns(i).Visible Then Return True
            OwnerTableView.OwnerGrid.OnItemCommand(New GridCommandEventArgs(Me, command))
            Return True
        End Function

        Protected Overrides Sub Render(writer As HtmlTextWriter)
            If Selected Then CssClass = Trim(CssClass & " rgSelectedRow")
            MyBase.Render(writer)
        End Sub
    End Class

    ''' <summary>An item with cells per column (item(columnUniqueName)) and, in edit mode, column editors.</summary>
    Public Class GridEditableItem
        Inherits GridItem
        Protected ReadOnly CellsByColumn As New Dictionary(Of String, TableCell)
        Public Property EditManager As New GridEditManager

        Friend Sub New(owner As GridTableView, columns As List(Of GridColumn), itemIndex As Integer)
            MyBase.New(owner, columns, itemIndex)
        End Sub

        ''' <summary>The cell of the column, or Nothing.</summary>
        Default Public ReadOnly Property Item(columnUniqueName As String) As TableCell
            Get
                Dim cell As TableCell = Nothing
                CellsByColumn.TryGetValue(columnUniqueName, cell)
                Return cell
            End Get
        End Property

        ''' <summary>Creates the column's editor in the cell; False for a column without one.</summary>
        Protected Function AddEditor(column As GridColumn, cell As TableCell, index As Integer) As Boolean
            Dim editor As GridColumnEditorBase = column.CreateEditor()
            If editor Is Nothing Then Return False
            editor.Control.ID = "e" & index
            cell.Controls.Add(editor.Control)
            EditManager.Editors(column.UniqueName) = editor
            Return True
        End Function

        Friend Overrides Sub BindCells(record As Object)
            For Each column As GridColumn In Columns
                Dim editor As GridColumnEditorBase = EditManager.GetColumnEditor(column.UniqueName)
                If editor IsNot Nothing AndAlso CellsByColumn(column.UniqueName).Controls.Contains(editor.Control) Then
                    editor.Value = GridColumn.Eval(record, column.DataFieldName)
                ElseIf CellsByColumn.ContainsKey(column.UniqueName) Then
                    column.BindCell(CellsByColumn(column.UniqueName), record)
                End If
            Next
        End Sub
    End Class

    ''' <summary>A data row; in in-place edit mode (or as the in-place insert row) its cells hold the editors.</summary>
    Public Class GridDataItem
        Inherits GridEditableItem
        Private ReadOnly _inEditMode As Boolean

        Friend Sub New(owner As GridTableView, columns As List(Of GridColumn), itemIndex As Integer, inEditMode As Boolean, editorsInCells As Boolean)
            MyBase.New(owner, columns, itemIndex)
            _inEditMode = inEditMode
            For i As Integer = 0 To columns.Count - 1
                Dim column As GridColumn = columns(i)
                Dim cell As New TableCell
                cell.ApplyStyle(column.ItemStyle)
                If Not column.Visible Then cell.Style("display") = "none"
                Cells.Add(cell)
                CellsByColumn(column.UniqueName) = cell
                If Not (editorsInCells AndAlso AddEditor(column, cell, i)) Then column.InitializeCell(cell, Me, "c" & i, editorsInCells)
            Next
        End Sub

        Public Overrides ReadOnly Property IsInEditMode As Boolean
            Get
                Return _inEditMode
            End Get
        End Property
    End Class

    Public Class GridDataInsertItem
        Inherits GridDataItem
        Friend Sub New(owner As GridTableView, columns As List(Of GridColumn))
            MyBase.New(owner, columns, -1, True, True)
        End Sub
    End Class

    ''' <summary>The edit form below an edited row (EditForms mode): label/editor pairs, then Update/Insert and Cancel.</summary>
    Public Class GridEditFormItem
        Inherits GridEditableItem
        ''' <summary>The ID of the user control of a WebUserControl edit form.</summary>
        Public Const EditFormUserControlID As String = "EditFormControl"
        Private ReadOnly _userControl As Control

        Friend Sub New(owner As GridTableView, columns As List(Of GridColumn), itemIndex As Integer)
            MyBase.New(owner, columns, itemIndex)
            CssClass = "rgEditForm"
            If owner.EditFormSettings.EditFormType = GridEditFormType.WebUserControl Then
                _userControl = owner.Page.LoadControl(owner.EditFormSettings.UserControlName)
                _userControl.ID = EditFormUserControlID
                AddSpanCell().Controls.Add(_userControl)
                Return
            End If
            Dim form As New Table With {.CellPadding = 2}
            Dim perRow As Integer = Math.Max(1, owner.EditFormSettings.ColumnNumber)
            Dim row As TableRow = Nothing
            For i As Integer = 0 To columns.Count - 1
                Dim column As GridColumn = columns(i)
                Dim cell As New TableCell
                If Not AddEditor(column, cell, i) Then Continue For
                CellsByColumn(column.UniqueName) = cell
                If row Is Nothing OrElse row.Cells.Count >= perRow * 2 Then
                    row = New TableRow
                    form.Rows.Add(row)
                End If
                Dim label As New TableCell With {.Text = column.HeaderText}
                If Not column.Visible Then label.Style("display") = "none" : cell.Style("display") = "none"
                row.Cells.Add(label)
                row.Cells.Add(cell)
            Next
            Dim buttons As New TableCell With {.ColumnSpan = perRow * 2}
            Dim isInsert As Boolean = itemIndex < 0
            buttons.Controls.Add(New Button With {.ID = "u", .Text = If(isInsert, "Insert", "Update"),
                                 .CommandName = If(isInsert, RadGrid.PerformInsertCommandName, RadGrid.UpdateCommandName)})
            buttons.Controls.Add(New Button With {.ID = "c", .Text = "Cancel", .CommandName = RadGrid.CancelCommandName, .CausesValidation = False})
            form.Rows.Add(New TableRow)
            form.Rows(form.Rows.Count - 1).Cells.Add(buttons)
            AddSpanCell().Controls.Add(form)
        End Sub

        ''' <summary>A user control edit form gets the record (Nothing for a new one) as its DataItem, then binds.</summary>
        Friend Overrides Sub BindCells(record As Object)
            If _userControl Is Nothing Then
                MyBase.BindCells(record)
                Return
            End If
            Dim dataItem As Reflection.PropertyInfo = _userControl.GetType().GetProperty("DataItem")
            If dataItem IsNot Nothing Then dataItem.SetValue(_userControl, record, Nothing)
            _userControl.DataBind()
        End Sub

        Public Overrides ReadOnly Property IsInEditMode As Boolean
            Get
                Return True
            End Get
        End Property
    End Class

    Public Class GridEditFormInsertItem
        Inherits GridEditFormItem
        Friend Sub New(owner As GridTableView, columns As List(Of GridColumn))
            MyBase.New(owner, columns, -1)
        End Sub
    End Class

    ''' <summary>The command row; its first cell holds an "add new record" link unless the page replaces it.</summary>
    Public Class GridCommandItem
        Inherits GridItem
        Friend Sub New(owner As GridTableView, columns As List(Of GridColumn))
            MyBase.New(owner, columns, -1)
            AddSpanCell().Controls.Add(New LinkButton With {.ID = "a", .Text = "Add new record", .CommandName = RadGrid.InitInsertCommandName})
            CssClass = "rgCommandRow"
        End Sub
    End Class

    Public Class GridHeaderItem
        Inherits GridItem
        Friend Sub New(owner As GridTableView, columns As List(Of GridColumn))
            MyBase.New(owner, columns, -1)
            For Each column As GridColumn In columns
                Dim cell As New TableHeaderCell With {.Text = column.HeaderText}
                cell.ApplyStyle(column.HeaderStyle)
                If Not column.Visible Then cell.Style("display") = "none"
                Cells.Add(cell)
            Next
            CssClass = "rgHeader"
        End Sub
    End Class

    Public Class GridPagerItem
        Inherits GridItem
        Friend Sub New(owner As GridTableView, columns As List(Of GridColumn), pageIndex As Integer, pageCount As Integer)
            MyBase.New(owner, columns, -1)
            Dim cell As TableCell = AddSpanCell()
            If pageIndex > 0 Then AddLink(cell, "prev", "&lt;", "Prev")
            For p As Integer = 1 To pageCount
                If p = pageIndex + 1 Then
                    cell.Controls.Add(New LiteralControl(String.Format(" <b>{0}</b> ", p)))
                Else
                    AddLink(cell, "p" & p, CStr(p), CStr(p))
                End If
            Next
            If pageIndex < pageCount - 1 Then AddLink(cell, "next", "&gt;", "Next")
            CssClass = "rgPager"
        End Sub
        Private Shared Sub AddLink(cell As TableCell, id As String, text As String, argument As String)
            cell.Controls.Add(New LinkButton With {.ID = id, .Text = text, .CommandName = RadGrid.PageCommandName, .CommandArgument = argument})
            cell.Controls.Add(New LiteralControl(" "))
        End Sub
    End Class

    Public Class GridNoRecordsItem
        Inherits GridItem
        Friend Sub New(owner As GridTableView, columns As List(Of GridColumn))
            MyBase.New(owner, columns, -1)
            AddSpanCell().Text = "No records to display."
        End Sub
    End Class
#End Region

#Region "columns"
    Public MustInherit Class GridColumn
        Public Property UniqueName As String = ""
        Public Property HeaderText As String = ""
        Public Property Visible As Boolean = True
        Public ReadOnly Property HeaderStyle As New TableItemStyle
        Public ReadOnly Property ItemStyle As New TableItemStyle
        ''' <summary>The grid's data set, which holds the lists of drop-down columns.</summary>
        Friend Lists As DataSet

        Friend Overridable ReadOnly Property DataFieldName As String
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>Puts the column's controls into a data item's cell.</summary>
        Friend Overridable Sub InitializeCell(cell As TableCell, item As GridDataItem, id As String, inEditMode As Boolean)
        End Sub

        ''' <summary>Shows the record's value in the cell (view mode).</summary>
        Friend Overridable Sub BindCell(cell As TableCell, record As Object)
            cell.Text = "&nbsp;"
        End Sub

        ''' <summary>The editor of an item in edit mode; Nothing for columns that are not edited.</summary>
        Friend Overridable Function CreateEditor() As GridColumnEditorBase
            Return Nothing
        End Function

        Friend Shared Function Eval(record As Object, field As String) As Object
            If record Is Nothing OrElse String.IsNullOrEmpty(field) Then Return Nothing
            Dim row As DataRow = TryCast(record, DataRow)
            If TypeOf record Is DataRowView Then row = DirectCast(record, DataRowView).Row
            If row IsNot Nothing Then Return If(row.Table.Columns.Contains(field), row(field), Nothing)
            Dim prop As PropertyDescriptor = TypeDescriptor.GetProperties(record).Find(field, True)
            Return If(prop Is Nothing, Nothing, prop.GetValue(record))
        End Function

        Friend Shared Function ToText(value As Object) As String
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return ""
            Return value.ToString()
        End Function

        Friend Shared Function ToBool(value As Object) As Boolean
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return False
            If TypeOf value Is String Then Return CStr(value) = "1" OrElse String.Equals(CStr(value), "true", StringComparison.OrdinalIgnoreCase)
            Return Convert.ToBoolean(value)
        End Function

        Friend Shared Function CreateButton(type As GridButtonColumnType, id As String, text As String, imageUrl As String, commandName As String) As WebControl
            Select Case type
                Case GridButtonColumnType.ImageButton
                    Return New ImageButton With {.ID = id, .ImageUrl = imageUrl, .AlternateText = text, .ToolTip = text, .CommandName = commandName}
                Case GridButtonColumnType.PushButton
                    Return New Button With {.ID = id, .Text = text, .CommandName = commandName}
                Case Else
                    Return New LinkButton With {.ID = id, .Text = text, .CommandName = commandName}
            End Select
        End Function
    End Class

    Public Class GridBoundColumn
        Inherits GridColumn
        Public Property DataField As String = ""
        Friend Overrides ReadOnly Property DataFieldName As String
            Get
                Return DataField
            End Get
        End Property
        Friend Overrides Sub BindCell(cell As TableCell, record As Object)
            Dim text As String = ToText(Eval(record, DataField))
            cell.Text = If(text = "", "&nbsp;", text)
        End Sub
        Friend Overrides Function CreateEditor() As GridColumnEditorBase
            Return New GridTextBoxColumnEditor
        End Function
    End Class

    Public Class GridCheckBoxColumn
        Inherits GridColumn
        Public Property DataField As String = ""
        Friend Overrides ReadOnly Property DataFieldName As String
            Get
                Return DataField
            End Get
        End Property
        Friend Overrides Sub InitializeCell(cell As TableCell, item As GridDataItem, id As String, inEditMode As Boolean)
            cell.Controls.Add(New CheckBox With {.ID = id, .Enabled = False})
        End Sub
        Friend Overrides Sub BindCell(cell As TableCell, record As Object)
            DirectCast(cell.Controls(0), CheckBox).Checked = ToBool(Eval(record, DataField))
        End Sub
        Friend Overrides Function CreateEditor() As GridColumnEditorBase
            Return New GridCheckBoxColumnEditor
        End Function
    End Class

    ''' <summary>Shows the list text (ListTextField) of the row of ListDataMember whose ListValueField is the value.</summary>
    Public Class GridDropDownColumn
        Inherits GridColumn
        Public Property DataField As String = ""
        Public Property ListDataMember As String = ""
        Public Property ListValueField As String = ""
        Public Property ListTextField As String = ""
        Public Property DropDownControlType As GridDropDownColumnControlType
        Friend Overrides ReadOnly Property DataFieldName As String
            Get
                Return DataField
            End Get
        End Property

        Private Function ListRows() As IEnumerable(Of DataRow)
            If Lists Is Nothing OrElse Not Lists.Tables.Contains(ListDataMember) Then Return New DataRow() {}
            Return Lists.Tables(ListDataMember).Rows.Cast(Of DataRow)()
        End Function

        Friend Overrides Sub BindCell(cell As TableCell, record As Object)
            Dim value As String = ToText(Eval(record, DataField))
            Dim row As DataRow = ListRows().FirstOrDefault(Function(r) ToText(r(ListValueField)) = value)
            Dim text As String = If(row Is Nothing, value, ToText(row(ListTextField)))
            cell.Text = If(text = "", "&nbsp;", text)
        End Sub

        Friend Overrides Function CreateEditor() As GridColumnEditorBase
            Dim editor As New GridDropDownListColumnEditor
            For Each row As DataRow In ListRows()
                editor.List.Items.Add(New ListItem(ToText(row(ListTextField)), ToText(row(ListValueField))))
            Next
            Return editor
        End Function
    End Class

    ''' <summary>A button per row raising ItemCommand with CommandName; ConfirmText asks first (browser confirm).</summary>
    Public Class GridButtonColumn
        Inherits GridColumn
        Public Property CommandName As String = ""
        Public Property Text As String = ""
        Public Property ButtonType As GridButtonColumnType
        Public Property ImageUrl As String = ""
        Public Property ConfirmText As String = ""
        Public Property ConfirmDialogType As GridConfirmDialogType
        Public Property ConfirmDialogHeight As Unit
        Public Property ConfirmDialogWidth As Unit

        Friend Overrides Sub InitializeCell(cell As TableCell, item As GridDataItem, id As String, inEditMode As Boolean)
            Dim button As WebControl = CreateButton(ButtonType, id, Text, ImageUrl, CommandName)
            If ConfirmText <> "" Then button.Attributes("onclick") = "if(!confirm('" & HttpUtility.JavaScriptStringEncode(ConfirmText) & "'))return false;"
            cell.Controls.Add(button)
        End Sub
        Friend Overrides Sub BindCell(cell As TableCell, record As Object)
        End Sub
    End Class

    ''' <summary>Edit button; in an in-place edited row Update (Insert for a new row) and Cancel.</summary>
    Public Class GridEditCommandColumn
        Inherits GridColumn
        Public Property ButtonType As GridButtonColumnType
        Public Property EditText As String = "Edit"
        Public Property EditImageUrl As String = ""
        Public Property InsertImageUrl As String = ""
        Public Property UpdateImageUrl As String = ""
        Public Property CancelImageUrl As String = ""

        Friend Overrides Sub InitializeCell(cell As TableCell, item As GridDataItem, id As String, inEditMode As Boolean)
            If Not inEditMode Then
                cell.Controls.Add(CreateButton(ButtonType, id, EditText, EditImageUrl, RadGrid.EditCommandName))
            ElseIf item.ItemIndex < 0 Then
                cell.Controls.Add(CreateButton(ButtonType, id & "u", "Insert", InsertImageUrl, RadGrid.PerformInsertCommandName))
            Else
                cell.Controls.Add(CreateButton(ButtonType, id & "u", "Update", UpdateImageUrl, RadGrid.UpdateCommandName))
            End If
            If inEditMode Then
                Dim cancel As WebControl = CreateButton(ButtonType, id & "c", "Cancel", CancelImageUrl, RadGrid.CancelCommandName)
                DirectCast(cancel, IButtonControl).CausesValidation = False
                cell.Controls.Add(cancel)
            End If
        End Sub
        Friend Overrides Sub BindCell(cell As TableCell, record As Object)
        End Sub
    End Class

    ''' <summary>A handle column for dragging rows; here an empty cell.</summary>
    Public Class GridDragDropColumn
        Inherits GridColumn
    End Class
#End Region

#Region "editors"
    Public MustInherit Class GridColumnEditorBase
        Friend MustOverride ReadOnly Property Control As Control
        ''' <summary>The edited value; an empty text gives Nothing.</summary>
        Friend MustOverride Property Value As Object
    End Class

    Public Class GridTextBoxColumnEditor
        Inherits GridColumnEditorBase
        Public ReadOnly Property TextBoxControl As TextBox = New EditorTextBox
        Friend Overrides ReadOnly Property Control As Control
            Get
                Return TextBoxControl
            End Get
        End Property
        Friend Overrides Property Value As Object
            Get
                Return If(TextBoxControl.Text = "", Nothing, TextBoxControl.Text)
            End Get
            Set(value As Object)
                TextBoxControl.Text = GridColumn.ToText(value)
            End Set
        End Property
    End Class

    ''' <summary>Mono's multi-line TextBox writes the writer's indent (the edit form's table depth) before its text; this one writes the text alone.</summary>
    Friend Class EditorTextBox
        Inherits TextBox
        Protected Overrides Sub Render(writer As HtmlTextWriter)
            Dim indent As Integer = writer.Indent
            writer.Indent = 0
            MyBase.Render(writer)
            writer.Indent = indent
        End Sub
    End Class

    Public Class GridCheckBoxColumnEditor
        Inherits GridColumnEditorBase
        Public ReadOnly Property CheckBoxControl As New CheckBox
        Friend Overrides ReadOnly Property Control As Control
            Get
                Return CheckBoxControl
            End Get
        End Property
        Friend Overrides Property Value As Object
            Get
                Return CheckBoxControl.Checked
            End Get
            Set(value As Object)
                CheckBoxControl.Checked = GridColumn.ToBool(value)
            End Set
        End Property
    End Class

    Friend Class GridDropDownListColumnEditor
        Inherits GridColumnEditorBase
        Public ReadOnly List As New DropDownList
        Friend Overrides ReadOnly Property Control As Control
            Get
                Return List
            End Get
        End Property
        Friend Overrides Property Value As Object
            Get
                Return If(List.SelectedValue = "", Nothing, List.SelectedValue)
            End Get
            Set(value As Object)
                Dim item As ListItem = List.Items.FindByValue(GridColumn.ToText(value))
                If item IsNot Nothing Then List.ClearSelection() : item.Selected = True
            End Set
        End Property
    End Class

    Public Class GridEditManager
        Friend ReadOnly Editors As New Dictionary(Of String, GridColumnEditorBase)
        ''' <summary>The editor of the column, or Nothing.</summary>
        Public Function GetColumnEditor(columnUniqueName As String) As GridColumnEditorBase
            Dim editor As GridColumnEditorBase = Nothing
            Editors.TryGetValue(columnUniqueName, editor)
            Return editor
        End Function
    End Class
#End Region
End Namespace
