' Stand-in for Telerik UI for ASP.NET AJAX (Telerik.Web.UI), which no package registry serves: the grid.
' Written from this program's calls only. It renders plain HTML tables (no skins, no client grid) and works by
' ordinary postbacks: it binds its data on every request (NeedDataSource), so the item controls exist again when
' their postback events and posted values arrive; the edit, insert and paging state lives in its view state.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Telerik.Web.UI

    Public Enum GridButtonColumnType
        LinkButton
        PushButton
        ImageButton
    End Enum
    Public Enum GridCommandItemDisplay
        None
        Top
        Bottom
        TopAndBottom
    End Enum
    Public Enum GridEditMode
        EditForms
        InPlace
    End Enum
    Public Enum GridPagerMode
        NextPrev
        NumericPages
        NextPrevAndNumeric
    End Enum
    Public Enum GridPagerPosition
        Bottom
        Top
        TopAndBottom
    End Enum
    Public Enum GridConfirmDialogType
        Classic
        RadWindow
    End Enum
    Public Enum GridDropDownColumnControlType
        RadComboBox
        DropDownList
    End Enum

#Region "event arguments"
    Public Class GridNeedDataSourceEventArgs
        Inherits EventArgs
    End Class

    Public Class GridColumnCreatedEventArgs
        Inherits EventArgs
        Public ReadOnly Property Column As GridColumn
        Public ReadOnly Property OwnerTableView As GridTableView
        Public Sub New(column As GridColumn, ownerTableView As GridTableView)
            Me.Column = column
            Me.OwnerTableView = ownerTableView
        End Sub
    End Class

    Public Class GridItemEventArgs
        Inherits EventArgs
        Public ReadOnly Property Item As GridItem
        Public Sub New(item As GridItem)
            Me.Item = item
        End Sub
    End Class

    Public Class GridCommandEventArgs
        Inherits CommandEventArgs
        Public ReadOnly Property Item As GridItem
        Public ReadOnly Property CommandSource As Object
        ''' <summary>Set by a handler to skip the grid's own handling of the command (e.g. stay in edit mode).</summary>
        Public Property Canceled As Boolean
        Public Sub New(item As GridItem, commandSource As Object, e As CommandEventArgs)
            MyBase.New(e)
            Me.Item = item
            Me.CommandSource = commandSource
        End Sub
    End Class
#End Region

#Region "settings"
    Public Class GridScrolling
        Public Property AllowScroll As Boolean
        Public Property SaveScrollPosition As Boolean
        Public Property UseStaticHeaders As Boolean
        Public Property ScrollHeight As Unit
    End Class
    Public Class GridClientSettings
        Public ReadOnly Property Scrolling As New GridScrolling
    End Class
    Public Class GridEditFormSettings
        ''' <summary>Number of label/editor pairs per row of the edit form.</summary>
        Public Property ColumnNumber As Integer = 1
    End Class
    Public Class GridPagerStyle
        Public Property Mode As GridPagerMode = GridPagerMode.NextPrevAndNumeric
        Public Property Position As GridPagerPosition = GridPagerPosition.Bottom
    End Class
#End Region

    ''' <summary>The grid: a div around its master table view, optionally scrolled.</summary>
    Public Class RadGrid
        Inherits WebControl
        Implements INamingContainer

        Public Const InitInsertCommandName As String = "InitInsert"
        Public Const PerformInsertCommandName As String = "PerformInsert"
        Public Const UpdateCommandName As String = "Update"
        Friend Const EditCommandName As String = "Edit", CancelCommandName As String = "Cancel"
        Friend Const DeleteCommandName As String = "Delete", PageCommandName As String = "Page"

        Public Event NeedDataSource(sender As Object, e As GridNeedDataSourceEventArgs)
        Public Event ColumnCreated(sender As Object, e As GridColumnCreatedEventArgs)
        Public Event ItemCreated(sender As Object, e As GridItemEventArgs)
        Public Event ItemDataBound(sender As Object, e As GridItemEventArgs)
        Public Event ItemCommand(sender As Object, e As GridCommandEventArgs)

        Public Property AutoGenerateColumns As Boolean = True
        Public Property EnableEmbeddedSkins As Boolean = True
        Public Property Skin As String = ""
        Public Property DataSource As Object
        Public Property PageSize As Integer = 10
        Public ReadOnly Property ClientSettings As New GridClientSettings
        ''' <summary>Indexes (within the page) of the items in edit mode.</summary>
        Public ReadOnly Property EditIndexes As New List(Of Integer)
        Public ReadOnly Property MasterTableView As GridTableView
        Private _bound As Boolean

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Div)
            MasterTableView = New GridTableView(Me)
        End Sub

        Public ReadOnly Property Items As GridDataItemCollection
            Get
                Return MasterTableView.Items
            End Get
        End Property

        Protected Overrides Sub OnInit(e As EventArgs)
            Controls.Add(MasterTableView)
            MyBase.OnInit(e)
        End Sub

        ''' <summary>Binds once per request, before the postback events of the items are raised.</summary>
        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            If Not _bound Then Rebind()
        End Sub

        Protected Overrides Sub OnPreRender(e As EventArgs)
            If Not _bound Then Rebind()
            MyBase.OnPreRender(e)
        End Sub

        ''' <summary>Asks the page for the data (NeedDataSource) and builds the items again.</summary>
        Public Sub Rebind()
            _bound = True
            RaiseEvent NeedDataSource(Me, New GridNeedDataSourceEventArgs)
            MasterTableView.BindData(DataSource)
        End Sub

        Friend Sub OnColumnCreated(e As GridColumnCreatedEventArgs)
            RaiseEvent ColumnCreated(Me, e)
        End Sub
        Friend Sub OnItemCreated(item As GridItem)
            RaiseEvent ItemCreated(Me, New GridItemEventArgs(item))
        End Sub
        Friend Sub OnItemDataBound(item As GridItem)
            RaiseEvent ItemDataBound(Me, New GridItemEventArgs(item))
        End Sub

        ''' <summary>Raises ItemCommand, then does the grid's own part of the command unless a handler canceled it.</summary>
        Friend Sub OnItemCommand(e As GridCommandEventArgs)
            RaiseEvent ItemCommand(Me, e)
            If e.Canceled Then Return
            Dim view As GridTableView = e.Item.OwnerTableView
            Select Case e.CommandName
                Case InitInsertCommandName : view.IsItemInserted = True
                Case PerformInsertCommandName : view.IsItemInserted = False
                Case EditCommandName : EditIndexes.Clear() : EditIndexes.Add(e.Item.ItemIndex)
                Case UpdateCommandName : EditIndexes.Remove(e.Item.ItemIndex)
                Case CancelCommandName
                    If e.Item.ItemIndex < 0 Then view.IsItemInserted = False Else EditIndexes.Remove(e.Item.ItemIndex)
                Case DeleteCommandName
                Case PageCommandName
                    Select Case CStr(e.CommandArgument)
                        Case "Prev" : view.CurrentPageIndex -= 1
                        Case "Next" : view.CurrentPageIndex += 1
                        Case Else : view.CurrentPageIndex = CInt(e.CommandArgument) - 1
                    End Select
                    EditIndexes.Clear()
                Case Else : Return
            End Select
            Rebind()
        End Sub

        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            MyBase.AddAttributesToRender(writer)
            writer.AddAttribute(HtmlTextWriterAttribute.Class, Trim("RadGrid " & CssClass))
        End Sub

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            With ClientSettings.Scrolling
                If .AllowScroll AndAlso Not .ScrollHeight.IsEmpty Then
                    writer.AddStyleAttribute(HtmlTextWriterStyle.Height, .ScrollHeight.ToString)
                    writer.AddStyleAttribute(HtmlTextWriterStyle.Overflow, "auto")
                    writer.RenderBeginTag(HtmlTextWriterTag.Div)
                    MyBase.RenderContents(writer)
                    writer.RenderEndTag()
                    Return
                End If
            End With
            MyBase.RenderContents(writer)
        End Sub

        Protected Overrides Function SaveViewState() As Object
            Return New Object() {MyBase.SaveViewState(), EditIndexes.ToArray(), MasterTableView.IsItemInserted, MasterTableView.CurrentPageIndex}
        End Function

        Protected Overrides Sub LoadViewState(savedState As Object)
            Dim state As Object() = DirectCast(savedState, Object())
            MyBase.LoadViewState(state(0))
            EditIndexes.Clear()
            EditIndexes.AddRange(DirectCast(state(1), Integer()))
            MasterTableView.IsItemInserted = CBool(state(2))
            MasterTableView.CurrentPageIndex = CInt(state(3))
        End Sub
    End Class

    ''' <summary>
    ''' The table of a grid: pager, command row, header, insert item, data items (with their edit forms) and
    ''' a "no records" row. Its items are rebuilt on each bind, so it keeps no view state of its own.
    ''' </summary>
    Public Class GridTableView
        Inherits Table
        Implements INamingContainer

        Public ReadOnly Property OwnerGrid As RadGrid
        Public ReadOnly Property Columns As New GridColumnCollection
        Public Property DataKeyNames As String() = New String() {}
        ''' <summary>Key values of the data items of the current page, by ItemIndex.</summary>
        Public ReadOnly Property DataKeyValues As New List(Of Hashtable)
        Public Property DataMember As String = ""
        Public Property CommandItemDisplay As GridCommandItemDisplay = GridCommandItemDisplay.None
        Public Property ShowHeader As Boolean = True
        Public Property EditMode As GridEditMode = GridEditMode.EditForms
        Public ReadOnly Property EditFormSettings As New GridEditFormSettings
        Public Property AllowPaging As Boolean
        Public ReadOnly Property PagerStyle As New GridPagerStyle
        Public Property IsItemInserted As Boolean
        Friend Property CurrentPageIndex As Integer
        Friend ReadOnly Property Items As New GridDataItemCollection
        Private ReadOnly _autoColumns As New List(Of GridColumn)

        Friend Sub New(owner As RadGrid)
            OwnerGrid = owner
            ID = "mtv"
            EnableViewState = False
            Width = Unit.Percentage(100)
            CellSpacing = 0
        End Sub

        Public Sub Rebind()
            OwnerGrid.Rebind()
        End Sub

        ''' <summary>Puts the values of the item's editors into the table, by the columns' data fields.</summary>
        Public Sub ExtractValuesFromItem(newValues As Hashtable, editedItem As GridEditableItem)
            For Each column As GridColumn In AllColumns
                Dim editor As GridColumnEditorBase = editedItem.EditManager.GetColumnEditor(column.UniqueName)
                If editor IsNot Nothing Then newValues(column.DataFieldName) = editor.Value
            Next
        End Sub

        Friend ReadOnly Property AllColumns As List(Of GridColumn)
            Get
                Dim all As New List(Of GridColumn)(Columns)
                all.AddRange(_autoColumns)
                Return all
            End Get
        End Property

        Friend Sub BindData(source As Object)
            Rows.Clear()
            Items.Clear()
            DataKeyValues.Clear()
            Dim lists As DataSet = TryCast(source, DataSet)
            If lists IsNot Nothing Then
                source = If(DataMember <> "" AndAlso lists.Tables.Contains(DataMember), lists.Tables(DataMember),
                            If(lists.Tables.Count > 0, lists.Tables(0), Nothing))
            End If
            Dim records As List(Of Object) = DataRecords(source)
            _autoColumns.Clear()
            If OwnerGrid.AutoGenerateColumns Then
                For Each field As String In DataFields(source, records)
                    _autoColumns.Add(New GridBoundColumn With {.DataField = field, .UniqueName = field, .HeaderText = field})
                Next
            End If
            Dim columns As List(Of GridColumn) = AllColumns
            For Each column As GridColumn In columns
                column.Lists = lists
                OwnerGrid.OnColumnCreated(New GridColumnCreatedEventArgs(column, Me))
            Next

            Dim first As Integer = 0, count As Integer = records.Count, pageCount As Integer = 1
            If AllowPaging AndAlso OwnerGrid.PageSize > 0 Then
                pageCount = Math.Max(1, CInt(Math.Ceiling(records.Count / OwnerGrid.PageSize)))
                CurrentPageIndex = Math.Max(0, Math.Min(CurrentPageIndex, pageCount - 1))
                first = CurrentPageIndex * OwnerGrid.PageSize
                count = Math.Min(OwnerGrid.PageSize, records.Count - first)
            End If
            If AllowPaging AndAlso PagerStyle.Position <> GridPagerPosition.Bottom Then
                AddItem(New GridPagerItem(Me, columns, CurrentPageIndex, pageCount), "pt", Nothing)
            End If
            If CommandItemDisplay = GridCommandItemDisplay.Top OrElse CommandItemDisplay = GridCommandItemDisplay.TopAndBottom Then
                AddItem(New GridCommandItem(Me, columns), "ct", Nothing)
            End If
            If ShowHeader Then AddItem(New GridHeaderItem(Me, columns), "h", Nothing)
            If IsItemInserted Then
                If EditMode = GridEditMode.InPlace Then
                    AddItem(New GridDataInsertItem(Me, columns), "ins", DBNull.Value)
                Else
                    AddItem(New GridEditFormInsertItem(Me, columns), "ins", DBNull.Value)
                End If
            End If
            For i As Integer = 0 To count - 1
                Dim record As Object = records(first + i)
                Dim keys As New Hashtable
                For Each key As String In DataKeyNames
                    keys(key) = GridColumn.Eval(record, key)
                Next
                DataKeyValues.Add(keys)
                Dim editing As Boolean = OwnerGrid.EditIndexes.Contains(i)
                Dim item As New GridDataItem(Me, columns, i, editing, editing AndAlso EditMode = GridEditMode.InPlace)
                item.CssClass = If(i Mod 2 = 0, "rgRow", "rgAltRow")
                Items.Add(item)
                If editing AndAlso EditMode = GridEditMode.EditForms Then
                    Dim form As New GridEditFormItem(Me, columns, i)
                    item.EditManager = form.EditManager
                    AddItem(item, "i" & i, Nothing)
                    AddItem(form, "f" & i, record)
                    item.BindCells(record)
                    OwnerGrid.OnItemDataBound(item)
                Else
                    AddItem(item, "i" & i, record)
                End If
            Next
            If count = 0 AndAlso Not IsItemInserted Then AddItem(New GridNoRecordsItem(Me, columns), "nr", Nothing)
            If CommandItemDisplay = GridCommandItemDisplay.Bottom OrElse CommandItemDisplay = GridCommandItemDisplay.TopAndBottom Then
                AddItem(New GridCommandItem(Me, columns), "cb", Nothing)
            End If
            If AllowPaging AndAlso PagerStyle.Position <> GridPagerPosition.Top Then
                AddItem(New GridPagerItem(Me, columns, CurrentPageIndex, pageCount), "pb", Nothing)
            End If
        End Sub

        ''' <summary>Adds the item, raises ItemCreated, and with a record (DBNull for a new one) binds it and raises ItemDataBound.</summary>
        Private Sub AddItem(item As GridItem, id As String, record As Object)
            item.ID = id
            Rows.Add(item)
            OwnerGrid.OnItemCreated(item)
            If record IsNot Nothing Then
                item.BindCells(If(TypeOf record Is DBNull, Nothing, record))
                OwnerGrid.OnItemDataBound(item)
            End If
        End Sub

        Private Shared Function DataRecords(source As Object) As List(Of Object)
            Dim records As New List(Of Object)
            If TypeOf source Is DataTable Then source = DirectCast(source, DataTable).DefaultView
            If TypeOf source Is IEnumerable AndAlso Not TypeOf source Is String Then
                For Each record As Object In DirectCast(source, IEnumerable)
                    records.Add(record)
                Next
            End If
            Return records
        End Function

        Private Shared Function DataFields(source As Object, records As List(Of Object)) As List(Of String)
            Dim table As DataTable = TryCast(source, DataTable)
            If TypeOf source Is DataView Then table = DirectCast(source, DataView).Table
            If table Is Nothing AndAlso records.Count > 0 AndAlso TypeOf records(0) Is DataRow Then table = DirectCast(records(0), DataRow).Table
            If table IsNot Nothing Then Return (From c As DataColumn In table.Columns Select c.ColumnName).ToList()
            If records.Count = 0 Then Return New List(Of String)
            Return (From p As PropertyDescriptor In TypeDescriptor.GetProperties(records(0)) Select p.Name).ToList()
        End Function
    End Class

    Public Class GridColumnCollection
        Inherits Collection(Of GridColumn)
        ''' <summary>The column with this unique name, or Nothing.</summary>
        Public Function FindByUniqueNameSafe(uniqueName As String) As GridColumn
            Return Me.FirstOrDefault(Function(c) c.UniqueName = uniqueName)
        End Function
    End Class

    Public Class GridDataItemCollection
        Inherits List(Of GridDataItem)
    End Class
End Namespace
