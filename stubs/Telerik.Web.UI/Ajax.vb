' Stand-in for Telerik UI for ASP.NET AJAX (Telerik.Web.UI), which no package registry serves: the AJAX manager,
' loading panel and popup windows, written from this program's calls only. Requests are plain postbacks; the
' client functions the pages' scripts call come from StandIn.js, which every control here registers.
Imports System.Collections.ObjectModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Telerik.Web.UI

    ''' <summary>Registers StandIn.js once per page and a control's startup line.</summary>
    Friend Module ClientScripts
        Private _script As String

        Friend Sub Register(control As Control, startup As String)
            If _script Is Nothing Then
                Using reader As New IO.StreamReader(GetType(ClientScripts).Assembly.GetManifestResourceStream("Telerik.Web.UI.StandIn.js"))
                    _script = reader.ReadToEnd()
                End Using
            End If
            Dim cs As ClientScriptManager = control.Page.ClientScript
            cs.RegisterClientScriptBlock(GetType(ClientScripts), "StandIn.js", _script, True)
            cs.RegisterStartupScript(GetType(ClientScripts), control.ClientID, startup, True)
        End Sub
    End Module

    Public Class AjaxRequestEventArgs
        Inherits EventArgs
        Public ReadOnly Property Argument As String
        Public Sub New(argument As String)
            Me.Argument = argument
        End Sub
    End Class

    ''' <summary>Accepted; with plain postbacks every control updates.</summary>
    Public Class AjaxSettingsCollection
        Public Sub AddAjaxSetting(ajaxifiedControl As Control, updatedControl As Control)
        End Sub
        Public Sub AddAjaxSetting(ajaxifiedControl As Control, updatedControl As Control, loadingPanel As RadAjaxLoadingPanel)
        End Sub
    End Class

    Public Class AjaxClientEvents
        Public Property OnRequestStart As String = ""
        Public Property OnResponseEnd As String = ""
    End Class

    ''' <summary>$find(clientID).ajaxRequest(argument) posts the page back and raises AjaxRequest with the argument.</summary>
    Public Class RadAjaxManager
        Inherits Control
        Implements IPostBackEventHandler

        Public Event AjaxRequest(sender As Object, e As AjaxRequestEventArgs)
        Public ReadOnly Property AjaxSettings As New AjaxSettingsCollection
        Public ReadOnly Property ClientEvents As New AjaxClientEvents

        Protected Overrides Sub OnPreRender(e As EventArgs)
            MyBase.OnPreRender(e)
            Page.ClientScript.GetPostBackEventReference(Me, "")
            ClientScripts.Register(Me, String.Format("TelerikStandIn.ajax('{0}', '{1}');", ClientID, UniqueID))
        End Sub

        Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            RaiseEvent AjaxRequest(Me, New AjaxRequestEventArgs(eventArgument))
        End Sub
    End Class

    ''' <summary>Its content stays hidden: with plain postbacks there is no partial request to wait for.</summary>
    Public Class RadAjaxLoadingPanel
        Inherits Panel
        Public Property EnableEmbeddedSkins As Boolean = True
        Public Property Skin As String = ""
        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            MyBase.AddAttributesToRender(writer)
            writer.AddStyleAttribute(HtmlTextWriterStyle.Display, "none")
        End Sub
    End Class

    <Flags>
    Public Enum WindowBehaviors
        None = 0
        Close = 1
        Reload = 2
    End Enum

    Public Enum WindowAnimation
        None
    End Enum

    ''' <summary>A popup window: a fixed frame with a title bar and an iframe, built on the client (StandIn.js).</summary>
    Public Class RadWindow
        Inherits Control
        Public Property DestroyOnClose As Boolean
        Public Property ReloadOnShow As Boolean
        Public Property VisibleOnPageLoad As Boolean
        Public Property Modal As Boolean
        Public Property ShowContentDuringLoad As Boolean = True
        Public Property VisibleStatusbar As Boolean = True
        Public Property Animation As WindowAnimation
        Public Property Behaviors As WindowBehaviors = WindowBehaviors.Close
        Public Property EnableEmbeddedSkins As Boolean = True
        Public Property Skin As String = ""
        ''' <summary>Name of a client function called as f(window, eventArgs) before the window closes.</summary>
        Public Property OnClientBeforeClose As String = ""

        ''' <summary>Shows the text in a browser alert when the current page is rendered.</summary>
        Public Sub Alert(text As String)
            Dim page As Page = TryCast(HttpContext.Current.CurrentHandler, Page)
            If page IsNot Nothing Then page.ClientScript.RegisterStartupScript(GetType(RadWindow), "alert", "alert('" & HttpUtility.JavaScriptStringEncode(text) & "');", True)
        End Sub

        Friend Function ClientOptions() As String
            Return String.Format("{{id:'{0}', modal:{1}, onBeforeClose:'{2}'}}", ClientID, Modal.ToString().ToLower(), OnClientBeforeClose)
        End Function
    End Class

    Public Class RadWindowCollection
        Inherits Collection(Of RadWindow)
        Private ReadOnly _manager As RadWindowManager
        Friend Sub New(manager As RadWindowManager)
            _manager = manager
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As RadWindow)
            MyBase.InsertItem(index, item)
            _manager.Controls.Add(item)
        End Sub
    End Class

    ''' <summary>GetRadWindowManager() on the client returns this manager with its windows.</summary>
    Public Class RadWindowManager
        Inherits Control
        Public ReadOnly Property Windows As RadWindowCollection
        Public Sub New()
            Windows = New RadWindowCollection(Me)
        End Sub
        Protected Overrides Sub OnPreRender(e As EventArgs)
            MyBase.OnPreRender(e)
            ClientScripts.Register(Me, String.Format("TelerikStandIn.manager('{0}', [{1}]);", ClientID,
                                   String.Join(", ", Windows.Select(Function(w) w.ClientOptions()))))
        End Sub
    End Class
End Namespace
