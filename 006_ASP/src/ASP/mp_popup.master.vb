Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Namespace ASP
Public Class editor_builder_mp_popup_master
    Inherits Global.editor_builder_mp_popup

    Private templateCph01 As ITemplate
    ''' <summary>
    ''' Shared across every instance of the class: the first constructor call sets it to True and it
    ''' stays True afterwards.
    ''' </summary>
    Private Shared initialized As Boolean

    ''' <summary>
    ''' Registering "cph_01" in ContentPlaceHolders lets a content page supply a Content block with
    ''' that ID. The relative path ties this class to its .master file.
    ''' </summary>
    Public Sub New()
        Me.AppRelativeVirtualPath = "~/editor/builder/mp_popup.master"
        If Not initialized Then
            initialized = True
        End If
        ContentPlaceHolders.Add("cph_01")
    End Sub

    ''' <summary>
    ''' TemplateInstance.Single means the controls in the cph_01 template are instantiated once, so
    ''' they can be reached directly rather than through repeated template containers.
    ''' </summary>
    <TemplateContainer(GetType(MasterPage))>
    <TemplateInstance(TemplateInstance.Single)>
    Public Overridable Property Template_cph_01() As ITemplate
        Get
            Return templateCph01
        End Get
        Set(value As ITemplate)
            templateCph01 = value
        End Set
    End Property

    Private Function BuildControlTitle() As HtmlTitle
        Dim title As New HtmlTitle()
        Return title
    End Function

    Private Function BuildControlHead() As HtmlHead
        ' The string argument is the tag name that the head control renders.
        Dim head As New HtmlHead("head")
        Dim title As HtmlTitle = BuildControlTitle()
        Dim parser As IParserAccessor = head
        ' Adding the empty title through IParserAccessor places it inside the head, so a title set
        ' later on the page has an element to render into.
        parser.AddParsedSubObject(title)
        Return head
    End Function

    Private Function BuildControlSm() As ScriptManager
        Dim control As New ScriptManager()
        ' Each BuildControl function stores its new control in the matching field before
        ' returning. This lets the code-behind use sm, hid_update and the others once
        ' FrameworkInitialize has run.
        sm = control
        control.ID = "sm"
        Return control
    End Function

    Private Function BuildControlHidUpdate() As HiddenField
        Dim control As New HiddenField()
        hid_update = control
        control.ID = "hid_update"
        Return control
    End Function

    Private Function BuildControlHidAjaxRequestArgs() As HiddenField
        Dim control As New HiddenField()
        hid_AjaxRequestArgs = control
        control.ID = "hid_AjaxRequestArgs"
        Return control
    End Function

    Private Function BuildControlRAjaxManager() As Telerik.Web.UI.RadAjaxManager
        Dim control As New Telerik.Web.UI.RadAjaxManager()
        rAjaxManager = control
        ' Any skin from the page's stylesheet theme is applied before the ID is set, matching the
        ' order used for each of the ajax controls below.
        control.ApplyStyleSheetSkin(Me.Page)
        control.ID = "rAjaxManager"
        Return control
    End Function

    Private Function BuildControlRAjaxLoadPanel() As Telerik.Web.UI.RadAjaxLoadingPanel
        Dim control As New Telerik.Web.UI.RadAjaxLoadingPanel()
        rAjaxLoadPanel = control
        control.ApplyStyleSheetSkin(Me.Page)
        control.ID = "rAjaxLoadPanel"
        Return control
    End Function

    Private Function BuildControlRAjaxLoadPanelSmall() As Telerik.Web.UI.RadAjaxLoadingPanel
        Dim control As New Telerik.Web.UI.RadAjaxLoadingPanel()
        rAjaxLoadPanelSmall = control
        control.ApplyStyleSheetSkin(Me.Page)
        control.ID = "rAjaxLoadPanelSmall"
        Return control
    End Function

    Private Function BuildControlRWinManager() As Telerik.Web.UI.RadWindowManager
        Dim control As New Telerik.Web.UI.RadWindowManager()
        rWinManager = control
        control.ApplyStyleSheetSkin(Me.Page)
        control.ID = "rWinManager"
        Return control
    End Function

    Private Function BuildControlCph01() As ContentPlaceHolder
        Dim control As New ContentPlaceHolder()
        cph_01 = control
        control.ID = "cph_01"
        ' ContentTemplates holds the content page's templates keyed by placeholder ID. If the
        ' content page gives nothing for cph_01, the lookup yields Nothing and the placeholder
        ' renders empty. If ContentTemplates itself is Nothing, any template assigned through the
        ' property is kept.
        If ContentTemplates IsNot Nothing Then
            templateCph01 = DirectCast(ContentTemplates("cph_01"), ITemplate)
        End If
        If templateCph01 IsNot Nothing Then
            ' The content page's controls become children of this placeholder, so they render
            ' inside div_master.
            templateCph01.InstantiateIn(control)
        End If
        Return control
    End Function

    Private Function BuildControlForm1() As HtmlForm
        Dim form As New HtmlForm()
        form1 = form
        form.ID = "form1"
        Dim scriptManagerControl As ScriptManager
        Dim hidUpdate, hidAjaxRequestArgs As HiddenField
        Dim ajaxManager As Telerik.Web.UI.RadAjaxManager
        Dim loadPanel, loadPanelSmall As Telerik.Web.UI.RadAjaxLoadingPanel
        Dim winManager As Telerik.Web.UI.RadWindowManager
        Dim placeHolder As ContentPlaceHolder
        Dim parser As IParserAccessor = form
        ' Whitespace literals reproduce the markup's line breaks and indentation. Children render
        ' in the order they are added, so this sequence fixes the page layout.
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
        scriptManagerControl = BuildControlSm()
        ' The ScriptManager goes in ahead of the ajax managers and panels added after it.
        parser.AddParsedSubObject(scriptManagerControl)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
        hidUpdate = BuildControlHidUpdate()
        parser.AddParsedSubObject(hidUpdate)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
        hidAjaxRequestArgs = BuildControlHidAjaxRequestArgs()
        parser.AddParsedSubObject(hidAjaxRequestArgs)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
        ajaxManager = BuildControlRAjaxManager()
        parser.AddParsedSubObject(ajaxManager)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
        loadPanel = BuildControlRAjaxLoadPanel()
        parser.AddParsedSubObject(loadPanel)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
        loadPanelSmall = BuildControlRAjaxLoadPanelSmall()
        parser.AddParsedSubObject(loadPanelSmall)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
        winManager = BuildControlRWinManager()
        parser.AddParsedSubObject(winManager)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        <div id=""div_master"" style=""padding:10px;"">" & vbCrLf & "            "))
        placeHolder = BuildControlCph01()
        parser.AddParsedSubObject(placeHolder)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        </div>" & vbCrLf & "    "))
        Return form
    End Function

    ''' <summary>
    ''' ctrl is the master itself. The literals carry the doctype and the html and body tags, so the
    ''' head and form sit inside one complete document.
    ''' </summary>
    Private Sub BuildControlTree(ctrl As editor_builder_mp_popup_master)
        Dim head As HtmlHead
        Dim form As HtmlForm
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html>" & vbCrLf & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"" >" & vbCrLf))
        head = BuildControlHead()
        parser.AddParsedSubObject(head)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<body>" & vbCrLf & "    "))
        form = BuildControlForm1()
        parser.AddParsedSubObject(form)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf))
    End Sub

    ' The code-behind wires its handlers with Handles; automatic wiring would run them twice.
    Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
        Get
            Return False
        End Get
    End Property

    Protected Overrides Sub FrameworkInitialize()
        ' The base initialization runs first, then the tree is built, so every field refers to a
        ' live control before later page events fire.
        MyBase.FrameworkInitialize()
        BuildControlTree(Me)
    End Sub

End Class
End Namespace
