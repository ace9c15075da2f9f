''' <summary>
''' Builds an in-memory DataTable with five string columns and three fixed sample rows. A private
''' helper fills and appends each row. Every call returns a new table.
''' </summary>
Public Class DataBase
    ''' <summary>
    ''' The columns must exist before addDbRow1 runs, because the helper writes each cell by column
    ''' name.
    ''' </summary>
    Public Shared Function dbTable1() As DataTable
        Dim dt As New DataTable
        dt.Columns.Add(New DataColumn("GUID", GetType(String)))
        dt.Columns.Add(New DataColumn("CuNr", GetType(String)))
        dt.Columns.Add(New DataColumn("Company", GetType(String)))
        dt.Columns.Add(New DataColumn("Firstname", GetType(String)))
        dt.Columns.Add(New DataColumn("Lastname", GetType(String)))
        addDbRow1(dt, "GUID1", "1234-56789", "Alpha Company Ltd.", "Alpha", "Schnick")
        addDbRow1(dt, "GUID2", "1234-45678", "Beta Company Ltd.", "Beta", "Schnack")
        addDbRow1(dt, "GUID3", "1234-12548", "Gamma Company Ltd.", "Gamma", "Schnuck")
        Return dt
    End Function
    Private Shared Sub addDbRow1(ByRef dTable As DataTable, GUID As String, CuNr As String, Company As String, Firstname As String, Lastname As String)
        Dim newRow As DataRow = dTable.NewRow
        newRow("GUID") = GUID
        newRow("CuNr") = CuNr
        newRow("Company") = Company
        newRow("Firstname") = Firstname
        newRow("Lastname") = Lastname
        ' A row from NewRow only has the table's schema and stays detached until this Add, so
        ' without it the returned table would have no rows.
        dTable.Rows.Add(newRow)
    End Sub
End Class
