''' <summary>
''' Returns the declared name of a dbTables member, used as table name.
''' </summary>
Public Class DB
    Public Shared Function GetTableName(ByVal dbTable As AutoprovConsts.dbTables) As String
        Return [Enum].GetName(GetType(AutoprovConsts.dbTables), dbTable)
    End Function

End Class
