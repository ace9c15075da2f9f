Option Strict On
Option Explicit On

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Namespace ASP
'''<summary>
'''Compiled page class editor_system_configuration_aspx.
'''</summary>
<System.Runtime.CompilerServices.CompilerGlobalScope()>
Public Class editor_system_configuration_aspx
    Inherits Global.editor_system_configuration

    Private Shared __initialized As Boolean
    Private Shared __stringResource As Object
    Private Shared __fileDependencies As Object

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New()
        MyBase.New()
        Me.AppRelativeVirtualPath = "~/editor/system/configuration.aspx"
        If Not __initialized Then
            __stringResource = Me.ReadStringResource()
            Dim dependencies(3) As String
            dependencies(0) = "~/editor/system/configuration.aspx"
            dependencies(1) = "~/editor/builder/mp_editor.master"
            dependencies(2) = "~/editor/builder/mp_editor.master.vb"
            dependencies(3) = "~/editor/system/configuration.aspx.vb"
            __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
            __initialized = True
        End If
        Me.Server.ScriptTimeout = 30000000
    End Sub

    Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
        Get
            Return False
        End Get
    End Property

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlhid_configGUID() As HiddenField
        Dim ctrl As New HiddenField()
        Me.hid_configGUID = ctrl
        ctrl.TemplateControl = Me
        ctrl.ID = "hid_configGUID"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControllbl_AprTemplatePath() As Label
        Dim ctrl As New Label()
        Me.lbl_AprTemplatePath = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "lbl_AprTemplatePath"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control5() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        Dim child As Label = Me.__BuildControllbl_AprTemplatePath()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control6() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        Return cell
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControltBox_AprTemplatePath() As TextBox
        Dim ctrl As New TextBox()
        Me.tBox_AprTemplatePath = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "tBox_AprTemplatePath"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control7() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        Dim child As TextBox = Me.__BuildControltBox_AprTemplatePath()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Sub __BuildControl__control4(ByVal __ctrl As HtmlTableCellCollection)
        Dim cell1 As HtmlTableCell = Me.__BuildControl__control5()
        __ctrl.Add(cell1)
        Dim cell2 As HtmlTableCell = Me.__BuildControl__control6()
        __ctrl.Add(cell2)
        Dim cell3 As HtmlTableCell = Me.__BuildControl__control7()
        __ctrl.Add(cell3)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control3() As HtmlTableRow
        Dim row As New HtmlTableRow()
        Me.__BuildControl__control4(row.Cells)
        Return row
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControllbl_DownloadContentType() As Label
        Dim ctrl As New Label()
        Me.lbl_DownloadContentType = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "lbl_DownloadContentType"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control10() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        Dim child As Label = Me.__BuildControllbl_DownloadContentType()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control11() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        Return cell
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControltBox_DownloadContentType() As TextBox
        Dim ctrl As New TextBox()
        Me.tBox_DownloadContentType = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "tBox_DownloadContentType"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control12() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        Dim child As TextBox = Me.__BuildControltBox_DownloadContentType()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Sub __BuildControl__control9(ByVal __ctrl As HtmlTableCellCollection)
        Dim cell1 As HtmlTableCell = Me.__BuildControl__control10()
        __ctrl.Add(cell1)
        Dim cell2 As HtmlTableCell = Me.__BuildControl__control11()
        __ctrl.Add(cell2)
        Dim cell3 As HtmlTableCell = Me.__BuildControl__control12()
        __ctrl.Add(cell3)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control8() As HtmlTableRow
        Dim row As New HtmlTableRow()
        Me.__BuildControl__control9(row.Cells)
        Return row
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControllbl_DownloadFileName() As Label
        Dim ctrl As New Label()
        Me.lbl_DownloadFileName = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "lbl_DownloadFileName"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control15() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        Dim child As Label = Me.__BuildControllbl_DownloadFileName()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control16() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        Return cell
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControltBox_DownloadFileName() As TextBox
        Dim ctrl As New TextBox()
        Me.tBox_DownloadFileName = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "tBox_DownloadFileName"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control17() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        Dim child As TextBox = Me.__BuildControltBox_DownloadFileName()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Sub __BuildControl__control14(ByVal __ctrl As HtmlTableCellCollection)
        Dim cell1 As HtmlTableCell = Me.__BuildControl__control15()
        __ctrl.Add(cell1)
        Dim cell2 As HtmlTableCell = Me.__BuildControl__control16()
        __ctrl.Add(cell2)
        Dim cell3 As HtmlTableCell = Me.__BuildControl__control17()
        __ctrl.Add(cell3)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control13() As HtmlTableRow
        Dim row As New HtmlTableRow()
        Me.__BuildControl__control14(row.Cells)
        Return row
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControllbl_UseCryptedParams() As Label
        Dim ctrl As New Label()
        Me.lbl_UseCryptedParams = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "lbl_UseCryptedParams"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control20() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        Dim child As Label = Me.__BuildControllbl_UseCryptedParams()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control21() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        Return cell
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlcBox_UseCryptedParams() As CheckBox
        Dim ctrl As New CheckBox()
        Me.cBox_UseCryptedParams = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "cBox_UseCryptedParams"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control22() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        Dim child As CheckBox = Me.__BuildControlcBox_UseCryptedParams()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Sub __BuildControl__control19(ByVal __ctrl As HtmlTableCellCollection)
        Dim cell1 As HtmlTableCell = Me.__BuildControl__control20()
        __ctrl.Add(cell1)
        Dim cell2 As HtmlTableCell = Me.__BuildControl__control21()
        __ctrl.Add(cell2)
        Dim cell3 As HtmlTableCell = Me.__BuildControl__control22()
        __ctrl.Add(cell3)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control18() As HtmlTableRow
        Dim row As New HtmlTableRow()
        Me.__BuildControl__control19(row.Cells)
        Return row
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControllbl_autobackup() As Label
        Dim ctrl As New Label()
        Me.lbl_autobackup = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "lbl_autobackup"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control24() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        Dim child As Label = Me.__BuildControllbl_autobackup()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control25() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        Return cell
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlcBox_autobackup() As CheckBox
        Dim ctrl As New CheckBox()
        Me.cBox_autobackup = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "cBox_autobackup"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControltBox_autobackup() As TextBox
        Dim ctrl As New TextBox()
        Me.tBox_autobackup = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "tBox_autobackup"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control26() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        Dim checkChild As CheckBox
        Dim textChild As TextBox
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbTab & vbTab & "    <table cellpadding=""0"" cellspacing=""0"">" & vbCrLf & vbTab & vbTab & "        <tr>" & vbCrLf & vbTab & vbTab & "            <td>"))
        checkChild = Me.__BuildControlcBox_autobackup()
        parser.AddParsedSubObject(checkChild)
        parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                    <td>"))
        textChild = Me.__BuildControltBox_autobackup()
        parser.AddParsedSubObject(textChild)
        parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                    <td style=""padding-left:4px"">minutes</td>" & vbCrLf & vbTab & vbTab & "        </tr>" & vbCrLf & vbTab & vbTab & "    </table>" & vbCrLf & "        "))
        Return cell
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Sub __BuildControl__control23(ByVal __ctrl As HtmlTableCellCollection)
        Dim cell1 As HtmlTableCell = Me.__BuildControl__control24()
        __ctrl.Add(cell1)
        Dim cell2 As HtmlTableCell = Me.__BuildControl__control25()
        __ctrl.Add(cell2)
        Dim cell3 As HtmlTableCell = Me.__BuildControl__control26()
        __ctrl.Add(cell3)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControltr_autobackup() As HtmlTableRow
        Dim row As New HtmlTableRow()
        Me.tr_autobackup = row
        row.ID = "tr_autobackup"
        Me.__BuildControl__control23(row.Cells)
        Return row
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControllbl_LogoBig() As Label
        Dim ctrl As New Label()
        Me.lbl_LogoBig = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "lbl_LogoBig"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control29() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        Dim child As Label = Me.__BuildControllbl_LogoBig()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlimg_RemoveLogoBig() As ImageButton
        Dim ctrl As New ImageButton()
        Me.img_RemoveLogoBig = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "img_RemoveLogoBig"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control30() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        Dim child As ImageButton = Me.__BuildControlimg_RemoveLogoBig()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlupl_LogoBig() As FileUpload
        Dim ctrl As New FileUpload()
        Me.upl_LogoBig = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "upl_LogoBig"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control31() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        Dim child As FileUpload = Me.__BuildControlupl_LogoBig()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Sub __BuildControl__control28(ByVal __ctrl As HtmlTableCellCollection)
        Dim cell1 As HtmlTableCell = Me.__BuildControl__control29()
        __ctrl.Add(cell1)
        Dim cell2 As HtmlTableCell = Me.__BuildControl__control30()
        __ctrl.Add(cell2)
        Dim cell3 As HtmlTableCell = Me.__BuildControl__control31()
        __ctrl.Add(cell3)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control27() As HtmlTableRow
        Dim row As New HtmlTableRow()
        Me.__BuildControl__control28(row.Cells)
        Return row
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control34() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        Return cell
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control35() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        Return cell
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlbtn_save() As ImageButton
        Dim ctrl As New ImageButton()
        Me.btn_save = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "btn_save"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control36() As HtmlTableCell
        Dim cell As New HtmlTableCell("td")
        Dim child As ImageButton = Me.__BuildControlbtn_save()
        Dim parser As IParserAccessor = cell
        parser.AddParsedSubObject(child)
        Return cell
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Sub __BuildControl__control33(ByVal __ctrl As HtmlTableCellCollection)
        Dim cell1 As HtmlTableCell = Me.__BuildControl__control34()
        __ctrl.Add(cell1)
        Dim cell2 As HtmlTableCell = Me.__BuildControl__control35()
        __ctrl.Add(cell2)
        Dim cell3 As HtmlTableCell = Me.__BuildControl__control36()
        __ctrl.Add(cell3)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control32() As HtmlTableRow
        Dim row As New HtmlTableRow()
        Me.__BuildControl__control33(row.Cells)
        Return row
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Sub __BuildControl__control2(ByVal __ctrl As HtmlTableRowCollection)
        Dim row1 As HtmlTableRow = Me.__BuildControl__control3()
        __ctrl.Add(row1)
        Dim row2 As HtmlTableRow = Me.__BuildControl__control8()
        __ctrl.Add(row2)
        Dim row3 As HtmlTableRow = Me.__BuildControl__control13()
        __ctrl.Add(row3)
        Dim row4 As HtmlTableRow = Me.__BuildControl__control18()
        __ctrl.Add(row4)
        Dim row5 As HtmlTableRow = Me.__BuildControltr_autobackup()
        __ctrl.Add(row5)
        Dim row6 As HtmlTableRow = Me.__BuildControl__control27()
        __ctrl.Add(row6)
        Dim row7 As HtmlTableRow = Me.__BuildControl__control32()
        __ctrl.Add(row7)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControltbl_config() As HtmlTable
        Dim table As New HtmlTable()
        Me.tbl_config = table
        table.TemplateControl = Me
        table.CellPadding = 1
        table.CellSpacing = 0
        table.ID = "tbl_config"
        Me.__BuildControl__control2(table.Rows)
        Return table
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Sub __BuildControlContent1(ByVal __ctrl As Control)
        Dim hiddenChild As HiddenField
        Dim tableChild As HtmlTable
        Dim parser As IParserAccessor = __ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf))
        hiddenChild = Me.__BuildControlhid_configGUID()
        parser.AddParsedSubObject(hiddenChild)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf))
        tableChild = Me.__BuildControltbl_config()
        parser.AddParsedSubObject(tableChild)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf))
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Sub __BuildControlTree(ByVal __ctrl As editor_system_configuration_aspx)
        __ctrl.MasterPageFile = "~/editor/builder/mp_editor.master"
        Me.InitializeCulture()
        Me.AddContentTemplate("cph_01", New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControlContent1)))
        Dim parser As IParserAccessor = __ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf))
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub FrameworkInitialize()
        MyBase.FrameworkInitialize()
        Me.SetStringResourcePointer(__stringResource, 0)
        Me.__BuildControlTree(Me)
        Me.AddWrappedFileDependencies(__fileDependencies)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Overrides Function GetTypeHashCode() As Integer
        Return -961944366
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
        MyBase.ProcessRequest(context)
    End Sub

End Class
End Namespace
