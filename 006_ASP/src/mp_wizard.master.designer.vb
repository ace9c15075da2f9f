Option Strict On
Option Explicit On

Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Partial Public Class editor_builder_mp_wizard

    '''<summary>
    '''cph_01 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cph_01 As Global.System.Web.UI.WebControls.ContentPlaceHolder

    '''<summary>
    '''form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
End Class

Namespace ASP

    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class editor_builder_mp_wizard_master
        Inherits Global.editor_builder_mp_wizard

        Private _Template_cph_01 As ITemplate
        Private Shared _initialized As Boolean

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Sub New()
            MyBase.New()
            Me.AppRelativeVirtualPath = "~/editor/builder/mp_wizard.master"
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
        Private Function BuildControl_form1() As HtmlForm
            Dim ctrl As New HtmlForm()
            form1 = ctrl
            ctrl.ID = "form1"
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            Dim placeHolder As ContentPlaceHolder = BuildControl_cph_01()
            parser.AddParsedSubObject(placeHolder)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub BuildControlTree(ctrl As editor_builder_mp_wizard_master)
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
