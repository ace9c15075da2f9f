' Builds and configures Telerik RadGrid columns and command rows in code, from a list of
' GridColumn descriptions, and adds the activate/deactivate toggle used on data rows. Callers
' first set the Shared image and header settings, then construct GridColumn values. The
' constructors bake those settings into each column at that moment. RenderTableView turns the
' columns into real grid columns, and RenderColumnCreated later applies each description's
' visibility, width and alignment to the matching created column by unique name. The command-row
' and activate helpers are meant to be called from the grid's ItemCreated and ItemDataBound
' events.
Imports System.Web.UI
Imports Telerik.Web.UI
Imports System.Web.UI.WebControls

Public Class RadGrid

#Region " --- private variables --- "
    ''' <summary>
    ''' These Shared fields hold the settings for every grid in the application domain.
    ''' GridColumn.SetDefaultValues reads them when a column is constructed, and CommandRowTemplate
    ''' reads _imgFolder when it builds a row, so changing them later does not alter columns that
    ''' already exist.
    ''' </summary>
    Private Shared _wrapHeaderText As Boolean = False
    Private Shared _imgFolder As String = "../../_images/"
    Private Shared _imgURLEdit As String = "ico16_edit.gif"
    Private Shared _imgURLUpdate As String = "ico16_update.gif"
    Private Shared _imgURLCancel As String = "ico16_cancel.gif"
#End Region

#Region " --- general settings --- "
    Public Shared Sub SetGeneralSettings(ByVal rGrid As Telerik.Web.UI.RadGrid, ByVal enableEmbeddedSkins As Boolean, ByVal skin As String, ByVal width As Integer, ByVal scrollHeight As Integer)
        With rGrid
            .AutoGenerateColumns = False
            .EnableEmbeddedSkins = enableEmbeddedSkins
            .Skin = skin
            If width = 0 Then
                .MasterTableView.Width = Unit.Percentage(100)
            Else
                .MasterTableView.Width = Unit.Pixel(width)
            End If
            If scrollHeight > 0 Then
                .ClientSettings.Scrolling.AllowScroll = True
                .ClientSettings.Scrolling.SaveScrollPosition = True
                .ClientSettings.Scrolling.UseStaticHeaders = False
                .ClientSettings.Scrolling.ScrollHeight = Unit.Pixel(scrollHeight)
            End If
        End With
    End Sub

    ''' <summary>
    ''' returns the current keyValue of first Item of grid - exmp:  item.GetDataKeyValue("ID")
    ''' </summary>
    ''' <returns> returns the current keyValue of first Item of grid - exmp:  item.GetDataKeyValue("ID") </returns>
    Public Shared Function GetKeyValue(ByVal namingContainer As System.Web.UI.Control, ByVal guidFiled As String) As String
        ' Returns an empty string when the container is not an edit-form item or a data item, or
        ' when ItemIndex is -1, which is the case for an insert item that has no data key yet.
        Dim keyValue As String = ""
        If TypeOf namingContainer Is GridEditFormItem Then
            Dim rg As GridEditFormItem = DirectCast(namingContainer, GridEditFormItem)
            If rg.ItemIndex > -1 Then
                ' DataKeyValues is indexed by the item's position in its own table view. Each
                ' entry is read as a Hashtable keyed by the DataKeyNames field names, so guidFiled
                ' must be listed in DataKeyNames.
                keyValue = DirectCast(rg.OwnerTableView.DataKeyValues(rg.ItemIndex), Hashtable)(guidFiled)
            End If
        ElseIf TypeOf namingContainer Is GridDataItem Then
            Dim rg As GridDataItem = DirectCast(namingContainer, GridDataItem)
            If rg.ItemIndex > -1 Then
                keyValue = DirectCast(rg.OwnerTableView.DataKeyValues(rg.ItemIndex), Hashtable)(guidFiled)
            End If
        End If
        Return keyValue
    End Function
#End Region

#Region " --- initailize columns --- "
    ''' <summary>
    ''' Write-only switch that SetDefaultValues reads. While it is False, every space in a header
    ''' becomes &amp;nbsp; so headers stay on one line, for example "Last name" becomes
    ''' "Last&amp;nbsp;name".
    ''' </summary>
    Public Shared WriteOnly Property WrapHeaderText() As Boolean
        Set(ByVal value As Boolean)
            _wrapHeaderText = value
        End Set
    End Property

    ''' <summary>
    ''' Prefix placed directly in front of every image file name. It must end with a separator,
    ''' because "../../_images/" + "ico16_edit.gif" is plain string concatenation.
    ''' </summary>
    Public Shared WriteOnly Property ImgFolder() As String
        Set(ByVal value As String)
            _imgFolder = value
        End Set
    End Property

    ''' <summary>
    ''' Default file names used by SetDefaultValues when a column gives an empty ImageURL,
    ''' ImageURLUpdate or ImageURLCancel. They are set without the folder, which is added
    ''' afterwards.
    ''' </summary>
    Public Shared WriteOnly Property ImgURLEdit() As String
        Set(ByVal value As String)
            _imgURLEdit = value
        End Set
    End Property

    Public Shared WriteOnly Property ImgURLUpdate() As String
        Set(ByVal value As String)
            _imgURLUpdate = value
        End Set
    End Property

    Public Shared WriteOnly Property ImgURLCancel() As String
        Set(ByVal value As String)
            _imgURLCancel = value
        End Set
    End Property

#End Region

#Region " --- render columns --- "

    ''' <summary>
    ''' Adds one grid column per description, in list order, to the given table view. A ColumnType
    ''' that is not matched by any Case is skipped silently. Call it while the grid's structure is
    ''' being built, before RenderColumnCreated.
    ''' </summary>
    Public Shared Sub RenderTableView(ByVal tableView As Telerik.Web.UI.GridTableView, _
            ByVal gridColumns As List(Of GridColumn))
        For Each col As GridColumn In gridColumns
            Select Case col.ColumnType
                Case ColumnType.EditColumn : RenderEditColumn(tableView, col)
                Case ColumnType.ButtonColumn : RenderButtonColumn(tableView, col)
                Case ColumnType.BoundColumn : RenderBoundColumn(tableView, col)
                Case ColumnType.CheckBoxColumn : RenderCheckBoxColumn(tableView, col)
                Case ColumnType.DropDownListColumn : RenderDropDownColumn(tableView, col)
                Case ColumnType.DragAndDropColumn : RenderDragDropColumn(tableView, col)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' only for VB2005 ArrayList: object must be converted to GridColumn
    ''' </summary>
    Public Shared Sub RenderTableView(ByVal tableView As Telerik.Web.UI.GridTableView, _
            ByVal gridColumns As ArrayList)
        ' Each element is cast to GridColumn, so a list holding any other type throws an
        ' InvalidCastException on that element.
        Dim col As GridColumn
        For Each item In gridColumns
            col = CType(item, GridColumn)
            Select Case col.ColumnType
                Case ColumnType.EditColumn : RenderEditColumn(tableView, col)
                Case ColumnType.ButtonColumn : RenderButtonColumn(tableView, col)
                Case ColumnType.BoundColumn : RenderBoundColumn(tableView, col)
                Case ColumnType.CheckBoxColumn : RenderCheckBoxColumn(tableView, col)
                Case ColumnType.DropDownListColumn : RenderDropDownColumn(tableView, col)
                Case ColumnType.DragAndDropColumn : RenderDragDropColumn(tableView, col)
            End Select
        Next
    End Sub


    ''' <summary>
    ''' render CommandRow, in ItemCreated : If TypeOf e.Item Is GridCommandItem
    ''' </summary>
    ''' <param name="JsInsteadCommand">
    ''' InsertOnClick:  rGrid.MasterTableView.GetInsertItem().FindControl(ID_INSERTemailAddress.ToString).ClientID + '.showCustomView();' 
    ''' - datepicker custom popup: $find object:  masterTable.get_insertItem().findControl(clientId).showCustomView();
    ''' </param>
    Public Shared Sub RenderCommandRow(ByVal cmdItem As GridCommandItem, _
        ByVal AddNewText As String, ByVal JsInsteadCommand As String, _
        Optional ByVal AddNewIcon As String = "")
        ' Controls(0) is taken to be the container of the default command row. Its content is
        ' cleared and replaced. If the item has no child controls, nothing is changed.
        If cmdItem.HasControls Then
            cmdItem.Controls(0).Controls.Clear()
            ' The three strings are concatenated, so the template is added as soon as any one of
            ' them is non-empty. If all three are empty, the command row stays blank. For example,
            ' AddNewText "New user" with the other two empty gives a plus icon and a "New user"
            ' link that posts back InitInsert.
            If AddNewText + JsInsteadCommand + AddNewIcon > "" Then
                cmdItem.Controls(0).Controls.Add(CommandRowTemplate(AddNewText, JsInsteadCommand, AddNewIcon))
            End If
        End If
    End Sub
    ''' <summary>
    ''' render CommandRow, in ItemCreated : If TypeOf e.Item Is GridCommandItem
    ''' </summary>
    ''' <param name="JsInsteadCommand">
    ''' - datepicker custom popup: $find object:  masterTable.get_insertItem().findControl(clientId).showCustomView();
    ''' </param>
    ''' <param name="AddControl">
    ''' -combo: "tableView.GridDataItems(index)(""ColumnName"").FindControl(""cbo"")"... contentDIV.hide();
    ''' </param>
    Public Shared Sub RenderCommandRow(ByVal cmdItem As GridCommandItem, _
            ByVal AddInsertCommand As Boolean, ByVal AddNewText As String, _
            ByVal IconURL As String, ByVal JsInsteadCommand As String, ByVal AddControl As Control)
        ' Unlike the other overload, this always adds the template. When AddInsertCommand is False
        ' and AddControl is Nothing, that template is a table with an empty row.
        If cmdItem.HasControls Then
            cmdItem.Controls(0).Controls.Clear()
            cmdItem.Controls(0).Controls.Add(CommandRowTemplate(AddInsertCommand, AddNewText, IconURL, JsInsteadCommand, AddControl))
        End If
    End Sub

    Public Shared Sub RenderColumnCreated(ByVal gridColumns As List(Of GridColumn),
        ByVal eColumns As GridColumnCollection)
        ' eColumn is this class's description and gColumn is the Telerik column already created in
        ' the grid. They are matched by ColumnName, which must equal the UniqueName given during
        ' rendering.
        Dim eColumn As GridColumn
        Dim gColumn As Telerik.Web.UI.GridColumn
        For Each eColumn In gridColumns
            ' FindByUniqueNameSafe returns Nothing rather than throwing when no column has that
            ' name, so descriptions without a created column are skipped.
            gColumn = eColumns.FindByUniqueNameSafe(eColumn.ColumnName)
            If Not gColumn Is Nothing Then
                gColumn.Visible = eColumn.Visible
                ' Width is a String field compared with an Integer. VB converts it to a number, so
                ' "0" leaves the grid's widths alone, while "120" sets both header and item widths
                ' to 120 pixels.
                If eColumn.Width > 0 Then
                    gColumn.HeaderStyle.Width = CInt(eColumn.Width)
                    gColumn.ItemStyle.Width = CInt(eColumn.Width)
                End If
                gColumn.HeaderStyle.HorizontalAlign = eColumn.HAlignHeader
                gColumn.ItemStyle.HorizontalAlign = eColumn.HAlignItem
                ' Drag-and-drop cells keep the default vertical alignment. Every other column is
                ' top-aligned, so multi-line cells line up at the top.
                gColumn.ItemStyle.VerticalAlign = CInt(IIf(eColumn.ColumnType = ColumnType.DragAndDropColumn, VerticalAlign.NotSet, VerticalAlign.Top))
            End If
        Next
    End Sub

    ''' <summary>
    ''' ArrayList version of the same logic. Each element is cast to GridColumn before it is matched
    ''' by name.
    ''' </summary>
    Public Shared Sub RenderColumnCreated(ByVal gridColumns As ArrayList, ByVal eColumns As GridColumnCollection)
        Dim eColumn As GridColumn
        Dim gColumn As Telerik.Web.UI.GridColumn
        For Each item In gridColumns
            eColumn = CType(item, GridColumn)
            gColumn = eColumns.FindByUniqueNameSafe(eColumn.ColumnName)
            If Not gColumn Is Nothing Then
                gColumn.Visible = eColumn.Visible
                If eColumn.Width > 0 Then
                    gColumn.HeaderStyle.Width = CInt(eColumn.Width)
                    gColumn.ItemStyle.Width = CInt(eColumn.Width)
                End If
                gColumn.HeaderStyle.HorizontalAlign = eColumn.HAlignHeader
                gColumn.ItemStyle.HorizontalAlign = eColumn.HAlignItem
                gColumn.ItemStyle.VerticalAlign = CInt(IIf(eColumn.ColumnType = ColumnType.DragAndDropColumn, _
                    VerticalAlign.NotSet, VerticalAlign.Top))
            End If
        Next
    End Sub

#End Region

#Region " --- private subs/functions --- "

    ''' <summary>
    ''' Builds a one-row, two-cell table made of an icon cell and a text cell. An empty icon falls
    ''' back to ico16_plus.gif and an empty text falls back to "Add new ...".
    ''' </summary>
    Private Shared Function CommandRowTemplate(ByVal AddNewText As String, ByVal jsCommand As String, _
            Optional ByVal AddNewIcon As String = "") As WebControls.Table
        Dim table As New WebControls.Table
        Dim row As New WebControls.TableRow
        Dim cellImage As WebControls.TableCell
        Dim cellName As WebControls.TableCell
        Dim btn As WebControls.ImageButton
        Dim img As WebControls.Image
        Dim lbtn As WebControls.LinkButton
        Dim link As WebControls.HyperLink

        If AddNewIcon = "" Then AddNewIcon = "ico16_plus.gif"
        If AddNewText = "" Then AddNewText = "Add new ..."
        cellImage = New WebControls.TableCell
        ' With no script, ImageButton and LinkButton post back the grid's built-in InitInsert
        ' command, which opens the insert form. With a script, both controls run it on the client
        ' instead.
        If jsCommand = "" Then
            btn = New WebControls.ImageButton
            btn.ImageUrl = _imgFolder + AddNewIcon
            btn.CommandName = "InitInsert"
            cellImage.Controls.Add(btn)
        Else
            img = New WebControls.Image
            img.ImageUrl = _imgFolder + AddNewIcon
            img.Style.Add("cursor", "pointer")
            img.Attributes.Add("onclick", jsCommand)
            cellImage.Controls.Add(img)
        End If
        ' A 1-pixel cell shrinks to the icon's width inside the 100%-wide table, which pushes the
        ' text right next to the icon.
        cellImage.Width = Unit.Pixel(1)
        row.Cells.Add(cellImage)

        cellName = New WebControls.TableCell
        If jsCommand = "" Then
            lbtn = New WebControls.LinkButton
            lbtn.Text = AddNewText
            lbtn.CommandName = "InitInsert"
            cellName.Controls.Add(lbtn)
        Else
            link = New WebControls.HyperLink
            link.Text = AddNewText
            link.NavigateUrl = "#"
            link.Attributes.Add("onclick", jsCommand & "; return false")
            cellName.Controls.Add(link)
        End If
        cellName.Style.Add("text-align", "left")
        row.Cells.Add(cellName)

        table.Rows.Add(row)
        table.CellSpacing = 2
        table.Width = Unit.Percentage(100)
        Return table
    End Function

    ''' <summary>
    ''' Same layout as the three-argument template. The icon and text cells appear only when
    ''' AddInsertCommand is True. A non-null AddControl is added afterwards as a narrow,
    ''' right-aligned last cell, for example a combo box next to the insert link.
    ''' </summary>
    Private Shared Function CommandRowTemplate(ByVal AddInsertCommand As Boolean, ByVal AddNewText As String, ByVal IconURL As String, _
        ByVal JsCommand As String, ByVal AddControl As Control) As WebControls.Table
        Dim table As New WebControls.Table
        Dim row As New WebControls.TableRow
        Dim cell As WebControls.TableCell
        Dim btn As WebControls.ImageButton
        Dim img As WebControls.Image
        Dim lbtn As WebControls.LinkButton
        Dim link As WebControls.HyperLink

        If IconURL = "" Then IconURL = "ico16_plus.gif"
        If AddNewText = "" Then AddNewText = "Add new ..."
        If AddInsertCommand = True Then
            cell = New WebControls.TableCell
            If JsCommand = "" Then
                btn = New WebControls.ImageButton
                btn.ImageUrl = _imgFolder + IconURL
                btn.CommandName = "InitInsert"
                cell.Controls.Add(btn)
            Else
                img = New WebControls.Image
                img.ImageUrl = _imgFolder + IconURL
                img.Style.Add("cursor", "pointer")
                img.Attributes.Add("onclick", JsCommand)
                cell.Controls.Add(img)
            End If
            cell.Width = Unit.Pixel(1)
            row.Cells.Add(cell)

            cell = New WebControls.TableCell
            If JsCommand = "" Then
                lbtn = New WebControls.LinkButton
                lbtn.Text = AddNewText
                lbtn.CommandName = "InitInsert"
                cell.Controls.Add(lbtn)
            Else
                link = New WebControls.HyperLink
                link.Text = AddNewText
                link.NavigateUrl = "#"
                link.Attributes.Add("onclick", JsCommand & "; return false")
                cell.Controls.Add(link)
            End If
            cell.Style.Add("text-align", "left")
            row.Cells.Add(cell)
        End If

        If Not AddControl Is Nothing Then
            cell = New WebControls.TableCell
            cell.Width = Unit.Pixel(1)
            cell.HorizontalAlign = WebControls.HorizontalAlign.Right
            ' AddControl becomes a child of this new cell. A control that already belongs to
            ' another parent is moved here.
            cell.Controls.Add(AddControl)
            row.Cells.Add(cell)
        End If

        table.Rows.Add(row)
        table.CellSpacing = 2
        table.Width = Unit.Percentage(100)
        Return table
    End Function

    ''' <summary>
    ''' The column is added to the table view before its properties are set, the order Telerik grids
    ''' use for columns created in code. The same pattern is used in every Render*Column method.
    ''' </summary>
    Private Shared Sub RenderEditColumn(ByRef tableView As GridTableView, ByVal gridCol As GridColumn)
        Dim column As GridEditCommandColumn
        column = New GridEditCommandColumn
        tableView.Columns.Add(column)
        With column
            .UniqueName = gridCol.ColumnName
            .ButtonType = gridCol.ButtonType
            .EditText = gridCol.ButtonText
            .EditImageUrl = gridCol.ImageURL
            ' The update image serves both insert and update, so both actions show the same icon.
            ' The three image URLs already include the folder, because SetDefaultValues added it.
            .InsertImageUrl = gridCol.ImageURLUpdate
            .UpdateImageUrl = gridCol.ImageURLUpdate
            .CancelImageUrl = gridCol.ImageURLCancel
            .ItemStyle.Wrap = False
            .HeaderStyle.Width = Unit.Pixel(1)
        End With
    End Sub

    ''' <summary>
    ''' CommandName comes from the button-column constructor, which copies ColumnName into it. The
    ''' grid's ItemCommand therefore receives the column name as the command.
    ''' </summary>
    Private Shared Sub RenderButtonColumn(ByRef tableView As GridTableView, ByVal gridCol As GridColumn)
        Dim column As GridButtonColumn
        column = New GridButtonColumn
        tableView.Columns.Add(column)
        With column
            .HeaderText = gridCol.HeaderText
            .UniqueName = gridCol.ColumnName
            .CommandName = gridCol.CommandName
            .Text = gridCol.ButtonText
            .ButtonType = gridCol.ButtonType
            .ImageUrl = gridCol.ImageURL
            .ConfirmText = gridCol.ButtonConfirmText
            ' Confirmation, when ConfirmText is set, is shown in a 300 by 120 pixel RadWindow
            ' instead of a plain browser dialog.
            .ConfirmDialogType = GridConfirmDialogType.RadWindow
            .ConfirmDialogHeight = Unit.Pixel(120)
            .ConfirmDialogWidth = Unit.Pixel(300)
            .ItemStyle.Width = Unit.Pixel(1)
            .ItemStyle.HorizontalAlign = WebControls.HorizontalAlign.Center
        End With
    End Sub

    ''' <summary>
    ''' A bound column shows the data field named like the column itself, so ColumnName must match a
    ''' field of the data source.
    ''' </summary>
    Private Shared Sub RenderBoundColumn(ByRef tableView As GridTableView, ByVal gridCol As GridColumn)
        Dim column As GridBoundColumn
        column = New GridBoundColumn
        tableView.Columns.Add(column)
        With column
            .DataField = gridCol.ColumnName
            .UniqueName = gridCol.ColumnName
            .HeaderText = gridCol.HeaderText
        End With
    End Sub

    Private Shared Sub RenderCheckBoxColumn(ByRef tableView As GridTableView, ByVal gridCol As GridColumn)
        Dim column As GridCheckBoxColumn
        column = New GridCheckBoxColumn
        tableView.Columns.Add(column)
        With column
            .DataField = gridCol.ColumnName
            .UniqueName = gridCol.ColumnName
            .Visible = gridCol.Visible
            .HeaderText = gridCol.HeaderText
            .HeaderStyle.Width = Unit.Pixel(1)
            .ItemStyle.HorizontalAlign = WebControls.HorizontalAlign.Center
        End With
    End Sub

    ''' <summary>
    ''' The drop-down reads its list from DataMember, using DataValueField as the stored value and
    ''' DataTextField as the shown text. DataField is the column to which the chosen value is
    ''' written.
    ''' </summary>
    Private Shared Sub RenderDropDownColumn(ByRef tableView As GridTableView, ByVal gridCol As GridColumn)
        Dim column As GridDropDownColumn
        column = New GridDropDownColumn
        tableView.Columns.Add(column)
        With column
            .DataField = gridCol.ColumnName
            .UniqueName = gridCol.ColumnName
            .Visible = gridCol.Visible
            .HeaderText = gridCol.HeaderText
            .ListDataMember = gridCol.DataMember
            .ListValueField = gridCol.DataValueField
            .ListTextField = gridCol.DataTextField
            .DropDownControlType = GridDropDownColumnControlType.DropDownList
            ' Width is converted from its string form. A width of 0 gives a 0-pixel item style
            ' here, unlike RenderColumnCreated, which skips widths that are not positive.
            .ItemStyle.Width = Unit.Pixel(CInt(gridCol.Width))
            .ItemStyle.HorizontalAlign = gridCol.HAlignItem
        End With
    End Sub

    ''' <summary>
    ''' Only the name, visibility and header width are set. No GridColumn constructor sets
    ''' DragAndDropColumn, so such a description needs its fields set directly.
    ''' </summary>
    Private Shared Sub RenderDragDropColumn(ByRef tableView As GridTableView, ByVal gridCol As GridColumn)
        Dim column As GridDragDropColumn
        column = New GridDragDropColumn
        tableView.Columns.Add(column)
        With column
            .UniqueName = gridCol.ColumnName
            .Visible = gridCol.Visible
            .HeaderStyle.Width = Unit.Pixel(CInt(gridCol.Width))
        End With
    End Sub
#End Region

#Region " --- activate button"

    ''' <summary>
    ''' activate-button with ajax: insert script to ItemDataBound:
    ''' <Telerik:GridButtonColumn --> UniqueName="setIsActive" -> DataKeyNames="id, bIsActive"
    ''' If e.Item.DataSetIndex = -1 andalso e.Item.IsInEditMode Then
    ''' Else  'If not e.Item.IsInEditMode 
    '''  setActivateButton(DirectCast(e.Item, GridDataItem), "setIsActive", "bIsActive", _
    '''     "{0}toggle_active.gif", "Load-Init", "activate", "deactivate", _
    '''     RadAjaxManager1, loadingPanelAjax)
    ''' End If
    ''' </summary>
    Public Shared Sub SetActivateButton(ByVal dItem As GridDataItem, ByVal commandName As String, _
    ByVal valueColumnName As String, ByVal iconTrueFalse As String, ByVal toolTipActivate As String, _
    ByVal toolTipDeactivate As String, ByVal rAjaxManager As Telerik.Web.UI.RadAjaxManager, _
    ByVal rAjaxLoadPanel As Telerik.Web.UI.RadAjaxLoadingPanel)
        ' Returns early unless the cell named commandName holds an ImageButton as its first
        ' control. This makes it safe to call on rows where the button was not rendered.
        If Not dItem(commandName).HasControls OrElse Not TypeOf (dItem(commandName).Controls(0)) Is ImageButton Then Return
        ' GetKeyValue returns a string, which VB converts to Boolean. The data key named
        ' valueColumnName must therefore hold a value such as "True" or "False".
        Dim isActive As Boolean = GetKeyValue(dItem, valueColumnName)
        Dim btn As WebControls.ImageButton = DirectCast(dItem(commandName).Controls(0), WebControls.ImageButton)
        ' iconTrueFalse is a format pattern whose {0} receives "true" or "false". For example,
        ' "{0}toggle_active.gif" becomes "truetoggle_active.gif" for an active row.
        btn.ImageUrl = String.Format(iconTrueFalse, isActive.ToString.ToLower)
        ' The tooltip describes the action a click will take, so an active row offers the
        ' deactivate text.
        btn.ToolTip = CStr(IIf(isActive, toolTipDeactivate, toolTipActivate))

        'ajax
        rAjaxManager.AjaxSettings.AddAjaxSetting(btn, btn, rAjaxLoadPanel)
    End Sub

    ''' <summary>
    ''' in e.Item.DataSetIndex then  if item.IsInEditMode then -- checkbox
    ''' </summary>
    Public Shared Sub SetActivateButtonCheckBox(ByVal dItem As GridDataItem, ByVal isActive_DataKeyName As String, _
            ByVal setIsActive_CommandName As String)
        ' Runs only in edit mode, where the toggle button is replaced by an editable checkbox.
        If Not dItem.IsInEditMode Then Return

        Dim val As Boolean = True
        ' An insert item has ItemIndex -1 and no data key, so a new record starts checked.
        ' Existing rows take their current value from the data key.
        If dItem.ItemIndex > -1 Then val = GetKeyValue(dItem, isActive_DataKeyName)

        Dim chb As New WebControls.CheckBox
        chb.Checked = val
        ' The checkbox is added to the cell without an ID. GetActivateButtonCheckBoxValue finds it
        ' by type rather than by name.
        dItem(setIsActive_CommandName).Controls.Add(chb)
    End Sub

    ''' <summary>
    ''' in ItemUpdated or ItemInserted: item.Update["bIsActive"] = Me.GetActivateButtonCheckBoxValue(DirectCast(item, GridDataItem), "setIsActive")
    ''' </summary>
    Public Shared Function GetActivateButtonCheckBoxValue(ByVal dItem As GridDataItem, ByVal setIsActive_CommandName As String) As Integer
        ' Returns 0 when the cell does not exist or holds no checkbox, and 1 or 0 from the
        ' checkbox otherwise. If there are several checkboxes, the last one decides.
        Dim value As Integer = 0
        If dItem(setIsActive_CommandName) Is Nothing Then Return value

        Dim loopC As WebControls.WebControl
        For Each loopC In dItem(setIsActive_CommandName).Controls
            If TypeOf (loopC) Is WebControls.CheckBox Then
                Dim chb As WebControls.CheckBox = DirectCast(loopC, WebControls.CheckBox)
                value = CInt(IIf(chb.Checked, 1, 0))
            End If
        Next
        Return value
    End Function
#End Region

#Region " --- column definition --- "

    ''' <summary>
    ''' Value type that describes one column before it is rendered. Each constructor fills the
    ''' fields that matter for one ColumnType and then runs SetDefaultValues. A default-constructed
    ''' instance skips those defaults and has ColumnType 0, which is EditColumn.
    ''' </summary>
    Public Structure GridColumn
        Public ColumnType As RadGrid.ColumnType
        Public ColumnName As String
        Public CommandName As String
        Public Visible As Boolean
        Public HeaderText As String
        Public Width As String
        Public ButtonType As GridButtonColumnType
        Public ImageURL As String
        Public ImageURLUpdate As String
        Public ImageURLCancel As String
        Public ButtonText As String
        Public ButtonConfirmText As String
        Public DataMember As String
        Public DataValueField As String
        Public DataTextField As String
        Public HAlignHeader As WebControls.HorizontalAlign
        Public HAlignItem As WebControls.HorizontalAlign

        ''' <summary>
        ''' Fills empty values and expands image names into full paths. It runs once per
        ''' constructor, so the folder prefix is added exactly once. For example, with default
        ''' settings an empty ImageURL becomes "../../_images/ico16_edit.gif".
        ''' </summary>
        Private Sub SetDefaultValues()
            If IsDBNull(HeaderText) Or HeaderText = "" Then HeaderText = "&nbsp;"
            If Not _wrapHeaderText Then HeaderText = Replace(HeaderText, " ", "&nbsp;")
            If IsDBNull(ImageURL) Or ImageURL = "" Then ImageURL = _imgURLEdit
            If IsDBNull(ImageURLUpdate) Or ImageURLUpdate = "" Then ImageURLUpdate = _imgURLUpdate
            If IsDBNull(ImageURLCancel) Or ImageURLCancel = "" Then ImageURLCancel = _imgURLCancel
            ' The folder is also prefixed to image names the caller passed in, so callers give
            ' bare file names such as "delete.gif", not paths.
            ImageURL = _imgFolder + ImageURL
            ImageURLUpdate = _imgFolder + ImageURLUpdate
            ImageURLCancel = _imgFolder + ImageURLCancel
            ' NotSet alignments become Left, so RenderColumnCreated always applies an explicit
            ' alignment.
            If HAlignHeader = WebControls.HorizontalAlign.NotSet Then HAlignHeader = WebControls.HorizontalAlign.Left
            If HAlignItem = WebControls.HorizontalAlign.NotSet Then HAlignItem = WebControls.HorizontalAlign.Left
        End Sub

        ''' <summary>
        ''' edit column
        ''' </summary>
        Public Sub New(ByVal _columnName As String, ByVal _visible As Boolean, ByVal _width As Integer, _
                ByVal _buttonType As GridButtonColumnType, ByVal _buttonText As String)
            Me.ColumnType = RadGrid.ColumnType.EditColumn
            ColumnName = _columnName
            Visible = _visible
            ' Width is kept as a string. Consumers convert it back with CInt or compare it
            ' numerically.
            Width = CStr(_width)
            ButtonType = _buttonType
            ButtonText = _buttonText
            SetDefaultValues()
        End Sub

        ''' <summary>
        ''' button column
        ''' </summary>
        Public Sub New(ByVal _columnName As String, ByVal _visible As Boolean, ByVal _headerText As String, _
                ByVal _width As Integer, ByVal _buttonType As GridButtonColumnType, ByVal _buttonText As String, _
                ByVal _buttonConfirmText As String, ByVal _imageURL As String)
            Me.ColumnType = RadGrid.ColumnType.ButtonColumn
            ColumnName = _columnName
            ' The button's command name is its column name, so ItemCommand handlers test
            ' e.CommandName against the ColumnName.
            CommandName = _columnName
            Visible = _visible
            HeaderText = _headerText
            Width = CStr(_width)
            ButtonType = _buttonType
            ButtonText = _buttonText
            ButtonConfirmText = _buttonConfirmText
            ImageURL = _imageURL
            ' Button cells default to centred. SetDefaultValues keeps Center, because it only
            ' replaces NotSet.
            HAlignItem = WebControls.HorizontalAlign.Center
            SetDefaultValues()
        End Sub

        ''' <summary>
        ''' bound column
        ''' </summary>
        Public Sub New(ByVal _columnName As String, ByVal _visible As Boolean, ByVal _headerText As String, _
                ByVal _width As Integer, ByVal _hAlignHeader As WebControls.HorizontalAlign, _
                ByVal _hAlignItem As WebControls.HorizontalAlign)
            Me.ColumnType = RadGrid.ColumnType.BoundColumn
            ColumnName = _columnName
            Visible = _visible
            HeaderText = _headerText
            Width = CStr(_width)
            HAlignHeader = _hAlignHeader
            HAlignItem = _hAlignItem
            SetDefaultValues()
        End Sub

        ''' <summary>
        ''' bound column with an empty header, the grid's own width and left alignment
        ''' </summary>
        Public Sub New(ByVal _columnName As String, Optional ByVal _visible As Boolean = True)
            Me.New(_columnName, _visible, "", 0, WebControls.HorizontalAlign.NotSet, WebControls.HorizontalAlign.NotSet)
        End Sub

        ''' <summary>
        ''' checkbox column
        ''' </summary>
        Public Sub New(ByVal _columnName As String, ByVal _visible As Boolean, ByVal _headerText As String)
            Me.ColumnType = RadGrid.ColumnType.CheckBoxColumn
            ColumnName = _columnName
            Visible = _visible
            HeaderText = _headerText
            ' A checkbox column gets a fixed width of "1" so that it shrinks to its content, and
            ' its items are centred.
            Width = CStr(1)
            HAlignItem = WebControls.HorizontalAlign.Center
            SetDefaultValues()
        End Sub

        ''' <summary>
        ''' dropdownlist column
        ''' </summary>
        Public Sub New(ByVal _columnName As String, ByVal _visible As Boolean, ByVal _headerText As String, _
                ByVal _width As Integer, ByVal _dataMember As String, ByVal _dataValueField As String, _
                ByVal _dataTextField As String, ByVal _hAlignHeader As WebControls.HorizontalAlign, _
                ByVal _hAlignItem As WebControls.HorizontalAlign)
            Me.ColumnType = RadGrid.ColumnType.DropDownListColumn
            ColumnName = _columnName
            Visible = _visible
            HeaderText = _headerText
            Width = CStr(_width)
            DataMember = _dataMember
            DataValueField = _dataValueField
            DataTextField = _dataTextField
            HAlignHeader = _hAlignHeader
            HAlignItem = _hAlignItem
            SetDefaultValues()
        End Sub
    End Structure

    ''' <summary>
    ''' Explicit values keep the numbering stable. 0 is EditColumn, which is also the value an
    ''' uninitialised GridColumn carries.
    ''' </summary>
    Public Enum ColumnType As Integer
        EditColumn = 0
        ButtonColumn = 1
        BoundColumn = 2
        CheckBoxColumn = 3
        DropDownListColumn = 4
        DragAndDropColumn = 5
    End Enum

#End Region

End Class
