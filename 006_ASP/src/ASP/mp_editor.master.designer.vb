Option Strict On
Option Explicit On

Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Namespace ASP

    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class editor_builder_mp_editor_master
        Inherits Global.editor_builder_mp_editor

        Private _Template_cph_01 As ITemplate
        Private Shared _initialized As Boolean

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Sub New()
            MyBase.New()
            Me.AppRelativeVirtualPath = "~/editor/builder/mp_editor.master"
            If Not _initialized Then
                _initialized = True
            End If
            ContentPlaceHolders.Add("cph_01")
        End Sub

        <System.Web.UI.TemplateInstanceAttribute(System.Web.UI.TemplateInstance.Single)>
        <System.Web.UI.TemplateContainer(GetType(System.Web.UI.MasterPage))>
        Public Overridable Property Template_cph_01() As ITemplate
            Get
                Return _Template_cph_01
            End Get
            Set(value As ITemplate)
                _Template_cph_01 = value
            End Set
        End Property

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildControl_title() As HtmlTitle
            Dim ctrl As New HtmlTitle()
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildControl_head() As HtmlHead
            Dim ctrl As New HtmlHead("head")
            Dim title As HtmlTitle = BuildControl_title()
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(title)
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildControl_hid_AjaxRequestArgs() As HiddenField
            Dim ctrl As New HiddenField()
            hid_AjaxRequestArgs = ctrl
            ctrl.ID = "hid_AjaxRequestArgs"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildControl_hid_AlphaIndex() As HiddenField
            Dim ctrl As New HiddenField()
            hid_AlphaIndex = ctrl
            ctrl.ID = "hid_AlphaIndex"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildControl_sm() As ScriptManager
            Dim ctrl As New ScriptManager()
            sm = ctrl
            ctrl.ID = "sm"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildControl_rAjaxManager() As Telerik.Web.UI.RadAjaxManager
            Dim ctrl As New Telerik.Web.UI.RadAjaxManager()
            rAjaxManager = ctrl
            ctrl.ApplyStyleSheetSkin(Me.Page)
            ctrl.ID = "rAjaxManager"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildControl_rAjaxLoadPanel() As Telerik.Web.UI.RadAjaxLoadingPanel
            Dim ctrl As New Telerik.Web.UI.RadAjaxLoadingPanel()
            rAjaxLoadPanel = ctrl
            ctrl.ApplyStyleSheetSkin(Me.Page)
            ctrl.ID = "rAjaxLoadPanel"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildControl_rAjaxLoadPanelSmall() As Telerik.Web.UI.RadAjaxLoadingPanel
            Dim ctrl As New Telerik.Web.UI.RadAjaxLoadingPanel()
            rAjaxLoadPanelSmall = ctrl
            ctrl.ApplyStyleSheetSkin(Me.Page)
            ctrl.ID = "rAjaxLoadPanelSmall"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildControl_rWinManager() As Telerik.Web.UI.RadWindowManager
            Dim ctrl As New Telerik.Web.UI.RadWindowManager()
            rWinManager = ctrl
            ctrl.ApplyStyleSheetSkin(Me.Page)
            ctrl.ID = "rWinManager"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildControl_div_topBanner() As HtmlGenericControl
            Dim ctrl As New HtmlGenericControl("div")
            div_topBanner = ctrl
            ctrl.ID = "div_topBanner"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildControl_div_pageTitle() As HtmlGenericControl
            Dim ctrl As New HtmlGenericControl("div")
            div_pageTitle = ctrl
            ctrl.ID = "div_pageTitle"
            CType(ctrl, IAttributeAccessor).SetAttribute("class", "lbl_pageTitle")
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(New LiteralControl("&nbsp;"))
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildControl_cph_01() As ContentPlaceHolder
            Dim ctrl As New ContentPlaceHolder()
            cph_01 = ctrl
            ctrl.ID = "cph_01"
            If ContentTemplates IsNot Nothing Then
                _Template_cph_01 = CType(ContentTemplates("cph_01"), ITemplate)
            End If
            If _Template_cph_01 IsNot Nothing Then
                _Template_cph_01.InstantiateIn(ctrl)
            End If
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildControl_div_serverInfo() As HtmlGenericControl
            Dim ctrl As New HtmlGenericControl("div")
            div_serverInfo = ctrl
            ctrl.ID = "div_serverInfo"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildControl_div_autoReloader() As HtmlGenericControl
            Dim ctrl As New HtmlGenericControl("div")
            div_autoReloader = ctrl
            ctrl.ID = "div_autoReloader"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildControl_form1() As HtmlForm
            Dim ctrl As New HtmlForm()
            form1 = ctrl
            ctrl.ID = "form1"
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            Dim ajaxRequestArgs As HiddenField = BuildControl_hid_AjaxRequestArgs()
            parser.AddParsedSubObject(ajaxRequestArgs)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            Dim alphaIndex As HiddenField = BuildControl_hid_AlphaIndex()
            parser.AddParsedSubObject(alphaIndex)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            Dim scriptMgr As ScriptManager = BuildControl_sm()
            parser.AddParsedSubObject(scriptMgr)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            Dim ajaxManager As Telerik.Web.UI.RadAjaxManager = BuildControl_rAjaxManager()
            parser.AddParsedSubObject(ajaxManager)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            Dim loadPanel As Telerik.Web.UI.RadAjaxLoadingPanel = BuildControl_rAjaxLoadPanel()
            parser.AddParsedSubObject(loadPanel)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            Dim loadPanelSmall As Telerik.Web.UI.RadAjaxLoadingPanel = BuildControl_rAjaxLoadPanelSmall()
            parser.AddParsedSubObject(loadPanelSmall)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            Dim winManager As Telerik.Web.UI.RadWindowManager = BuildControl_rWinManager()
            parser.AddParsedSubObject(winManager)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        " & vbCrLf & "        "))
            Dim topBanner As HtmlGenericControl = BuildControl_div_topBanner()
            parser.AddParsedSubObject(topBanner)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        " & vbCrLf & "        "))
            Dim pageTitle As HtmlGenericControl = BuildControl_div_pageTitle()
            parser.AddParsedSubObject(pageTitle)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        <div id=""div_master"" style=""padding:10px;"">" & vbCrLf & "            "))
            Dim placeHolder As ContentPlaceHolder = BuildControl_cph_01()
            parser.AddParsedSubObject(placeHolder)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        </div>" & vbCrLf & "        "))
            Dim serverInfo As HtmlGenericControl = BuildControl_div_serverInfo()
            parser.AddParsedSubObject(serverInfo)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            Dim autoReloader As HtmlGenericControl = BuildControl_div_autoReloader()
            parser.AddParsedSubObject(autoReloader)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub BuildControlTree(ctrl As editor_builder_mp_editor_master)
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html>" & vbCrLf & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"" >" & vbCrLf))
            Dim head As HtmlHead = BuildControl_head()
            parser.AddParsedSubObject(head)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<body>" & vbCrLf & "    "))
            Dim form As HtmlForm = BuildControl_form1()
            parser.AddParsedSubObject(form)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf))
        End Sub

        ' The code-behind wires its handlers with Handles; automatic wiring would run them twice.
        Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
            Get
                Return False
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            BuildControlTree(Me)
        End Sub
    End Class
End Namespace
