' Builds the control tree of the software editor page at run time. It names a master page and
' gives the master's cph_01 placeholder a template. That template puts together two side-by-side
' panels of grids, labels, scheme drop-downs, hidden path fields and update buttons from literal
' HTML and child controls. Shared fields cache the page's string resource and its file-dependency
' list; the first construction fills them and FrameworkInitialize uses them on every instance.
' Each builder method creates one control, stores it in the matching inherited field and, for
' containers, calls the child builders in markup order.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Namespace ASP

    ''' <summary>
    ''' Concrete page type that handles requests for software.aspx. It inherits
    ''' editor_system_software, whose fields (hid_, rGrid_, lbl_, dd_, btn_, td_, div) receive the
    ''' controls built here, so the base class's code works on the same instances that end up in the
    ''' tree.
    ''' </summary>
    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class editor_system_software_aspx
        Inherits Global.editor_system_software

        ''' <summary>
        ''' Set by the first constructor call so the string resource read and the dependency
        ''' wrapping happen once for this type instead of on every request.
        ''' </summary>
        Private Shared __initialized As Boolean
        ''' <summary>
        ''' String resource handle shared by all instances; FrameworkInitialize passes it to
        ''' SetStringResourcePointer with offset 0.
        ''' </summary>
        Private Shared __stringResource As Object
        ''' <summary>
        ''' Wrapped list of the files this page depends on; built from the array in the constructor
        ''' and attached to each instance in FrameworkInitialize.
        ''' </summary>
        Private Shared __fileDependencies As Object

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Sub New()
            MyBase.New()
            ' Set on every instance, outside the once-only block below, so each page object knows
            ' its own virtual path.
            Me.AppRelativeVirtualPath = "~/editor/system/software.aspx"
            If Not editor_system_software_aspx.__initialized Then
                editor_system_software_aspx.__stringResource = Me.ReadStringResource()
                ' The bound 3 gives four slots, indices 0 to 3: the page markup, the master page,
                ' the master's code file and the page's code file.
                Dim dependencies(3) As String
                dependencies(0) = "~/editor/system/software.aspx"
                dependencies(1) = "~/editor/builder/mp_editor.master"
                dependencies(2) = "~/editor/builder/mp_editor.master.vb"
                dependencies(3) = "~/editor/system/software.aspx.vb"
                editor_system_software_aspx.__fileDependencies = Me.GetWrappedFileDependencies(dependencies)
                editor_system_software_aspx.__initialized = True
            End If
            ' Runs on every construction, outside the guard, so each request to this page gets
            ' this ScriptTimeout value in seconds instead of the application default.
            Me.Server.ScriptTimeout = 30000000
        End Sub

        ''' <summary>
        ''' False turns off wiring page handlers to events by their method names, so any handlers in
        ''' the base class have to be attached explicitly.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Stores the new hidden field in the inherited field before returning, so base-class code
        ''' and the control tree share one instance. Unlike the visible controls, no style sheet
        ''' skin is applied.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlhid_brand0_SoftwareTemplatePath() As HiddenField
            Dim __ctrl As HiddenField
            __ctrl = New HiddenField()
            Me.hid_brand0_SoftwareTemplatePath = __ctrl
            __ctrl.TemplateControl = Me
            __ctrl.ID = "hid_brand0_SoftwareTemplatePath"
            Return __ctrl
        End Function

        ''' <summary>
        ''' Same pattern as the first hidden field, for the second panel's template path.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlhid_brand1_SoftwareTemplatePath() As HiddenField
            Dim __ctrl As HiddenField
            __ctrl = New HiddenField()
            Me.hid_brand1_SoftwareTemplatePath = __ctrl
            __ctrl.TemplateControl = Me
            __ctrl.ID = "hid_brand1_SoftwareTemplatePath"
            Return __ctrl
        End Function

        ''' <summary>
        ''' Grid for the first panel. ApplyStyleSheetSkin(Me) applies the theme's style sheet skin,
        ''' and the caller then places the grid inside the first div_holder.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlrGrid_brand0() As Global.Telerik.Web.UI.RadGrid
            Dim __ctrl As Global.Telerik.Web.UI.RadGrid
            __ctrl = New Global.Telerik.Web.UI.RadGrid()
            Me.rGrid_brand0 = __ctrl
            __ctrl.TemplateControl = Me
            __ctrl.ApplyStyleSheetSkin(Me)
            __ctrl.ID = "rGrid_brand0"
            Return __ctrl
        End Function

        ''' <summary>
        ''' Info label shown under the first grid, after a line break.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControllbl_brand0_info() As Label
            Dim __ctrl As Label
            __ctrl = New Label()
            Me.lbl_brand0_info = __ctrl
            __ctrl.TemplateControl = Me
            __ctrl.ApplyStyleSheetSkin(Me)
            __ctrl.ID = "lbl_brand0_info"
            Return __ctrl
        End Function

        ''' <summary>
        ''' Caption label that sits in the 20px-high cell beside the first scheme drop-down.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControllbl_brand0_scheme() As Label
            Dim __ctrl As Label
            __ctrl = New Label()
            Me.lbl_brand0_scheme = __ctrl
            __ctrl.TemplateControl = Me
            __ctrl.ApplyStyleSheetSkin(Me)
            __ctrl.ID = "lbl_brand0_scheme"
            Return __ctrl
        End Function

        ''' <summary>
        ''' Scheme drop-down for the first panel; the caller places it in the padded second cell of
        ''' a one-row table.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControldd_brand0_scheme() As DropDownList
            Dim __ctrl As DropDownList
            __ctrl = New DropDownList()
            Me.dd_brand0_scheme = __ctrl
            __ctrl.TemplateControl = Me
            __ctrl.ApplyStyleSheetSkin(Me)
            __ctrl.ID = "dd_brand0_scheme"
            Return __ctrl
        End Function

        ''' <summary>
        ''' Grid for the second panel. It reaches the page only through td_01_brand1, so it renders
        ''' wherever that cell does.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlrGrid_brand1() As Global.Telerik.Web.UI.RadGrid
            Dim __ctrl As Global.Telerik.Web.UI.RadGrid
            __ctrl = New Global.Telerik.Web.UI.RadGrid()
            Me.rGrid_brand1 = __ctrl
            __ctrl.ApplyStyleSheetSkin(Me)
            __ctrl.ID = "rGrid_brand1"
            Return __ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControllbl_brand1_info() As Label
            Dim __ctrl As Label
            __ctrl = New Label()
            Me.lbl_brand1_info = __ctrl
            __ctrl.ApplyStyleSheetSkin(Me)
            __ctrl.ID = "lbl_brand1_info"
            Return __ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControllbl_brand1_scheme() As Label
            Dim __ctrl As Label
            __ctrl = New Label()
            Me.lbl_brand1_scheme = __ctrl
            __ctrl.ApplyStyleSheetSkin(Me)
            __ctrl.ID = "lbl_brand1_scheme"
            Return __ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControldd_brand1_scheme() As DropDownList
            Dim __ctrl As DropDownList
            __ctrl = New DropDownList()
            Me.dd_brand1_scheme = __ctrl
            __ctrl.ApplyStyleSheetSkin(Me)
            __ctrl.ID = "dd_brand1_scheme"
            Return __ctrl
        End Function

        ''' <summary>
        ''' Builds the second panel's top cell as a server-side td with inline vertical-align:top.
        ''' It is filled in markup order: opening div, grid, line break, info label, then a one-row
        ''' table with the scheme label and scheme drop-down. AddParsedSubObject appends and
        ''' rendering follows child order, so reordering these calls reorders the output. The first
        ''' panel's cell is written as literal text, but this one is a control, so code can hide or
        ''' show the whole second column through td_01_brand1.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControltd_01_brand1() As HtmlTableCell
            Dim __ctrl As HtmlTableCell
            __ctrl = New HtmlTableCell("td")
            Me.td_01_brand1 = __ctrl
            __ctrl.TemplateControl = Me
            __ctrl.ID = "td_01_brand1"
            CType(__ctrl, IAttributeAccessor).SetAttribute("style", "vertical-align:top")
            Dim __ctrl1 As Global.Telerik.Web.UI.RadGrid
            Dim __ctrl2, __ctrl3 As Label
            Dim __ctrl4 As DropDownList
            Dim __parser As IParserAccessor = CType(__ctrl, IParserAccessor)
            __parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            <div class=""div_holder"">" & vbCrLf & "                "))
            __ctrl1 = Me.__BuildControlrGrid_brand1()
            __parser.AddParsedSubObject(__ctrl1)
            __parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                <br />"))
            __ctrl2 = Me.__BuildControllbl_brand1_info()
            __parser.AddParsedSubObject(__ctrl2)
            ' The literal spans two line breaks plus the opening of the inner table and its first
            ' cell; the next literal closes that cell, so the label must stay between them.
            __parser.AddParsedSubObject(New LiteralControl("<br /><br />" & vbCrLf & "                <table cellpadding=""0"" cellspacing=""0"">" & vbCrLf & "                    <tr>" & vbCrLf & "                        <td style=""height:20px"">"))
            __ctrl3 = Me.__BuildControllbl_brand1_scheme()
            __parser.AddParsedSubObject(__ctrl3)
            __parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                        <td style=""padding-left:20px"">"))
            __ctrl4 = Me.__BuildControldd_brand1_scheme()
            __parser.AddParsedSubObject(__ctrl4)
            ' Closes the inner table and the div_holder opened at the start of this cell; the
            ' cell's own closing tag comes from the control's rendering.
            __parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                    </tr>" & vbCrLf & "                </table>" & vbCrLf & "            </div>" & vbCrLf & "        "))
            Return __ctrl
        End Function

        ''' <summary>
        ''' Label at the top of the first update block, above the update button.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControllbl_brand0_DownloadInfo() As Label
            Dim __ctrl As Label
            __ctrl = New Label()
            Me.lbl_brand0_DownloadInfo = __ctrl
            __ctrl.ApplyStyleSheetSkin(Me)
            __ctrl.ID = "lbl_brand0_DownloadInfo"
            Return __ctrl
        End Function

        ''' <summary>
        ''' Image button for the first panel's update action; it sits alone in a centered table row.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlbtn_brand0_UpdateSoftware() As ImageButton
            Dim __ctrl As ImageButton
            __ctrl = New ImageButton()
            Me.btn_brand0_UpdateSoftware = __ctrl
            __ctrl.ApplyStyleSheetSkin(Me)
            __ctrl.ID = "btn_brand0_UpdateSoftware"
            Return __ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControllbl_brand0_alertUpdate() As Label
            Dim __ctrl As Label
            __ctrl = New Label()
            Me.lbl_brand0_alertUpdate = __ctrl
            __ctrl.ApplyStyleSheetSkin(Me)
            __ctrl.ID = "lbl_brand0_alertUpdate"
            Return __ctrl
        End Function

        ''' <summary>
        ''' Server-side div with class div_holder for the first panel's update block. Its three-row
        ''' table stacks the download info label, the centered update button and the alert label, in
        ''' that order.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControldiv_updateSoftware() As HtmlGenericControl
            Dim __ctrl As HtmlGenericControl
            __ctrl = New HtmlGenericControl("div")
            Me.div_updateSoftware = __ctrl
            __ctrl.TemplateControl = Me
            CType(__ctrl, IAttributeAccessor).SetAttribute("class", "div_holder")
            __ctrl.ID = "div_updateSoftware"
            Dim __ctrl1 As Label
            Dim __ctrl2 As ImageButton
            Dim __ctrl3 As Label
            Dim __parser As IParserAccessor = CType(__ctrl, IParserAccessor)
            __parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                <table cellpadding=""0"" cellspacing=""0"">" & vbCrLf & "                    <tr>" & vbCrLf & "                        <td>"))
            __ctrl1 = Me.__BuildControllbl_brand0_DownloadInfo()
            __parser.AddParsedSubObject(__ctrl1)
            __parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                    </tr>" & vbCrLf & "                    <tr>" & vbCrLf & "                        <td style=""text-align:center"">"))
            __ctrl2 = Me.__BuildControlbtn_brand0_UpdateSoftware()
            __parser.AddParsedSubObject(__ctrl2)
            __parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                    </tr>" & vbCrLf & "                    <tr>" & vbCrLf & "                        <td>"))
            __ctrl3 = Me.__BuildControllbl_brand0_alertUpdate()
            __parser.AddParsedSubObject(__ctrl3)
            __parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                    </tr>" & vbCrLf & "                </table>" & vbCrLf & "            "))
            Return __ctrl
        End Function

        ''' <summary>
        ''' Download info label for the second update block, matching lbl_brand0_DownloadInfo.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControllbl_brand1_DownloadInfo() As Label
            Dim __ctrl As Label
            __ctrl = New Label()
            Me.lbl_brand1_DownloadInfo = __ctrl
            __ctrl.ApplyStyleSheetSkin(Me)
            __ctrl.ID = "lbl_brand1_DownloadInfo"
            Return __ctrl
        End Function

        ''' <summary>
        ''' Update image button for the second panel.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlbtn_brand1_UpdateSoftware() As ImageButton
            Dim __ctrl As ImageButton
            __ctrl = New ImageButton()
            Me.btn_brand1_UpdateSoftware = __ctrl
            __ctrl.ApplyStyleSheetSkin(Me)
            __ctrl.ID = "btn_brand1_UpdateSoftware"
            Return __ctrl
        End Function

        ''' <summary>
        ''' Alert label in the last row of the second update block.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControllbl_brand1_alertUpdate() As Label
            Dim __ctrl As Label
            __ctrl = New Label()
            Me.lbl_brand1_alertUpdate = __ctrl
            __ctrl.ApplyStyleSheetSkin(Me)
            __ctrl.ID = "lbl_brand1_alertUpdate"
            Return __ctrl
        End Function

        ''' <summary>
        ''' Second panel's update block, built like div_updateSoftware but with the brand1 label,
        ''' button and alert. It is held in field div1 and wrapped by td_02_brand1 instead of being
        ''' placed straight into the content.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControldiv1() As HtmlGenericControl
            Dim __ctrl As HtmlGenericControl
            __ctrl = New HtmlGenericControl("div")
            Me.div1 = __ctrl
            CType(__ctrl, IAttributeAccessor).SetAttribute("class", "div_holder")
            __ctrl.ID = "div1"
            Dim __ctrl1 As Label
            Dim __ctrl2 As ImageButton
            Dim __ctrl3 As Label
            Dim __parser As IParserAccessor = CType(__ctrl, IParserAccessor)
            __parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                <table cellpadding=""0"" cellspacing=""0"">" & vbCrLf & "                    <tr>" & vbCrLf & "                        <td>"))
            __ctrl1 = Me.__BuildControllbl_brand1_DownloadInfo()
            __parser.AddParsedSubObject(__ctrl1)
            __parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                    </tr>" & vbCrLf & "                    <tr>" & vbCrLf & "                        <td style=""text-align:center"">"))
            __ctrl2 = Me.__BuildControlbtn_brand1_UpdateSoftware()
            __parser.AddParsedSubObject(__ctrl2)
            __parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                    </tr>" & vbCrLf & "                    <tr>" & vbCrLf & "                        <td>"))
            __ctrl3 = Me.__BuildControllbl_brand1_alertUpdate()
            __parser.AddParsedSubObject(__ctrl3)
            __parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                    </tr>" & vbCrLf & "                </table>" & vbCrLf & "            "))
            Return __ctrl
        End Function

        ''' <summary>
        ''' Server-side bottom cell of the second panel. It holds only div1 between whitespace
        ''' literals, so one control covers the whole second update column.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControltd_02_brand1() As HtmlTableCell
            Dim __ctrl As HtmlTableCell
            __ctrl = New HtmlTableCell("td")
            Me.td_02_brand1 = __ctrl
            __ctrl.TemplateControl = Me
            __ctrl.ID = "td_02_brand1"
            CType(__ctrl, IAttributeAccessor).SetAttribute("style", "vertical-align:top")
            Dim __ctrl1 As HtmlGenericControl
            Dim __parser As IParserAccessor = CType(__ctrl, IParserAccessor)
            __parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
            __ctrl1 = Me.__BuildControldiv1()
            __parser.AddParsedSubObject(__ctrl1)
            __parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            Return __ctrl
        End Function

        ''' <summary>
        ''' Fills the master's cph_01 placeholder when the template is instantiated. It adds two
        ''' hidden fields, then a two-row, two-column table: the left column is literal HTML around
        ''' the first panel's controls, and the right column is the server cells td_01_brand1 and
        ''' td_02_brand1. Tags open in one literal and close in a later one, so adding or removing a
        ''' call breaks the HTML nesting. For example, the literal before rGrid_brand0 opens td and
        ''' div, and only the one after dd_brand0_scheme closes them.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControlContent1(ByVal __ctrl As Control)
            Dim __ctrl1, __ctrl2 As HiddenField
            Dim __ctrl3 As Global.Telerik.Web.UI.RadGrid
            Dim __ctrl4, __ctrl5 As Label
            Dim __ctrl6 As DropDownList
            Dim __ctrl7 As HtmlTableCell
            Dim __ctrl8 As HtmlGenericControl
            Dim __ctrl9 As HtmlTableCell
            Dim __parser As IParserAccessor = CType(__ctrl, IParserAccessor)
            __parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf))
            __ctrl1 = Me.__BuildControlhid_brand0_SoftwareTemplatePath()
            __parser.AddParsedSubObject(__ctrl1)
            __parser.AddParsedSubObject(New LiteralControl(vbCrLf))
            __ctrl2 = Me.__BuildControlhid_brand1_SoftwareTemplatePath()
            __parser.AddParsedSubObject(__ctrl2)
            __parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<table cellpadding=""0"" cellspacing=""0"">" & vbCrLf & "    " & vbCrLf & "    <tr>" & vbCrLf & "        <td style=""vertical-align:top"">" & vbCrLf & "            <div class=""div_holder"">" & vbCrLf & "                "))
            __ctrl3 = Me.__BuildControlrGrid_brand0()
            __parser.AddParsedSubObject(__ctrl3)
            __parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                <br />"))
            __ctrl4 = Me.__BuildControllbl_brand0_info()
            __parser.AddParsedSubObject(__ctrl4)
            __parser.AddParsedSubObject(New LiteralControl("<br /><br />" & vbCrLf & "                <table cellpadding=""0"" cellspacing=""0"">" & vbCrLf & "                    <tr>" & vbCrLf & "                        <td style=""height:20px"">"))
            __ctrl5 = Me.__BuildControllbl_brand0_scheme()
            __parser.AddParsedSubObject(__ctrl5)
            __parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                        <td style=""padding-left:20px"">"))
            __ctrl6 = Me.__BuildControldd_brand0_scheme()
            __parser.AddParsedSubObject(__ctrl6)
            ' Closes the first column's div and cell so that td_01_brand1 renders as the sibling
            ' cell in the same row.
            __parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                    </tr>" & vbCrLf & "                </table>" & vbCrLf & "            </div>" & vbCrLf & "        </td>" & vbCrLf & "        "))
            __ctrl7 = Me.__BuildControltd_01_brand1()
            __parser.AddParsedSubObject(__ctrl7)
            ' Ends the first row and opens the second row's left cell, which holds
            ' div_updateSoftware.
            __parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    </tr>" & vbCrLf & "    <tr>" & vbCrLf & "        <td style=""vertical-align:top"">" & vbCrLf & "            "))
            __ctrl8 = Me.__BuildControldiv_updateSoftware()
            __parser.AddParsedSubObject(__ctrl8)
            ' Closes the left cell of the second row so td_02_brand1 becomes its right-hand
            ' neighbour.
            __parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        </td>" & vbCrLf & "        "))
            __ctrl9 = Me.__BuildControltd_02_brand1()
            __parser.AddParsedSubObject(__ctrl9)
            __parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    </tr>" & vbCrLf & "</table>" & vbCrLf & vbCrLf))
        End Sub

        ''' <summary>
        ''' Sets the master page before any content is registered, then registers
        ''' __BuildControlContent1 as the template for cph_01. That template runs later, when the
        ''' master instantiates it, not during this call. The page's only direct child is a
        ''' whitespace literal, because with a master page the markup has to live inside content
        ''' templates.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ByVal __ctrl As editor_system_software_aspx)
            __ctrl.MasterPageFile = "~/editor/builder/mp_editor.master"
            ' Applies culture settings before the content template is registered and any controls
            ' are built.
            Me.InitializeCulture()
            Me.AddContentTemplate("cph_01", New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControlContent1)))
            Dim __parser As IParserAccessor = CType(__ctrl, IParserAccessor)
            __parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf))
        End Sub

        ''' <summary>
        ''' Order matters: base initialization first, then the shared string resource pointer, then
        ''' the control tree, then the shared dependency list that the constructor filled.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            Me.SetStringResourcePointer(editor_system_software_aspx.__stringResource, 0)
            Me.__BuildControlTree(Me)
            Me.AddWrappedFileDependencies(editor_system_software_aspx.__fileDependencies)
        End Sub

        ''' <summary>
        ''' Fixed value for this page type; the framework uses a page's type hash code when it
        ''' checks view state posted back to it.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            Return -238027509
        End Function

        ''' <summary>
        ''' Passes the request unchanged to the base page's processing pipeline.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
            MyBase.ProcessRequest(context)
        End Sub

    End Class

End Namespace
