Imports HelpersBrileVia
Imports Xunit

Public Class SQL2Tests
    Implements IDisposable

    Private Const Db As String = "autoprov_test_brilevia"
    Private Const Table As String = "test_agents"

    Public Sub New()
        TestRequest.Begin(TestRequest.MySqlConnection(""))
        SQL2.ExecuteCommand("DROP DATABASE IF EXISTS " & Db)
        Assert.True(SQL2.ExecuteCommand("CREATE DATABASE " & Db))
        TestRequest.Begin(TestRequest.MySqlConnection(Db))
        ' the table as the program's schema check creates it
        Dim fields As New ArrayList From {
            New SQL2.MySQL.CheckDB.TableField("GUID", SQL2.MySQL.CheckDB.FieldTypes.Text_64, "", False, , True),
            New SQL2.MySQL.CheckDB.TableField("LoginName", SQL2.MySQL.CheckDB.FieldTypes.Text_64, "GUID"),
            New SQL2.MySQL.CheckDB.TableField("Active", SQL2.MySQL.CheckDB.FieldTypes.Boolean_0_1, "LoginName"),
            New SQL2.MySQL.CheckDB.TableField("Seats", SQL2.MySQL.CheckDB.FieldTypes.Number_Integer, "Active"),
            New SQL2.MySQL.CheckDB.TableField("Notes", SQL2.MySQL.CheckDB.FieldTypes.Text_Unlimited, "Seats"),
            New SQL2.MySQL.CheckDB.TableField("CreatedDate", SQL2.MySQL.CheckDB.FieldTypes.Date_Time, "Notes"),
            New SQL2.MySQL.CheckDB.TableField("RoboTimeStamp", SQL2.MySQL.CheckDB.FieldTypes.timestamp, , True)}
        SQL2.CheckDBTable(Table, fields)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        TestRequest.Begin(TestRequest.MySqlConnection(""))
        SQL2.ExecuteCommand("DROP DATABASE IF EXISTS " & Db)
    End Sub

    Private Shared Function Values(login As String, seats As Integer, notes As String) As ArrayList
        Return New ArrayList From {New SQL2.FieldValue("LoginName", login), New SQL2.FieldValue("Active", True),
                                   New SQL2.FieldValue("Seats", seats), New SQL2.FieldValue("Notes", notes)}
    End Function

    <Fact>
    Public Sub SaveRow_WritesRowThatSelectReadsBack_AndUpdatesItInPlace()
        Assert.True(SQL2.SaveRow(Table, Values("anna", 3, "it's ""quoted"" \ text"), "GUID", ""))

        Dim dt As DataTable = SQL2.SELECT_FROM_TABLE(Table, "LoginName='anna'")
        Assert.Equal(1, dt.Rows.Count)
        Dim guid As String = dt.Rows(0)("GUID")
        Assert.Equal(32, guid.Length)
        Assert.Equal(3, CInt(dt.Rows(0)("Seats")))
        Assert.Equal("it's ""quoted"" \ text", dt.Rows(0)("Notes"))
        Assert.True(CDate(dt.Rows(0)("CreatedDate")) > Now.AddMinutes(-5))

        ' the same GUID changes that row instead of adding one
        Assert.True(SQL2.SaveRow(Table, Values("anna", 7, ""), "GUID", guid))
        Assert.Equal(1, SQL2.SELECT_COUNT_FROM_TABLE(Table))
        Dim row As DataRow = SQL2.SELECT_ROW_FROM_TABLE(Table, guid)
        Assert.Equal(7, CInt(row("Seats")))
        Assert.Equal("", row("Notes"))
    End Sub

    <Fact>
    Public Sub ForceInsert_AddsSecondRowWithNewGuid_AndOrderedSelectSortsIt()
        Assert.True(SQL2.SaveRow(Table, Values("bert", 1, ""), "GUID", ""))
        Dim guid As String = SQL2.GetScalar("SELECT GUID FROM " & Table)
        Assert.True(SQL2.SaveRow(Table, Values("carl", 2, ""), "GUID", guid, True))

        Dim dt As DataTable = SQL2.SELECT_FROM_TABLE(Table, "LoginName, GUID", "Seats", SQL2.OrderBY.DESC)
        Assert.Equal({"carl", "bert"}, dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("LoginName"))).ToArray())
        Assert.NotEqual(guid, dt.Rows(0)("GUID"))
        Assert.Equal(2, SQL2.SELECT_COUNT_FROM_TABLE(Table, "Active=1"))
    End Sub

    <Fact>
    Public Sub CheckDBTable_AddsMissingColumnToExistingTable()
        SQL2.CheckDBTable(Table, New ArrayList From {
            New SQL2.MySQL.CheckDB.TableField("GUID", SQL2.MySQL.CheckDB.FieldTypes.Text_64, "", False, , True),
            New SQL2.MySQL.CheckDB.TableField("Phone", SQL2.MySQL.CheckDB.FieldTypes.varchar_40, "LoginName")})
        Dim dt As DataTable = SQL2.SELECT_FROM_TABLE_LIMIT_0(Table)
        Assert.Equal("Phone", dt.Columns(2).ColumnName)
    End Sub

    <Fact>
    Public Sub TheFirstConnection_ServesWhenNoneHasTheSessionsIndex()
        Web.HttpContext.Current.Application.Set(SQL2.appVars_dbConnections,
            New List(Of SQL2.DB_Connection) From {New SQL2.DB_Connection(1, "test", SQL2.dbTypes.MySQL, TestRequest.MySqlConnection(Db))})
        Assert.Equal(Table, SQL2.GetDataTable("SHOW TABLES").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub ServerDown_QueriesFailQuietly()
        TestRequest.Begin(TestRequest.MySqlConnection(Db, 1))
        Assert.False(SQL2.DbIsAccessible())
        Assert.False(SQL2.SaveRow(Table, Values("dora", 1, ""), "GUID", ""))
        Assert.False(SQL2.ExecuteCommand("DELETE FROM " & Table))
        Assert.Equal(0, SQL2.GetDataTable("SELECT * FROM " & Table).Rows.Count)
        Assert.Null(SQL2.GetScalar("SELECT COUNT(*) FROM " & Table))
    End Sub
End Class
