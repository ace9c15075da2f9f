Option Strict On
Option Explicit On

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Namespace ASP
    <Global.System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class editor_phone_params_schemes_aspx
        Inherits Global.editor_phone_params_schemes

        Private Shared __initialized As Boolean
        Private Shared __fileDependencies As Object

        <Global.System.Diagnostics.DebuggerNonUserCode()>
        Public Sub New()
            Me.AppRelativeVirtualPath = "~/editor/phone_params/schemes.aspx"
            If Not __initialized Then
                Dim dependencies(5) As String
                dependencies(0) = "~/editor/phone_params/schemes.aspx"
                dependencies(1) = "~/editor/builder/mp_editor.master"
                dependencies(2) = "~/editor/builder/mp_editor.master.vb"
                dependencies(3) = "~/editor/phone_params/schemes.aspx.vb"
                dependencies(4) = "~/editor/builder/alphaIndex.ascx"
                dependencies(5) = "~/editor/builder/alphaIndex.ascx.vb"
                __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
            Me.Server.ScriptTimeout = 30000000
        End Sub

        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                Dim result As Boolean = False
                Return result
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlhid_schemeGUID() As HiddenField
            Dim result As HiddenField
            Dim ctrl As New HiddenField()
            Me.hid_schemeGUID = ctrl
            ctrl.TemplateControl = Me
            ctrl.ID = "hid_schemeGUID"
            result = ctrl
            Return result
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlhid_AlphaIndex() As HiddenField
            Dim result As HiddenField
            Dim ctrl As New HiddenField()
            Me.hid_AlphaIndex = ctrl
            ctrl.TemplateControl = Me
            ctrl.ID = "hid_AlphaIndex"
            result = ctrl
            Return result
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlhid_AgentGUID() As HiddenField
            Dim result As HiddenField
            Dim ctrl As New HiddenField()
            Me.hid_AgentGUID = ctrl
            ctrl.TemplateControl = Me
            ctrl.ID = "hid_AgentGUID"
            result = ctrl
            Return result
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlhid_ExportSchemeGUID() As HiddenField
            Dim result As HiddenField
            Dim ctrl As New HiddenField()
            Me.hid_ExportSchemeGUID = ctrl
            ctrl.TemplateControl = Me
            ctrl.ID = "hid_ExportSchemeGUID"
            result = ctrl
            Return result
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlalphaIndex() As Global.ASP.editor_builder_alphaindex_ascx
            Dim result As Global.ASP.editor_builder_alphaindex_ascx
            Dim ctrl As New Global.ASP.editor_builder_alphaindex_ascx()
            Me.alphaIndex = ctrl
            ctrl.InitializeAsUserControl(Me.Page)
            ctrl.ID = "alphaIndex"
            result = ctrl
            Return result
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlbtn_Brands() As ImageButton
            Dim result As ImageButton
            Dim ctrl As New ImageButton()
            Me.btn_Brands = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "btn_Brands"
            result = ctrl
            Return result
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControltd_brands() As HtmlTableCell
            Dim result As HtmlTableCell
            Dim ctrl As New HtmlTableCell("td")
            Me.td_brands = ctrl
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "padding-right:10px")
            ctrl.ID = "td_brands"
            Dim brandsButton As ImageButton = Me.__BuildControlbtn_Brands()
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(brandsButton)
            result = ctrl
            Return result
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControldd_Agents() As DropDownList
            Dim result As DropDownList
            Dim ctrl As New DropDownList()
            Me.dd_Agents = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "dd_Agents"
            result = ctrl
            Return result
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControltd_agents() As HtmlTableCell
            Dim result As HtmlTableCell
            Dim ctrl As New HtmlTableCell("td")
            Me.td_agents = ctrl
            ctrl.ID = "td_agents"
            Dim agentsList As DropDownList = Me.__BuildControldd_Agents()
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(agentsList)
            result = ctrl
            Return result
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControltd_forSuperAdmin() As HtmlTableCell
            Dim result As HtmlTableCell
            Dim ctrl As New HtmlTableCell("td")
            Me.td_forSuperAdmin = ctrl
            ctrl.TemplateControl = Me
            ctrl.ID = "td_forSuperAdmin"
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "text-align:right")
            Dim brandsCell, agentsCell As HtmlTableCell
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        <table cellpadding=""0"" cellspacing=""0"" align=""right"">" & vbCrLf & "                            <tr>" & vbCrLf & "                                "))
            brandsCell = Me.__BuildControltd_brands()
            parser.AddParsedSubObject(brandsCell)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                "))
            agentsCell = Me.__BuildControltd_agents()
            parser.AddParsedSubObject(agentsCell)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            </tr>" & vbCrLf & "                        </table>" & vbCrLf & "                    "))
            result = ctrl
            Return result
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlrGrid() As Global.Telerik.Web.UI.RadGrid
            Dim result As Global.Telerik.Web.UI.RadGrid
            Dim ctrl As New Global.Telerik.Web.UI.RadGrid()
            Me.rGrid = ctrl
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "rGrid"
            result = ctrl
            Return result
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControltd_DuplicateSchemeDesc() As HtmlTableCell
            Dim result As HtmlTableCell
            Dim ctrl As New HtmlTableCell("td")
            Me.td_DuplicateSchemeDesc = ctrl
            ctrl.ID = "td_DuplicateSchemeDesc"
            result = ctrl
            Return result
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControl__control4(ByVal __ctrl As HtmlTableCellCollection)
            Dim descCell As HtmlTableCell = Me.__BuildControltd_DuplicateSchemeDesc()
            __ctrl.Add(descCell)
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control3() As HtmlTableRow
            Dim result As HtmlTableRow
            Dim ctrl As New HtmlTableRow()
            Me.__BuildControl__control4(ctrl.Cells)
            result = ctrl
            Return result
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlrad_DuplicateScheme() As RadioButtonList
            Dim result As RadioButtonList
            Dim ctrl As New RadioButtonList()
            Me.rad_DuplicateScheme = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "rad_DuplicateScheme"
            result = ctrl
            Return result
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control7() As HtmlTableCell
            Dim result As HtmlTableCell
            Dim ctrl As New HtmlTableCell("td")
            Dim radioList As RadioButtonList = Me.__BuildControlrad_DuplicateScheme()
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(radioList)
            result = ctrl
            Return result
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControl__control6(ByVal __ctrl As HtmlTableCellCollection)
            Dim radioCell As HtmlTableCell = Me.__BuildControl__control7()
            __ctrl.Add(radioCell)
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control5() As HtmlTableRow
            Dim result As HtmlTableRow
            Dim ctrl As New HtmlTableRow()
            Me.__BuildControl__control6(ctrl.Cells)
            result = ctrl
            Return result
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlbtn_DuplicateScheme() As ImageButton
            Dim result As ImageButton
            Dim ctrl As New ImageButton()
            Me.btn_DuplicateScheme = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "btn_DuplicateScheme"
            result = ctrl
            Return result
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control10() As HtmlTableCell
            Dim result As HtmlTableCell
            Dim ctrl As New HtmlTableCell("td")
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "text-align:right")
            Dim duplicateButton As ImageButton = Me.__BuildControlbtn_DuplicateScheme()
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(duplicateButton)
            result = ctrl
            Return result
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControl__control9(ByVal __ctrl As HtmlTableCellCollection)
            Dim buttonCell As HtmlTableCell = Me.__BuildControl__control10()
            __ctrl.Add(buttonCell)
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control8() As HtmlTableRow
            Dim result As HtmlTableRow
            Dim ctrl As New HtmlTableRow()
            Me.__BuildControl__control9(ctrl.Cells)
            result = ctrl
            Return result
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControl__control2(ByVal __ctrl As HtmlTableRowCollection)
            Dim descRow As HtmlTableRow = Me.__BuildControl__control3()
            __ctrl.Add(descRow)
            Dim radioRow As HtmlTableRow = Me.__BuildControl__control5()
            __ctrl.Add(radioRow)
            Dim buttonRow As HtmlTableRow = Me.__BuildControl__control8()
            __ctrl.Add(buttonRow)
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControltbl_DuplicateScheme() As HtmlTable
            Dim result As HtmlTable
            Dim ctrl As New HtmlTable()
            Me.tbl_DuplicateScheme = ctrl
            ctrl.TemplateControl = Me
            ctrl.ID = "tbl_DuplicateScheme"
            ctrl.CellPadding = 0
            ctrl.CellSpacing = 0
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "display:none")
            Me.__BuildControl__control2(ctrl.Rows)
            result = ctrl
            Return result
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControlContent1(ByVal __ctrl As Control)
            Dim schemeField, alphaField, agentField, exportField As HiddenField
            Dim alphaControl As Global.ASP.editor_builder_alphaindex_ascx
            Dim superAdminCell As HtmlTableCell
            Dim grid As Global.Telerik.Web.UI.RadGrid
            Dim duplicateTable As HtmlTable
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf))
            schemeField = Me.__BuildControlhid_schemeGUID()
            parser.AddParsedSubObject(schemeField)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf))
            alphaField = Me.__BuildControlhid_AlphaIndex()
            parser.AddParsedSubObject(alphaField)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf))
            agentField = Me.__BuildControlhid_AgentGUID()
            parser.AddParsedSubObject(agentField)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf))
            exportField = Me.__BuildControlhid_ExportSchemeGUID()
            parser.AddParsedSubObject(exportField)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<table cellpadding=""0"" cellspacing=""0"" class=""holderContent"">" & vbCrLf & "    <tr>" & vbCrLf & "        <td style=""padding-bottom:3px;"">" & vbCrLf & "            <table cellpadding=""0"" cellspacing=""0"" style=""width:100%"">" & vbCrLf & "                <tr>" & vbCrLf & "                    <td>"))
            alphaControl = Me.__BuildControlalphaIndex()
            parser.AddParsedSubObject(alphaControl)
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                    "))
            superAdminCell = Me.__BuildControltd_forSuperAdmin()
            parser.AddParsedSubObject(superAdminCell)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                </tr>" & vbCrLf & "            </table>" & vbCrLf & "        </td>" & vbCrLf & "    </tr>" & vbCrLf & "    <tr>" & vbCrLf & "        <td>"))
            grid = Me.__BuildControlrGrid()
            parser.AddParsedSubObject(grid)
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "    </tr>" & vbCrLf & "</table>" & vbCrLf & vbCrLf))
            duplicateTable = Me.__BuildControltbl_DuplicateScheme()
            parser.AddParsedSubObject(duplicateTable)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf))
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ByVal __ctrl As editor_phone_params_schemes_aspx)
            __ctrl.MasterPageFile = "~/editor/builder/mp_editor.master"
            Me.InitializeCulture()
            Me.AddContentTemplate("cph_01", New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControlContent1)))
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf))
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            Me.__BuildControlTree(Me)
            Me.AddWrappedFileDependencies(__fileDependencies)
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            Dim result As Integer = 867834658
            Return result
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As Global.System.Web.HttpContext)
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
