Imports System.IO
Imports HelpersAutoprov
Imports HelpersBrileVia
Imports Xunit

' Application state, the data folder and the test database are shared, so the tests run one after another.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The start-up schema check against an empty MariaDB database, with the connection written to
''' config.ini and loaded by Application.SetDbConnections as the program does.
''' </summary>
Public Class SchemaTests
    Implements IDisposable

    Private Const Db As String = "autoprov_test_autoprov"

    Public Sub New()
        UseDatabase("")
        SQL2.ExecuteCommand("DROP DATABASE IF EXISTS " & Db)
        Assert.True(SQL2.ExecuteCommand("CREATE DATABASE " & Db))
        UseDatabase(Db)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        UseDatabase("")
        SQL2.ExecuteCommand("DROP DATABASE IF EXISTS " & Db)
    End Sub

    Private Shared Sub UseDatabase(database As String)
        ' INI reads its data-folder setting once, outside a request
        Web.HttpContext.Current = Nothing
        Directory.CreateDirectory(INI.AppDataFolder)
        ' the application folder the request reports (no App_Data\base_configuration.bin there)
        AppDomain.CurrentDomain.SetData(".appPath", INI.AppDataFolder)
        Web.HttpContext.Current = New Web.HttpContext(New TestRequest)
        File.Delete(INI.GetIniFilePath)
        SQL2.SaveDbConnections(INI.GetIniFilePath, "NinjaAutoprov", New ArrayList From {
            New SQL2.DB_Connection(0, "test", SQL2.dbTypes.MySQL, TestRequest.MySqlConnection(database))})
        HelpersAutoprov.Application.SetDbConnections()
    End Sub

    Private Shared Function Tables() As String()
        Return SQL2.GetDataTable("SELECT TABLE_NAME FROM information_schema.TABLES WHERE TABLE_SCHEMA=DATABASE()") _
            .Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).OrderBy(Function(n) n, StringComparer.Ordinal).ToArray()
    End Function

    Private Shared Function ColumnCount() As Integer
        Return SQL2.GetScalar("SELECT COUNT(*) FROM information_schema.COLUMNS WHERE TABLE_SCHEMA=DATABASE()")
    End Function

    <Fact>
    Public Sub CheckDbTables_CreatesEveryTable_AndChangesNothingWhenRunAgain()
        Queries.CheckDB.CheckDbTables(XLicense.Enums.ServerType.Master, True)

        ' every table the enum names, except the xwcg ones that no check creates
        Dim expected As String() = [Enum].GetNames(GetType(AutoprovConsts.dbTables)) _
            .Where(Function(n) Not n.StartsWith("ninja_xwcg_")).OrderBy(Function(n) n, StringComparer.Ordinal).ToArray()
        Assert.Equal(expected, Tables())
        Assert.Contains("LoginPsw", SQL2.SELECT_FROM_TABLE_LIMIT_0("ninja_agents").Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        Dim columns As Integer = ColumnCount()
        SQL2.ExecuteCommand("SET SESSION sql_mode=''; INSERT INTO ninja_logs (GUID, reqID) VALUES ('log1', 'req1')")

        Queries.CheckDB.CheckDbTables(XLicense.Enums.ServerType.Master, True)
        Assert.Equal(expected, Tables())
        Assert.Equal(columns, ColumnCount())
        Assert.Equal("req1", SQL2.SELECT_SCALAR_FROM_TABLE("ninja_logs", "reqID", "GUID='log1'", GetType(String)))

        ' tables of an older schema get their missing columns back
        SQL2.ExecuteCommand("ALTER TABLE ninja_accounts DROP COLUMN intUsername")
        SQL2.ExecuteCommand("ALTER TABLE ninja_account_credentials DROP COLUMN RoboTimeStamp")
        Queries.CheckDB.CheckDbTables(XLicense.Enums.ServerType.Master, True)
        Assert.Equal(columns, ColumnCount())
    End Sub

    <Fact>
    Public Sub WithoutInternRequest_TheRequestTablesAreLeftOut()
        Queries.CheckDB.CheckDbTables(XLicense.Enums.ServerType.Fallback, False)
        Assert.Contains("ninja_keys_license_codes", Tables())
        Assert.DoesNotContain("ninja_keys_request_license", Tables())
    End Sub

    <Fact>
    Public Sub DefaultConfigAndAgent_AreAddedOnce_AndTheAgentLogsInAs1()
        Queries.CheckDB.CheckDbTables(XLicense.Enums.ServerType.Master, False)
        For i As Integer = 1 To 2
            Queries.CheckDB.CheckDefaultConfig()
            Queries.CheckDB.CheckDefaultAgent()
        Next

        Assert.Equal(1, SQL2.SELECT_COUNT_FROM_TABLE("ninja_configuration", "Deleted=0"))
        Assert.Equal(Path.Combine(INI.AppDataFolder, "xwcg", "xwcg_template.apr"), SQL2.SELECT_ROW_FROM_TABLE("ninja_configuration", "Deleted=0", True)("AprTemplatePath"))
        Assert.Equal(1, SQL2.SELECT_COUNT_FROM_TABLE("ninja_agents"))
        Dim agent As DataRow = SQL2.SELECT_ROW_FROM_TABLE("ninja_agents", "LoginName='1' AND LoginPsw='1' AND Deleted=0", True)
        Assert.NotNull(agent)
        Assert.Equal(1, CInt(agent("IsSuperAdmin")))
        Assert.Equal(agent("GUID"), Queries.GlobalQueries.GetFirstAgentGUID())
    End Sub

    <Fact>
    Public Sub DeletedAgents_DoNotCount_SoANewSuperAdminIsAdded()
        Queries.CheckDB.CheckDbTables(XLicense.Enums.ServerType.Master, False)
        Queries.CheckDB.CheckDefaultAgent()
        SQL2.ExecuteCommand("UPDATE ninja_agents SET Deleted=1")
        Assert.Equal("", Queries.GlobalQueries.GetFirstAgentGUID())

        Queries.CheckDB.CheckDefaultAgent()
        Assert.Equal(2, SQL2.SELECT_COUNT_FROM_TABLE("ninja_agents"))
        Assert.NotEqual("", Queries.GlobalQueries.GetFirstAgentGUID())
    End Sub
End Class
