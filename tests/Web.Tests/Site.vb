Imports System.Collections.Specialized
Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports MySqlConnector
Imports Xunit

''' <summary>
''' Runs the assembled site (./build.sh build makes site/) as the README starts it: a copy of site/ with its own
''' data folder, config.ini and MariaDB database, served by the host on a free loopback port.
''' </summary>
Public Class SiteFixture
    Implements IDisposable

    Private Shared counter As Integer
    Public ReadOnly Root As String
    Public ReadOnly BaseUrl As String
    Public ReadOnly DataFolder As String
    Public ReadOnly Database As String
    Private ReadOnly work As String
    Private ReadOnly host As Process
    Private ReadOnly db As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Public Sub New()
        Me.New(True)
    End Sub

    ''' <param name="withDatabase">False: config.ini defines no database (the wizard's start).</param>
    Friend Sub New(withDatabase As Boolean)
        Dim cs = If(Environment.GetEnvironmentVariable("AUTOPROV_TEST_MYSQL"), "Host=127.0.0.1;Port=3306;User=autoprov;Pwd=autoprov")
        For Each part In cs.Split(";"c)
            Dim kv = part.Split({"="c}, 2)
            If kv.Length = 2 Then db(kv(0).Trim()) = kv(1).Trim()
        Next
        Root = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(Root, "Autoprov.slnx"))
            Root = Path.GetDirectoryName(Root.TrimEnd("/"c))
        Loop
        Dim n = Threading.Interlocked.Increment(counter)
        Database = String.Format("autoprov_webtest_{0}_{1}", Process.GetCurrentProcess().Id, n)
        work = Path.Combine(Path.GetTempPath(), Database)
        DataFolder = Path.Combine(work, "data") & "/"
        Directory.CreateDirectory(DataFolder)
        Run("cp", "-a """ & Path.Combine(Root, "site") & """ """ & work & "/site""")

        Dim webConfig = Path.Combine(work, "site", "web.config")
        Dim doc As New Xml.XmlDocument
        doc.Load(webConfig)
        Dim setting = CType(doc.SelectSingleNode("/configuration/appSettings/add[@key='NinjaAutoprovAppData']"), Xml.XmlElement)
        setting.SetAttribute("value", DataFolder)
        doc.Save(webConfig)

        Run("", "DROP DATABASE IF EXISTS " & Database, {})
        Run("", "CREATE DATABASE " & Database, {})
        Dim connections = ""
        If withDatabase Then
            connections = String.Format("<db_connections><db_connection><index>0</index><id /><type>0</type><connection_string>" &
                "provider=MySQL; Host={0}; Port={1}; Database={2}; User={3}; Pwd={4}; Connect Timeout=30; Pooling=false" &
                "</connection_string></db_connection></db_connections>", db("Host"), db("Port"), Database, db("User"), db("Pwd"))
        End If
        File.WriteAllText(Path.Combine(DataFolder, "config.ini"), "<?xml version=""1.0"" encoding=""utf-8""?><NinjaAutoprov>" & connections & "</NinjaAutoprov>")

        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        BaseUrl = String.Format("http://127.0.0.1:{0}/NinjaAutoprovEditor/", port)
        Dim psi As New ProcessStartInfo("mono", "bin/WebHost.exe . " & BaseUrl) With {
            .WorkingDirectory = Path.Combine(work, "site"), .UseShellExecute = False,
            .RedirectStandardOutput = True, .RedirectStandardError = True}
        host = Process.Start(psi)
        Dim log As New StringBuilder
        Dim append As DataReceivedEventHandler = Sub(s, e)
                                                     SyncLock log
                                                         log.AppendLine(e.Data)
                                                     End SyncLock
                                                 End Sub
        AddHandler host.OutputDataReceived, append
        AddHandler host.ErrorDataReceived, append
        host.BeginOutputReadLine()
        host.BeginErrorReadLine()
        Dim deadline = DateTime.Now.AddSeconds(90)
        Do
            Try
                Using c As New TcpClient("127.0.0.1", port)
                End Using
                Exit Do
            Catch ex As SocketException
                If host.HasExited OrElse DateTime.Now > deadline Then Throw New Exception("host did not start: " & log.ToString())
                Threading.Thread.Sleep(300)
            End Try
        Loop
    End Sub

    ''' <summary>Runs SQL in this site's database, values bound as @p0, @p1, ...; returns the rows, tab-separated.</summary>
    Public Function Sql(query As String, ParamArray values As Object()) As String()
        Return Run(Database, query, values)
    End Function

    ''' <summary>
    ''' Begins behind the licence check: runs on this site's database (from its config.ini) the program's own schema
    ''' check that a licensed start runs (Global: CheckDbTables with the licence's UseInternRequest). Makes no licence.
    ''' </summary>
    Public Sub CheckDbTablesAsLicensedStart()
        AppDomain.CurrentDomain.SetData(".appPath", Path.Combine(work, "site") & "/")
        Web.HttpContext.Current = New Web.HttpContext(New Web.Hosting.SimpleWorkerRequest("/", work, "default.aspx", "", TextWriter.Null))
        Web.HttpContext.Current.Application.Set(HelpersBrileVia.SQL2.appVars_dbConnections,
            HelpersBrileVia.SQL2.ReadDbConnections(Path.Combine(DataFolder, "config.ini"), "NinjaAutoprov", Nothing))
        HelpersAutoprov.Queries.CheckDB.CheckDbTables(HelpersAutoprov.XLicense.Enums.ServerType.Master, True)
    End Sub

    Public Function Scalar(query As String, ParamArray values As Object()) As String
        Dim rows = Sql(query, values)
        Return If(rows.Length = 0, Nothing, rows(0).Split(ControlChars.Tab)(0))
    End Function

    ''' <summary>Runs SQL through MySqlConnector; each cell as the mysql client shows it (NULL, dates as yyyy-MM-dd HH:mm:ss).</summary>
    Private Function Run(database As String, query As String, values As Object()) As String()
        Dim cs = String.Format("Server={0};Port={1};User ID={2};Password={3};Database={4};GuidFormat=None;TreatTinyAsBoolean=false;" &
                               "ConvertZeroDateTime=true;AllowUserVariables=true", db("Host"), db("Port"), db("User"), db("Pwd"), database)
        Dim rows As New List(Of String)
        Using conn As New MySqlConnection(cs), cmd As New MySqlCommand(query, conn)
            conn.Open()
            For i = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Using r = cmd.ExecuteReader()
                Do
                    While r.Read()
                        Dim cells(r.FieldCount - 1) As String
                        For c = 0 To r.FieldCount - 1
                            Dim v = r.GetValue(c)
                            cells(c) = If(TypeOf v Is DBNull, "NULL", If(TypeOf v Is DateTime, CDate(v).ToString("yyyy-MM-dd HH:mm:ss"),
                                       If(TypeOf v Is Byte(), Encoding.UTF8.GetString(CType(v, Byte())), Convert.ToString(v, Globalization.CultureInfo.InvariantCulture))))
                        Next
                        rows.Add(String.Join(ControlChars.Tab, cells))
                    End While
                Loop While r.NextResult()
            End Using
        End Using
        Return rows.ToArray()
    End Function

    Private Shared Function Run(file As String, args As String) As String
        Dim psi As New ProcessStartInfo(file, args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using p = Process.Start(psi)
            Dim err = p.StandardError.ReadToEndAsync()
            Dim out = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New Exception(file & " " & args & ": " & err.Result)
            Return out
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            If Not host.HasExited Then host.Kill()
            host.WaitForExit(5000)
        Catch
        End Try
        Try
            Run("", "DROP DATABASE IF EXISTS " & Database, {})
            Directory.Delete(work, True)
        Catch
        End Try
    End Sub
End Class

<CollectionDefinition("site")>
Public Class SiteCollection
    Implements ICollectionFixture(Of SiteFixture)
End Class

''' <summary>One answer of the site, after redirects.</summary>
Public Class Resp
    Public Status As Integer
    Public Url As String
    Public ContentType As String
    Public Headers As WebHeaderCollection
    Public Bytes As Byte()

    Public ReadOnly Property Body As String
        Get
            Return Encoding.UTF8.GetString(Bytes)
        End Get
    End Property

    ''' <summary>The form's fields as a browser posts them: inputs (no buttons), checked boxes, selects (a multiple one only
    ''' with an option selected), text areas (their line breaks as CR LF).</summary>
    Public Function Fields() As NameValueCollection
        Dim result As New NameValueCollection
        Dim html = Body
        For Each m As Match In Regex.Matches(html, "<input\b[^>]*>", RegexOptions.IgnoreCase)
            Dim name = Attr(m.Value, "name"), type = If(Attr(m.Value, "type"), "text").ToLowerInvariant()
            If name Is Nothing OrElse {"submit", "image", "button", "file", "reset"}.Contains(type) Then Continue For
            If (type = "checkbox" OrElse type = "radio") AndAlso Not Regex.IsMatch(m.Value, "\bchecked\b", RegexOptions.IgnoreCase) Then Continue For
            result(name) = If(Attr(m.Value, "value"), If(type = "checkbox" OrElse type = "radio", "on", ""))
        Next
        For Each m As Match In Regex.Matches(html, "<select\b([^>]*)>(.*?)</select>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim name = Attr("<x " & m.Groups(1).Value & ">", "name")
            If name Is Nothing Then Continue For
            Dim options = Regex.Matches(m.Groups(2).Value, "<option\b([^>]*)>(.*?)</option>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim chosen As Match = Nothing
            For Each o As Match In options
                If chosen Is Nothing AndAlso Not Regex.IsMatch(m.Groups(1).Value, "\bmultiple\b", RegexOptions.IgnoreCase) Then chosen = o
                If Regex.IsMatch(o.Groups(1).Value, "\bselected\b", RegexOptions.IgnoreCase) Then
                    chosen = o
                    Exit For
                End If
            Next
            If chosen IsNot Nothing Then result(name) = If(Attr("<x " & chosen.Groups(1).Value & ">", "value"), WebUtility.HtmlDecode(chosen.Groups(2).Value))
        Next
        For Each m As Match In Regex.Matches(html, "<textarea\b([^>]*)>(.*?)</textarea>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim name = Attr("<x " & m.Groups(1).Value & ">", "name")
            If name IsNot Nothing Then result(name) = Regex.Replace(WebUtility.HtmlDecode(m.Groups(2).Value), "^\r?\n", "").Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf)
        Next
        Return result
    End Function

    ''' <summary>The full name of the form element whose name is shortName or ends with "$" + shortName.</summary>
    Public Function FullName(shortName As String) As String
        For Each m As Match In Regex.Matches(Body, "\bname=""([^""]+)""", RegexOptions.IgnoreCase)
            Dim n = WebUtility.HtmlDecode(m.Groups(1).Value)
            If n = shortName OrElse n.EndsWith("$" & shortName) Then Return n
        Next
        Return shortName
    End Function

    Public Function Action() As String
        Dim m = Regex.Match(Body, "<form\b[^>]*>", RegexOptions.IgnoreCase)
        Dim a = If(m.Success, Attr(m.Value, "action"), Nothing)
        Return If(String.IsNullOrEmpty(a), Url, New Uri(New Uri(Url), a).ToString())
    End Function

    Friend Shared Function Attr(tag As String, name As String) As String
        Dim m = Regex.Match(tag, "\b" & name & "\s*=\s*(""([^""]*)""|'([^']*)')", RegexOptions.IgnoreCase)
        If Not m.Success Then Return Nothing
        Return WebUtility.HtmlDecode(If(m.Groups(2).Success, m.Groups(2).Value, m.Groups(3).Value))
    End Function
End Class

''' <summary>A browser session (cookies) against a SiteFixture.</summary>
Public Class WebSession
    Private ReadOnly site As SiteFixture
    Private ReadOnly cookies As New CookieContainer

    Public Sub New(site As SiteFixture)
        Me.site = site
    End Sub

    Public Function [Get](path As String) As Resp
        Return Send("GET", New Uri(New Uri(site.BaseUrl), path).ToString(), Nothing, Nothing)
    End Function

    Public Function Post(url As String, fields As NameValueCollection) As Resp
        Dim body As New StringBuilder
        For Each key As String In fields.Keys
            If body.Length > 0 Then body.Append("&")
            body.Append(Uri.EscapeDataString(key)).Append("=").Append(Uri.EscapeDataString(If(fields(key), "")))
        Next
        Return Send("POST", url, "application/x-www-form-urlencoded", Encoding.UTF8.GetBytes(body.ToString()))
    End Function

    ''' <summary>Posts the page back as __doPostBack(eventTarget, eventArgument) does; values override fields (short names allowed).</summary>
    Public Function PostBack(page As Resp, eventTarget As String, Optional eventArgument As String = "", Optional values As IDictionary(Of String, String) = Nothing) As Resp
        Dim f = Merge(page, values)
        f("__EVENTTARGET") = page.FullName(eventTarget)
        f("__EVENTARGUMENT") = eventArgument
        Return Post(page.Action(), f)
    End Function

    ''' <summary>Clicks a submit or image button of the page.</summary>
    Public Function Click(page As Resp, buttonName As String, Optional values As IDictionary(Of String, String) = Nothing) As Resp
        Return Post(page.Action(), ButtonFields(page, buttonName, Merge(page, values)))
    End Function

    ''' <summary>Posts the page as multipart/form-data with one file, clicking buttonName.</summary>
    Public Function Upload(page As Resp, fileField As String, fileName As String, content As Byte(), buttonName As String, Optional values As IDictionary(Of String, String) = Nothing) As Resp
        Dim f = ButtonFields(page, buttonName, Merge(page, values))
        Dim boundary = "----autoprov" & Guid.NewGuid().ToString("N")
        Using ms As New MemoryStream
            Dim write = Sub(s As String)
                            Dim b = Encoding.UTF8.GetBytes(s)
                            ms.Write(b, 0, b.Length)
                        End Sub
            For Each key As String In f.Keys
                write(String.Format("--{0}" & vbCrLf & "Content-Disposition: form-data; name=""{1}""" & vbCrLf & vbCrLf & "{2}" & vbCrLf, boundary, key, f(key)))
            Next
            write(String.Format("--{0}" & vbCrLf & "Content-Disposition: form-data; name=""{1}""; filename=""{2}""" & vbCrLf &
                                "Content-Type: application/octet-stream" & vbCrLf & vbCrLf, boundary, page.FullName(fileField), fileName))
            ms.Write(content, 0, content.Length)
            write(vbCrLf & "--" & boundary & "--" & vbCrLf)
            Return Send("POST", page.Action(), "multipart/form-data; boundary=" & boundary, ms.ToArray())
        End Using
    End Function

    ''' <summary>Logs in at the start page; returns the page it lands on.</summary>
    Public Function Login(Optional user As String = "1", Optional password As String = "1") As Resp
        Dim page = [Get]("editor/builder/login.aspx")
        Dim button = Regex.Match(page.Body, "<input\b[^>]*type=""(submit|image)""[^>]*>", RegexOptions.IgnoreCase)
        Return Click(page, Resp.Attr(button.Value, "name"),
                     New Dictionary(Of String, String) From {{"tBox_LoginName", user}, {"tBox_LoginPsw", password}})
    End Function

    Private Shared Function Merge(page As Resp, values As IDictionary(Of String, String)) As NameValueCollection
        Dim f = page.Fields()
        If values IsNot Nothing Then
            For Each kv In values
                f(page.FullName(kv.Key)) = kv.Value
            Next
        End If
        Return f
    End Function

    Private Shared Function ButtonFields(page As Resp, buttonName As String, f As NameValueCollection) As NameValueCollection
        Dim name = page.FullName(buttonName)
        Dim tag = Regex.Match(page.Body, "<input\b[^>]*name=""" & Regex.Escape(name) & """[^>]*>", RegexOptions.IgnoreCase).Value
        If String.Equals(Resp.Attr(tag, "type"), "image", StringComparison.OrdinalIgnoreCase) Then
            f(name & ".x") = "1"
            f(name & ".y") = "1"
        Else
            f(name) = If(Resp.Attr(tag, "value"), "")
        End If
        Return f
    End Function

    Private Function Send(method As String, url As String, contentType As String, body As Byte()) As Resp
        Dim req = CType(WebRequest.Create(url), HttpWebRequest)
        req.Method = method
        req.CookieContainer = cookies
        req.AllowAutoRedirect = True
        req.Timeout = 120000
        If body IsNot Nothing Then
            req.ContentType = contentType
            req.ContentLength = body.Length
            Using s = req.GetRequestStream()
                s.Write(body, 0, body.Length)
            End Using
        End If
        Dim res As HttpWebResponse
        Try
            res = CType(req.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            res = CType(ex.Response, HttpWebResponse)
        End Try
        Using res
            Using ms As New MemoryStream
                res.GetResponseStream().CopyTo(ms)
                Return New Resp With {.Status = CInt(res.StatusCode), .Url = res.ResponseUri.ToString(), .ContentType = res.ContentType,
                                      .Headers = res.Headers, .Bytes = ms.ToArray()}
            End Using
        End Using
    End Function
End Class
