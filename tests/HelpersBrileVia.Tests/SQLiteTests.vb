Imports HelpersBrileVia
Imports Xunit

Public Class SQLiteTests

    <Fact>
    Public Sub SQLite_StoresDatesAsJulianDays_AndReadsThemBackAsDates()
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "helpersbrilevia-tests.sqlite")
        If IO.File.Exists(file) Then IO.File.Delete(file)
        TestRequest.Begin(SQL2.BuildConnectionString_SQLITE(file), SQL2.dbTypes.SQLite)
        SQL2.CheckDBTable("logs", New ArrayList From {
            New SQL2.SQLite.CheckDB.TableField("GUID", SQL2.SQLite.CheckDB.FieldTypes.vchar, "", True, False),
            New SQL2.SQLite.CheckDB.TableField("message", SQL2.SQLite.CheckDB.FieldTypes.ftString, "", False, False),
            New SQL2.SQLite.CheckDB.TableField("logDate", SQL2.SQLite.CheckDB.FieldTypes.db_Date, "", False, False)})

        Dim logDate As New Date(2020, 2, 29, 13, 45, 0)
        Assert.True(SQL2.SaveRow("logs", New ArrayList From {New SQL2.FieldValue("message", "hello"), New SQL2.FieldValue("logDate", logDate)}, "GUID", ""))

        Assert.Equal("real", SQL2.GetDataTable("SELECT typeof(logDate) AS t FROM logs").Rows(0)("t"))
        Dim row As DataRow = SQL2.SELECT_FROM_TABLE("logs").Rows(0)
        Assert.Equal("hello", row("message"))
        Assert.Equal(logDate, CDate(row("logDate")))

        ' several rows at once, given as typed field-value lists
        Assert.True(SQL2.SaveMultiRow("logs", New ArrayList From {
            New List(Of SQL2.FieldValue) From {New SQL2.FieldValue("GUID", "m1"), New SQL2.FieldValue("message", "one"), New SQL2.FieldValue("logDate", logDate)},
            New List(Of SQL2.FieldValue) From {New SQL2.FieldValue("GUID", "m2"), New SQL2.FieldValue("message", "two"), New SQL2.FieldValue("logDate", logDate)}}, "GUID", GetType(String)))
        Assert.Equal(3, SQL2.SELECT_COUNT_FROM_TABLE("logs"))
    End Sub
End Class
