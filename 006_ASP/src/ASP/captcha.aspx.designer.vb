Option Explicit On


Namespace ASP
Public Class editor_builder_captcha_aspx
    Inherits Global.editor_builder_captcha

    Private Shared initialized As Boolean
    Private Shared fileDependencies As Object

    Public Sub New()
        Me.AppRelativeVirtualPath = "~/editor/builder/captcha.aspx"
        If Not initialized Then
            Dim dependencies(1) As String
            dependencies(0) = "~/editor/builder/captcha.aspx"
            dependencies(1) = "~/editor/builder/captcha.aspx.vb"
            fileDependencies = GetWrappedFileDependencies(dependencies)
            initialized = True
        End If
        Server.ScriptTimeout = 30000000
    End Sub

    Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
        Get
            Return False
        End Get
    End Property

    Private Sub BuildControlTree(ctrl As editor_builder_captcha_aspx)
        InitializeCulture()
    End Sub

    Protected Overrides Sub FrameworkInitialize()
        MyBase.FrameworkInitialize()
        BuildControlTree(Me)
        AddWrappedFileDependencies(fileDependencies)
    End Sub

    Public Overrides Function GetTypeHashCode() As Integer
        Return 5381
    End Function

    Public Overrides Sub ProcessRequest(context As System.Web.HttpContext)
        MyBase.ProcessRequest(context)
    End Sub

End Class
End Namespace
