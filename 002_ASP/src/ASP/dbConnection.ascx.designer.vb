Option Strict On
Option Explicit On

Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Namespace ASP
<System.Runtime.CompilerServices.CompilerGlobalScope()>
Public Class editor_system_dbconnection_ascx
    Inherits Global.editor_system_dbConnection

    Private Shared __initialized As Boolean

    <DebuggerNonUserCode()>
    Public Sub New()
        Me.AppRelativeVirtualPath = "~/editor/system/dbConnection.ascx"
        If Not __initialized Then
            __initialized = True
        End If
    End Sub

    Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
        Get
            Return False
        End Get
    End Property

    <DebuggerNonUserCode()>
    Private Function __BuildControlhid_dbType() As HiddenField
        Dim ctrl As New HiddenField()
        hid_dbType = ctrl
        ctrl.ID = "hid_dbType"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlhid_saveDone() As HiddenField
        Dim ctrl As New HiddenField()
        hid_saveDone = ctrl
        ctrl.ID = "hid_saveDone"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControllbl_serverDesc() As Label
        Dim ctrl As New Label()
        lbl_serverDesc = ctrl
        ctrl.ApplyStyleSheetSkin(Me.Page)
        ctrl.ID = "lbl_serverDesc"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control5() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        Dim child As Label = __BuildControllbl_serverDesc()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlval_serverDesc() As Label
        Dim ctrl As New Label()
        val_serverDesc = ctrl
        ctrl.ApplyStyleSheetSkin(Me.Page)
        ctrl.ID = "val_serverDesc"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control6() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        CType(cell, IAttributeAccessor).SetAttribute("style", "padding-left:20px")
        Dim child As Label = __BuildControlval_serverDesc()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control4(ByVal __ctrl As HtmlTableCellCollection)
        Dim firstCell As HtmlTableCell = __BuildControl__control5()
        __ctrl.Add(firstCell)
        Dim secondCell As HtmlTableCell = __BuildControl__control6()
        __ctrl.Add(secondCell)
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control3() As HtmlTableRow
        Dim row As New HtmlTableRow()
        __BuildControl__control4(row.Cells)
        Return row
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControllbl_serverID() As Label
        Dim ctrl As New Label()
        lbl_serverID = ctrl
        ctrl.ApplyStyleSheetSkin(Me.Page)
        ctrl.ID = "lbl_serverID"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control9() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        Dim child As Label = __BuildControllbl_serverID()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlval_serverID() As Label
        Dim ctrl As New Label()
        val_serverID = ctrl
        ctrl.ApplyStyleSheetSkin(Me.Page)
        ctrl.ID = "val_serverID"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control10() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        CType(cell, IAttributeAccessor).SetAttribute("style", "padding-left:20px")
        Dim child As Label = __BuildControlval_serverID()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control8(ByVal __ctrl As HtmlTableCellCollection)
        Dim firstCell As HtmlTableCell = __BuildControl__control9()
        __ctrl.Add(firstCell)
        Dim secondCell As HtmlTableCell = __BuildControl__control10()
        __ctrl.Add(secondCell)
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control7() As HtmlTableRow
        Dim row As New HtmlTableRow()
        __BuildControl__control8(row.Cells)
        Return row
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControllbl_serverURL() As Label
        Dim ctrl As New Label()
        lbl_serverURL = ctrl
        ctrl.ApplyStyleSheetSkin(Me.Page)
        ctrl.ID = "lbl_serverURL"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control13() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        Dim child As Label = __BuildControllbl_serverURL()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlval_serverURL() As Label
        Dim ctrl As New Label()
        val_serverURL = ctrl
        ctrl.ApplyStyleSheetSkin(Me.Page)
        ctrl.ID = "val_serverURL"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control14() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        CType(cell, IAttributeAccessor).SetAttribute("style", "padding-left:20px")
        Dim child As Label = __BuildControlval_serverURL()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control12(ByVal __ctrl As HtmlTableCellCollection)
        Dim firstCell As HtmlTableCell = __BuildControl__control13()
        __ctrl.Add(firstCell)
        Dim secondCell As HtmlTableCell = __BuildControl__control14()
        __ctrl.Add(secondCell)
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control11() As HtmlTableRow
        Dim row As New HtmlTableRow()
        __BuildControl__control12(row.Cells)
        Return row
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control2(ByVal __ctrl As HtmlTableRowCollection)
        Dim descRow As HtmlTableRow = __BuildControl__control3()
        __ctrl.Add(descRow)
        Dim idRow As HtmlTableRow = __BuildControl__control7()
        __ctrl.Add(idRow)
        Dim urlRow As HtmlTableRow = __BuildControl__control11()
        __ctrl.Add(urlRow)
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControltbl_server() As HtmlTable
        Dim table As New HtmlTable()
        tbl_server = table
        table.CellPadding = 0
        table.CellSpacing = 0
        table.ID = "tbl_server"
        CType(table, IAttributeAccessor).SetAttribute("style", "margin:10px 0px")
        __BuildControl__control2(table.Rows)
        Return table
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControllbl_dbType() As Label
        Dim ctrl As New Label()
        lbl_dbType = ctrl
        ctrl.ApplyStyleSheetSkin(Me.Page)
        ctrl.ID = "lbl_dbType"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control18() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        Dim child As Label = __BuildControllbl_dbType()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControldd_dbType() As DropDownList
        Dim ctrl As New DropDownList()
        dd_dbType = ctrl
        ctrl.ApplyStyleSheetSkin(Me.Page)
        ctrl.ID = "dd_dbType"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control19() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        CType(cell, IAttributeAccessor).SetAttribute("style", "padding-left:20px")
        Dim child As DropDownList = __BuildControldd_dbType()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control17(ByVal __ctrl As HtmlTableCellCollection)
        Dim firstCell As HtmlTableCell = __BuildControl__control18()
        __ctrl.Add(firstCell)
        Dim secondCell As HtmlTableCell = __BuildControl__control19()
        __ctrl.Add(secondCell)
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control16() As HtmlTableRow
        Dim row As New HtmlTableRow()
        __BuildControl__control17(row.Cells)
        Return row
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control15(ByVal __ctrl As HtmlTableRowCollection)
        Dim typeRow As HtmlTableRow = __BuildControl__control16()
        __ctrl.Add(typeRow)
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControltbl_db() As HtmlTable
        Dim table As New HtmlTable()
        tbl_db = table
        table.CellPadding = 0
        table.CellSpacing = 0
        table.ID = "tbl_db"
        CType(table, IAttributeAccessor).SetAttribute("style", "margin:10px 0px")
        __BuildControl__control15(table.Rows)
        Return table
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControllbl_mysql_host() As Label
        Dim ctrl As New Label()
        lbl_mysql_host = ctrl
        ctrl.ApplyStyleSheetSkin(Me.Page)
        ctrl.ID = "lbl_mysql_host"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control23() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        Dim child As Label = __BuildControllbl_mysql_host()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControltBox_mysql_host() As TextBox
        Dim ctrl As New TextBox()
        tBox_mysql_host = ctrl
        ctrl.ApplyStyleSheetSkin(Me.Page)
        ctrl.ID = "tBox_mysql_host"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control24() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        CType(cell, IAttributeAccessor).SetAttribute("style", "padding-left:20px")
        Dim child As TextBox = __BuildControltBox_mysql_host()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control22(ByVal __ctrl As HtmlTableCellCollection)
        Dim firstCell As HtmlTableCell = __BuildControl__control23()
        __ctrl.Add(firstCell)
        Dim secondCell As HtmlTableCell = __BuildControl__control24()
        __ctrl.Add(secondCell)
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control21() As HtmlTableRow
        Dim row As New HtmlTableRow()
        __BuildControl__control22(row.Cells)
        Return row
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControllbl_mysql_port() As Label
        Dim ctrl As New Label()
        lbl_mysql_port = ctrl
        ctrl.ApplyStyleSheetSkin(Me.Page)
        ctrl.ID = "lbl_mysql_port"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control27() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        Dim child As Label = __BuildControllbl_mysql_port()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControltBox_mysql_port() As TextBox
        Dim ctrl As New TextBox()
        tBox_mysql_port = ctrl
        ctrl.ApplyStyleSheetSkin(Me.Page)
        ctrl.ID = "tBox_mysql_port"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control28() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        CType(cell, IAttributeAccessor).SetAttribute("style", "padding-left:20px")
        Dim child As TextBox = __BuildControltBox_mysql_port()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control26(ByVal __ctrl As HtmlTableCellCollection)
        Dim firstCell As HtmlTableCell = __BuildControl__control27()
        __ctrl.Add(firstCell)
        Dim secondCell As HtmlTableCell = __BuildControl__control28()
        __ctrl.Add(secondCell)
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control25() As HtmlTableRow
        Dim row As New HtmlTableRow()
        __BuildControl__control26(row.Cells)
        Return row
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControllbl_mysql_database() As Label
        Dim ctrl As New Label()
        lbl_mysql_database = ctrl
        ctrl.ApplyStyleSheetSkin(Me.Page)
        ctrl.ID = "lbl_mysql_database"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control31() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        Dim child As Label = __BuildControllbl_mysql_database()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControltBox_mysql_database() As TextBox
        Dim ctrl As New TextBox()
        tBox_mysql_database = ctrl
        ctrl.ApplyStyleSheetSkin(Me.Page)
        ctrl.ID = "tBox_mysql_database"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control32() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        CType(cell, IAttributeAccessor).SetAttribute("style", "padding-left:20px")
        Dim child As TextBox = __BuildControltBox_mysql_database()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control30(ByVal __ctrl As HtmlTableCellCollection)
        Dim firstCell As HtmlTableCell = __BuildControl__control31()
        __ctrl.Add(firstCell)
        Dim secondCell As HtmlTableCell = __BuildControl__control32()
        __ctrl.Add(secondCell)
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control29() As HtmlTableRow
        Dim row As New HtmlTableRow()
        __BuildControl__control30(row.Cells)
        Return row
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControllbl_mysql_user() As Label
        Dim ctrl As New Label()
        lbl_mysql_user = ctrl
        ctrl.ApplyStyleSheetSkin(Me.Page)
        ctrl.ID = "lbl_mysql_user"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control35() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        Dim child As Label = __BuildControllbl_mysql_user()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControltBox_mysql_user() As TextBox
        Dim ctrl As New TextBox()
        tBox_mysql_user = ctrl
        ctrl.ApplyStyleSheetSkin(Me.Page)
        ctrl.ID = "tBox_mysql_user"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control36() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        CType(cell, IAttributeAccessor).SetAttribute("style", "padding-left:20px")
        Dim child As TextBox = __BuildControltBox_mysql_user()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control34(ByVal __ctrl As HtmlTableCellCollection)
        Dim firstCell As HtmlTableCell = __BuildControl__control35()
        __ctrl.Add(firstCell)
        Dim secondCell As HtmlTableCell = __BuildControl__control36()
        __ctrl.Add(secondCell)
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control33() As HtmlTableRow
        Dim row As New HtmlTableRow()
        __BuildControl__control34(row.Cells)
        Return row
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControllbl_mysql_password() As Label
        Dim ctrl As New Label()
        lbl_mysql_password = ctrl
        ctrl.ApplyStyleSheetSkin(Me.Page)
        ctrl.ID = "lbl_mysql_password"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control39() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        Dim child As Label = __BuildControllbl_mysql_password()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControltBox_mysql_password() As TextBox
        Dim ctrl As New TextBox()
        tBox_mysql_password = ctrl
        ctrl.ApplyStyleSheetSkin(Me.Page)
        ctrl.ID = "tBox_mysql_password"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control40() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        CType(cell, IAttributeAccessor).SetAttribute("style", "padding-left:20px")
        Dim child As TextBox = __BuildControltBox_mysql_password()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control38(ByVal __ctrl As HtmlTableCellCollection)
        Dim firstCell As HtmlTableCell = __BuildControl__control39()
        __ctrl.Add(firstCell)
        Dim secondCell As HtmlTableCell = __BuildControl__control40()
        __ctrl.Add(secondCell)
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control37() As HtmlTableRow
        Dim row As New HtmlTableRow()
        __BuildControl__control38(row.Cells)
        Return row
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControllbl_mysql_timeout() As Label
        Dim ctrl As New Label()
        lbl_mysql_timeout = ctrl
        ctrl.ApplyStyleSheetSkin(Me.Page)
        ctrl.ID = "lbl_mysql_timeout"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control43() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        Dim child As Label = __BuildControllbl_mysql_timeout()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControltBox_mysql_timeout() As TextBox
        Dim ctrl As New TextBox()
        tBox_mysql_timeout = ctrl
        ctrl.ApplyStyleSheetSkin(Me.Page)
        ctrl.ID = "tBox_mysql_timeout"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control44() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        CType(cell, IAttributeAccessor).SetAttribute("style", "padding-left:20px")
        Dim child As TextBox = __BuildControltBox_mysql_timeout()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control42(ByVal __ctrl As HtmlTableCellCollection)
        Dim firstCell As HtmlTableCell = __BuildControl__control43()
        __ctrl.Add(firstCell)
        Dim secondCell As HtmlTableCell = __BuildControl__control44()
        __ctrl.Add(secondCell)
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control41() As HtmlTableRow
        Dim row As New HtmlTableRow()
        __BuildControl__control42(row.Cells)
        Return row
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControllbl_mysql_check() As Label
        Dim ctrl As New Label()
        lbl_mysql_check = ctrl
        ctrl.ApplyStyleSheetSkin(Me.Page)
        ctrl.ID = "lbl_mysql_check"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control47() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        Dim child As Label = __BuildControllbl_mysql_check()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlbtn_mysql_check() As ImageButton
        Dim ctrl As New ImageButton()
        btn_mysql_check = ctrl
        ctrl.ApplyStyleSheetSkin(Me.Page)
        ctrl.ID = "btn_mysql_check"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control52() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        Dim child As ImageButton = __BuildControlbtn_mysql_check()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlimg_mysql_state() As System.Web.UI.WebControls.Image
        Dim ctrl As New System.Web.UI.WebControls.Image()
        img_mysql_state = ctrl
        ctrl.ApplyStyleSheetSkin(Me.Page)
        ctrl.ID = "img_mysql_state"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control53() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        CType(cell, IAttributeAccessor).SetAttribute("style", "padding-left: 20px")
        Dim child As System.Web.UI.WebControls.Image = __BuildControlimg_mysql_state()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControllbl_mysql_state() As Label
        Dim ctrl As New Label()
        lbl_mysql_state = ctrl
        ctrl.ApplyStyleSheetSkin(Me.Page)
        ctrl.ID = "lbl_mysql_state"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control54() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        CType(cell, IAttributeAccessor).SetAttribute("style", "padding-left: 20px")
        Dim child As Label = __BuildControllbl_mysql_state()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control51(ByVal __ctrl As HtmlTableCellCollection)
        Dim buttonCell As HtmlTableCell = __BuildControl__control52()
        __ctrl.Add(buttonCell)
        Dim imageCell As HtmlTableCell = __BuildControl__control53()
        __ctrl.Add(imageCell)
        Dim stateCell As HtmlTableCell = __BuildControl__control54()
        __ctrl.Add(stateCell)
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control50() As HtmlTableRow
        Dim row As New HtmlTableRow()
        __BuildControl__control51(row.Cells)
        Return row
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control49(ByVal __ctrl As HtmlTableRowCollection)
        Dim checkRow As HtmlTableRow = __BuildControl__control50()
        __ctrl.Add(checkRow)
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControltbl_myqsl_check() As HtmlTable
        Dim table As New HtmlTable()
        tbl_myqsl_check = table
        table.CellPadding = 0
        table.CellSpacing = 0
        table.ID = "tbl_myqsl_check"
        __BuildControl__control49(table.Rows)
        Return table
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control48() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        CType(cell, IAttributeAccessor).SetAttribute("style", "padding-left: 20px")
        Dim checkTable As HtmlTable
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
        checkTable = __BuildControltbl_myqsl_check()
        parser.AddParsedSubObject(checkTable)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
        Return cell
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control46(ByVal __ctrl As HtmlTableCellCollection)
        Dim firstCell As HtmlTableCell = __BuildControl__control47()
        __ctrl.Add(firstCell)
        Dim secondCell As HtmlTableCell = __BuildControl__control48()
        __ctrl.Add(secondCell)
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control45() As HtmlTableRow
        Dim row As New HtmlTableRow()
        __BuildControl__control46(row.Cells)
        Return row
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control20(ByVal __ctrl As HtmlTableRowCollection)
        Dim hostRow As HtmlTableRow = __BuildControl__control21()
        __ctrl.Add(hostRow)
        Dim portRow As HtmlTableRow = __BuildControl__control25()
        __ctrl.Add(portRow)
        Dim databaseRow As HtmlTableRow = __BuildControl__control29()
        __ctrl.Add(databaseRow)
        Dim userRow As HtmlTableRow = __BuildControl__control33()
        __ctrl.Add(userRow)
        Dim passwordRow As HtmlTableRow = __BuildControl__control37()
        __ctrl.Add(passwordRow)
        Dim timeoutRow As HtmlTableRow = __BuildControl__control41()
        __ctrl.Add(timeoutRow)
        Dim checkRow As HtmlTableRow = __BuildControl__control45()
        __ctrl.Add(checkRow)
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControltbl_mysql() As HtmlTable
        Dim table As New HtmlTable()
        tbl_mysql = table
        table.CellPadding = 0
        table.CellSpacing = 0
        table.ID = "tbl_mysql"
        __BuildControl__control20(table.Rows)
        Return table
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControllbl_oledb_path() As Label
        Dim ctrl As New Label()
        lbl_oledb_path = ctrl
        ctrl.ApplyStyleSheetSkin(Me.Page)
        ctrl.ID = "lbl_oledb_path"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control58() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        Dim child As Label = __BuildControllbl_oledb_path()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControltBox_oledb_path() As TextBox
        Dim ctrl As New TextBox()
        tBox_oledb_path = ctrl
        ctrl.ApplyStyleSheetSkin(Me.Page)
        ctrl.ID = "tBox_oledb_path"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control59() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        CType(cell, IAttributeAccessor).SetAttribute("style", "padding-left:20px")
        Dim child As TextBox = __BuildControltBox_oledb_path()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control57(ByVal __ctrl As HtmlTableCellCollection)
        Dim firstCell As HtmlTableCell = __BuildControl__control58()
        __ctrl.Add(firstCell)
        Dim secondCell As HtmlTableCell = __BuildControl__control59()
        __ctrl.Add(secondCell)
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control56() As HtmlTableRow
        Dim row As New HtmlTableRow()
        __BuildControl__control57(row.Cells)
        Return row
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control55(ByVal __ctrl As HtmlTableRowCollection)
        Dim pathRow As HtmlTableRow = __BuildControl__control56()
        __ctrl.Add(pathRow)
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControltbl_oledb() As HtmlTable
        Dim table As New HtmlTable()
        tbl_oledb = table
        table.CellPadding = 0
        table.CellSpacing = 0
        table.ID = "tbl_oledb"
        __BuildControl__control55(table.Rows)
        Return table
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControllbl_sqlite_path() As Label
        Dim ctrl As New Label()
        lbl_sqlite_path = ctrl
        ctrl.ApplyStyleSheetSkin(Me.Page)
        ctrl.ID = "lbl_sqlite_path"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control63() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        Dim child As Label = __BuildControllbl_sqlite_path()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControltBox_sqlite_path() As TextBox
        Dim ctrl As New TextBox()
        tBox_sqlite_path = ctrl
        ctrl.ApplyStyleSheetSkin(Me.Page)
        ctrl.ID = "tBox_sqlite_path"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control64() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        CType(cell, IAttributeAccessor).SetAttribute("style", "padding-left:20px")
        Dim child As TextBox = __BuildControltBox_sqlite_path()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control62(ByVal __ctrl As HtmlTableCellCollection)
        Dim firstCell As HtmlTableCell = __BuildControl__control63()
        __ctrl.Add(firstCell)
        Dim secondCell As HtmlTableCell = __BuildControl__control64()
        __ctrl.Add(secondCell)
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control61() As HtmlTableRow
        Dim row As New HtmlTableRow()
        __BuildControl__control62(row.Cells)
        Return row
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control60(ByVal __ctrl As HtmlTableRowCollection)
        Dim pathRow As HtmlTableRow = __BuildControl__control61()
        __ctrl.Add(pathRow)
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControltbl_sqlite() As HtmlTable
        Dim table As New HtmlTable()
        tbl_sqlite = table
        table.CellPadding = 0
        table.CellSpacing = 0
        table.ID = "tbl_sqlite"
        __BuildControl__control60(table.Rows)
        Return table
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControlTree(ByVal __ctrl As editor_system_dbconnection_ascx)
        Dim dbTypeField As HiddenField = __BuildControlhid_dbType()
        Dim saveDoneField As HiddenField
        Dim serverTable, dbTable, mysqlTable, oledbTable, sqliteTable As HtmlTable
        Dim parser As IParserAccessor = __ctrl
        parser.AddParsedSubObject(dbTypeField)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf))
        saveDoneField = __BuildControlhid_saveDone()
        parser.AddParsedSubObject(saveDoneField)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        " & vbCrLf))
        serverTable = __BuildControltbl_server()
        parser.AddParsedSubObject(serverTable)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        " & vbCrLf))
        dbTable = __BuildControltbl_db()
        parser.AddParsedSubObject(dbTable)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf))
        mysqlTable = __BuildControltbl_mysql()
        parser.AddParsedSubObject(mysqlTable)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf))
        oledbTable = __BuildControltbl_oledb()
        parser.AddParsedSubObject(oledbTable)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf))
        sqliteTable = __BuildControltbl_sqlite()
        parser.AddParsedSubObject(sqliteTable)
    End Sub

    <DebuggerNonUserCode()>
    Protected Overrides Sub FrameworkInitialize()
        MyBase.FrameworkInitialize()
        __BuildControlTree(Me)
    End Sub

End Class
End Namespace
