' Builds the control tree of an editor page that runs inside a popup master page. The constructor
' records the page path and, on first use, loads a shared string resource and the list of files
' the page depends on. FrameworkInitialize then points the page at that resource, builds the tree
' and registers those dependencies. The tree is one content template for the master's cph_01
' placeholder. One method fills it by interleaving literal table markup with labels, inputs, a
' date picker, an image button and a rich-text editor. Each control comes from its own factory
' method, which also stores it in a base-class field.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace ASP
    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class editor_phone_params_messageeditor_aspx
        Inherits Global.editor_phone_params_messageEditor

        ''' <summary>
        ''' Shared across all instances, so only the first constructed page reads the string
        ''' resource and builds the dependency list; later instances reuse the two fields below.
        ''' </summary>
        Private Shared __initialized As Boolean
        ''' <summary>
        ''' Holds the page's string resource; FrameworkInitialize hands it to
        ''' SetStringResourcePointer, and the literal blocks in the content template are read from
        ''' it by offset and length.
        ''' </summary>
        Private Shared __stringResource As Object
        ''' <summary>
        ''' Wrapped list of files this page depends on, built once in the constructor and attached
        ''' to each instance in FrameworkInitialize.
        ''' </summary>
        Private Shared __fileDependencies As Object

        <DebuggerNonUserCode()>
        Public Sub New()
            ' Set on every instance, before the shared initialization check, so each page knows
            ' its own virtual path.
            Me.AppRelativeVirtualPath = "~/editor/phone_params/messageEditor.aspx"
            If Not __initialized Then
                __stringResource = Me.ReadStringResource()
                ' In VB the bound is the upper index, so this array holds four entries, indexes 0
                ' through 3: the page, the master page and their two code files.
                Dim dependencies(3) As String
                dependencies(0) = "~/editor/phone_params/messageEditor.aspx"
                dependencies(1) = "~/editor/builder/mp_popup.master"
                dependencies(2) = "~/editor/builder/mp_popup.master.vb"
                dependencies(3) = "~/editor/phone_params/messageEditor.aspx.vb"
                ' The wrapped form is cached so later requests skip rebuilding it; the flag is set
                ' only after both shared fields are filled.
                __fileDependencies = GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
            ' Runs on every construction, not only the first; ScriptTimeout is measured in
            ' seconds, so this allows very long requests on this page.
            Server.ScriptTimeout = 30000000
        End Sub

        ''' <summary>
        ''' Returning False means page event handlers are not wired up automatically by method name;
        ''' the base class has to attach any handlers itself.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Each factory below follows the same order: create the control, store it in the matching
        ''' base-class field, set TemplateControl, apply the skin, then assign the ID. Storing it
        ''' first is what lets code in the base class reach the control once the template is built.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControllbl_Width() As Label
            Dim ctrl As New Label()
            lbl_Width = ctrl
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "lbl_Width"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControllbl_Height() As Label
            Dim ctrl As New Label()
            lbl_Height = ctrl
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "lbl_Height"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControllbl_Modal() As Label
            Dim ctrl As New Label()
            lbl_Modal = ctrl
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "lbl_Modal"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControllbl_FadeInMS() As Label
            Dim ctrl As New Label()
            lbl_FadeInMS = ctrl
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "lbl_FadeInMS"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControllbl_FormBorder() As Label
            Dim ctrl As New Label()
            lbl_FormBorder = ctrl
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "lbl_FormBorder"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControllbl_Position() As Label
            Dim ctrl As New Label()
            lbl_Position = ctrl
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "lbl_Position"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControllbl_TopMost() As Label
            Dim ctrl As New Label()
            lbl_TopMost = ctrl
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "lbl_TopMost"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControllbl_MessageDateLimit() As Label
            Dim ctrl As New Label()
            lbl_MessageDateLimit = ctrl
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "lbl_MessageDateLimit"
            Return ctrl
        End Function

        ''' <summary>
        ''' Width input shows two columns but accepts up to three characters, so values such as 640
        ''' fit while 1024 does not.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControltBox_Width() As TextBox
            Dim ctrl As New TextBox()
            tBox_Width = ctrl
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "tBox_Width"
            ctrl.Columns = 2
            ctrl.MaxLength = 3
            Return ctrl
        End Function

        ''' <summary>
        ''' Height input uses the same limits as width: two visible columns and at most three
        ''' characters.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControltBox_Height() As TextBox
            Dim ctrl As New TextBox()
            tBox_Height = ctrl
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "tBox_Height"
            ctrl.Columns = 2
            ctrl.MaxLength = 3
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlcBox_Modal() As CheckBox
            Dim ctrl As New CheckBox()
            cBox_Modal = ctrl
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "cBox_Modal"
            Return ctrl
        End Function

        ''' <summary>
        ''' Fade-in input allows up to four characters, one more than width and height, so a value
        ''' like 1500 fits.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControltBox_FadeInMS() As TextBox
            Dim ctrl As New TextBox()
            tBox_FadeInMS = ctrl
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "tBox_FadeInMS"
            ctrl.Columns = 2
            ctrl.MaxLength = 4
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlcBox_FormBorder() As CheckBox
            Dim ctrl As New CheckBox()
            cBox_FormBorder = ctrl
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "cBox_FormBorder"
            Return ctrl
        End Function

        ''' <summary>
        ''' Created with no items; any options for the position list must be added outside this
        ''' method.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControldd_Position() As DropDownList
            Dim ctrl As New DropDownList()
            dd_Position = ctrl
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "dd_Position"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlcBox_TopMost() As CheckBox
            Dim ctrl As New CheckBox()
            cBox_TopMost = ctrl
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "cBox_TopMost"
            Return ctrl
        End Function

        ''' <summary>
        ''' Date picker for the message date limit; the hour and minute boxes built next complete
        ''' the time part.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlrDatePick_DateLimit() As Telerik.Web.UI.RadDatePicker
            Dim ctrl As New Telerik.Web.UI.RadDatePicker()
            rDatePick_DateLimit = ctrl
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "rDatePick_DateLimit"
            Return ctrl
        End Function

        ''' <summary>
        ''' Hour and minute boxes each allow at most two characters, so 23 and 59 fit and
        ''' three-digit entries are cut off by MaxLength.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControltBox_MessageDateLimitHour() As TextBox
            Dim ctrl As New TextBox()
            tBox_MessageDateLimitHour = ctrl
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "tBox_MessageDateLimitHour"
            ctrl.Columns = 1
            ctrl.MaxLength = 2
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControltBox_MessageDateLimitMinutes() As TextBox
            Dim ctrl As New TextBox()
            tBox_MessageDateLimitMinutes = ctrl
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "tBox_MessageDateLimitMinutes"
            ctrl.Columns = 1
            ctrl.MaxLength = 2
            Return ctrl
        End Function

        ''' <summary>
        ''' The image button is created with only an ID here; its image and click handling come from
        ''' elsewhere.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlbtn_Next() As ImageButton
            Dim ctrl As New ImageButton()
            btn_Next = ctrl
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "btn_Next"
            Return ctrl
        End Function

        ''' <summary>
        ''' Rich-text editor that fills its own table row at the bottom of the content.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlrEditor() As Telerik.Web.UI.RadEditor
            Dim ctrl As New Telerik.Web.UI.RadEditor()
            rEditor = ctrl
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "rEditor"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Sub __BuildControlContent1(ByVal __ctrl As Control)
            Dim parser As IParserAccessor = __ctrl
            ' First literal block comes from the string resource: offset 0, length 378. It carries
            ' the opening markup before the first label cell.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(0, 378, True))
            ' The eight label cells that follow form one header row; the second row repeats the
            ' same order of columns with the matching inputs.
            Dim labelWidth As Label = __BuildControllbl_Width()
            parser.AddParsedSubObject(labelWidth)
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                                <td>"))
            Dim labelHeight As Label = __BuildControllbl_Height()
            parser.AddParsedSubObject(labelHeight)
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                                <td>"))
            Dim labelModal As Label = __BuildControllbl_Modal()
            parser.AddParsedSubObject(labelModal)
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                                <td>"))
            Dim labelFadeIn As Label = __BuildControllbl_FadeInMS()
            parser.AddParsedSubObject(labelFadeIn)
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                                <td>"))
            Dim labelFormBorder As Label = __BuildControllbl_FormBorder()
            parser.AddParsedSubObject(labelFormBorder)
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                                <td>"))
            Dim labelPosition As Label = __BuildControllbl_Position()
            parser.AddParsedSubObject(labelPosition)
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                                <td>"))
            Dim labelTopMost As Label = __BuildControllbl_TopMost()
            parser.AddParsedSubObject(labelTopMost)
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                                <td>"))
            Dim labelDateLimit As Label = __BuildControllbl_MessageDateLimit()
            parser.AddParsedSubObject(labelDateLimit)
            ' Closes the header row and opens the input row. Any column added above needs a
            ' matching cell here, in the same position, to keep the two rows aligned.
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                            </tr>" & vbCrLf & "                            <tr>" & vbCrLf & "                                <td>"))
            Dim textWidth As TextBox = __BuildControltBox_Width()
            parser.AddParsedSubObject(textWidth)
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                                <td>"))
            Dim textHeight As TextBox = __BuildControltBox_Height()
            parser.AddParsedSubObject(textHeight)
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                                <td>"))
            Dim checkModal As CheckBox = __BuildControlcBox_Modal()
            parser.AddParsedSubObject(checkModal)
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                                <td>"))
            Dim textFadeIn As TextBox = __BuildControltBox_FadeInMS()
            parser.AddParsedSubObject(textFadeIn)
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                                <td>"))
            Dim checkFormBorder As CheckBox = __BuildControlcBox_FormBorder()
            parser.AddParsedSubObject(checkFormBorder)
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                                <td>"))
            Dim listPosition As DropDownList = __BuildControldd_Position()
            parser.AddParsedSubObject(listPosition)
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                                <td>"))
            Dim checkTopMost As CheckBox = __BuildControlcBox_TopMost()
            parser.AddParsedSubObject(checkTopMost)
            ' The date-limit cell holds a nested table so the date picker, hour box, colon and
            ' minute box sit side by side in one cell.
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                                <td>" & vbCrLf & "                                    <table cellpadding=""0"" cellspacing=""0"">" & vbCrLf & "                                        <tr>" & vbCrLf & "                                            <td>"))
            Dim datePicker As Telerik.Web.UI.RadDatePicker = __BuildControlrDatePick_DateLimit()
            parser.AddParsedSubObject(datePicker)
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                                            <td>"))
            Dim textHour As TextBox = __BuildControltBox_MessageDateLimitHour()
            parser.AddParsedSubObject(textHour)
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                                            <td>:</td>" & vbCrLf & "                                            <td>"))
            Dim textMinutes As TextBox = __BuildControltBox_MessageDateLimitMinutes()
            parser.AddParsedSubObject(textMinutes)
            ' Second resource block starts at offset 378, exactly where the first one of length
            ' 378 ended, and runs for 304 characters, up to offset 682. It holds the markup
            ' between the minute box and the next button.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(378, 304, True))
            Dim buttonNext As ImageButton = __BuildControlbtn_Next()
            parser.AddParsedSubObject(buttonNext)
            ' Closes the input table and its outer cell and row, then opens a new row and cell for
            ' the editor.
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                </tr>" & vbCrLf & "            </table>" & vbCrLf & "        </td>" & vbCrLf & "    </tr>" & vbCrLf & "    <tr>" & vbCrLf & "        <td>"))
            Dim editor As Telerik.Web.UI.RadEditor = __BuildControlrEditor()
            parser.AddParsedSubObject(editor)
            ' Closes the editor row and the outer table, ending the content template.
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "    </tr>" & vbCrLf & "</table>" & vbCrLf & vbCrLf))
        End Sub

        <DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ByVal __ctrl As editor_phone_params_messageeditor_aspx)
            ' The master page path must be set here, before the content template is registered
            ' against its placeholder.
            __ctrl.MasterPageFile = "~/editor/builder/mp_popup.master"
            InitializeCulture()
            ' The content is not built now. The delegate runs __BuildControlContent1 when the
            ' master page instantiates the cph_01 placeholder, and the factories fill the
            ' base-class fields at that point.
            AddContentTemplate("cph_01", New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControlContent1)))
            Dim parser As IParserAccessor = __ctrl
            ' Only literal line breaks are added to the page itself; all visible markup lives in
            ' the content template.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf))
        End Sub

        <DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            ' The resource pointer is set before the tree is built, so the resource-based literal
            ' blocks can read their offsets from it.
            Me.SetStringResourcePointer(__stringResource, 0)
            ' Builds the tree on this instance, then attaches the shared dependency list cached by
            ' the first constructor.
            __BuildControlTree(Me)
            AddWrappedFileDependencies(__fileDependencies)
        End Sub

        <DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            ' Returns a fixed constant, so every instance of this page type reports the same
            ' value.
            Return 1314619803
        End Function

        <DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
            ' Passes the request straight to the base class, which runs the full page life cycle,
            ' including FrameworkInitialize.
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
