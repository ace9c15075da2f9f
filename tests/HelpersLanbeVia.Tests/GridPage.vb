Imports System.Collections.Specialized
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.Hosting
Imports System.Web.UI
Imports System.Web.UI.HtmlControls

''' <summary>
''' A page holding one grid (ID rGrid), run through the ASP.NET page cycle: the test wires the grid's events as a
''' page's code-behind does; Run renders it for a GET, or for a postback of the previous render's form.
''' </summary>
Friend Class GridPage
    Inherits Page
    Public ReadOnly Grid As New Telerik.Web.UI.RadGrid With {.ID = "rGrid"}
    Public Html As String

    ''' <summary>The application root that a hosted ASP.NET domain would have (here the temp folder).</summary>
    Shared Sub New()
        AppDomain.CurrentDomain.SetData(".appPath", Path.GetTempPath())
        AppDomain.CurrentDomain.SetData(".appVPath", "/")
        AppDomain.CurrentDomain.SetData(".hostingVirtualPath", "/")
        AppDomain.CurrentDomain.SetData(".hostingInstallDir", Path.GetDirectoryName(GetType(Object).Assembly.Location))
    End Sub

    Protected Overrides Sub FrameworkInitialize()
        MyBase.FrameworkInitialize()
        Dim form As New HtmlForm With {.ID = "form1"}
        Controls.Add(form)
        form.Controls.Add(Grid)
    End Sub

    Protected Overrides Sub Render(writer As HtmlTextWriter)
        Using sw As New StringWriter
            MyBase.Render(New HtmlTextWriter(sw))
            Html = sw.ToString()
        End Using
        writer.Write(Html)
    End Sub

    ''' <summary>Runs the page; with a previous page, as a postback of its hidden fields plus the given fields.</summary>
    Public Function Run(Optional previous As GridPage = Nothing, Optional fields As NameValueCollection = Nothing) As GridPage
        Dim body As String = Nothing
        If previous IsNot Nothing Then
            Dim form As New NameValueCollection
            For Each m As Match In Regex.Matches(previous.Html, "<input type=""hidden"" name=""([^""]+)""[^>]*?value=""([^""]*)""")
                form(m.Groups(1).Value) = HttpUtility.HtmlDecode(m.Groups(2).Value)
            Next
            For Each key As String In If(fields, New NameValueCollection).AllKeys
                form(key) = fields(key)
            Next
            body = String.Join("&", form.AllKeys.Select(Function(k) HttpUtility.UrlEncode(k) & "=" & HttpUtility.UrlEncode(form(k))))
        End If
        Dim context As New HttpContext(New FormRequest(body))
        HttpContext.Current = context
        ProcessRequest(context)
        Return Me
    End Function

    ''' <summary>The row with this client ID, e.g. rGrid_mtv_i0 (data item 0).</summary>
    Public Function Row(clientID As String) As String
        Dim m As Match = Regex.Match(Html, "<tr id=""" & clientID & """.*?</tr>", RegexOptions.Singleline)
        Return If(m.Success, m.Value, Nothing)
    End Function

    ''' <summary>The cells (tag with attributes, then content) of a row without nested tables.</summary>
    Public Function Cells(clientID As String) As List(Of String())
        Return (From m As Match In Regex.Matches(Row(clientID), "(<t[dh][^>]*>)(.*?)</t[dh]>", RegexOptions.Singleline)
                Select New String() {m.Groups(1).Value, m.Groups(2).Value}).ToList()
    End Function
End Class

Friend Class FormRequest
    Inherits SimpleWorkerRequest
    Private ReadOnly _body As Byte()

    Public Sub New(body As String)
        MyBase.New("/", Path.GetTempPath(), "grid.aspx", "", TextWriter.Null)
        If body IsNot Nothing Then _body = Text.Encoding.UTF8.GetBytes(body)
    End Sub

    Public Overrides Function GetHttpVerbName() As String
        Return If(_body Is Nothing, "GET", "POST")
    End Function

    Public Overrides Function GetKnownRequestHeader(index As Integer) As String
        If _body IsNot Nothing AndAlso index = HeaderContentType Then Return "application/x-www-form-urlencoded"
        If _body IsNot Nothing AndAlso index = HeaderContentLength Then Return CStr(_body.Length)
        Return MyBase.GetKnownRequestHeader(index)
    End Function

    Public Overrides Function MapPath(virtualPath As String) As String
        Return Path.Combine(Path.GetTempPath(), virtualPath.TrimStart("/"c))
    End Function

    Public Overrides Function GetPreloadedEntityBody() As Byte()
        Return _body
    End Function

    Public Overrides Function IsEntireEntityBodyIsPreloaded() As Boolean
        Return True
    End Function
End Class
