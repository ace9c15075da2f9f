Imports HelpersBrileVia

Partial Public Class Queries

    ''' <summary>
    ''' Data that Application keeps in application state for all requests.
    ''' </summary>
    Public Class GlobalQueries

        ''' <summary>
        ''' The GUID of the first agent not deleted, or "" when there is none or the database cannot
        ''' be read.
        ''' </summary>
        Public Shared Function GetFirstAgentGUID() As String
            Try
                Dim dr As DataRow = SQL2.SELECT_ROW_FROM_TABLE(DB.GetTableName(AutoprovConsts.dbTables.ninja_agents), "Deleted=0", True)
                If dr IsNot Nothing Then Return Common.NotNullValue(dr("GUID"), GetType(String))
            Catch ex As Exception
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' The tables a poll reads, one DataTable per table, named as the table. Application
        ''' treats a DataSet with fewer than six tables as not yet complete.
        ''' </summary>
        Public Shared Function GetPollData() As DataSet
            Dim ds As New DataSet
            For Each table As AutoprovConsts.dbTables In {AutoprovConsts.dbTables.ninja_schemes, AutoprovConsts.dbTables.ninja_params,
                                                          AutoprovConsts.dbTables.ninja_groups, AutoprovConsts.dbTables.ninja_accounts,
                                                          AutoprovConsts.dbTables.ninja_account_credentials, AutoprovConsts.dbTables.ninja_poll_reload}
                Dim dt As DataTable = SQL2.SELECT_FROM_TABLE(DB.GetTableName(table))
                dt.TableName = DB.GetTableName(table)
                ds.Tables.Add(dt)
            Next
            Return ds
        End Function

        ''' <summary>
        ''' Scheme GUID to the "\WebApp\ParamSalt" of its active scheme params, for schemes that
        ''' set one (the others use the licence's salt key).
        ''' </summary>
        Public Shared Function GetBrandsParamSalts() As Dictionary(Of String, String)
            Dim salts As New Dictionary(Of String, String)
            Dim dtParams As DataTable = SQL2.SELECT_FROM_TABLE(DB.GetTableName(AutoprovConsts.dbTables.ninja_params),
                                                               String.Format("active=1 AND Deleted=0 AND paramsType={0}", CInt(AutoprovConsts.ParamsTypes.Scheme)))
            For Each dr As DataRow In dtParams.Rows
                Dim salt As String = PhoneParams.GetAprParamValue(PhoneParams.StringToAprParams(Common.NotNullValue(dr("params"), GetType(String))), "\WebApp\ParamSalt")
                If salt > "" Then salts(dr("SchemeGUID")) = salt
            Next
            Return salts
        End Function

        Public Shared Function GetAllProfiles() As List(Of Structures.AutoprovProfile)
            Return Profiles.GetAllProfiles(SQL2.SELECT_FROM_TABLE(DB.GetTableName(AutoprovConsts.dbTables.ninja_schemes)),
                                           SQL2.SELECT_FROM_TABLE(DB.GetTableName(AutoprovConsts.dbTables.ninja_params)))
        End Function

    End Class

End Class
