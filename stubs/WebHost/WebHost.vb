' Stands in for IIS / xsp (Debian's xsp4 does not start on Mono 6.8): a small host that serves an ASP.NET site
' folder on a loopback address. Usage: mono site/bin/WebHost.exe SITE_FOLDER http://127.0.0.1:8080/NinjaAutoprovEditor/
' (the prefix's path is the application's virtual directory).
' The listener runs in the default domain; each request is handed, as plain data, to the ASP.NET application
' domain that ApplicationHost.CreateApplicationHost made for the site (this assembly also sits in SITE/bin).
Imports System.IO
Imports System.Net
Imports System.Web
Imports System.Web.Hosting

Public Module WebHost
    Public Sub Main(args As String())
        site = Path.GetFullPath(args(0))
        Dim prefix = If(args.Length > 1, args(1), "http://127.0.0.1:8080/")
        vdir = New Uri(prefix).AbsolutePath
        Dim listener As New HttpListener()
        listener.Prefixes.Add(prefix)
        listener.Start()
        Console.WriteLine("serving {0} on {1}", site, prefix)
        Do
            Threading.ThreadPool.QueueUserWorkItem(AddressOf Serve, listener.GetContext())
        Loop
    End Sub

    Private site, vdir As String, app As AppHost, appLock As New Object
    Private ReadOnly StaticTypes As New Dictionary(Of String, String) From {{".js", "application/javascript"}, {".css", "text/css"},
        {".png", "image/png"}, {".gif", "image/gif"}, {".jpg", "image/jpeg"}, {".ico", "image/x-icon"}}

    Private Sub Serve(state As Object)
        Dim ctx = CType(state, HttpListenerContext)
        Try
            Dim req = ctx.Request, body As Byte() = {}
            If req.HasEntityBody Then
                Using ms As New MemoryStream() : req.InputStream.CopyTo(ms) : body = ms.ToArray() : End Using
            End If
            ' Like IIS, static files are sent from disk without going through the ASP.NET pipeline.
            Dim file = Path.GetFullPath(Path.Combine(site, Uri.UnescapeDataString(req.Url.AbsolutePath).Substring(vdir.Length)))
            Dim ext = Path.GetExtension(file).ToLowerInvariant()
            If StaticTypes.ContainsKey(ext) AndAlso file.StartsWith(site) AndAlso IO.File.Exists(file) Then
                Dim bytes = IO.File.ReadAllBytes(file)
                ctx.Response.ContentType = StaticTypes(ext)
                ctx.Response.ContentLength64 = bytes.Length
                ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
                ctx.Response.Close()
                Return
            End If
            Dim headers As New List(Of String)
            For Each k As String In req.Headers.AllKeys : headers.Add(k) : headers.Add(req.Headers(k)) : Next
            Dim res As Reply = Nothing
            For attempt = 1 To 2 ' the application domain unloads itself on changes: make a new one then
                Dim host As AppHost
                SyncLock appLock
                    If app Is Nothing Then app = CType(ApplicationHost.CreateApplicationHost(GetType(AppHost), If(vdir = "/", vdir, vdir.TrimEnd("/"c)), site), AppHost)
                    host = app
                End SyncLock
                Try
                    res = host.Process(req.HttpMethod, req.Url.AbsolutePath, req.Url.Query.TrimStart("?"c), "HTTP/" & req.ProtocolVersion.ToString(),
                                       headers.ToArray(), body, req.RemoteEndPoint.Address.ToString(), req.RemoteEndPoint.Port, req.LocalEndPoint.Port)
                    Exit For
                Catch ex As AppDomainUnloadedException
                    SyncLock appLock
                        If app Is host Then app = Nothing
                    End SyncLock
                End Try
            Next
            ctx.Response.StatusCode = res.Status
            ctx.Response.StatusDescription = res.StatusText
            For i = 0 To res.Headers.Count - 2 Step 2
                Select Case res.Headers(i).ToLowerInvariant()
                    Case "content-length", "transfer-encoding", "connection", "keep-alive"
                    Case "content-type" : ctx.Response.ContentType = res.Headers(i + 1)
                    Case Else : ctx.Response.Headers.Add(res.Headers(i), res.Headers(i + 1))
                End Select
            Next
            ctx.Response.ContentLength64 = res.Body.Length
            ctx.Response.OutputStream.Write(res.Body, 0, res.Body.Length)
        Catch ex As Exception
            Console.Error.WriteLine(ex)
            Try : ctx.Response.StatusCode = 500 : Catch : End Try
        End Try
        Try : ctx.Response.Close() : Catch : End Try
    End Sub
End Module

<Serializable> Public Class Reply
    Public Status As Integer = 200, StatusText As String = "OK", Headers As New List(Of String), Body As Byte() = {}
End Class

''' <summary>Lives in the site's application domain and runs one request through HttpRuntime.</summary>
Public Class AppHost
    Inherits MarshalByRefObject
    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function

    Public Function Process(verb As String, path As String, query As String, protocol As String, headers As String(), body As Byte(),
                            remoteAddr As String, remotePort As Integer, localPort As Integer) As Reply
        Dim wr As New Worker With {.Verb = verb, .Path = path, .Query = query, .Protocol = protocol, .Body = body,
            .RemoteAddr = remoteAddr, .RemotePort = remotePort, .LocalPort = localPort}
        For i = 0 To headers.Length - 2 Step 2 : wr.InHeaders(headers(i)) = headers(i + 1) : Next
        HttpRuntime.ProcessRequest(wr)
        wr.Done.WaitOne()
        wr.Reply.Body = wr.Output.ToArray()
        Return wr.Reply
    End Function
End Class

Public Class Worker
    Inherits HttpWorkerRequest
    Public Verb, Path, Query, Protocol, RemoteAddr As String, Body As Byte(), RemotePort, LocalPort As Integer
    Public InHeaders As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Public Reply As New Reply, Output As New MemoryStream, Done As New Threading.ManualResetEvent(False)

    Public Overrides Function GetUriPath() As String
        Return Path
    End Function
    Public Overrides Function GetQueryString() As String
        Return Query
    End Function
    Public Overrides Function GetRawUrl() As String
        Return If(Query = "", Path, Path & "?" & Query)
    End Function
    Public Overrides Function GetHttpVerbName() As String
        Return Verb
    End Function
    Public Overrides Function GetHttpVersion() As String
        Return Protocol
    End Function
    Public Overrides Function GetRemoteAddress() As String
        Return RemoteAddr
    End Function
    Public Overrides Function GetRemotePort() As Integer
        Return RemotePort
    End Function
    Public Overrides Function GetLocalAddress() As String
        Return "127.0.0.1"
    End Function
    Public Overrides Function GetLocalPort() As Integer
        Return LocalPort
    End Function
    Public Overrides Function GetAppPath() As String
        Return HttpRuntime.AppDomainAppVirtualPath
    End Function
    Public Overrides Function GetAppPathTranslated() As String
        Return HttpRuntime.AppDomainAppPath
    End Function
    Public Overrides Function GetFilePath() As String
        Return Path
    End Function
    Public Overrides Function GetFilePathTranslated() As String
        Return MapPath(Path)
    End Function
    Public Overrides Function MapPath(virtualPath As String) As String
        Return IO.Path.Combine(HttpRuntime.AppDomainAppPath, VirtualPathUtility.ToAppRelative(virtualPath).TrimStart("~/".ToCharArray()).Replace("/"c, IO.Path.DirectorySeparatorChar))
    End Function
    Public Overrides Function GetKnownRequestHeader(index As Integer) As String
        Dim v As String = Nothing
        InHeaders.TryGetValue(GetKnownRequestHeaderName(index), v)
        Return v
    End Function
    Public Overrides Function GetUnknownRequestHeader(name As String) As String
        Dim v As String = Nothing
        InHeaders.TryGetValue(name, v)
        Return v
    End Function
    Public Overrides Function GetUnknownRequestHeaders() As String()()
        Return InHeaders.Where(Function(h) GetKnownRequestHeaderIndex(h.Key) < 0).Select(Function(h) New String() {h.Key, h.Value}).ToArray()
    End Function
    Public Overrides Function GetPreloadedEntityBody() As Byte()
        Return Body
    End Function
    Public Overrides Function IsEntireEntityBodyIsPreloaded() As Boolean
        Return True
    End Function

    Public Overrides Sub SendStatus(statusCode As Integer, statusDescription As String)
        Reply.Status = statusCode : Reply.StatusText = statusDescription
    End Sub
    Public Overrides Sub SendKnownResponseHeader(index As Integer, value As String)
        ' Mono adds the charset to text/html and text/plain only once a page has read Response.Charset: name the response's own.
        If index = HeaderContentType AndAlso (value = "text/html" OrElse value = "text/plain") AndAlso HttpContext.Current IsNot Nothing Then value &= "; charset=" & HttpContext.Current.Response.Charset
        SendUnknownResponseHeader(GetKnownResponseHeaderName(index), value)
    End Sub
    Public Overrides Sub SendUnknownResponseHeader(name As String, value As String)
        Reply.Headers.Add(name) : Reply.Headers.Add(value)
    End Sub
    Private closed As Boolean
    Public Overrides Sub SendResponseFromMemory(data As Byte(), length As Integer)
        If Not closed Then Output.Write(data, 0, length)
    End Sub
    Public Overrides Sub SendResponseFromFile(filename As String, offset As Long, length As Long)
        Using f = File.OpenRead(filename)
            If length < 0 Then length = f.Length - offset
            Dim buf(CInt(length) - 1) As Byte
            f.Seek(offset, SeekOrigin.Begin) : f.Read(buf, 0, buf.Length) : Output.Write(buf, 0, buf.Length)
        End Using
    End Sub
    Public Overrides Sub SendResponseFromFile(handle As IntPtr, offset As Long, length As Long)
        Throw New NotSupportedException()
    End Sub
    Public Overrides Sub FlushResponse(finalFlush As Boolean)
    End Sub
    Public Overrides Sub EndOfRequest()
        Done.Set()
    End Sub
    Public Overrides Sub CloseConnection() ' Response.Close() (nothing written after it goes out), or the runtime's error path
        closed = True
        Done.Set()
    End Sub
End Class
