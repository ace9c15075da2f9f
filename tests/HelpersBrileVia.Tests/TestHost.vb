Imports System.IO
Imports System.Web
Imports System.Web.Hosting
Imports HelpersBrileVia

''' <summary>
''' Gives the tests the request context that SQL2 reads (HttpContext.Current), with the database
''' connections in Application state as the program keeps them.
''' </summary>
Friend Class TestRequest
    Inherits SimpleWorkerRequest

    Public Sub New()
        MyBase.New("/", Path.GetTempPath(), "default.aspx", "", TextWriter.Null)
    End Sub

    ''' <summary>Starts a new request whose database is the given SQL2 connection string.</summary>
    Public Shared Function Begin(connectionString As String, Optional dbType As SQL2.dbTypes = SQL2.dbTypes.MySQL) As TestRequest
        Dim wr As New TestRequest
        HttpContext.Current = New HttpContext(wr)
        ' Written and read back through the settings file, as the program does at start.
        Dim ini As String = Path.Combine(Path.GetTempPath(), "helpersbrilevia-tests.ini")
        If File.Exists(ini) Then File.Delete(ini)
        SQL2.SaveDbConnections(ini, "NinjaAutoprov", New ArrayList From {New SQL2.DB_Connection(0, "test", dbType, connectionString)})
        HttpContext.Current.Application.Set(SQL2.appVars_dbConnections, SQL2.ReadDbConnections(ini, "NinjaAutoprov", Nothing))
        Return wr
    End Function

    ''' <summary>SQL2 connection string for the test server (AUTOPROV_TEST_MYSQL), with the given database.</summary>
    Public Shared Function MySqlConnection(database As String, Optional port As Integer = 0) As String
        Dim server As String = If(Environment.GetEnvironmentVariable("AUTOPROV_TEST_MYSQL"), "Host=127.0.0.1;Port=3306;User=autoprov;Pwd=autoprov")
        Dim cs As String = String.Format("provider=MySQL;{0};Database={1};Connect Timeout=5;Pooling=false", server, database)
        If port > 0 Then cs &= ";Port=" & port
        Return cs
    End Function
End Class
