' Gathers the database work of a provisioning back end into nested classes that share SQL2 for
' execution and Common for escaping, existence checks and delete flags. Schemes own groups, groups
' own accounts, accounts own credentials, and schemes also own params and files. The remove and
' duplicate methods walk that chain in order: they collect child GUIDs before parents are deleted,
' and they map old GUIDs to new ones through parallel lists. ImportExport turns chosen tables into
' one keyed byte array and writes such an array back table by table, while ImportExport_OldForm
' replays text SQL dumps. Polling, PollStats and PollMessages write and summarise poll rows, and
' Licensing pages license keys together with their phone IDs and logs.
Imports Microsoft.VisualBasic
Imports System.Data
Imports HelpersBrileVia
Imports HelpersAutoprov

''' <summary>
''' Serves only as a container: every nested class exposes Shared members, and several nested
''' classes read their table names into Shared fields once, when each class is first used.
''' </summary>
Public Class Queries2

#Region "Common"

    ''' <summary>
    ''' Holds helpers that the other nested classes call while building their own SQL text:
    ''' SqlEscape for literals, AppendAlphaIndexSearch for first-character filters and the
    ''' ExistingValue uniqueness counts. SetDbLog must run before a delete or clear so SQL2 carries
    ''' the log setting and caller name for it.
    ''' </summary>
    Public Class Common

        ''' <summary>
        ''' Member names double as column names: AppendAlphaIndexSearch writes the name of the
        ''' chosen member straight into the LIKE clause, so renaming a member renames the searched
        ''' column.
        ''' </summary>
        Public Enum alphaIndexSearchFields
            LoginName
            Description
            username
        End Enum

        ''' <summary>
        ''' Sets three shared SQL2 properties that stay in place until the next call, so any later
        ''' SQL2 operation, not only the one that follows, runs with this caller name and log
        ''' setting.
        ''' </summary>
        Friend Shared Sub SetDbLog(ByVal callerFunction As String)
            SQL2.WriteDbLogs = Consts.ConfigManager.WRITE_DB_LOGS
            SQL2.DbLogsTableName = DB.GetTableName(AutoprovConsts.dbTables.ninja_db_logs)
            SQL2.CallerFunction = callerFunction
        End Sub

        ''' <summary>
        ''' Doubles single quotes so the value can sit inside a '...' literal; on MySql it first
        ''' doubles backslashes, because that engine reads a backslash inside quotes as an escape.
        ''' Example on MySql: a\b'c becomes a\\b''c. Nothing returns an empty string instead of
        ''' throwing.
        ''' </summary>
        Friend Shared Function SqlEscape(ByVal value As String) As String
            If value Is Nothing Then Return ""
            Dim result As String = value
            If SQL2.GetDbType = SQL2.dbTypes.MySql Then result = result.Replace("\", "\\")
            Return result.Replace("'", "''")
        End Function

        ''' <summary>
        ''' Returns a fragment starting with " AND " for appending to an existing WHERE clause, or
        ''' an empty string. alphaIndex "0" matches values beginning with any digit; any other
        ''' single character matches that leading character; longer strings, empty strings and
        ''' Nothing add nothing. Example with Description and "K": " AND Description LIKE 'K%'".
        ''' </summary>
        Friend Shared Function AppendAlphaIndexSearch(ByVal alphaIndex As String, ByVal searchField As alphaIndexSearchFields) As String
            Dim alphaIndexSearch As New Text.StringBuilder
            Dim fieldName As String = System.Enum.GetName(GetType(alphaIndexSearchFields), searchField)

            ' VB string comparison treats Nothing as an empty string, so a Nothing index falls
            ' through to the empty result instead of throwing.
            If alphaIndex > "" Then
                If alphaIndex = "0" Then
                    alphaIndexSearch.Append(" AND (")
                    Dim arr As New ArrayList
                    ' Builds ten conditions for the digits 0 to 9, joined with OR and wrapped in
                    ' one pair of parentheses so the ORs do not bind with the surrounding AND
                    ' terms: " AND (LoginName LIKE '0%' OR ... OR LoginName LIKE '9%')".
                    For cnt As Integer = 0 To 9
                        arr.Add(String.Format("{0} LIKE '{1}%'", fieldName, cnt))
                    Next
                    alphaIndexSearch.AppendFormat(HelpersBrileVia.Common.ArrayToString(arr, " OR "))
                    alphaIndexSearch.Append(")")
                ElseIf (alphaIndex.Length = 1) Then
                    alphaIndexSearch.AppendFormat(" AND {0} LIKE '{1}%'", fieldName, alphaIndex)
                End If
            End If

            Return alphaIndexSearch.ToString
        End Function

        ''' <summary>
        ''' Writes one column of the row whose GUID equals theGUID. For the agents table, setting
        ''' isSuperAdmin (any letter case) to 1 also blanks the Rights column in the same save.
        ''' value is an Object, so the comparison with 1 is late bound and also holds for numeric
        ''' values such as 1.0.
        ''' </summary>
        Public Shared Function SetSingleValue(ByVal dbTable As AutoprovConsts.dbTables, ByVal theGUID As String, ByVal field As String, ByVal value As Object) As Boolean
            Dim arr As New ArrayList
            arr.Add(New SQL2.FieldValue(field, value))

            'Bei isSuperAdmin = 1, alle Rechte entziehen
            If (dbTable = AutoprovConsts.dbTables.ninja_agents) AndAlso field.ToLower = "issuperadmin" AndAlso value = 1 Then
                arr.Add(New SQL2.FieldValue("Rights", ""))
            End If

            Return SQL2.SaveRow(DB.GetTableName(dbTable), arr, "GUID", theGUID, False)
        End Function

        ''' <summary>
        ''' Sets only the Deleted flag to 1 and keeps the row; the readers in this class that add
        ''' Deleted=0 then leave it out. GUIDField lets rows be flagged through another key column
        ''' instead of their own GUID.
        ''' </summary>
        Public Shared Function SetAsDeleted(ByVal table As AutoprovConsts.dbTables, ByVal GUID As String, Optional ByVal GUIDField As String = "GUID") As Boolean
            Dim arrFields As New ArrayList
            arrFields.Add(New SQL2.FieldValue("Deleted", 1))
            Return SQL2.SaveRow(DB.GetTableName(table), arrFields, GUIDField, GUID, False)
        End Function
        ''' <summary>
        ''' Reverse of SetAsDeleted: writes Deleted=0 through the same key column.
        ''' </summary>
        Public Shared Function SetAsRestored(ByVal table As AutoprovConsts.dbTables, ByVal GUID As String, Optional ByVal GUIDField As String = "GUID") As Boolean
            Dim arrFields As New ArrayList
            arrFields.Add(New SQL2.FieldValue("Deleted", 0))
            Return SQL2.SaveRow(DB.GetTableName(table), arrFields, GUIDField, GUID, False)
        End Function

        ''' <summary>
        ''' Removes the rows whose GUIDField equals GUID; SetDbLog runs first so the delete runs
        ''' with CallerFunction and the configured log flag.
        ''' </summary>
        Public Shared Function DELETE_FROM_TABLE(ByVal CallerFunction As String, ByVal table As AutoprovConsts.dbTables, ByVal GUID As String, Optional ByVal GUIDField As String = "GUID") As Boolean
            SetDbLog(CallerFunction)
            Return SQL2.DELETE_FROM_TABLE(DB.GetTableName(table), GUID, GUIDField)
        End Function
        ''' <summary>
        ''' Empties the whole table, with the same SetDbLog step first as DELETE_FROM_TABLE.
        ''' </summary>
        Public Shared Function CLEAR_TABLE(ByVal CallerFunction As String, ByVal table As AutoprovConsts.dbTables) As Boolean
            SetDbLog(CallerFunction)
            Return SQL2.CLEAR_TABLE(DB.GetTableName(table))
        End Function
        ''' <summary>
        ''' Looks up one row by any key column, GUID by default; GetAgent, the duplicate methods and
        ''' GetContact read rows this way or through the same SQL2 call.
        ''' </summary>
        Public Shared Function GetDataRow(ByVal table As AutoprovConsts.dbTables, ByVal guidValue As String, Optional ByVal guidField As String = "GUID") As DataRow
            Return SQL2.SELECT_ROW_FROM_TABLE(DB.GetTableName(table), guidValue, guidField, "")
        End Function


        ''' <summary>
        ''' Counts rows other than dataRowGUID whose fieldName equals fieldValue, so a row being
        ''' edited does not clash with itself. fieldType decides the quoting: any type whose name
        ''' contains "string" is quoted; otherwise numeric text is written through CInt, else it is
        ''' quoted. fieldName goes into the SQL as written.
        ''' </summary>
        Public Shared Function ExistingValue(ByVal dataRowGUID As String, ByVal dbTable As AutoprovConsts.dbTables, ByVal fieldName As String, ByVal fieldValue As String, ByVal fieldType As Type) As Boolean
            Dim sqlStmt As New System.Text.StringBuilder
            Dim tableName As String = DB.GetTableName(dbTable)
            sqlStmt.AppendFormat("SELECT COUNT(*) FROM {0}", tableName)
            sqlStmt.AppendFormat(" WHERE GUID<>'{0}'", SqlEscape(dataRowGUID))
            If (fieldType.Name.ToLower.IndexOf("string") > -1) Then
                sqlStmt.AppendFormat(" AND {0}='{1}'", fieldName, SqlEscape(fieldValue))
            ElseIf IsNumeric(fieldValue) Then
                ' CInt rounds to the nearest integer with halves to even, so "2.6" is compared as
                ' 3 and "2.5" as 2.
                sqlStmt.AppendFormat(" AND {0}={1}", fieldName, CInt(fieldValue))
            Else
                sqlStmt.AppendFormat(" AND {0}='{1}'", fieldName, SqlEscape(fieldValue))
            End If

            Return (SQL2.GetScalar(sqlStmt.ToString) > 0)
        End Function


        ''' <summary>
        ''' Same count as the single-field overload, but both conditions must hold, for uniqueness
        ''' over a pair of columns. Only an exact Integer type is written unquoted through CInt,
        ''' which throws InvalidCastException for non-numeric text; every other type, Long and
        ''' Double included, is escaped and quoted.
        ''' </summary>
        Public Shared Function ExistingValue(ByVal dataRowGUID As String, ByVal dbTable As AutoprovConsts.dbTables, ByVal fieldName1 As String, ByVal fieldValue1 As String, ByVal fieldType1 As Type, ByVal fieldName2 As String, ByVal fieldValue2 As String, ByVal fieldType2 As Type) As Boolean
            Dim sqlStmt As New System.Text.StringBuilder
            Dim tableName As String = DB.GetTableName(dbTable)
            sqlStmt.AppendFormat("SELECT COUNT(*) FROM {0}", tableName)
            sqlStmt.AppendFormat(" WHERE GUID<>'{0}'", SqlEscape(dataRowGUID))
            If (fieldType1 Is GetType(Integer)) Then
                sqlStmt.AppendFormat(" AND {0}={1}", fieldName1, CInt(fieldValue1))
            Else
                sqlStmt.AppendFormat(" AND {0}='{1}'", fieldName1, SqlEscape(fieldValue1))
            End If
            If (fieldType2 Is GetType(Integer)) Then
                sqlStmt.AppendFormat(" AND {0}={1}", fieldName2, CInt(fieldValue2))
            Else
                sqlStmt.AppendFormat(" AND {0}='{1}'", fieldName2, SqlEscape(fieldValue2))
            End If

            Return (SQL2.GetScalar(sqlStmt.ToString) > 0)
        End Function


    End Class

#End Region

#Region "ImportExport"

    ''' <summary>
    ''' Moves table contents in and out as one byte array: the export methods fill a DataSet whose
    ''' table names equal database table names and pass it to SerializeDataset, and ImportData
    ''' reverses that with DeserializeDataset and the same key string, so both sides must keep that
    ''' key in step.
    ''' </summary>
    Public Class ImportExport

        ''' <summary>
        ''' A non-empty exportableTables wins; otherwise every dbTables member not listed in
        ''' notExportableTables is taken; with both empty or Nothing the DataSet stays empty but is
        ''' still serialized. Table names are the enum member names themselves. Each table is read
        ''' whole, and a table whose read throws is skipped with no count or log, so one failing
        ''' table does not stop the export.
        ''' </summary>
        Public Shared Function ExportDatabase(ByVal exportableTables As AutoprovConsts.dbTables(), ByVal notExportableTables As AutoprovConsts.dbTables()) As Byte()
            Dim DS As New DataSet
            Dim tablesToExport As New ArrayList

            If exportableTables IsNot Nothing AndAlso exportableTables.Length > 0 Then
                For Each dbTable As AutoprovConsts.dbTables In exportableTables
                    tablesToExport.Add(System.Enum.GetName(GetType(AutoprovConsts.dbTables), dbTable))
                Next
            ElseIf notExportableTables IsNot Nothing AndAlso notExportableTables.Length > 0 Then
                ' Array.IndexOf compares enum values, so the exclusion works on members, not on
                ' table name text.
                For Each dbTable As AutoprovConsts.dbTables In System.Enum.GetValues(GetType(AutoprovConsts.dbTables))
                    If Array.IndexOf(notExportableTables, dbTable) < 0 Then
                        tablesToExport.Add(System.Enum.GetName(GetType(AutoprovConsts.dbTables), dbTable))
                    End If
                Next
            End If

            For Each tableName As String In tablesToExport
                Dim DT As DataTable = Nothing
                Try
                    DT = SQL2.SELECT_FROM_TABLE(tableName, "", 0)
                    DS.Tables.Add(DT)
                    ' Renaming after the add gives the DataSet table the database name, which
                    ' ImportData later reads back as DT.TableName to choose its target table.
                    DS.Tables(DS.Tables.Count - 1).TableName = tableName
                Catch ex As Exception
                End Try
            Next

            ' SerializeDataset receives the True flag and the same key string that ImportData and
            ' getAndCheckMessages pass to DeserializeDataset.
            Dim result As Byte() = HelpersBrileVia.Data.SerializeDataset(DS, True, "YOUR_CRYPT_KEY")

            Return result
        End Function

        ''' <summary>
        ''' Writes each table of a serialized DataSet back to the database table of the same name
        ''' and reports through the ByRef counters: tables saved, tables cleared, rows saved and
        ''' tables that threw. The first column of every table is taken as its key. Returns True
        ''' only when no table threw; a buffer that deserializes to Nothing returns True with zero
        ''' counts. schemesImported is only ever set to True here, never reset.
        ''' </summary>
        Public Shared Function ImportData(ByVal dataBuff As Byte(), ByVal clearBeforeImport As Boolean, ByRef cntTables As Integer, ByRef cntTablesCleared As Integer, ByRef cntRows As Integer, ByRef errors As Integer, ByRef agentsImported As Boolean, ByRef schemesImported As Boolean) As Boolean
            Dim importSuccess As Boolean
            Dim DS As DataSet
            cntTables = 0
            cntTablesCleared = 0
            cntRows = 0
            errors = 0
            agentsImported = False

            ' Registers this method name with SQL2 before the CLEAR_TABLE and DELETE_FROM_TABLE
            ' calls below, since those go straight to SQL2 instead of through Common.
            Common.SetDbLog("Queries.ImportExport.ImportData()")
            DS = HelpersBrileVia.Data.DeserializeDataset(dataBuff, True, "YOUR_CRYPT_KEY")

            If DS IsNot Nothing Then
                Dim primaryKeyFields As ArrayList
                For Each DT As DataTable In DS.Tables
                    Dim tableName As String = DT.TableName
                    Dim DC As DataColumnCollection = DT.Columns
                    ' Column 0 serves as the key: its name and type go to SaveMultiRow and,
                    ' without clearBeforeImport, pick the existing row that is removed before the
                    ' new one is inserted.
                    Dim primaryKeyField As String = DC(0).ColumnName
                    Dim primaryKeyFieldType As Type = DC(0).DataType
                    primaryKeyFields = New ArrayList

                    ' Clearing runs table by table just before that table is written, so a table
                    ' missing from the import keeps its rows even with clearBeforeImport.
                    If clearBeforeImport Then
                        If SQL2.CLEAR_TABLE(tableName) Then cntTablesCleared += 1
                    End If


                    ' Reads only the column layout of the target table, so columns present in the
                    ' import but absent from the database are dropped instead of failing the
                    ' insert.
                    Dim tableColumnNames As DataColumnCollection = SQL2.SELECT_FROM_TABLE_LIMIT_0(tableName).Columns
                    Dim arrFields As New ArrayList
                    For Each DR As DataRow In DT.Rows
                        Dim rowArrFields As New ArrayList
                        For Each DCI As DataColumn In DC
                            Dim fieldName As String = DCI.ColumnName
                            If tableColumnNames.Contains(fieldName) Then
                                Dim fieldValue As Object = DR(fieldName)

                                ' Runs once per row, at column 0, which the collection yields
                                ' first. Removing the old row here, before the phone ID check
                                ' further down, means a re-imported scheme no longer collides with
                                ' its own stored phoneId. Integer keys are written unquoted, other
                                ' keys escaped and quoted.
                                If Not clearBeforeImport AndAlso DCI.Ordinal = 0 Then
                                    Dim condition As String
                                    Dim condFormat As String = IIf(primaryKeyFieldType Is GetType(Integer), "{0}={1}", "{0}='{1}'")
                                    Dim conditionValue As Object = IIf(primaryKeyFieldType Is GetType(Integer), fieldValue, Common.SqlEscape(Convert.ToString(fieldValue)))
                                    condition = String.Format(condFormat, fieldName, conditionValue)
                                    Dim cntExisting As Integer = SQL2.SELECT_COUNT_FROM_TABLE(tableName, condition)
                                    If cntExisting > 0 Then
                                        ' Assigning the Object key to a String uses late-bound
                                        ' conversion, so an integer key 42 is passed on as "42".
                                        Dim GUID As String = fieldValue
                                        SQL2.DELETE_FROM_TABLE(tableName, GUID, fieldName)
                                    End If

                                End If

                                'check for existing phoneIDs, then replace field value
                                If tableName = DB.GetTableName(AutoprovConsts.dbTables.ninja_schemes) And fieldName.ToLower = "phoneid" Then
                                    If Common.ExistingValue("", AutoprovConsts.dbTables.ninja_schemes, fieldName, fieldValue, GetType(String)) Then
                                        fieldValue = HelpersBrileVia.Common.NewGUID(32)
                                    End If
                                End If

                                ' The robotimestamp column is never written, in any letter case;
                                ' the check sits after the key and phone ID handling, so it only
                                ' keeps the field out of the row list.
                                If fieldName.ToLower = "robotimestamp" Then Continue For

                                rowArrFields.Add(New SQL2.FieldValue(fieldName, fieldValue))
                            End If
                        Next

                        ' arrFields ends up as a list of per-row field lists, the shape
                        ' SaveMultiRow takes for a batch.
                        arrFields.Add(rowArrFields)
                    Next
                    Try
                        ' A table with no rows is neither saved nor counted, even when it was
                        ' cleared above.
                        If (arrFields.Count > 0) Then
                            Dim tableRows As Integer = 0
                            ' tableRows receives the row count through the ByRef argument; a False
                            ' result adds nothing to the counters and is not counted as an error,
                            ' only an exception is.
                            If SQL2.SaveMultiRow(tableName, arrFields, primaryKeyField, primaryKeyFieldType, tableRows) Then
                                'table successfully imported
                                cntTables += 1
                                cntRows += tableRows

                                If tableName = DB.GetTableName(AutoprovConsts.dbTables.ninja_agents) Then
                                    agentsImported = True
                                ElseIf tableName = DB.GetTableName(AutoprovConsts.dbTables.ninja_schemes) Then
                                    schemesImported = True
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        ' An exception costs the whole table, not one row; it is logged with the
                        ' table name and the loop goes on with the next table.
                        errors += 1
                        HelpersAutoprov.Log.WriteLog("ImportDatabase", String.Format("Table: {0}, Exception: {1}", tableName, ex.Message))
                    End Try
                Next
                DS.Dispose()
                DS = Nothing
            End If

            ' Only caught exceptions reach errors, so True does not mean every table was saved.
            importSuccess = (errors = 0)

            Return importSuccess
        End Function

        ''' <summary>
        ''' Adds the rows of dbTable matching condition to DS and gives the new table the database
        ''' table name. Renaming a table to a name DS already holds throws DuplicateNameException,
        ''' which is why ExportSchemes merges params into an existing table instead of calling this
        ''' for them.
        ''' </summary>
        Private Shared Sub ExportDT(ByRef DS As DataSet, ByVal dbTable As AutoprovConsts.dbTables, ByVal condition As String)
            Dim tableName As String = DB.GetTableName(dbTable)
            DS.Tables.Add(SQL2.SELECT_FROM_TABLE(tableName, condition, 0))
            DS.Tables(DS.Tables.Count - 1).TableName = tableName
        End Sub

        ''' <summary>
        ''' Configuration and app settings are always included; agents, messages, params rows with
        ''' paramsType 1, and schemes with their dependants join only when their flags are set.
        ''' Every table except app settings, which gets an empty condition, is read with Deleted=0.
        ''' </summary>
        Public Shared Function ExportData(ByVal doExportAgents As Boolean, ByVal doExportSchemes As Boolean, ByVal doExportParamsError As Boolean, ByVal doExportMessages As Boolean) As Byte()
            Dim DS As New DataSet
            ExportDT(DS, AutoprovConsts.dbTables.ninja_configuration, "Deleted=0")
            ExportDT(DS, AutoprovConsts.dbTables.ninja_app_settings, "")
            If doExportAgents Then ExportDT(DS, AutoprovConsts.dbTables.ninja_agents, "Deleted=0")
            If doExportMessages Then ExportDT(DS, AutoprovConsts.dbTables.ninja_messages, "Deleted=0")
            ' Added before ExportSchemes so that, with both flags set, ExportSchemes finds the
            ' params table already present and merges the scheme params into it.
            If doExportParamsError Then ExportDT(DS, AutoprovConsts.dbTables.ninja_params, String.Format("Deleted=0 AND paramsType={0}", 1))
            If doExportSchemes Then
                ExportSchemes(DS, "")
                ' The DataSet name is set to the WholeDatabase export type only when schemes are
                ' included; otherwise it keeps the default name.
                DS.DataSetName = System.Enum.GetName(GetType(Consts.ImportExport.ExportType), Consts.ImportExport.ExportType.WholeDatabase)
            End If

            Dim result As Byte() = HelpersBrileVia.Data.SerializeDataset(DS, True, "YOUR_CRYPT_KEY")
            Return result
        End Function

        ''' <summary>
        ''' Exports one scheme, or every non-deleted scheme when schemeGUID is empty, with its
        ''' params, files, groups, accounts and the credentials of those accounts. Child tables are
        ''' filtered by the exported scheme GUIDs, so the order matters: schemes first, accounts
        ''' before credentials. With no scheme found only the schemes table is added. DS is ByRef
        ''' and created when Nothing, so the caller gets the DataSet back.
        ''' </summary>
        Public Shared Sub ExportSchemes(ByRef DS As DataSet, ByVal schemeGUID As String)
            If DS Is Nothing Then DS = New DataSet

            Dim tableName As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_schemes)
            ' Example: schemeGUID abc gives "Deleted=0 AND GUID='abc'", an empty one gives just
            ' "Deleted=0".
            Dim condition As String = "Deleted=0" & IIf(schemeGUID = "", "", String.Format(" AND GUID='{0}'", Common.SqlEscape(schemeGUID)))
            Dim DTSchemes As DataTable = SQL2.SELECT_FROM_TABLE(tableName, condition, 0)
            DS.Tables.Add(DTSchemes)
            DS.Tables(DS.Tables.Count - 1).TableName = tableName

            Dim schemeGUIDs As New ArrayList
            For Each DRScheme As DataRow In DTSchemes.Rows
                schemeGUIDs.Add(DRScheme("GUID"))
            Next

            If schemeGUIDs.Count > 0 Then
                ' Builds a quoted, comma separated list such as IN ('g1','g2'), reused for params,
                ' groups and accounts.
                condition = String.Format("Deleted=0 AND schemeGUID IN ({0})", HelpersBrileVia.Common.ArrayToString(schemeGUIDs, ",", "'", "'"))

                'params
                tableName = DB.GetTableName(AutoprovConsts.dbTables.ninja_params)
                Dim DTParams As DataTable = SQL2.SELECT_FROM_TABLE(tableName, condition, 0)
                ' Merge appends the scheme params to a params table that ExportData may already
                ' have filled with its own params rows.
                If DS.Tables.Contains(tableName) Then
                    DS.Tables(tableName).Merge(DTParams)
                Else
                    DS.Tables.Add(DTParams)
                    DS.Tables(DS.Tables.Count - 1).TableName = tableName
                End If

                ' For files the "Deleted=0 AND " part is cut away, so they are filtered by scheme
                ' GUID alone and every file row of the exported schemes is included.
                ExportDT(DS, AutoprovConsts.dbTables.ninja_files, Replace(condition, "Deleted=0 AND ", ""))
                ExportDT(DS, AutoprovConsts.dbTables.ninja_groups, condition)
                ExportDT(DS, AutoprovConsts.dbTables.ninja_accounts, condition)

                'credentials of the exported accounts
                Dim accountGUIDs As New ArrayList
                ' Reads the accounts back from DS instead of the database, so the credentials
                ' follow exactly the accounts just exported.
                For Each DRAccount As DataRow In DS.Tables(DB.GetTableName(AutoprovConsts.dbTables.ninja_accounts)).Rows
                    accountGUIDs.Add(DRAccount("GUID"))
                Next
                If accountGUIDs.Count > 0 Then
                    ' Credentials are selected by AccountGUID only, with no Deleted condition.
                    condition = String.Format("AccountGUID IN ({0})", HelpersBrileVia.Common.ArrayToString(accountGUIDs, ",", "'", "'"))
                    ExportDT(DS, AutoprovConsts.dbTables.ninja_account_credentials, condition)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Records the size and counts of one backup run in the autobackup table; unlike the other
        ''' saves here it passes True as the last SaveRow argument and no key value.
        ''' </summary>
        Public Shared Function SaveAutoBackup(ByVal dataLength As Integer, ByVal cntTables As Integer, ByVal cntRows As Integer, ByVal cntErrors As Integer) As Boolean
            Dim arr As New ArrayList
            arr.Add(New SQL2.FieldValue("DataLength", dataLength))
            arr.Add(New SQL2.FieldValue("CntTables", cntTables))
            arr.Add(New SQL2.FieldValue("CntRows", cntRows))
            arr.Add(New SQL2.FieldValue("CntErrors", cntErrors))

            Return SQL2.SaveRow(DB.GetTableName(AutoprovConsts.dbTables.ninja_autobackup), arr, "GUID", "", True)
        End Function

        ''' <summary>
        ''' Returns the CreatedDate of the newest backup that saved at least one table or row, so
        ''' runs that saved nothing are ignored; with no such row NotNullValue supplies a Date
        ''' fallback before CDate. The backquoted table name and LIMIT 1 follow MySQL syntax.
        ''' </summary>
        Public Shared Function GetLastAutoBackup() As Date
            Dim sqlStmt As String = String.Format("SELECT CreatedDate FROM `{0}` WHERE CntTables>0 OR CntRows>0 ORDER BY CreatedDate DESC LIMIT 1", DB.GetTableName(AutoprovConsts.dbTables.ninja_autobackup))
            Dim result As Date = CDate(HelpersBrileVia.Common.NotNullValue(SQL2.GetScalar(sqlStmt), GetType(Date)))
            Return result
        End Function

    End Class

    ''' <summary>
    ''' Handles text dumps whose statements are separated by the marker %SQL_STATMENT_END%; its
    ''' table names are fixed strings, and ImportData looks for only six of them.
    ''' </summary>
    Public Class ImportExport_OldForm

#Region "declarations"
        'table names in database
        Private Shared g_dbTable_accounts As String = "ninja_accounts"
        Private Shared g_dbTable_groups As String = "ninja_groups"
        Private Shared g_dbTable_agents As String = "ninja_agents"
        Private Shared g_dbTable_configuration As String = "ninja_configuration"
        Private Shared g_dbTable_logs As String = "ninja_logs"
        Private Shared g_dbTable_messages As String = "ninja_messages"
        Private Shared g_dbTable_params As String = "ninja_params"
        Private Shared g_dbTable_poll_requests As String = "ninja_poll_requests"
        Private Shared g_dbTable_schemes As String = "ninja_schemes"
#End Region

        ''' <summary>
        ''' imports the sql export in 'inDump' to the database
        ''' </summary>
        ''' <param name="inDump">the exported data, splitted by '%SQL_STATMENT_END%'</param>
        ''' <remarks></remarks>
        Public Shared Sub ImportData(ByVal inDump As String, ByVal replacePhoneIDs As Boolean, ByRef insertCount As Integer, ByRef errorCount As Integer)
            ' Replays a text dump: each of six tables named in an "INSERT INTO" of the dump first
            ' loses its rows with a non-empty GUID, then every non-empty piece between markers
            ' runs as its own statement. insertCount and errorCount are added to, not reset, so
            ' the caller starts them at zero; a failing statement raises errorCount and the rest
            ' still run.
            Dim arrSelectedTables As New ArrayList
            Dim dbTypeOfThisSystem As SQL2.dbTypes = SQL2.GetDbType
            ' Detection is by substring: a table counts as present as soon as one "INSERT INTO
            ' name" appears anywhere in the dump, and tables the dump does not mention keep their
            ' rows.
            If (inDump.IndexOf(String.Format("INSERT INTO {0}", g_dbTable_accounts)) > -1) Then arrSelectedTables.Add(g_dbTable_accounts)
            If (inDump.IndexOf(String.Format("INSERT INTO {0}", g_dbTable_groups)) > -1) Then arrSelectedTables.Add(g_dbTable_groups)
            If (inDump.IndexOf(String.Format("INSERT INTO {0}", g_dbTable_schemes)) > -1) Then arrSelectedTables.Add(g_dbTable_schemes)
            If (inDump.IndexOf(String.Format("INSERT INTO {0}", g_dbTable_params)) > -1) Then arrSelectedTables.Add(g_dbTable_params)
            If (inDump.IndexOf(String.Format("INSERT INTO {0}", g_dbTable_messages)) > -1) Then arrSelectedTables.Add(g_dbTable_messages)
            If (inDump.IndexOf(String.Format("INSERT INTO {0}", g_dbTable_agents)) > -1) Then arrSelectedTables.Add(g_dbTable_agents)

            'delete the existing records in the target tables
            For Each tableName As String In arrSelectedTables
                ' All detected tables are cleared before any statement of the dump runs, so rows
                ' inserted from the dump are never removed by this loop.
                SQL2.ExecuteCommand(String.Format("DELETE FROM {0} WHERE GUID<>''", tableName))
            Next

            'now split the import sql script in statements
            Dim arrImportSQLs() As String = Split(inDump, "%SQL_STATMENT_END%")
            For Each importSQLstatement As String In arrImportSQLs
                If (importSQLstatement > "") Then
                    Try
                        ' Phone IDs are rewritten before the MySql backslash doubling, so
                        ' ReplacePhoneID checks the value as it is written in the dump.
                        If replacePhoneIDs Then ReplacePhoneID(importSQLstatement)
                        If dbTypeOfThisSystem = SQL2.dbTypes.MySql Then
                            'replace single \ with double \\ (e.g.: UNC path)
                            importSQLstatement = Replace(importSQLstatement, "\", "\\")
                        End If
                        ' Each statement runs alone, so a failure leaves all earlier inserts in
                        ' place.
                        SQL2.ExecuteCommand(importSQLstatement)
                        insertCount += 1
                    Catch ex As Exception
                        errorCount += 1
                    End Try
                End If
            Next

        End Sub

        ''' <summary>
        ''' Rewrites a schemes INSERT whose phoneId value already exists so that it inserts a fresh
        ''' 32-character GUID; any other statement is left as it is. The text is cut at the column
        ''' list, at ") VALUES (" and at the last ")", both lists are split on commas and the
        ''' statement is rebuilt from the pieces, dropping text after that last parenthesis.
        ''' Example: INSERT INTO ninja_schemes (`GUID`,`phoneId`) VALUES ('a','p1'); with p1 in use
        ''' becomes ... VALUES ('a','&lt;new GUID&gt;').
        ''' </summary>
        Private Shared Sub ReplacePhoneID(ByRef query As String)
            Dim selectedTable As String
            Dim InsertTableX As String
            Dim builder As New System.Text.StringBuilder

            'check for schemes
            selectedTable = String.Format("INSERT INTO {0} (", g_dbTable_schemes)
            InsertTableX = String.Format(") VALUES (")
            Dim insertEnd As String = ")"
            ' StartsWith requires the statement to begin exactly with this text, spacing and
            ' opening parenthesis included.
            If (query.StartsWith(selectedTable)) Then
                Dim tableColumn As String = query.Substring(query.IndexOf(selectedTable) + selectedTable.Length)
                tableColumn = tableColumn.Substring(0, tableColumn.IndexOf(InsertTableX))
                Dim insertColumn As String = query.Substring(query.IndexOf(InsertTableX) + InsertTableX.Length)
                insertColumn = insertColumn.Substring(0, insertColumn.LastIndexOf(insertEnd))
                Dim columns() As String = Split(tableColumn, ",")
                Dim values() As String = Split(insertColumn, ",")
                Dim phoneIdColumn As Integer = -1

                builder.Append(selectedTable)
                For cnt As Integer = 0 To columns.Length - 1
                    builder.AppendFormat("{0},", columns(cnt))
                    ' The column must read `phoneid` with its backquotes, letter case ignored;
                    ' without backquotes phoneIdColumn stays -1 and no value is replaced.
                    If columns(cnt).ToLower = "`phoneid`" Then phoneIdColumn = cnt
                Next
                ' Removes the trailing comma left by the loop; the value loop below does the same.
                builder.Remove(builder.Length - 1, 1)

                builder.Append(InsertTableX)
                For cnt As Integer = 0 To values.Length - 1
                    Dim sqlValue As String = values(cnt)
                    If cnt = phoneIdColumn Then
                        ' Quotes are stripped for the lookup, and the new GUID is wrapped in
                        ' quotes again so the rebuilt value stays a SQL string.
                        If IsExistingValue("", g_dbTable_schemes, "phoneId", Replace(sqlValue, "'", ""), GetType(String)) Then
                            sqlValue = String.Format("'{0}'", HelpersBrileVia.Common.NewGUID(32))
                        End If
                    End If
                    builder.AppendFormat("{0},", sqlValue)
                Next
                builder.Remove(builder.Length - 1, 1)
                builder.Append(insertEnd)

                query = builder.ToString
            End If
        End Sub

        ''' <summary>
        ''' Same count as Common.ExistingValue, but takes a table name string instead of a dbTables
        ''' value and writes dataRowGUID and fieldValue into the SQL as they are passed.
        ''' </summary>
        Private Shared Function IsExistingValue(ByVal dataRowGUID As String, ByVal tableName As String, ByVal fieldName As String, ByVal fieldValue As String, ByVal fieldType As Type) As Boolean
            Dim sqlStmt As New System.Text.StringBuilder
            sqlStmt.AppendFormat("SELECT COUNT(*) FROM {0}", tableName)
            sqlStmt.AppendFormat(" WHERE GUID<>'{0}'", dataRowGUID)
            If (fieldType.Name.ToLower.IndexOf("string") > -1) Then
                sqlStmt.AppendFormat(" AND {0}='{1}'", fieldName, fieldValue)
            ElseIf IsNumeric(fieldValue) Then
                sqlStmt.AppendFormat(" AND {0}={1}", fieldName, CInt(fieldValue))
            Else
                sqlStmt.AppendFormat(" AND {0}='{1}'", fieldName, fieldValue)
            End If

            Return (SQL2.GetScalar(sqlStmt.ToString) > 0)
        End Function

        ''' <summary>
        ''' splits the ninja_accounts.vGroupGUID values into ninja_accounts and ninja_accounts_credentials
        ''' </summary>
        ''' <param name="dumpPath">path to the ninja database dump</param>
        ''' <remarks></remarks>
        Public Shared Function SplitAccountsAndCredentials(ByVal dumpPath As String) As Boolean
            ' Reads and decrypts a dump file, and for each INSERT INTO ninja_accounts statement
            ' splits the quoted value list by position into account fields and credential fields,
            ' writing them with Accounts.Save and Accounts.SaveCredentials; the credential row
            ' gets a fresh GUID and index 0. Positions 10 to 13 are not read. Returns True
            ' whenever it finishes; a value passed through CInt that is not numeric throws
            ' InvalidCastException out of the method.
            Dim filecontent As String
            Dim filePath As String = ""
            filecontent = HelpersBrileVia.InOut.FileToString(filePath, dumpPath)
            filecontent = HelpersAutoprov.HelpersNinjaTools.DecryptString(filecontent, "")

            Dim arrInserts As New ArrayList

            Dim arrSQLStatments() As String
            ' Uses the same statement marker as ImportData.
            arrSQLStatments = Split(filecontent, "%SQL_STATMENT_END%")
            For Each importSQLstatement As String In arrSQLStatments
                If (importSQLstatement > "") Then

                    If (importSQLstatement.StartsWith("INSERT INTO ninja_accounts")) Then
                        ' Keeps the text after "VALUES ('" and removes "');" so that splitting on
                        ' "','" leaves bare values. Example: VALUES ('g1','Last','First','7');
                        ' yields g1, Last, First and 7.
                        importSQLstatement = importSQLstatement.Substring(importSQLstatement.IndexOf("VALUES ('") + "VALUES ('".Length)
                        importSQLstatement = Replace(importSQLstatement, "');", "")
                        Dim arrValues() As String = Split(importSQLstatement, "','")
                        If (arrValues.Length > 0) Then
                            Dim accountGUID As String = arrValues(0)
                            Dim lastname As String = IIf(arrValues.Length > 1, arrValues(1), "")
                            Dim firstname As String = IIf(arrValues.Length > 2, arrValues(2), "")
                            Dim loginName As String = IIf(arrValues.Length > 3, arrValues(3), "")
                            Dim parameters As String = IIf(arrValues.Length > 4, arrValues(4), "")
                            Dim phoneId As String = IIf(arrValues.Length > 5, arrValues(5), "")
                            Dim telNumer As String = IIf(arrValues.Length > 6, arrValues(6), "")
                            Dim intUsername As String = IIf(arrValues.Length > 7, arrValues(7), "")
                            Dim overwrittenImsi As String = IIf(arrValues.Length > 8, arrValues(8), "")
                            Dim accountSlot As String = IIf(arrValues.Length > 9, arrValues(9), "")
                            Dim imsi As String = IIf(arrValues.Length > 14, arrValues(14), "")
                            Dim imei As String = IIf(arrValues.Length > 15, arrValues(15), "")
                            Dim isdn As String = IIf(arrValues.Length > 16, arrValues(16), "")
                            Dim dTimestamp As String = IIf(arrValues.Length > 17, arrValues(17), "")
                            Dim isDeleted As String = IIf(arrValues.Length > 18, arrValues(18), "")

                            Queries2.Accounts.Save(accountGUID, lastname, firstname, CInt(loginName), parameters, CInt(accountSlot), imsi, imei, isdn, isDeleted, True, CInt(dTimestamp), True)
                            Queries2.Accounts.SaveCredentials(HelpersBrileVia.Common.NewGUID(32), accountGUID, 0, phoneId, telNumer, intUsername, overwrittenImsi)

                        End If
                    End If

                End If
            Next

            Return True
        End Function

    End Class

#End Region

#Region "Config"

    ''' <summary>
    ''' Reads and writes the configuration row.
    ''' </summary>
    Public Class Config

        ''' <summary>
        ''' Returns the active, non-deleted configuration row, using the condition overload of
        ''' SELECT_ROW_FROM_TABLE with True as its last argument instead of a GUID lookup.
        ''' </summary>
        Public Shared Function getConfiguration() As DataRow
            Dim tablename As String
            Dim condition As String
            Dim DR As DataRow
            tablename = db.GetTableName(AutoprovConsts.dbTables.ninja_configuration)
            condition = "active=1" & _
                " AND Deleted=0"

            DR = SQL2.SELECT_ROW_FROM_TABLE(tablename, condition, True)

            Return DR
        End Function

        ''' <summary>
        ''' Every save marks the row active=1; nothing here deactivates other configuration rows.
        ''' </summary>
        Public Shared Function Save(ByVal configGUID As String, ByVal AprTemplatePath As String, _
            ByVal DownloadContentType As String, ByVal DownloadFileName As String, ByVal UseCryptedParams As Integer) As Boolean

            Dim arr As New ArrayList
            arr.Add(New SQL2.FieldValue("GUID", configGUID))
            arr.Add(New SQL2.FieldValue("active", 1))

            arr.Add(New SQL2.FieldValue("AprTemplatePath", AprTemplatePath))
            arr.Add(New SQL2.FieldValue("DownloadContentType", DownloadContentType))
            arr.Add(New SQL2.FieldValue("DownloadFileName", DownloadFileName))
            arr.Add(New SQL2.FieldValue("UseCryptedParams", UseCryptedParams))

            Return SQL2.SaveRow(db.GetTableName(AutoprovConsts.dbTables.ninja_configuration), arr, "GUID", configGUID, False)
        End Function

    End Class

#End Region

#Region "Agents"

    ''' <summary>
    ''' Agent logins, rights and scheme lists.
    ''' </summary>
    Public Class Agents

        ''' <summary>
        ''' Read once, on first use of Agents, so the agents table name stays fixed for the rest of
        ''' the run.
        ''' </summary>
        Private Shared tableName As String = db.GetTableName(AutoprovConsts.dbTables.ninja_agents)

        ''' <summary>
        ''' Agents ordered by Lastname, with deleted ones only when getDeleted is True and an
        ''' optional first-character filter on LoginName. The GUID&gt;'' term gives the AND parts
        ''' after it something to attach to.
        ''' </summary>
        Public Shared Function GetAgents(ByVal getDeleted As Boolean, ByVal alphaIndex As String) As DataTable
            Dim condition As New Text.StringBuilder
            condition.Append("GUID>''")
            If Not (getDeleted) Then
                condition.Append(" AND Deleted=0")
            End If
            condition.Append(Common.AppendAlphaIndexSearch(alphaIndex, Common.alphaIndexSearchFields.LoginName))

            Dim agents As DataTable = _
            SQL2.SELECT_FROM_TABLE(tableName, "*", "Lastname", SQL2.OrderBY.ASC, condition.ToString, 0)

            Return agents

        End Function

        ''' <summary>
        ''' Lists non-deleted agents that are not super admins, with GUID and a single Name column.
        ''' </summary>
        Public Shared Function GetAgents_NamesList() As DataTable
            Dim condition As String = String.Format("Deleted=0 AND isSuperAdmin=0")
            Dim result As DataTable = SQL2.SELECT_FROM_TABLE(tableName, "GUID, Firstname, Lastname", "Lastname", SQL2.OrderBY.ASC, condition, 0)
            result.Columns.Add(New DataColumn("Name", GetType(String)))

            For Each DR As DataRow In result.Rows
                ' Combines the names as "Lastname, Firstname", so Lastname X and Firstname Y give
                ' "X, Y"; the two source columns are removed afterwards.
                DR("Name") = String.Format("{0}, {1}", DR("Lastname"), DR("Firstname"))
            Next
            result.Columns.Remove("Lastname")
            result.Columns.Remove("Firstname")

            Return result
        End Function

        Public Shared Function GetAgent(ByVal agentGUID As String) As DataRow
            Dim DR As DataRow
            DR = Common.GetDataRow(AutoprovConsts.dbTables.ninja_agents, agentGUID)
            Return DR
        End Function
        ''' <summary>
        ''' Login lookup: only an active, non-deleted agent whose LoginName and LoginPsw both equal
        ''' the escaped text is returned; the password is compared in the SQL against the stored
        ''' column value.
        ''' </summary>
        Public Shared Function GetAgent(ByVal loginName As String, ByVal loginPsw As String) As DataRow
            Dim condition As New Text.StringBuilder
            condition.Append("Active=1")
            condition.Append(" AND Deleted=0")
            condition.AppendFormat(" AND LoginName='{0}'", Common.SqlEscape(loginName))
            condition.AppendFormat(" AND LoginPsw='{0}'", Common.SqlEscape(loginPsw))
            Return SQL2.SELECT_ROW_FROM_TABLE(tableName, condition.ToString, True)
        End Function
        ''' <summary>
        ''' Returns the LoginPsw value of the agent with that GUID.
        ''' </summary>
        Public Shared Function GetLoginPsw(ByVal agentGUID As String) As String
            Dim result As String = _
            SQL2.SELECT_SCALAR_FROM_TABLE(tableName, "LoginPsw", String.Format("GUID='{0}'", Common.SqlEscape(agentGUID)), GetType(String))
            Return result
        End Function

        ''' <summary>
        ''' Deletes nothing: it loads every agent, deleted rows included, and filters them in memory
        ''' with DataTable.Select for rows other than agentGUID having IsActive=1 and AgentType 0,
        ''' returning True when at least one exists.
        ''' </summary>
        Public Shared Function TryDeleteAgent(ByVal agentGUID As String) As Boolean
            'checks if there are other active superAdmins
            Dim dtAgents As DataTable = GetAgents(True, "")
            Dim filter As String = _
                String.Format( _
                "GUID<>'{0}' AND IsActive=1 AND AgentType={1}", agentGUID, 0)
            Dim otherSuperAdmins As DataRow() = dtAgents.Select(filter)

            Return otherSuperAdmins.Length > 0
        End Function

        ''' <summary>
        ''' Counts agents with the same LoginName, deleted ones included. With an agentGUID that
        ''' agent is excluded, so keeping one's current name is no clash, while an empty agentGUID
        ''' checks a new agent against all rows.
        ''' </summary>
        Public Shared Function IsUsedLoginName(ByVal agentGUID As String, ByVal loginName As String) As Boolean
            Dim result As Boolean = False
            Dim strSelect As String = "SELECT COUNT(*) FROM " & tableName
            strSelect = strSelect & " WHERE LoginName='" & Common.SqlEscape(loginName) & "'"
            If (agentGUID > "") Then strSelect = strSelect & " AND GUID<>'" & Common.SqlEscape(agentGUID) & "'"
            result = CInt(SQL2.GetScalar(strSelect)) > 0
            Return result
        End Function

        ''' <summary>
        ''' Builds the field list for the agent row keyed by agentGUID. Rights, Schemes, LoginPsw
        ''' and Deleted are sent only when their save flags are True, so an edit can leave them out
        ''' of the write; Salutation is always written as 0.
        ''' </summary>
        Public Shared Function Save(ByVal agentGUID As String, _
            ByVal active As Integer, ByVal isSuperAdmin As Integer, _
            ByVal rights As String, ByVal saveRights As Boolean, _
            ByVal schemes As String, ByVal saveSchemes As Boolean, _
            ByVal loginName As String, ByVal loginPsw As String, ByVal savePassword As Boolean, _
            ByVal Firstname As String, ByVal Lastname As String, ByVal Email As String, ByVal deleted As Integer, ByVal saveDeleted As Boolean) As Boolean

            Dim arr As New ArrayList
            arr.Add(New SQL2.FieldValue("GUID", agentGUID))
            arr.Add(New SQL2.FieldValue("active", active))
            arr.Add(New SQL2.FieldValue("isSuperAdmin", isSuperAdmin))
            If saveRights Then arr.Add(New SQL2.FieldValue("Rights", rights))
            If (saveSchemes) Then arr.Add(New SQL2.FieldValue("Schemes", schemes))
            arr.Add(New SQL2.FieldValue("LoginName", loginName))
            If (savePassword) Then arr.Add(New SQL2.FieldValue("LoginPsw", loginPsw))
            arr.Add(New SQL2.FieldValue("Salutation", 0))
            arr.Add(New SQL2.FieldValue("Firstname", Firstname))
            arr.Add(New SQL2.FieldValue("Lastname", Lastname))
            arr.Add(New SQL2.FieldValue("Email", Email))
            If saveDeleted Then arr.Add(New SQL2.FieldValue("Deleted", deleted))

            Save = SQL2.SaveRow(tableName, arr, "GUID", agentGUID, False)
        End Function

        ''' <summary>
        ''' Writes only the Schemes text; getSchemes splits that text on semicolons, so it should
        ''' hold scheme GUIDs separated by ';'.
        ''' </summary>
        Public Shared Function UpdateSchemes(ByVal agentGUID As String, ByVal schemes As String) As Boolean
            Dim arr As New ArrayList
            arr.Add(New SQL2.FieldValue("GUID", agentGUID))
            arr.Add(New SQL2.FieldValue("Schemes", schemes))

            Return SQL2.SaveRow(tableName, arr, "GUID", agentGUID, False)
        End Function


    End Class

#End Region

#Region "Schemes"

    ''' <summary>
    ''' Scheme reads and writes, brand maintenance against the licence, duplication and removal with
    ''' all child rows.
    ''' </summary>
    Public Class Schemes

        ''' <summary>
        ''' Resolved once when Schemes is first used.
        ''' </summary>
        Private Shared dbTable As String = db.GetTableName(AutoprovConsts.dbTables.ninja_schemes)

        ''' <summary>
        ''' Before reading, repairs brand assignments against the licence: non-brand schemes with
        ''' brandId 0 get the first licensed brand, and when exactly one brand is licensed every
        ''' non-brand scheme of another brand is moved to it and its software folder is deleted. It
        ''' then returns five tables in fixed order: Schemes, PollTimer, Polls, Brands,
        ''' FetchUrlSequences. licenseBrands needs at least one entry whenever either repair
        ''' applies, since both read licenseBrands(0).
        ''' </summary>
        Public Shared Function getSchemes(ByVal agentIsSuperAdmin As Boolean, _
                ByVal allowedSchemes As ArrayList, ByVal onlyThisAgentGUID As String, ByVal isBrand As Boolean, _
                ByVal deletedSchemes As Boolean, ByVal alphaIndex As String, ByVal licensePollTimer As Integer, _
                ByVal licenseBrands As List(Of HelpersAutoprov.XLicense.LicBrand), ByVal softwareFolderPath As String) As DataSet

            Dim strSelect As New Text.StringBuilder
            Dim DS As New DataSet
            Dim boolIsBrand As Integer = 0
            If (isBrand) Then boolIsBrand = 1

            'check if License has changed, and as a result some schemes should be deleted
            Dim tempSqlWhere As String = "isBrand=0 AND brandId=0"
            Dim cntRemainingNullSchemes As Integer = _
                SQL2.SELECT_COUNT_FROM_TABLE(dbTable, tempSqlWhere)
            If cntRemainingNullSchemes > 0 Then
                'set brandId=currently_licensed_brandId for all remaining NULL schemes
                SQL2.ExecuteCommand(String.Format("UPDATE {0} SET brandId={1} WHERE {2}", dbTable, licenseBrands(0).BrandID, tempSqlWhere))
            End If
            If licenseBrands.Count = 1 Then
                'check schemes of currently unlicensed brands
                tempSqlWhere = String.Format("isBrand=0 AND brandId<>{0}", licenseBrands(0).BrandID)
                If SQL2.SELECT_COUNT_FROM_TABLE(dbTable, tempSqlWhere) > 0 Then
                    'set brandId=currently_licensed_brandId for all schemes of unlicensed brands
                    Dim tempArr As ArrayList = SQL2.GetArrayList(String.Format("SELECT GUID FROM {0} WHERE {1}", dbTable, tempSqlWhere))
                    SQL2.ExecuteCommand(String.Format("UPDATE {0} SET brandId={1} WHERE {2}", dbTable, licenseBrands(0).BrandID, tempSqlWhere))
                    For Each tempGUID As String In tempArr
                        ' softwareFolderPath is joined to each GUID without a separator, so it
                        ' must end with one.
                        HelpersBrileVia.InOut.DeleteDirectory(String.Format("{0}{1}", softwareFolderPath, tempGUID))
                    Next
                End If
            End If


            strSelect.AppendFormat("SELECT * FROM {0}", dbTable)
            strSelect.Append(" WHERE GUID<>''")
            strSelect.AppendFormat(" AND isBrand={0}", boolIsBrand)
            ' deletedSchemes True keeps only rows with Deleted=0; False returns deleted and
            ' non-deleted rows alike.
            If deletedSchemes Then strSelect.Append(" AND Deleted=0")
            ' A non-super-admin sees only allowedSchemes, and an empty list is replaced so the IN
            ' clause is never empty, which would be invalid SQL. A super admin sees everything
            ' unless onlyThisAgentGUID names an agent, whose semicolon separated Schemes list then
            ' limits the result; an unknown agent adds no limit.
            If (agentIsSuperAdmin = False) Then
                Dim strAllowedSchemes As String = HelpersBrileVia.Common.ArrayToString(allowedSchemes, ",", "'", "'")
                If strAllowedSchemes = "" Then strAllowedSchemes = "''"
                strSelect.AppendFormat(" AND GUID IN ({0})", strAllowedSchemes)
            ElseIf (onlyThisAgentGUID > "") Then
                Dim DRAgent As DataRow
                DRAgent = SQL2.SELECT_ROW_FROM_TABLE(DB.GetTableName(AutoprovConsts.dbTables.ninja_agents), onlyThisAgentGUID, "GUID", "")
                If (DRAgent IsNot Nothing) Then
                    Dim strSchemes As New Text.StringBuilder
                    allowedSchemes = HelpersBrileVia.Common.StringToArrayList(DRAgent("Schemes"), ";", GetType(String))
                    If allowedSchemes.Count = 0 Then allowedSchemes.Add("''")
                    strSelect.AppendFormat(" AND GUID IN ({0})", HelpersBrileVia.Common.ArrayToString(allowedSchemes, ",", "'", "'"))
                End If
            End If
            strSelect.Append(Common.AppendAlphaIndexSearch(alphaIndex, Common.alphaIndexSearchFields.Description))
            strSelect.Append(" ORDER BY Description ASC")
            Dim DTSchemes As DataTable = SQL2.GetDataTable(strSelect.ToString)
            DTSchemes.TableName = "Schemes"
            ' Each integer flag column gets a Boolean twin; CBool maps 0 to False and any other
            ' number to True, and throws InvalidCastException on DBNull, so the source columns
            ' must hold values.
            DTSchemes.Columns.Add(New DataColumn("boolActive", GetType(Boolean)))
            DTSchemes.Columns.Add(New DataColumn("boolDisablePoll", GetType(Boolean)))
            DTSchemes.Columns.Add(New DataColumn("boolPriorPoll", GetType(Boolean)))
            DTSchemes.Columns.Add(New DataColumn("boolACSActive", GetType(Boolean)))
            DTSchemes.Columns.Add(New DataColumn("boolForceDisplayName", GetType(Boolean)))
            DTSchemes.Columns.Add(New DataColumn("boolForceUsername", GetType(Boolean)))
            DTSchemes.Columns.Add(New DataColumn("boolForceAuthUsername", GetType(Boolean)))
            DTSchemes.Columns.Add(New DataColumn("boolForcePassword", GetType(Boolean)))
            For Each DR As DataRow In DTSchemes.Rows
                DR("boolActive") = CBool(DR("active"))
                DR("boolDisablePoll") = CBool(DR("disablePoll"))
                DR("boolPriorPoll") = CBool(DR("priorPoll"))
                DR("boolACSActive") = CBool(DR("ACSActive"))
                DR("boolForceDisplayName") = CBool(DR("forceDisplayName"))
                DR("boolForceUsername") = CBool(DR("forceUsername"))
                DR("boolForceAuthUsername") = CBool(DR("forceAuthUsername"))
                DR("boolForcePassword") = CBool(DR("forcePassword"))
            Next

            'Polls
            Dim DTPolls As DataTable = Converts.EnumToDataTable(GetType(AutoprovConsts.Polls), True)
            Dim arrDR As DataRow() = DTPolls.Select(String.Format("name='{0}'", System.Enum.GetName(GetType(AutoprovConsts.Polls), AutoprovConsts.Polls.tBackground)))
            If (arrDR.Length > 0) Then DTPolls.Rows.Remove(arrDR(0))

            'Marken
            Dim DTBrands As New DataTable
            DTBrands.Columns.Add(New DataColumn("Name", GetType(String)))
            DTBrands.Columns.Add(New DataColumn("Value", GetType(Integer)))
            ' Only enabled licensed brands are offered, with BrandID as Value.
            For Each brand As HelpersAutoprov.XLicense.LicBrand In licenseBrands
                If (brand.Enabled) Then
                    Dim DRB As DataRow = DTBrands.NewRow
                    DRB("Name") = brand.BrandName
                    DRB("Value") = brand.BrandID
                    DTBrands.Rows.Add(DRB)
                End If
            Next

            'Fetch Url Sequences
            Dim DTFetchUrlSequences As DataTable = Converts.EnumToDataTable(GetType(AutoprovConsts.fetchUrlSequence), False)

            'PollTimer
            Dim DTPollTimer As New DataTable
            DTPollTimer.Columns.Add("Name", GetType(String))
            DTPollTimer.Columns.Add("Value", GetType(Integer))
            ' Only timers at or above licensePollTimer are offered. Example: licensePollTimer 25
            ' keeps 16 of the 20 entries, 25 through 600, and the Name for 30 is the text 30
            ' followed by a double quote character.
            Dim arrPollTimers() As Integer = {10, 12, 15, 20, 25, 30, 40, 45, 50, 60, 90, 120, 180, 240, 300, 360, 420, 480, 540, 600}
            For Each pollTimer As Integer In arrPollTimers
                If pollTimer >= licensePollTimer Then
                    Dim DR As DataRow = DTPollTimer.NewRow
                    DR("Name") = String.Format("{0}""", pollTimer)
                    DR("Value") = pollTimer
                    DTPollTimer.Rows.Add(DR)
                End If
            Next

            DS.Tables.Add(DTSchemes)
            DS.Tables.Add(DTPollTimer)
            DS.Tables.Add(DTPolls)
            DS.Tables.Add(DTBrands)
            DS.Tables.Add(DTFetchUrlSequences)

            ' Tables are renamed by position, so the Add order above decides which name each table
            ' gets.
            DS.Tables(0).TableName = "Schemes"
            DS.Tables(1).TableName = "PollTimer"
            DS.Tables(2).TableName = "Polls"
            DS.Tables(3).TableName = "Brands"
            DS.Tables(4).TableName = "FetchUrlSequences"
            getSchemes = DS
        End Function

        ''' <summary>
        ''' Reads the MaxLicences column of one scheme as an Integer.
        ''' </summary>
        Public Shared Function GetMaxLicenses(ByVal schemeGUID As String) As Integer
            Dim condition As String = String.Format("GUID='{0}'", Common.SqlEscape(schemeGUID))
            Return CInt(SQL2.SELECT_SCALAR_FROM_TABLE(dbTable, "MaxLicences", condition, GetType(Integer)))
        End Function

        ''' <summary>
        ''' Short list of non-deleted schemes ordered by Description. The agent limit applies only
        ''' when isSuperAdmin is False and agentSchemes is not Nothing; an empty list then becomes a
        ''' quoted empty literal so the IN clause stays valid. getPolls and GetLicenseKeys pass True
        ''' and Nothing to get every scheme.
        ''' </summary>
        Public Shared Function getSchemesList(ByVal isSuperAdmin As Boolean, ByVal agentSchemes As ArrayList) As DataTable
            Dim fieldNames As String = "GUID, Description, isBrand, brandId"
            Dim SQL_WHERE As New Text.StringBuilder
            SQL_WHERE.Append("GUID<>'' AND Deleted=0")
            If Not isSuperAdmin And agentSchemes IsNot Nothing Then
                SQL_WHERE.AppendFormat(" AND GUID IN ({0})", If(agentSchemes.Count > 0, HelpersBrileVia.Common.ArrayToString(agentSchemes, ",", "'", "'"), "''"))
            End If

            Return SQL2.SELECT_FROM_TABLE(dbTable, fieldNames, "Description", SQL2.OrderBY.ASC, SQL_WHERE.ToString, 0)
        End Function

        ''' <summary>
        ''' Writes the full scheme row keyed by schemeGUID; enum arguments are stored as integers
        ''' and Deleted only when saveDeleted is True.
        ''' </summary>
        Public Shared Function Save(ByVal schemeGUID As String, ByVal description As String, ByVal active As Integer, ByVal isBrand As Integer, _
                ByVal phoneId As String, ByVal disablePoll As Integer, ByVal pollTimer As Integer, ByVal priorPoll As Integer, _
        ByVal pollIndex As AutoprovConsts.Polls, _
                ByVal brandId As Integer, ByVal ACSActive As Integer, ByVal ACSServer As String, ByVal maxLicences As Integer, ByVal validUntil As Date, _
                ByVal forceDisplayName As Integer, ByVal forceUsername As Integer, ByVal forceAuthUsername As Integer, ByVal forcePassword As Integer, _
                ByVal fetchUrlSequence As AutoprovConsts.fetchUrlSequence, _
                ByVal deleted As Integer, ByVal saveDeleted As Boolean) As Boolean

            Dim arr As New ArrayList
            arr.Add(New SQL2.FieldValue("GUID", schemeGUID))
            arr.Add(New SQL2.FieldValue("Description", description))

            arr.Add(New SQL2.FieldValue("active", active))
            arr.Add(New SQL2.FieldValue("isBrand", isBrand))
            arr.Add(New SQL2.FieldValue("phoneId", phoneId))
            arr.Add(New SQL2.FieldValue("disablePoll", disablePoll))
            arr.Add(New SQL2.FieldValue("pollTimer", pollTimer))
            arr.Add(New SQL2.FieldValue("priorPoll", priorPoll))
            arr.Add(New SQL2.FieldValue("pollIndex", CInt(pollIndex)))

            arr.Add(New SQL2.FieldValue("brandId", brandId))
            arr.Add(New SQL2.FieldValue("ACSActive", ACSActive))
            arr.Add(New SQL2.FieldValue("ACSServer", ACSServer))
            arr.Add(New SQL2.FieldValue("maxLicences", maxLicences))
            arr.Add(New SQL2.FieldValue("validUntil", validUntil))

            arr.Add(New SQL2.FieldValue("forceDisplayName", forceDisplayName))
            arr.Add(New SQL2.FieldValue("forceUsername", forceUsername))
            arr.Add(New SQL2.FieldValue("forceAuthUsername", forceAuthUsername))
            arr.Add(New SQL2.FieldValue("forcePassword", forcePassword))
            arr.Add(New SQL2.FieldValue("fetchUrlSequence", CInt(fetchUrlSequence)))

            If (saveDeleted) Then arr.Add(New SQL2.FieldValue("Deleted", deleted))

            Save = SQL2.SaveRow(dbTable, arr, "GUID", schemeGUID, False)
        End Function

        ''' <summary>
        ''' Copies a scheme under a new GUID and new phoneId with " [DUPL]" after its description,
        ''' then its files, its tParams and tInstallation params including deleted ones, and
        ''' optionally its non-deleted groups and, only together with groups, their accounts and
        ''' credentials. New group and account GUIDs are kept in lists parallel to the old ones so
        ''' children can be pointed at the copies. Returns True even when the source is missing;
        ''' newSchemeGUID then stays unchanged.
        ''' </summary>
        Public Shared Function duplicateScheme(ByVal schemeGUID As String, ByRef newSchemeGUID As String, ByVal duplicateGroups As Boolean, ByVal duplicateAccounts As Boolean) As Boolean
            'duplicates the the scheme to a new temporary scheme with the same value but some speciality (Description)
            'so it can be changed to the desired strings without 'destroying' the exisiting scheme

            Dim DR_Schemes As DataRow = SQL2.SELECT_ROW_FROM_TABLE(DB.GetTableName(AutoprovConsts.dbTables.ninja_schemes), schemeGUID, "GUID", "")
            If (DR_Schemes IsNot Nothing) Then
                Dim newDesc As String
                Dim newPhoneId As String
                Dim tablename As String
                newSchemeGUID = HelpersBrileVia.Common.NewGUID(32)
                newPhoneId = HelpersBrileVia.Common.NewGUID(32)
                newDesc = String.Format("{0} [DUPL]", DR_Schemes("description"))
                ' A new phoneId keeps the copy from sharing the source's phone ID, which
                ' ImportData and ReplacePhoneID also keep unique.
                Schemes.Save(newSchemeGUID, newDesc, DR_Schemes("active"), DR_Schemes("isBrand"), newPhoneId, DR_Schemes("disablePoll"), DR_Schemes("pollTimer"), DR_Schemes("priorPoll"), DR_Schemes("pollIndex"), DR_Schemes("brandId"), DR_Schemes("ACSActive"), DR_Schemes("ACSServer"), DR_Schemes("maxLicences"), DR_Schemes("validUntil"), DR_Schemes("forceDisplayName"), DR_Schemes("forceUsername"), DR_Schemes("forceAuthUsername"), DR_Schemes("forcePassword"), DR_Schemes("fetchUrlSequence"), DR_Schemes("deleted"), True)

                'duplicate update schemeGUID for all schemefiles
                Dim DT_Files As DataTable = Files.GetFiles(schemeGUID, True)
                ' File rows carry no GUID field; SaveMultiRow is told GUID is the String key, and
                ' the literal 0 in its row count argument means the count is discarded.
                Dim arrFiles As New ArrayList
                For Each DR_File As DataRow In DT_Files.Rows
                    Dim arrFileParams As New ArrayList
                    arrFileParams.Add(New SQL2.FieldValue("SchemeGUID", newSchemeGUID))
                    arrFileParams.Add(New SQL2.FieldValue("FileName", DR_File("FileName")))
                    arrFileParams.Add(New SQL2.FieldValue("FileSize", DR_File("FileSize")))
                    arrFileParams.Add(New SQL2.FieldValue("FileBytes", DR_File("FileBytes")))
                    arrFileParams.Add(New SQL2.FieldValue("CreatedDate", Date.Now))
                    arrFiles.Add(arrFileParams)
                Next
                tablename = db.GetTableName(AutoprovConsts.dbTables.ninja_files)
                SQL2.SaveMultiRow(tablename, arrFiles, "GUID", GetType(String), 0)


                ' With deletedParams False getParams_DT adds no Deleted filter, so deleted params
                ' are copied too; Merge appends the installation rows to the same table.
                Dim DT_Params As DataTable = Params.getParams_DT(schemeGUID, AutoprovConsts.ParamsTypes.tParams, False)
                DT_Params.Merge(Params.getParams_DT(schemeGUID, AutoprovConsts.ParamsTypes.tInstallation, False))
                arrFiles = New ArrayList
                For Each DR_Param As DataRow In DT_Params.Rows
                    Dim arrFileParams As New ArrayList
                    arrFileParams.Add(New SQL2.FieldValue("SchemeGUID", newSchemeGUID))
                    arrFileParams.Add(New SQL2.FieldValue("active", DR_Param("active")))
                    arrFileParams.Add(New SQL2.FieldValue("paramsType", DR_Param("paramsType")))
                    arrFileParams.Add(New SQL2.FieldValue("lcid", DR_Param("lcid")))
                    arrFileParams.Add(New SQL2.FieldValue("params", DR_Param("params")))
                    arrFileParams.Add(New SQL2.FieldValue("messageType", DR_Param("messageType")))
                    arrFiles.Add(arrFileParams)
                Next
                tablename = db.GetTableName(AutoprovConsts.dbTables.ninja_params)
                SQL2.SaveMultiRow(tablename, arrFiles, "GUID", GetType(String), 0)

                If (duplicateGroups) Then
                    Dim tableGroup As String = String.Format(db.GetTableName(AutoprovConsts.dbTables.ninja_groups))
                    Dim tableAccount As String = String.Format(db.GetTableName(AutoprovConsts.dbTables.ninja_accounts))
                    Dim strWhere As String = String.Format("SchemeGUID='{0}' AND Deleted=0", Common.SqlEscape(schemeGUID))

                    'insert new groups with new groupGUID and keep track for later insert of account with new groupGUID
                    Dim arrAccountGroupGUIDs As New ArrayList
                    Dim arrNewAccountGroupGUIDs As New ArrayList
                    arrFiles = New ArrayList
                    For Each DR_Group As DataRow In SQL2.SELECT_FROM_TABLE(tableGroup, strWhere, False).Rows
                        Dim newGroupGUID As String = HelpersBrileVia.Common.NewGUID(32)
                        arrAccountGroupGUIDs.Add(DR_Group("GUID"))
                        arrNewAccountGroupGUIDs.Add(newGroupGUID)

                        Dim arrGroupParams As New ArrayList
                        arrGroupParams.Add(New SQL2.FieldValue("GUID", newGroupGUID))
                        arrGroupParams.Add(New SQL2.FieldValue("SchemeGUID", newSchemeGUID))
                        arrGroupParams.Add(New SQL2.FieldValue("active", DR_Group("active")))
                        arrGroupParams.Add(New SQL2.FieldValue("description", DR_Group("description")))
                        arrGroupParams.Add(New SQL2.FieldValue("priorPoll", DR_Group("priorPoll")))
                        arrGroupParams.Add(New SQL2.FieldValue("pollIndex", DR_Group("pollIndex")))
                        arrGroupParams.Add(New SQL2.FieldValue("params", DR_Group("Params")))
                        arrFiles.Add(arrGroupParams)
                    Next
                    SQL2.SaveMultiRow(tableGroup, arrFiles, "GUID", GetType(String), 0)

                    If (duplicateAccounts) Then
                        Dim arrAccountGUIDs As New ArrayList
                        Dim arrNewAccountGUIDs As New ArrayList
                        arrFiles = New ArrayList
                        ' Accounts are selected with the same strWhere as the groups: the old
                        ' scheme and Deleted=0.
                        For Each DR_Account As DataRow In SQL2.SELECT_FROM_TABLE(tableAccount, strWhere, False).Rows
                            ' An account whose group was not copied (deleted or missing) is left out.
                            If arrAccountGroupGUIDs.IndexOf(DR_Account("GroupGUID")) < 0 Then Continue For
                            Dim newAccountGroupGUID As String = arrNewAccountGroupGUIDs(arrAccountGroupGUIDs.IndexOf(DR_Account("GroupGUID")))
                            Dim newAccountGUID As String = HelpersBrileVia.Common.NewGUID(32)
                            ' Old and new account GUIDs are kept in matching order for
                            ' DuplicateCredentials, which maps each credential through the same
                            ' index.
                            arrAccountGUIDs.Add(DR_Account("GUID"))
                            arrNewAccountGUIDs.Add(newAccountGUID)

                            Dim arrAccountParams As New ArrayList
                            arrAccountParams.Add(New SQL2.FieldValue("GUID", newAccountGUID))
                            arrAccountParams.Add(New SQL2.FieldValue("SchemeGUID", newSchemeGUID))
                            arrAccountParams.Add(New SQL2.FieldValue("GroupGUID", newAccountGroupGUID))
                            arrAccountParams.Add(New SQL2.FieldValue("active", DR_Account("active")))
                            arrAccountParams.Add(New SQL2.FieldValue("description", DR_Account("description")))
                            arrAccountParams.Add(New SQL2.FieldValue("pollIndex", DR_Account("pollIndex")))
                            arrAccountParams.Add(New SQL2.FieldValue("intUsername", DR_Account("intUsername")))
                            arrAccountParams.Add(New SQL2.FieldValue("intPassword", DR_Account("intPassword")))
                            arrAccountParams.Add(New SQL2.FieldValue("pcInfo", DR_Account("pcInfo")))
                            arrFiles.Add(arrAccountParams)
                        Next
                        SQL2.SaveMultiRow(tableAccount, arrFiles, "GUID", GetType(String), 0)

                        Accounts.DuplicateCredentials(arrAccountGUIDs, arrNewAccountGUIDs)
                    End If
                End If

            End If

            Return True
        End Function

        ''' <summary>
        ''' Deletes a scheme and everything keyed to it. Accounts go through
        ''' RemoveAccounts_FromScheme, which reads their GUIDs before deleting them, because
        ''' credentials are keyed by AccountGUID and cannot be found once the accounts are gone.
        ''' Returns True whatever the deletes report.
        ''' </summary>
        Public Shared Function RemoveScheme(ByVal schemeGUID As String) As Boolean
            Common.DELETE_FROM_TABLE("Queries.Schemes.RemoveScheme()", AutoprovConsts.dbTables.ninja_schemes, schemeGUID)
            Common.DELETE_FROM_TABLE("Queries.Schemes.RemoveScheme()", AutoprovConsts.dbTables.ninja_files, schemeGUID, "SchemeGUID")
            Common.DELETE_FROM_TABLE("Queries.Schemes.RemoveScheme()", AutoprovConsts.dbTables.ninja_groups, schemeGUID, "SchemeGUID")
            Accounts.RemoveAccounts_FromScheme(schemeGUID)
            Common.DELETE_FROM_TABLE("Queries.Schemes.RemoveScheme()", AutoprovConsts.dbTables.ninja_params, schemeGUID, "SchemeGUID")
            Return True
        End Function

        ''' <summary>
        ''' Reads PollTimer of one scheme as an Integer.
        ''' </summary>
        Public Shared Function GetPollTimer(ByVal schemeGUID As String) As Integer
            Dim result As Integer = CInt(SQL2.SELECT_SCALAR_FROM_TABLE(dbTable, "PollTimer", String.Format("GUID='{0}'", Common.SqlEscape(schemeGUID)), GetType(Integer)))
            Return result
        End Function

        ''' <summary>
        ''' Largest pollTimer among active, non-deleted, non-brand schemes that are still valid:
        ''' ValidUntil either equals the fixed sentinel date built in code or lies today or later.
        ''' The date literal differs per database type: quoted for MySql, between # signs for OleDb,
        ''' and the helper's output as is for Sqlite.
        ''' </summary>
        Public Shared Function GetMaxPollTimer() As Integer
            Dim dbTypeOfThisSystem As SQL2.dbTypes = SQL2.GetDbType
            Dim sqlStmt As New Text.StringBuilder
            sqlStmt.AppendFormat("SELECT MAX(pollTimer) FROM {0}", dbTable)
            sqlStmt.Append(" WHERE Deleted=0 ")
            sqlStmt.Append(" AND active=1 ")
            sqlStmt.Append(" AND isBrand=0")
            sqlStmt.Append(" AND (")
            If dbTypeOfThisSystem = SQL2.dbTypes.MySql Then
                sqlStmt.AppendFormat(" ValidUntil='{0}' OR ValidUntil>='{1}'", HelpersBrileVia.Common.MySqlDate(New Date(1899, 12, 31), False), HelpersBrileVia.Common.MySqlDate(DateAndTime.Today, False))
            ElseIf dbTypeOfThisSystem = SQL2.dbTypes.OleDb Then
                sqlStmt.AppendFormat(" ValidUntil=#{0}# OR ValidUntil>=#{1}#", HelpersBrileVia.Common.OleDbDate(New Date(1899, 12, 31), False), HelpersBrileVia.Common.OleDbDate(DateAndTime.Today, False))
            ElseIf dbTypeOfThisSystem = SQL2.dbTypes.Sqlite Then
                sqlStmt.AppendFormat(" ValidUntil={0} OR ValidUntil>={1}", HelpersBrileVia.Common.SQLiteDate(New Date(1899, 12, 31)), HelpersBrileVia.Common.SQLiteDate(DateAndTime.Today))
            End If
            sqlStmt.Append(")")
            Dim result As Integer = CInt(SQL2.SELECT_SCALAR_FROM_TABLE(sqlStmt.ToString, GetType(Integer)))
            Return result
        End Function

        ''' <summary>
        ''' Reads IsBrand and writes the other state: 1 becomes 0, and any other value, 0 included,
        ''' becomes 1.
        ''' </summary>
        Public Shared Function ToggleIsBrand(ByVal schemeGUID As String) As Boolean
            Dim curIsBrand As Integer = CInt(SQL2.SELECT_SCALAR_FROM_TABLE(dbTable, "IsBrand", String.Format("GUID='{0}'", Common.SqlEscape(schemeGUID)), GetType(Integer)))
            curIsBrand = IIf(curIsBrand = 1, 0, 1)

            Dim arr As New ArrayList
            arr.Add(New SQL2.FieldValue("isBrand", curIsBrand))

            Return SQL2.SaveRow(dbTable, arr, "GUID", schemeGUID, False)
        End Function

    End Class

#End Region

#Region "Groups"

    ''' <summary>
    ''' Reads and writes groups and duplicates or removes them with their accounts.
    ''' </summary>
    Public Class Groups

        ''' <summary>
        ''' Writes the group row keyed by groupGUID, Deleted only with saveDeleted.
        ''' </summary>
        Public Shared Function Save(ByVal groupGUID As String, ByVal schemeGUID As String, ByVal active As Integer, ByVal description As String, _
                ByVal priorPoll As Integer, ByVal pollIndex As AutoprovConsts.Polls, ByVal params As String, _
                ByVal deleted As Integer, ByVal saveDeleted As Boolean) As Boolean

            Dim sqlArr As New ArrayList
            sqlArr.Add(New SQL2.FieldValue("GUID", groupGUID))
            sqlArr.Add(New SQL2.FieldValue("SchemeGUID", schemeGUID))
            sqlArr.Add(New SQL2.FieldValue("active", active))
            sqlArr.Add(New SQL2.FieldValue("description", description))
            sqlArr.Add(New SQL2.FieldValue("priorPoll", priorPoll))
            sqlArr.Add(New SQL2.FieldValue("pollIndex", CInt(pollIndex)))
            sqlArr.Add(New SQL2.FieldValue("params", params))
            If (saveDeleted) Then sqlArr.Add(New SQL2.FieldValue("Deleted", deleted))

            Save = SQL2.SaveRow(DB.GetTableName(AutoprovConsts.dbTables.ninja_groups), sqlArr, "GUID", groupGUID, False)
        End Function

        ''' <summary>
        ''' Non-deleted groups of a scheme. With addEmptyRow a row with empty GUID and description
        ''' is placed at index 0; only GUID, description and Deleted are set, so its other columns
        ''' stay DBNull. Accounts.getAccounts calls this with addEmptyRow True.
        ''' </summary>
        Public Shared Function getGroups(ByVal schemeGUID As String, ByVal addEmptyRow As Boolean) As DataTable
            Dim strSelect As New Text.StringBuilder
            strSelect.AppendFormat("SELECT * FROM {0}", DB.GetTableName(AutoprovConsts.dbTables.ninja_groups))
            strSelect.AppendFormat(" WHERE SchemeGUID='{0}'", Common.SqlEscape(schemeGUID))
            strSelect.Append(" AND Deleted=0")
            Dim DT As DataTable = SQL2.GetDataTable(strSelect.ToString)
            If addEmptyRow Then
                Dim DR As DataRow = DT.NewRow
                DR("GUID") = ""
                DR("description") = ""
                DR("Deleted") = 0
                DT.Rows.InsertAt(DR, 0)
            End If
            Return DT
        End Function

        ''' <summary>
        ''' Groups of a scheme, only non-deleted ones when deletedGroups is True, plus the Accounts
        ''' and Polls tables that Accounts.getAccounts builds for the whole scheme, returned under
        ''' the names Groups, Accounts and Polls.
        ''' </summary>
        Public Shared Function getGroups(ByVal schemeGUID As String, ByVal deletedGroups As Boolean, ByVal deletedAccounts As Boolean, ByVal alphaIndex As String, ByVal filter As Consts.Filter.Accounts) As DataSet
            Dim strSelect As String = ""
            Dim DS As New DataSet
            strSelect = "SELECT * FROM " & DB.GetTableName(AutoprovConsts.dbTables.ninja_groups)
            strSelect = strSelect & " WHERE SchemeGUID='" & Common.SqlEscape(schemeGUID) & "'"
            If (deletedGroups) Then strSelect = strSelect & " AND Deleted=0"
            Dim DT_Groups As DataTable = SQL2.GetDataTable(strSelect)
            DT_Groups.Columns.Add(New DataColumn("boolActive", GetType(Boolean)))
            DT_Groups.Columns.Add(New DataColumn("boolPriorPoll", GetType(Boolean)))
            For Each DR As DataRow In DT_Groups.Rows
                DR("boolActive") = CBool(DR("active"))
                DR("boolPriorPoll") = CBool(DR("priorPoll"))
            Next

            Dim DS_Accounts As DataSet = Accounts.getAccounts(schemeGUID, "", False, deletedAccounts, alphaIndex, filter)

            DS.Tables.Add(DT_Groups)
            ' Copy is needed because a DataTable can belong to only one DataSet; adding the
            ' original, still held by DS_Accounts, would throw ArgumentException.
            DS.Tables.Add(DS_Accounts.Tables("Accounts").Copy)
            DS.Tables.Add(DS_Accounts.Tables("Polls").Copy)

            DS.Tables(0).TableName = "Groups"
            DS.Tables(1).TableName = "Accounts"
            DS.Tables(2).TableName = "Polls"

            Return DS
        End Function

        ''' <summary>
        ''' Copies a group within its scheme under a new GUID with " (BIS)" after its description,
        ''' then its non-deleted accounts under new GUIDs pointed at the new group, then their
        ''' credentials. Returns True even when the group is missing.
        ''' </summary>
        Public Shared Function duplicateGroup(ByVal groupGUID As String) As Boolean
            Dim DR_Group As DataRow = SQL2.SELECT_ROW_FROM_TABLE(DB.GetTableName(AutoprovConsts.dbTables.ninja_groups), groupGUID, "GUID", "")
            If (DR_Group IsNot Nothing) Then
                Dim tableAccount As String = String.Format(DB.GetTableName(AutoprovConsts.dbTables.ninja_accounts))
                Dim strWhere As String = String.Format("GroupGUID='{0}' AND Deleted=0", Common.SqlEscape(groupGUID))

                Dim newGroupGUID As String = HelpersBrileVia.Common.NewGUID(32)
                Dim schemeGUID As String = DR_Group("SchemeGUID")
                Dim groupDesc As String = DR_Group("description") & " (BIS)"
                Groups.Save(newGroupGUID, schemeGUID, DR_Group("active"), groupDesc, DR_Group("priorPoll"), DR_Group("pollIndex"), DR_Group("params"), DR_Group("deleted"), True)


                Dim arrAccountGUIDs As New ArrayList
                Dim arrNewAccountGUIDs As New ArrayList
                Dim arrFiles As New ArrayList
                ' Old and new account GUIDs are collected in matching order for
                ' DuplicateCredentials below.
                For Each DR_Account As DataRow In SQL2.SELECT_FROM_TABLE(tableAccount, strWhere, False).Rows
                    Dim newAccountGUID As String = HelpersBrileVia.Common.NewGUID(32)
                    arrAccountGUIDs.Add(DR_Account("GUID"))
                    arrNewAccountGUIDs.Add(newAccountGUID)

                    Dim arrAccountParams As New ArrayList
                    arrAccountParams.Add(New SQL2.FieldValue("GUID", newAccountGUID))
                    arrAccountParams.Add(New SQL2.FieldValue("SchemeGUID", DR_Account("schemeGUID")))
                    arrAccountParams.Add(New SQL2.FieldValue("GroupGUID", newGroupGUID))
                    arrAccountParams.Add(New SQL2.FieldValue("active", DR_Account("active")))
                    arrAccountParams.Add(New SQL2.FieldValue("description", DR_Account("description")))
                    arrAccountParams.Add(New SQL2.FieldValue("pollIndex", DR_Account("pollIndex")))
                    arrAccountParams.Add(New SQL2.FieldValue("intUsername", DR_Account("intUsername")))
                    arrAccountParams.Add(New SQL2.FieldValue("intPassword", DR_Account("intPassword")))
                    arrAccountParams.Add(New SQL2.FieldValue("pcInfo", DR_Account("pcInfo")))
                    arrFiles.Add(arrAccountParams)
                Next
                SQL2.SaveMultiRow(tableAccount, arrFiles, "GUID", GetType(String), 0)

                Accounts.DuplicateCredentials(arrAccountGUIDs, arrNewAccountGUIDs)

            End If

            Return True

        End Function

        ''' <summary>
        ''' Deletes the group row, then its accounts together with their credentials; returns True
        ''' in every case.
        ''' </summary>
        Public Shared Function RemoveGroup(ByVal groupGUID As String) As Boolean
            Common.DELETE_FROM_TABLE("Queries.Groups.RemoveGroup()", AutoprovConsts.dbTables.ninja_groups, groupGUID)
            Accounts.RemoveAccounts_FromGroup(groupGUID)
            Return True
        End Function

    End Class

#End Region

#Region "Accounts"

    ''' <summary>
    ''' Account rows, their credential rows, and the moves, copies and deletes that keep both in
    ''' step.
    ''' </summary>
    Public Class Accounts

        ''' <summary>
        ''' These three names are resolved once when Accounts is first used.
        ''' </summary>
        Private Shared tableNameGroups As String = db.GetTableName(AutoprovConsts.dbTables.ninja_groups)
        Private Shared tableNameAccounts As String = db.GetTableName(AutoprovConsts.dbTables.ninja_accounts)
        Private Shared tableNameCredentials As String = db.GetTableName(AutoprovConsts.dbTables.ninja_account_credentials)

        ''' <summary>
        ''' intPassword is sent only with saveIntPassword, so an edit without a new password leaves
        ''' the column out of the write; Deleted likewise only with saveDeleted.
        ''' </summary>
        Public Shared Function Save(ByVal accountGUID As String, ByVal schemeGUID As String, ByVal groupGUID As String, ByVal active As Integer, _
                ByVal description As String, _
                ByVal pollIndex As AutoprovConsts.Polls, ByVal intUsername As String, _
                ByVal intPassword As String, ByVal pcInfo As String, ByVal costUnit As String, ByVal saveIntPassword As Boolean, _
                ByVal deleted As Integer, ByVal saveDeleted As Boolean) As Boolean
            Dim sqlArr As New ArrayList
            sqlArr.Add(New SQL2.FieldValue("GUID", accountGUID))
            sqlArr.Add(New SQL2.FieldValue("SchemeGUID", schemeGUID))
            sqlArr.Add(New SQL2.FieldValue("GroupGUID", groupGUID))
            sqlArr.Add(New SQL2.FieldValue("active", active))
            sqlArr.Add(New SQL2.FieldValue("description", description))
            sqlArr.Add(New SQL2.FieldValue("pollIndex", CInt(pollIndex)))
            sqlArr.Add(New SQL2.FieldValue("intUsername", intUsername))
            If saveIntPassword Then sqlArr.Add(New SQL2.FieldValue("intPassword", intPassword))
            sqlArr.Add(New SQL2.FieldValue("pcInfo", pcInfo))
            sqlArr.Add(New SQL2.FieldValue("CostUnit", costUnit))
            If saveDeleted Then sqlArr.Add(New SQL2.FieldValue("deleted", deleted))

            Save = SQL2.SaveRow(DB.GetTableName(AutoprovConsts.dbTables.ninja_accounts), sqlArr, "GUID", accountGUID, False)
        End Function

        ''' <summary>
        ''' All accounts of one scheme and group, deleted ones included, with no ordering.
        ''' </summary>
        Public Shared Function getAccounts(ByVal schemeGUID As String, ByVal groupGUID As String) As DataTable
            Dim strSelect As New Text.StringBuilder
            strSelect.AppendFormat("SELECT * FROM {0} WHERE SchemeGUID='{1}' AND GroupGUID='{2}'", DB.GetTableName(AutoprovConsts.dbTables.ninja_accounts), Common.SqlEscape(schemeGUID), Common.SqlEscape(groupGUID))
            Dim DT As DataTable = SQL2.GetDataTable(strSelect.ToString)
            Return DT
        End Function

        ''' <summary>
        ''' Returns Accounts, Polls and Groups tables. A filter with field &gt; 0 and a non-empty
        ''' value replaces the first-character search: DisplayName and Username are matched in the
        ''' credentials table and mapped back through AccountGUID, any other field on the account
        ''' row itself. deletedAccounts True keeps only Deleted=0 rows; groupGUID counts only with
        ''' withGroupGUID.
        ''' </summary>
        Public Shared Function getAccounts(ByVal schemeGUID As String, ByVal groupGUID As String, ByVal withGroupGUID As Boolean, ByVal deletedAccounts As Boolean, ByVal alphaIndex As String, ByVal filter As Consts.Filter.Accounts) As DataSet
            Dim DS As New DataSet

            Dim strSelect As New Text.StringBuilder
            strSelect.AppendFormat("SELECT * FROM {0}", DB.GetTableName(AutoprovConsts.dbTables.ninja_accounts))
            strSelect.AppendFormat(" WHERE SchemeGUID='{0}'", Common.SqlEscape(schemeGUID))
            If (withGroupGUID) Then strSelect.AppendFormat(" AND GroupGUID='{0}'", Common.SqlEscape(groupGUID))

            'global account search
            If (filter.field > 0 And filter.value > "") Then
                Select Case filter.field
                    Case Consts.Filter.Accounts.fieldType.DisplayName, Consts.Filter.Accounts.fieldType.Username
                        Dim querySelect As New Text.StringBuilder
                        querySelect.AppendFormat("SELECT AccountGUID FROM {0}", DB.GetTableName(AutoprovConsts.dbTables.ninja_account_credentials))
                        ' String.Format writes the enum member's name, so each such member name
                        ' must equal a credentials column, DisplayName for example.
                        querySelect.AppendFormat(" WHERE {0} LIKE '%{1}%'", filter.field, Common.SqlEscape(filter.value))
                        Dim arr As ArrayList = SQL2.GetArrayList(querySelect)
                        ' An empty match list gets one empty entry so the IN list is never empty,
                        ' which would be invalid SQL.
                        If arr.Count = 0 Then arr.Add("")
                        strSelect.AppendFormat(" AND GUID IN ({0})", HelpersBrileVia.Common.ArrayToString(arr, ",", "'", "'"))
                    Case Else
                        ' Here the enum member name must equal a column of the accounts table.
                        strSelect.AppendFormat(" AND {0} LIKE '%{1}%'", filter.field, Common.SqlEscape(filter.value))
                End Select


            ElseIf (alphaIndex > "") Then
                strSelect.Append(Common.AppendAlphaIndexSearch(alphaIndex, Common.alphaIndexSearchFields.Description))
            End If

            If (deletedAccounts) Then strSelect.Append(" AND Deleted=0")
            strSelect.Append(" ORDER BY Description ASC")
            Dim DT_Accounts As DataTable = SQL2.GetDataTable(strSelect.ToString)
            DT_Accounts.Columns.Add(New DataColumn("boolActive", GetType(Boolean)))
            For Each DR As DataRow In DT_Accounts.Rows
                DR("boolActive") = CBool(DR("active"))
            Next

            'polls
            Dim DT_Polls As DataTable = Converts.EnumToDataTable(GetType(AutoprovConsts.Polls), True)
            Dim arrDR As DataRow() = DT_Polls.Select(String.Format("name='{0}'", System.Enum.GetName(GetType(AutoprovConsts.Polls), AutoprovConsts.Polls.tBackground)))
            If (arrDR.Length > 0) Then DT_Polls.Rows.Remove(arrDR(0))

            'Groups
            Dim DT_Groups As DataTable = Queries2.Groups.getGroups(schemeGUID, True)

            DS.Tables.Add(DT_Accounts)
            DS.Tables.Add(DT_Polls)
            DS.Tables.Add(DT_Groups)

            DS.Tables(0).TableName = "Accounts"
            DS.Tables(1).TableName = "Polls"
            DS.Tables(2).TableName = "Groups"

            Return DS
        End Function

        ''' <summary>
        ''' Non-deleted accounts of one group ordered by Description, and the credentials of those
        ''' accounts, as two tables at positions 0 and 1 under whatever names SQL2 gave them. The
        ''' local table names shadow the Shared fields of the same names.
        ''' </summary>
        Public Shared Function getAcounts(ByVal groupGUID As String) As DataSet
            Dim tableNameAccounts As String = db.GetTableName(AutoprovConsts.dbTables.ninja_accounts)
            Dim tableNameCredentials As String = db.GetTableName(AutoprovConsts.dbTables.ninja_account_credentials)
            Dim where As String = String.Format("Deleted=0 AND GroupGUID='{0}'", Common.SqlEscape(groupGUID))
            Dim DTAccounts As DataTable = SQL2.SELECT_FROM_TABLE(tableNameAccounts, "*", "Description", SQL2.OrderBY.ASC, where, 0)

            Dim arr As New ArrayList
            For Each DR As DataRow In DTAccounts.Rows
                arr.Add(DR("GUID"))
            Next
            ' With no accounts the IN list falls back to a quoted empty literal so the SQL stays
            ' valid; AccountGUID>'' leaves out credentials without an account.
            where = String.Format("AccountGUID>'' AND AccountGUID IN ({0})", IIf(arr.Count = 0, "''", HelpersBrileVia.Common.ArrayToString(arr, ",", "'", "'")))
            Dim DTCredentials As DataTable = SQL2.SELECT_FROM_TABLE(tableNameCredentials, where, 0)

            Dim DS As New DataSet
            DS.Tables.Add(DTAccounts)
            DS.Tables.Add(DTCredentials)

            Return DS
        End Function

        ''' <summary>
        ''' GUIDs of non-deleted accounts, narrowed by scheme and group when given; with both empty
        ''' every non-deleted account is returned. SetReloadPoll passes its own scheme and group
        ''' through unchanged.
        ''' </summary>
        Public Shared Function getAccountGUIDs(ByVal schemeGUID As String, ByVal groupGUID As String) As ArrayList
            Dim querySelect As New Text.StringBuilder
            querySelect.AppendFormat("SELECT GUID FROM `{0}`", DB.GetTableName(AutoprovConsts.dbTables.ninja_accounts))
            querySelect.Append(" WHERE Deleted=0")
            If (schemeGUID > "") Then querySelect.AppendFormat(" AND SchemeGUID='{0}'", Common.SqlEscape(schemeGUID))
            If (groupGUID > "") Then querySelect.AppendFormat(" AND GroupGUID='{0}'", Common.SqlEscape(groupGUID))

            Return SQL2.GetArrayList(querySelect)
        End Function

        ''' <summary>
        ''' Detaches the account from its group by writing an empty GroupGUID; the row and its
        ''' credentials stay.
        ''' </summary>
        Public Shared Function unlinkAccount(ByVal accountGUID As String) As Boolean
            Dim SQLstatement As String = String.Format("UPDATE {0} SET GroupGUID='' WHERE GUID='{1}'", DB.GetTableName(AutoprovConsts.dbTables.ninja_accounts), Common.SqlEscape(accountGUID))
            Return SQL2.ExecuteCommand(SQLstatement)
        End Function
        ''' <summary>
        ''' Moves the account to another group; the scheme column is not touched, so the new group
        ''' should belong to the same scheme.
        ''' </summary>
        Public Shared Function reassignAccount(ByVal accountGUID As String, ByVal newGroupGUID As String) As Boolean
            Dim SQLstatement As String = String.Format("UPDATE {0} SET GroupGUID='{1}' WHERE GUID='{2}'", DB.GetTableName(AutoprovConsts.dbTables.ninja_accounts), Common.SqlEscape(newGroupGUID), Common.SqlEscape(accountGUID))
            Return SQL2.ExecuteCommand(SQLstatement)
        End Function

        ''' <summary>
        ''' Copies an account into the same scheme and group with a new GUID and " (BIS)" after its
        ''' description, including intPassword and the Deleted flag; credentials are copied only
        ''' when that save succeeds. Returns True in every case.
        ''' </summary>
        Public Shared Function duplicateAccount(ByVal accountGUID As String) As Boolean
            Dim DR_Account As DataRow = SQL2.SELECT_ROW_FROM_TABLE(DB.GetTableName(AutoprovConsts.dbTables.ninja_accounts), accountGUID, "GUID", "")
            If (DR_Account IsNot Nothing) Then
                Dim schemeGUID As String = DR_Account("SchemeGUID")
                Dim groupGUID As String = DR_Account("GroupGUID")
                Dim newAccountGUID As String = HelpersBrileVia.Common.NewGUID(32)
                Dim accountDesc As String = DR_Account("description") & " (BIS)"
                If Save(newAccountGUID, schemeGUID, groupGUID, DR_Account("active"), accountDesc, DR_Account("pollIndex"), DR_Account("intUsername"), DR_Account("intPassword"), DR_Account("pcInfo"), DR_Account("costUnit"), True, DR_Account("deleted"), True) Then
                    Dim arrAccountGUIDs As New ArrayList
                    arrAccountGUIDs.Add(accountGUID)
                    Dim arrNewAccountGUIDs As New ArrayList
                    arrNewAccountGUIDs.Add(newAccountGUID)
                    DuplicateCredentials(arrAccountGUIDs, arrNewAccountGUIDs)
                End If

            End If

            Return True
        End Function

        ''' <summary>
        ''' Deletes the account row, then its credentials by AccountGUID.
        ''' </summary>
        Public Shared Function RemoveAccount(ByVal accountGUID As String) As Boolean
            Common.DELETE_FROM_TABLE("Queries.Accounts.RemoveAccount()", AutoprovConsts.dbTables.ninja_accounts, accountGUID)
            Common.DELETE_FROM_TABLE("Queries.Accounts.RemoveAccount()", AutoprovConsts.dbTables.ninja_account_credentials, accountGUID, "AccountGUID")
            Return True
        End Function

        ''' <summary>
        ''' Reads the GUIDs before deleting, since credentials are keyed by AccountGUID and the
        ''' accounts cannot be found once deleted. Credentials are removed only when the account
        ''' delete reported success and at least one account existed. Always returns True.
        ''' </summary>
        Public Shared Function RemoveAccounts_FromScheme(ByVal schemeGUID As String) As Boolean
            Dim tableName As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_accounts)
            Dim querySelect As String = String.Format("SELECT GUID FROM `{0}` WHERE SchemeGUID='{1}'", tableName, Common.SqlEscape(schemeGUID))
            Dim accountGUIDs As ArrayList = SQL2.GetArrayList(querySelect)
            If Common.DELETE_FROM_TABLE("Queries.Accounts.RemoveAccounts_FromScheme()", AutoprovConsts.dbTables.ninja_accounts, schemeGUID, "SchemeGUID") Then
                If accountGUIDs.Count > 0 Then
                    tableName = DB.GetTableName(AutoprovConsts.dbTables.ninja_account_credentials)
                    Dim accountGUIDstring As String = HelpersBrileVia.Common.ArrayToString(accountGUIDs, ",", "'", "'")
                    Dim queryDelete As String = String.Format("DELETE FROM `{0}` WHERE AccountGUID IN ({1})", tableName, accountGUIDstring)
                    SQL2.ExecuteCommand(queryDelete)
                End If
            End If

            Return True
        End Function

        ''' <summary>
        ''' Same sequence as RemoveAccounts_FromScheme, selecting the accounts by GroupGUID.
        ''' </summary>
        Public Shared Function RemoveAccounts_FromGroup(ByVal groupGUID As String) As Boolean
            Dim tableName As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_accounts)
            Dim querySelect As String = String.Format("SELECT GUID FROM `{0}` WHERE GroupGUID='{1}'", tableName, Common.SqlEscape(groupGUID))
            Dim accountGUIDs As ArrayList = SQL2.GetArrayList(querySelect)
            If Common.DELETE_FROM_TABLE("Queries.Accounts.RemoveAccounts_FromGroup()", AutoprovConsts.dbTables.ninja_accounts, groupGUID, "GroupGUID") Then
                If accountGUIDs.Count > 0 Then
                    tableName = DB.GetTableName(AutoprovConsts.dbTables.ninja_account_credentials)
                    Dim accountGUIDstring As String = HelpersBrileVia.Common.ArrayToString(accountGUIDs, ",", "'", "'")
                    Dim queryDelete As String = String.Format("DELETE FROM `{0}` WHERE AccountGUID IN ({1})", tableName, accountGUIDstring)
                    SQL2.ExecuteCommand(queryDelete)
                End If
            End If

            Return True
        End Function

        ''' <summary>
        ''' Deletes only those given accounts that really belong to groupGUID, by re-selecting them
        ''' with both conditions, then their credentials. The passed ArrayList is cleared, so the
        ''' caller's list comes back empty; the local name is then pointed at the query result.
        ''' Returns the result of the account delete.
        ''' </summary>
        Public Shared Function RemoveAccounts_FromGroup(ByVal groupGUID As String, ByVal accountGUIDs As ArrayList) As Boolean
            Dim queryStmt As String = ""
            Dim accountGUIDstring As String = IIf(accountGUIDs.Count = 0, "''", HelpersBrileVia.Common.ArrayToString(accountGUIDs, ",", "'", "'"))
            queryStmt = String.Format("SELECT GUID FROM {0} WHERE GroupGUID='{1}' AND GUID IN ({2})", tableNameAccounts, Common.SqlEscape(groupGUID), accountGUIDstring)
            accountGUIDs.Clear()
            accountGUIDs = SQL2.GetArrayList(queryStmt)
            accountGUIDstring = IIf(accountGUIDs.Count = 0, "''", HelpersBrileVia.Common.ArrayToString(accountGUIDs, ",", "'", "'"))
            queryStmt = String.Format("DELETE FROM {0} WHERE GUID IN ({1})", tableNameAccounts, accountGUIDstring)
            If SQL2.ExecuteCommand(queryStmt) Then
                If accountGUIDs.Count > 0 Then
                    queryStmt = String.Format("DELETE FROM `{0}` WHERE AccountGUID IN ({1})", tableNameCredentials, accountGUIDstring)
                    SQL2.ExecuteCommand(queryStmt)
                End If

                Return True
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Returns exactly maxProxies + 1 credential rows for indexes 0 to maxProxies: the first
        ''' stored row per index, or a new unsaved row with a fresh GUID and empty fields where none
        ''' exists. Example: maxProxies 2 with stored indexes 0 and 2 gives row 0 stored, row 1 new,
        ''' row 2 stored; stored rows above maxProxies are left out.
        ''' </summary>
        Public Shared Function getCredentials(ByVal accountGUID As String, ByVal maxProxies As Integer) As DataTable
            Dim tableName As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_account_credentials)
            Dim condition As String = String.Format("AccountGUID='{0}'", Common.SqlEscape(accountGUID))

            Dim DTCredentials As DataTable = SQL2.SELECT_FROM_TABLE(tableName, "*", "CredentialsIndex", SQL2.OrderBY.ASC, condition, 0)

            ' Clone copies the schema only, so DTAllProxies starts empty with the same columns.
            Dim DTAllProxies As DataTable = DTCredentials.Clone
            For cnt As Integer = 0 To maxProxies
                Dim arrRows As DataRow() = DTCredentials.Select(String.Format("CredentialsIndex={0}", cnt))
                If arrRows.Length > 0 Then
                    DTAllProxies.ImportRow(arrRows(0))
                Else
                    'If required/not existing proxy, create new empty datarow
                    Dim DR As DataRow = DTAllProxies.NewRow
                    DR("GUID") = HelpersBrileVia.Common.NewGUID(32)
                    DR("CredentialsIndex") = cnt
                    DR("DisplayName") = ""
                    DR("Username") = ""
                    DR("AuthUsername") = ""
                    DR("Password") = ""
                    DTAllProxies.Rows.Add(DR)
                End If
            Next
            Do While DTAllProxies.Rows.Count > (maxProxies + 1)
                DTAllProxies.Rows.RemoveAt(DTAllProxies.Rows.Count - 1)
            Loop

            Return DTAllProxies
        End Function

        ''' <summary>
        ''' Writes one credential row keyed by theGUID; CredentialsIndex places it among the slots
        ''' getCredentials lists.
        ''' </summary>
        Public Shared Function SaveCredentials(ByVal theGUID As String, ByVal accountGUID As String, ByVal credentialsIndex As Integer, ByVal displayName As String, ByVal username As String, ByVal authUsername As String, ByVal password As String) As Boolean
            Dim tableName As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_account_credentials)

            Dim arr As New ArrayList
            arr.Add(New SQL2.FieldValue("GUID", theGUID))
            arr.Add(New SQL2.FieldValue("AccountGUID", accountGUID))
            arr.Add(New SQL2.FieldValue("CredentialsIndex", credentialsIndex))
            arr.Add(New SQL2.FieldValue("DisplayName", displayName))
            arr.Add(New SQL2.FieldValue("Username", username))
            arr.Add(New SQL2.FieldValue("AuthUsername", authUsername))
            arr.Add(New SQL2.FieldValue("Password", password))

            Return SQL2.SaveRow(tableName, arr, "GUID", theGUID, False)
        End Function

        ''' <summary>
        ''' Copies every credential row of the old accounts to the new ones. The lists must be
        ''' non-empty, of equal length and in matching order, because each row's AccountGUID is
        ''' looked up in accountGUIDs and the new GUID taken at the same index. Example: old a1, a2
        ''' and new b1, b2 send a credential of a2 to b2. New rows carry no GUID field. Returns
        ''' False without writing when the checks fail.
        ''' </summary>
        Public Shared Function DuplicateCredentials(ByVal accountGUIDs As ArrayList, ByVal newAccountGUIDs As ArrayList) As Boolean
            If (accountGUIDs Is Nothing Or newAccountGUIDs Is Nothing) Then Return False
            If accountGUIDs.Count = 0 Or (Not accountGUIDs.Count = newAccountGUIDs.Count) Then Return False
            Dim tableName As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_account_credentials)
            Dim strWhere As String = String.Format("AccountGUID IN ({0})", HelpersBrileVia.Common.ArrayToString(accountGUIDs, ",", "'", "'"))
            Dim arrNewCredentials As New ArrayList
            For Each DR As DataRow In SQL2.SELECT_FROM_TABLE(tableName, strWhere, False).Rows
                Dim newAccountGUID As String = newAccountGUIDs(accountGUIDs.IndexOf(DR("AccountGUID")))

                Dim arrNewCred As New ArrayList
                arrNewCred.Add(New SQL2.FieldValue("AccountGUID", newAccountGUID))
                arrNewCred.Add(New SQL2.FieldValue("CredentialsIndex", DR("CredentialsIndex")))
                arrNewCred.Add(New SQL2.FieldValue("DisplayName", DR("DisplayName")))
                arrNewCred.Add(New SQL2.FieldValue("Username", DR("Username")))
                arrNewCred.Add(New SQL2.FieldValue("AuthUsername", DR("AuthUsername")))
                arrNewCred.Add(New SQL2.FieldValue("Password", DR("Password")))
                arrNewCredentials.Add(arrNewCred)

            Next

            Return SQL2.SaveMultiRow(tableName, arrNewCredentials, "GUID", GetType(String), 0)
        End Function

    End Class

#End Region

#Region "Contacts"

    ''' <summary>
    ''' Contact groups, contacts and the proxy list of a scheme.
    ''' </summary>
    Public Class Contacts

        ''' <summary>
        ''' Returns the contact groups of a scheme ordered by ExternGUID, first making sure six
        ''' default groups with fixed ExternGUIDs exist: each missing one is saved as read-only, not
        ''' persistent and not expanded, with its designation. When at least one save succeeded the
        ''' method calls itself to return the fresh rows, and that second call adds only groups
        ''' still missing.
        ''' </summary>
        Public Shared Function GetGroups(ByVal schemeGUID As String) As DataTable
            Dim tableName As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_contact_groups)
            Dim where As String = String.Format("SchemeGUID='{0}'", Common.SqlEscape(schemeGUID))
            Dim DT As DataTable = SQL2.SELECT_FROM_TABLE(tableName, "*", "ExternGUID", SQL2.OrderBY.ASC, where, 0)

            Dim addedGroups As Boolean = False
            If DT.Select(String.Format("ExternGUID='{0}'", "{00000000-0000-0000-0001-000000000001}")).Length = 0 Then
                addedGroups = addedGroups Or Contacts.SaveGroup("", "{00000000-0000-0000-0001-000000000001}", schemeGUID, 0, 1, 0, "User")
            End If
            If DT.Select(String.Format("ExternGUID='{0}'", "{00000000-0000-0000-0001-000000000002}")).Length = 0 Then
                addedGroups = addedGroups Or Contacts.SaveGroup("", "{00000000-0000-0000-0001-000000000002}", schemeGUID, 0, 1, 0, "Friends")
            End If
            If DT.Select(String.Format("ExternGUID='{0}'", "{00000000-0000-0000-0001-000000000003}")).Length = 0 Then
                addedGroups = addedGroups Or Contacts.SaveGroup("", "{00000000-0000-0000-0001-000000000003}", schemeGUID, 0, 1, 0, "Family")
            End If
            If DT.Select(String.Format("ExternGUID='{0}'", "{00000000-0000-0000-0001-000000000004}")).Length = 0 Then
                addedGroups = addedGroups Or Contacts.SaveGroup("", "{00000000-0000-0000-0001-000000000004}", schemeGUID, 0, 1, 0, "Business")
            End If
            If DT.Select(String.Format("ExternGUID='{0}'", "{00000000-0000-0000-0001-000000000005}")).Length = 0 Then
                addedGroups = addedGroups Or Contacts.SaveGroup("", "{00000000-0000-0000-0001-000000000005}", schemeGUID, 0, 1, 0, "Private")
            End If
            If DT.Select(String.Format("ExternGUID='{0}'", "{00000000-0000-0000-0001-000000000006}")).Length = 0 Then
                addedGroups = addedGroups Or Contacts.SaveGroup("", "{00000000-0000-0000-0001-000000000006}", schemeGUID, 0, 1, 0, "Leisure time")
            End If
            ' Re-reading is needed because the DataTable above was filled before the new groups
            ' were saved.
            If addedGroups Then DT = Contacts.GetGroups(schemeGUID)

            Return DT
        End Function

        ''' <summary>
        ''' Builds a value and text list of proxies -1 through maxProxies, where maxProxies is the
        ''' scheme's \System\MaxProxies parameter turned into 0 to 9. Each text is the Realm under
        ''' \Accounts\Account_i in the installation params. Entry -1 keeps its realm text as found
        ''' and carries value -99. Example: maxProxies 1 gives three rows with values -99, 0 and 1.
        ''' </summary>
        Public Shared Function GetProxies(ByVal schemeGUID As String) As DataTable
            Dim maxProxies As Integer = Params.getParamValue_MaxProxies(schemeGUID)
            Dim installationParams As String = Params.getParams(schemeGUID, AutoprovConsts.ParamsTypes.tInstallation)

            Dim DTProxies As New DataTable
            DTProxies.Columns.Add(New DataColumn("value", GetType(Integer)))
            DTProxies.Columns.Add(New DataColumn("text", GetType(String)))

            For i As Integer = -1 To maxProxies
                Dim DRProxy As DataRow = DTProxies.NewRow
                Dim proxyName_paramPath As String = String.Format("\Accounts\Account_{0}\Realm", i)
                Dim proxyName As String = HelpersAutoprov.Params.GetParamValue(installationParams, proxyName_paramPath, HelpersAutoprov.Params.paramsListDelimiter.tNinjaWebProtocol)
                ' For i of 0 or more an empty realm becomes "Proxy i", so every real proxy has
                ' visible text.
                If proxyName = "" And (i > -1) Then proxyName = String.Format("Proxy {0}", i)
                DRProxy("value") = IIf(i = -1, -99, i)
                DRProxy("text") = proxyName
                DTProxies.Rows.Add(DRProxy)

            Next

            Return DTProxies
        End Function

        ''' <summary>
        ''' Contacts of a scheme ordered by Lastname, narrowed by an optional search on name, phone,
        ''' Entity or AccountSlot fields and an optional GroupGUID, together with the scheme's
        ''' contact groups and proxy list. filter may be Nothing. The three tables get the caller's
        ''' dm names in the order contacts, groups, proxies.
        ''' </summary>
        Public Shared Function GetContacts(ByVal schemeGUID As String, ByVal dmContacts As String, ByVal dmGroups As String, ByVal dmProxies As String, ByVal filter As Consts.Filter.Contacts) As DataSet
            Dim tableNameGroups As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_contact_groups)
            Dim tableNameContacts As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_contacts)
            Dim whereGroups As String = String.Format("SchemeGUID='{0}'", Common.SqlEscape(schemeGUID))

            Dim where As New Text.StringBuilder
            where.AppendFormat("SchemeGUID='{0}'", Common.SqlEscape(schemeGUID))
            'search by name, phonenumber, entity
            If filter IsNot Nothing AndAlso filter.value > "" Then
                Select Case filter.field
                    Case Consts.Filter.Contacts.fieldType.Name
                        ' The same escaped value fills every {0}, so one term searches first name,
                        ' last name and company at once.
                        where.AppendFormat(" AND (Firstname LIKE '%{0}%' OR Lastname LIKE '%{0}%' OR Company LIKE '%{0}%')", Common.SqlEscape(filter.value))
                    Case Consts.Filter.Contacts.fieldType.PhoneNumber
                        where.AppendFormat(" AND (Phone1 LIKE '%{0}%' OR Phone2 LIKE '%{0}%' OR Phone3 LIKE '%{0}%' OR Phone4 LIKE '%{0}%')", Common.SqlEscape(filter.value))
                    Case Consts.Filter.Contacts.fieldType.Entity
                        where.AppendFormat(" AND Entity LIKE '%{0}%'", Common.SqlEscape(filter.value))
                    Case Consts.Filter.Contacts.fieldType.AccountSlot
                        where.AppendFormat(" AND AccountSlot LIKE '%{0}%'", Common.SqlEscape(filter.value))
                End Select
            End If
            If filter IsNot Nothing AndAlso filter.group > "" Then
                'search by externGroupGUID
                where.AppendFormat(" AND GroupGUID='{0}'", Common.SqlEscape(filter.group))
            End If
            Dim DTContacts As DataTable = SQL2.SELECT_FROM_TABLE(tableNameContacts, "*", "Lastname", SQL2.OrderBY.ASC, where.ToString, 0)
            ' Adds a Boolean twin of IsPresenceRelevant; CBool throws on DBNull, so that column
            ' must hold a value in every row.
            DTContacts.Columns.Add(New DataColumn("bool_IsPresenceRelevant", GetType(Boolean)))
            For Each DR As DataRow In DTContacts.Rows
                DR("bool_IsPresenceRelevant") = CBool(DR("IsPresenceRelevant"))
            Next

            Dim DS As New DataSet
            DS.Tables.Add(DTContacts)
            ' GetGroups also creates missing default groups, so reading contacts can write to the
            ' database.
            DS.Tables.Add(Contacts.GetGroups(schemeGUID))
            DS.Tables.Add(Contacts.GetProxies(schemeGUID))
            DS.Tables(0).TableName = dmContacts
            DS.Tables(1).TableName = dmGroups
            DS.Tables(2).TableName = dmProxies

            Return DS
        End Function

        Public Shared Function GetContact(ByVal contactGUID As String) As DataRow
            Dim tableName As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_contacts)
            Return SQL2.SELECT_ROW_FROM_TABLE(tableName, contactGUID, "GUID", "")
        End Function

        ''' <summary>
        ''' An empty externGUID is replaced with NewGUID_Registry before saving; groupGUID is the
        ''' SaveRow key, and GetGroups passes it empty for the default groups it creates.
        ''' </summary>
        Public Shared Function SaveGroup(ByVal groupGUID As String, ByVal externGUID As String, ByVal schemeGUID As String, _
                ByVal persistent As Integer, ByVal [readOnly] As Integer, _
                ByVal expanded As Integer, ByVal designation As String) As Boolean
            Dim tableName As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_contact_groups)

            Dim arr As New ArrayList
            If externGUID = "" Then externGUID = HelpersBrileVia.Common.NewGUID_Registry()
            arr.Add(New SQL2.FieldValue("ExternGUID", externGUID))
            arr.Add(New SQL2.FieldValue("SchemeGUID", schemeGUID))
            arr.Add(New SQL2.FieldValue("Persistent", persistent))
            arr.Add(New SQL2.FieldValue("ReadOnly", [readOnly]))
            arr.Add(New SQL2.FieldValue("Expanded", expanded))
            arr.Add(New SQL2.FieldValue("Designation", designation))

            Return SQL2.SaveRow(tableName, arr, "GUID", groupGUID, False)
        End Function

        ''' <summary>
        ''' Same pattern as SaveGroup: a missing externGUID is generated, and the row is written
        ''' under contactGUID with every contact field.
        ''' </summary>
        Public Shared Function SaveContact(ByVal contactGUID As String, ByVal externGUID As String, ByVal schemeGUID As String, ByVal groupGUID As String, ByVal persistent As Integer, ByVal [readOnly] As Integer, ByVal firstname As String, ByVal lastname As String, ByVal company As String, ByVal position As String, ByVal SDI As Integer, ByVal street As String, ByVal zip As String, ByVal city As String, ByVal country As String, ByVal phone1 As String, ByVal phone2 As String, ByVal phone3 As String, ByVal phone4 As String, ByVal entity As String, ByVal accountSlot As String, ByVal isPresenceRelevant As String, ByVal remark As String) As Boolean
            Dim tableName As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_contacts)

            Dim arr As New ArrayList
            If externGUID = "" Then externGUID = HelpersBrileVia.Common.NewGUID_Registry()
            arr.Add(New SQL2.FieldValue("ExternGUID", externGUID))
            arr.Add(New SQL2.FieldValue("SchemeGUID", schemeGUID))
            arr.Add(New SQL2.FieldValue("GroupGUID", groupGUID))
            arr.Add(New SQL2.FieldValue("Persistent", persistent))
            arr.Add(New SQL2.FieldValue("ReadOnly", [readOnly]))
            arr.Add(New SQL2.FieldValue("Firstname", firstname))
            arr.Add(New SQL2.FieldValue("Lastname", lastname))
            arr.Add(New SQL2.FieldValue("Company", company))
            arr.Add(New SQL2.FieldValue("Position", position))
            arr.Add(New SQL2.FieldValue("SDI", SDI))
            arr.Add(New SQL2.FieldValue("Street", street))
            arr.Add(New SQL2.FieldValue("Zip", zip))
            arr.Add(New SQL2.FieldValue("City", city))
            arr.Add(New SQL2.FieldValue("Country", country))
            arr.Add(New SQL2.FieldValue("Phone1", phone1))
            arr.Add(New SQL2.FieldValue("Phone2", phone2))
            arr.Add(New SQL2.FieldValue("Phone3", phone3))
            arr.Add(New SQL2.FieldValue("Phone4", phone4))
            arr.Add(New SQL2.FieldValue("Entity", entity))
            arr.Add(New SQL2.FieldValue("AccountSlot", accountSlot))
            arr.Add(New SQL2.FieldValue("IsPresenceRelevant", isPresenceRelevant))
            arr.Add(New SQL2.FieldValue("Remark", remark))

            Return SQL2.SaveRow(tableName, arr, "GUID", contactGUID, False)
        End Function

    End Class

#End Region

#Region "Polling System"

    ''' <summary>
    ''' Queues reload requests and reads poll activity and poll counters.
    ''' </summary>
    Public Class Polling

        ''' <summary>
        ''' Resolved once when Polling is first used.
        ''' </summary>
        Private Shared _dbTable_pollCounter As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_counter)

        ''' <summary>
        ''' Queues reload entries, each with a random six-character PollActionID and a deadline of
        ''' three poll periods; expired entries are purged first. A scheme GUID replaces that
        ''' scheme's own entry, then one entry per account replaces older ones, for a single
        ''' accountGUID if given, else for every non-deleted account matching scheme and group.
        ''' Returns False when no account qualifies, even if the scheme entry was written. Example:
        ''' pollTimer 30 sets PollDateLimit to now plus 90 seconds.
        ''' </summary>
        Public Shared Function SetReloadPoll(ByVal schemeGUID As String, ByVal groupGUID As String, ByVal accountGUID As String, ByVal pollTimer As Integer) As Boolean
            Dim tblPollActions As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_reload)
            DeleteOldReloadPolls()

            'schemeGUID für die Abfrage bereitstellen
            Dim arrFields As New ArrayList
            If (schemeGUID > "") Then
                ' Deleting before the insert keeps one scheme entry per scheme.
                Dim sqlStmt As String = String.Format("DELETE FROM `{0}` WHERE SchemeGUID='{1}'", tblPollActions, Common.SqlEscape(schemeGUID))
                SQL2.ExecuteCommand(sqlStmt)

                arrFields.Add(New SQL2.FieldValue("SchemeGUID", schemeGUID))
                arrFields.Add(New SQL2.FieldValue("PollActionID", HelpersBrileVia.Common.GetRandomString(6, CType(0, HelpersBrileVia.Enums.RamdomType))))
                arrFields.Add(New SQL2.FieldValue("PollDateLimit", Date.Now.AddSeconds(pollTimer * 3)))
                SQL2.SaveRow(tblPollActions, arrFields, "GUID", "", False)
            End If

            'alle AccountGUIDs der zu berücksichtigenden Accounts
            Dim arrAccountGUIDs As ArrayList = Accounts.getAccountGUIDs(schemeGUID, groupGUID)
            ' A given accountGUID overrides the scheme and group lookup.
            If (accountGUID > "") Then
                arrAccountGUIDs = New ArrayList
                arrAccountGUIDs.Add(accountGUID)
            End If

            If (arrAccountGUIDs.Count = 0) Then
                Return False
            Else
                ' Older entries of these accounts are removed first so each account ends with one
                ' entry.
                DeleteReloadPolls(arrAccountGUIDs)

                Dim arrBatchSaveParams As New ArrayList

                ' Each item of arrAccountGUIDs is an account GUID, written to AccountGUID.
                For Each groupGUID In arrAccountGUIDs
                    arrFields = New ArrayList
                    arrFields.Add(New SQL2.FieldValue("AccountGUID", groupGUID))
                    arrFields.Add(New SQL2.FieldValue("PollActionID", HelpersBrileVia.Common.GetRandomString(6, CType(0, HelpersBrileVia.Enums.RamdomType))))
                    arrFields.Add(New SQL2.FieldValue("PollDateLimit", Date.Now.AddSeconds(pollTimer * 3)))
                    arrBatchSaveParams.Add(arrFields)
                Next

                Return SQL2.SaveMultiRow(tblPollActions, arrBatchSaveParams, "GUID", GetType(String), 0)
            End If
        End Function
        ''' <summary>
        ''' Removes reload entries whose PollDateLimit has passed, writing the current time in the
        ''' literal form of the active database type.
        ''' </summary>
        Private Shared Function DeleteOldReloadPolls() As Boolean
            Dim tblPollActions As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_reload)
            Dim sqlStmt As New Text.StringBuilder
            sqlStmt.AppendFormat("DELETE FROM `{0}` WHERE", tblPollActions)
            Select Case SQL2.GetDbType()
                Case SQL2.dbTypes.MySql
                    sqlStmt.AppendFormat(" PollDateLimit<'{0}'", HelpersBrileVia.Common.MySqlDate(DateAndTime.Now, True))
                Case SQL2.dbTypes.OleDb
                    sqlStmt.AppendFormat(" PollDateLimit<#{0}#", HelpersBrileVia.Common.OleDbDate(DateAndTime.Now, True))
                Case SQL2.dbTypes.Sqlite
                    sqlStmt.AppendFormat(" PollDateLimit<{0}", HelpersBrileVia.Common.SQLiteDate(DateAndTime.Now))
            End Select
            Return SQL2.ExecuteCommand(sqlStmt)
        End Function
        ''' <summary>
        ''' Nothing or an empty list returns False without running SQL, which would otherwise
        ''' contain an empty IN list.
        ''' </summary>
        Private Shared Function DeleteReloadPolls(ByVal accountGUIDs As ArrayList) As Boolean
            If (accountGUIDs Is Nothing) OrElse (accountGUIDs.Count = 0) Then Return False

            Dim tblPollActions As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_reload)
            Dim accountGUIDString As String = HelpersBrileVia.Common.ArrayToString(accountGUIDs, ",", "'", "'")

            Dim sqlStmt As String = String.Format("DELETE FROM `{0}` WHERE AccountGUID IN ({1})", tblPollActions, accountGUIDString)
            Return SQL2.ExecuteCommand(sqlStmt)
        End Function

        ''' <summary>
        ''' Counts recent poll requests per scheme: for each active, non-deleted, still valid
        ''' scheme, requests newer than its poll period plus five seconds count, and a pollTimer of
        ''' 0 takes licPollTimer. The windows are ORed into one query grouped by SchemeGUID, so
        ''' schemes without recent requests are absent from the result. Example: pollTimer 30 counts
        ''' requests from the last 35 seconds.
        ''' </summary>
        Public Shared Function GetActivePollsCounts(ByVal licPollTimer As Integer) As DataTable
            Dim dbTypeOfThisSystem As SQL2.dbTypes = SQL2.GetDbType
            Dim dbTableSchemes As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_schemes)

            'an array with all pollTimers
            Dim fieldNames As String = "GUID, pollTimer"
            Dim whereSchemes As New Text.StringBuilder
            whereSchemes.Append("Active=1 AND Deleted=0")
            whereSchemes.Append(" AND (")
            If dbTypeOfThisSystem = SQL2.dbTypes.MySql Then
                whereSchemes.AppendFormat(" ValidUntil='{0}' OR ValidUntil>='{1}'", HelpersBrileVia.Common.MySqlDate(New Date(1899, 12, 31), False), HelpersBrileVia.Common.MySqlDate(DateAndTime.Today, False))
            ElseIf dbTypeOfThisSystem = SQL2.dbTypes.OleDb Then
                whereSchemes.AppendFormat(" ValidUntil=#{0}# OR ValidUntil>=#{1}#", HelpersBrileVia.Common.OleDbDate(New Date(1899, 12, 31), False), HelpersBrileVia.Common.OleDbDate(DateAndTime.Today, False))
            ElseIf dbTypeOfThisSystem = SQL2.dbTypes.Sqlite Then
                whereSchemes.AppendFormat(" ValidUntil={0} OR ValidUntil>={1}", HelpersBrileVia.Common.SQLiteDate(New Date(1899, 12, 31)), HelpersBrileVia.Common.SQLiteDate(DateAndTime.Today))
            End If
            whereSchemes.Append(")")
            Dim DT_Schemes As DataTable = SQL2.SELECT_FROM_TABLE(dbTableSchemes, fieldNames, "", SQL2.OrderBY.NULL, whereSchemes.ToString, 0)
            Dim cnt As Integer = -1
            Dim sqlSelect As New Text.StringBuilder
            sqlSelect.Append("SELECT SchemeGUID, COUNT(*) AS ActivePolls FROM ninja_poll_requests")
            sqlSelect.Append(" WHERE (")
            For Each DR As DataRow In DT_Schemes.Rows
                Dim schemePollTimer As Integer = CInt(DR("PollTimer"))
                If schemePollTimer = 0 Then schemePollTimer = licPollTimer

                ' The current time is read per scheme, so the windows are measured from slightly
                ' different instants while the query is built.
                Dim nowDate As Date = Date.Now
                Dim polledUntilDate As Date = nowDate.AddSeconds((-schemePollTimer) - 5)

                cnt += 1
                sqlSelect.Append(IIf(cnt = 0, "(", " OR ("))
                sqlSelect.AppendFormat("SchemeGUID='{0}' AND ", DR("GUID"))
                If dbTypeOfThisSystem = SQL2.dbTypes.MySql Then
                    sqlSelect.AppendFormat(" PollDate>'{0}'", HelpersBrileVia.Common.MySqlDate(polledUntilDate, True))
                ElseIf dbTypeOfThisSystem = SQL2.dbTypes.OleDb Then
                    sqlSelect.AppendFormat(" PollDate>#{0}#", HelpersBrileVia.Common.OleDbDate(polledUntilDate, True))
                ElseIf dbTypeOfThisSystem = SQL2.dbTypes.Sqlite Then
                    sqlSelect.AppendFormat(" PollDate>{0}", HelpersBrileVia.Common.SQLiteDate(polledUntilDate))
                End If
                sqlSelect.Append(")")
            Next
            ' With no valid scheme a placeholder condition fills the parentheses so the WHERE
            ' stays valid SQL.
            If cnt = -1 Then sqlSelect.Append("LICID=''")
            sqlSelect.Append(")")
            sqlSelect.Append(" GROUP BY SchemeGUID")

            Return SQL2.GetDataTable(sqlSelect)
        End Function

        ''' <summary>
        ''' Every poll counter row, oldest first, without a condition.
        ''' </summary>
        Public Shared Function GetPollCounters() As DataTable
            Dim fieldNames As String = "SchemeGUID, PollCount, CreatedDate"
            Dim strWhere As String = ""
            Return SQL2.SELECT_FROM_TABLE(_dbTable_pollCounter, fieldNames, "CreatedDate", SQL2.OrderBY.ASC, strWhere, 0)
        End Function

    End Class

#End Region

#Region "Messages"

    ''' <summary>
    ''' Stores messages for polling clients and reads the newest one back.
    ''' </summary>
    Public Class PollMessages

        ''' <summary>
        ''' Keeps one message per target: the scheme, group or account row picked by messageLevel is
        ''' looked up, and when it exists its GUID and MessageEditorGUID are reused so the saves
        ''' rewrite it; otherwise fresh GUIDs are used. Each send gets a new random PollMessageID
        ''' and CreatedDate. The message body goes to the editor table under the shared
        ''' MessageEditorGUID, and only that second save decides the result.
        ''' </summary>
        Public Shared Function SendMessage(ByVal schemeGUID As String, ByVal groupGUID As String, ByVal accountGUID As String, ByVal messageLevel As AutoprovConsts.Intern.MessageLevel, ByVal MessageDateLimit As Date, ByVal Message As String, ByVal Width As Integer, ByVal Height As Integer, ByVal Modal As Integer, ByVal FadeInMS As Integer, ByVal FormBorder As Integer, ByVal Position As AutoprovConsts.Intern.MessagePosition, ByVal TopMost As Integer) As Boolean
            Dim result As Boolean = False

            Dim tablename As String = db.GetTableName(AutoprovConsts.dbTables.ninja_poll_messages)
            Dim strWhere As String = ""
            Select Case messageLevel
                Case AutoprovConsts.Intern.MessageLevel.tSchemeLevel
                    strWhere = String.Format(" SchemeGUID='{0}' AND GroupGUID='' AND AccountGUID=''", Common.SqlEscape(schemeGUID))
                Case AutoprovConsts.Intern.MessageLevel.tGroupLevel
                    strWhere = String.Format(" GroupGUID='{0}' AND AccountGUID=''", Common.SqlEscape(groupGUID))
                Case AutoprovConsts.Intern.MessageLevel.tAccountLevel
                    strWhere = String.Format(" AccountGUID='{0}'", Common.SqlEscape(accountGUID))
            End Select
            Dim controlMessageGUID As String = HelpersBrileVia.Common.NewGUID(32)
            Dim messageEditorGUID As String = HelpersBrileVia.Common.NewGUID(32)
            Dim DR As DataRow = SQL2.SELECT_ROW_FROM_TABLE(tablename, strWhere, True)
            If Not DR Is Nothing Then
                controlMessageGUID = DR("GUID")
                messageEditorGUID = DR("MessageEditorGUID")
            End If

            Dim arr As New ArrayList
            arr.Add(New SQL2.FieldValue("MessageEditorGUID", messageEditorGUID))
            arr.Add(New SQL2.FieldValue("SchemeGUID", schemeGUID))
            arr.Add(New SQL2.FieldValue("GroupGUID", groupGUID))
            arr.Add(New SQL2.FieldValue("AccountGUID", accountGUID))
            arr.Add(New SQL2.FieldValue("PollMessageID", HelpersBrileVia.Common.GetRandomString(6, CType(0, HelpersBrileVia.Enums.RamdomType))))
            arr.Add(New SQL2.FieldValue("MessageLevel", CInt(messageLevel)))
            arr.Add(New SQL2.FieldValue("MessageDateLimit", MessageDateLimit))
            arr.Add(New SQL2.FieldValue("CreatedDate", Date.Now))
            SQL2.SaveRow(tablename, arr, "GUID", controlMessageGUID, False)

            If (SaveMessage(messageEditorGUID, Message, Width, Height, Modal, FadeInMS, FormBorder, Position, TopMost)) Then
                result = True
            End If

            Return result
        End Function

        ''' <summary>
        ''' Writes the display properties of a message to the editor row keyed by MessageEditorGUID;
        ''' Position is stored as its integer.
        ''' </summary>
        Private Shared Function SaveMessage(ByVal MessageEditorGUID As String, ByVal Message As String, ByVal Width As Integer, ByVal Height As Integer, ByVal Modal As Integer, ByVal FadeInMS As Integer, ByVal FormBorder As Integer, ByVal Position As AutoprovConsts.Intern.MessagePosition, ByVal TopMost As Integer) As Boolean
            Dim arr As New ArrayList
            arr.Add(New SQL2.FieldValue("Message", Message))
            arr.Add(New SQL2.FieldValue("Width", Width))
            arr.Add(New SQL2.FieldValue("Height", Height))
            arr.Add(New SQL2.FieldValue("Modal", Modal))
            arr.Add(New SQL2.FieldValue("FadeInMS", FadeInMS))
            arr.Add(New SQL2.FieldValue("FormBorder", FormBorder))
            arr.Add(New SQL2.FieldValue("Position", CInt(Position)))
            arr.Add(New SQL2.FieldValue("TopMost", TopMost))
            Return SQL2.SaveRow(DB.GetTableName(AutoprovConsts.dbTables.ninja_message_editor), arr, "GUID", MessageEditorGUID, False)

        End Function

        ''' <summary>
        ''' Finds the newest poll message for the target picked by messageLevel, with the same
        ''' target conditions as SendMessage, and returns its editor row holding the message body,
        ''' or Nothing when no message exists.
        ''' </summary>
        Public Shared Function GetLastMessage(ByVal messageLevel As AutoprovConsts.Intern.MessageLevel, ByVal schemeGUID As String, ByVal groupGUID As String, ByVal accountGUID As String) As DataRow
            Dim strWhere As New Text.StringBuilder
            If messageLevel = AutoprovConsts.Intern.MessageLevel.tSchemeLevel Then
                strWhere.AppendFormat("SchemeGUID='{0}' AND GroupGUID='' AND AccountGUID=''", Common.SqlEscape(schemeGUID))
            ElseIf messageLevel = AutoprovConsts.Intern.MessageLevel.tGroupLevel Then
                strWhere.AppendFormat("GroupGUID='{0}' AND AccountGUID=''", Common.SqlEscape(groupGUID))
            ElseIf messageLevel = AutoprovConsts.Intern.MessageLevel.tAccountLevel Then
                strWhere.AppendFormat("AccountGUID='{0}'", Common.SqlEscape(accountGUID))
            End If
            ' The ORDER BY clause rides at the end of the condition text so that the newest row
            ' comes first.
            strWhere.Append(" ORDER BY CreatedDate DESC")
            Dim tableName As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_messages)

            Dim messageEditorGUID As String = SQL2.SELECT_SCALAR_FROM_TABLE(tableName, "MessageEditorGUID", strWhere.ToString, GetType(String))
            Dim DR_ControlMessage As DataRow = Nothing
            If Not messageEditorGUID = "" Then
                DR_ControlMessage = SQL2.SELECT_ROW_FROM_TABLE(DB.GetTableName(AutoprovConsts.dbTables.ninja_message_editor), messageEditorGUID, "GUID", "")
            End If

            Return DR_ControlMessage

        End Function

    End Class

#End Region

#Region "Params"

    ''' <summary>
    ''' Stores the parameter texts of schemes and resolves single parameter values from them.
    ''' </summary>
    Public Class Params

        Private Shared tableNameParams As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_params)

        ''' <summary>
        ''' Saving an active tParams row first sets every tParams row of the scheme inactive, so the
        ''' new row ends as the single active one; deactivating after the save would switch off the
        ''' new row too. Other types and inactive saves leave existing rows alone.
        ''' </summary>
        Public Shared Function Save(ByVal paramsGUID As String, ByVal schemeGUID As String, ByVal active As Integer, ByVal paramsType As AutoprovConsts.ParamsTypes, ByVal lcid As String, ByVal params As String, ByVal messageType As Integer, ByVal deleted As Integer, ByVal saveDeleted As Boolean) As Boolean

            Dim SQLstatement As String = ""
            If (paramsType = AutoprovConsts.ParamsTypes.tParams And active = 1) Then
                SQLstatement = String.Format("UPDATE {0} SET active=0 WHERE SchemeGUID='{1}' AND ParamsType={2}",
                   DB.GetTableName(AutoprovConsts.dbTables.ninja_params), Common.SqlEscape(schemeGUID), CInt(paramsType))
                SQL2.ExecuteCommand(SQLstatement)
            End If

            Dim sqlArr As New ArrayList
            sqlArr.Add(New SQL2.FieldValue("GUID", paramsGUID))
            sqlArr.Add(New SQL2.FieldValue("SchemeGUID", schemeGUID))
            sqlArr.Add(New SQL2.FieldValue("active", active))
            sqlArr.Add(New SQL2.FieldValue("paramsType", CInt(paramsType)))
            sqlArr.Add(New SQL2.FieldValue("lcid", lcid))
            sqlArr.Add(New SQL2.FieldValue("params", params))
            sqlArr.Add(New SQL2.FieldValue("messageType", messageType))
            If (saveDeleted) Then sqlArr.Add(New SQL2.FieldValue("Deleted", deleted))

            Return SQL2.SaveRow(DB.GetTableName(AutoprovConsts.dbTables.ninja_params), sqlArr, "GUID", paramsGUID, False)
        End Function

        ''' <summary>
        ''' Params rows of one type, for one scheme or, when schemeGUID is empty, for all schemes;
        ''' deletedParams True keeps only Deleted=0 rows, False returns all. Adds a Boolean
        ''' boolActive column.
        ''' </summary>
        Public Shared Function getParams_DT(ByVal schemeGUID As String, ByVal paramsType As AutoprovConsts.ParamsTypes, ByVal deletedParams As Boolean) As DataTable
            Dim SQLstatement As String = ""
            SQLstatement = "SELECT * FROM " + DB.GetTableName(AutoprovConsts.dbTables.ninja_params)
            SQLstatement = SQLstatement & " WHERE paramsType=" & CInt(paramsType)
            If (schemeGUID > "") Then SQLstatement = SQLstatement & " AND SchemeGUID='" & Common.SqlEscape(schemeGUID) & "'"
            If (deletedParams) Then SQLstatement = SQLstatement & " AND Deleted=0"

            Dim DT As DataTable = SQL2.GetDataTable(SQLstatement)
            DT.Columns.Add(New DataColumn("boolActive", GetType(Boolean)))
            For Each DR As DataRow In DT.Rows
                DR("boolActive") = CBool(DR("active"))
            Next

            Return DT
        End Function

        ''' <summary>
        ''' Params plus the MessageTypes enum table, whose first two columns are renamed messageType
        ''' and Message to line up with the params messageType column.
        ''' </summary>
        Public Shared Function getParams_DS(ByVal schemeGUID As String, ByVal paramsType As AutoprovConsts.ParamsTypes, ByVal deletedParams As Boolean) As DataSet
            Dim DS As New DataSet
            DS.Tables.Add(getParams_DT(schemeGUID, paramsType, deletedParams))
            DS.Tables.Add(Converts.EnumToDataTable(GetType(AutoprovConsts.MessageTypes), True))
            DS.Tables(1).Columns(0).ColumnName = "messageType"
            DS.Tables(1).Columns(1).ColumnName = "Message"
            DS.Tables(0).TableName = "Params"
            DS.Tables(1).TableName = "Messages"
            Return DS
        End Function

        ''' <summary>
        ''' Returns the params text of the active, non-deleted row of the given scheme and type, or
        ''' an empty string. When more than one row of that type exists, rows with empty params are
        ''' deleted first, whatever their active or Deleted flags.
        ''' </summary>
        Public Shared Function getParams(ByVal schemeGUID As String, ByVal paramsType As AutoprovConsts.ParamsTypes) As String
            Dim strWhere As New Text.StringBuilder
            strWhere.AppendFormat("SchemeGUID='{0}' AND paramsType={1}", Common.SqlEscape(schemeGUID), CInt(paramsType))
            If SQL2.SELECT_COUNT_FROM_TABLE(tableNameParams, strWhere.ToString) > 1 Then
                'delete empty params
                Dim arrAllEmptyParamGUIDs As New ArrayList
                Dim longestParams As Integer = 0
                Dim DTParams As DataTable = SQL2.SELECT_FROM_TABLE(tableNameParams, strWhere.ToString, False)
                For Each DRow As DataRow In DTParams.Rows
                    ' Rows with text only update longestParams; only rows whose params text is
                    ' empty are collected for deletion.
                    If DRow("params") > "" AndAlso CStr(DRow("params")).Length > longestParams Then
                        longestParams = CStr(DRow("params")).Length
                    ElseIf Not DRow("params") > "" Then
                        arrAllEmptyParamGUIDs.Add(DRow("GUID"))
                    End If
                Next
                If arrAllEmptyParamGUIDs.Count > 0 Then
                    Dim strEmptyParamsGUIDs As String = String.Format("DELETE FROM {0} WHERE GUID IN ({1})", tableNameParams, HelpersBrileVia.Common.ArrayToString(arrAllEmptyParamGUIDs, ",", "'", "'"))
                    SQL2.ExecuteCommand(strEmptyParamsGUIDs)
                End If
            End If

            strWhere.Append(" AND active=1")
            strWhere.Append(" AND Deleted=0")
            Dim DR As DataRow = SQL2.SELECT_ROW_FROM_TABLE(tableNameParams, strWhere.ToString, True)

            getParams = ""
            If Not DR Is Nothing Then
                getParams = DR("params")
            End If

        End Function

        ''' <summary>
        ''' Looks a parameter up in up to three places and stops at the first non-empty value:
        ''' installation params, then scheme params, then, only with getDefaultFromTemplateXML, the
        ''' default from XmlParams2. Example: a value absent from the installation params but
        ''' present in the scheme params returns the scheme value.
        ''' </summary>
        Public Shared Function getParamValue(ByVal schemeGUID As String, ByVal paramName As String, ByVal getDefaultFromTemplateXML As Boolean) As String
            'step 1: look into installationParams
            Dim paramsString As String
            Dim paramValue As String = ""
            paramsString = getParams(schemeGUID, AutoprovConsts.ParamsTypes.tInstallation)
            If (paramsString > "") Then paramValue = HelpersAutoprov.Params.GetParamValue(paramsString, paramName, HelpersAutoprov.Params.paramsListDelimiter.tNinjaWebProtocol)

            'if no value found in Step 1: look into scheme parameters
            If (paramValue = "") Then
                paramsString = getParams(schemeGUID, AutoprovConsts.ParamsTypes.tParams)
                If (paramsString > "") Then paramValue = HelpersAutoprov.Params.GetParamValue(paramsString, paramName, HelpersAutoprov.Params.paramsListDelimiter.tNinjaWebProtocol)
            End If

            'if no value found in Step 1 and Step 2: use default from template.xml
            If (paramValue = "") And getDefaultFromTemplateXML Then paramValue = HelpersAutoprov.XmlParams2.getParamValue(paramName)
            Return paramValue
        End Function

        ''' <summary>
        ''' Reads \System\MaxProxies without a template default, uses 1 when it is not numeric,
        ''' clamps it to 1 through 10 and subtracts one, giving a highest proxy index of 0 to 9.
        ''' Examples: "4" gives 3, "abc" gives 0, "25" gives 9.
        ''' </summary>
        Public Shared Function getParamValue_MaxProxies(ByVal schemeGUID As String) As Integer
            Dim maxProxies_string As String = getParamValue(schemeGUID, "\System\MaxProxies", False)
            Dim maxProxies As Integer = IIf(IsNumeric(maxProxies_string), maxProxies_string, 1)
            maxProxies = Math.Max(maxProxies, 1)
            maxProxies = Math.Min(maxProxies, 10)
            maxProxies -= 1

            Return maxProxies
        End Function

    End Class

#End Region

#Region "Messages"

    ''' <summary>
    ''' Message templates per type and LCID, filled up from a template file on read.
    ''' </summary>
    Public Class Messages

        ''' <summary>
        ''' Resolved once when Messages is first used.
        ''' </summary>
        Private Shared tableName As String = db.GetTableName(AutoprovConsts.dbTables.ninja_messages)

        ''' <summary>
        ''' Writes the message row keyed by messageGUID; Deleted only with saveDeleted.
        ''' </summary>
        Public Shared Function Save(ByVal messageGUID As String, ByVal active As Integer, ByVal messageType As Integer, ByVal LCID As String, ByVal messageId As Integer, ByVal messageXML As String, _
                ByVal deleted As Integer, ByVal saveDeleted As Boolean) As Boolean
            Dim sqlArr As New ArrayList
            sqlArr.Add(New SQL2.FieldValue("GUID", messageGUID))
            sqlArr.Add(New SQL2.FieldValue("active", active))
            sqlArr.Add(New SQL2.FieldValue("messageType", messageType))
            sqlArr.Add(New SQL2.FieldValue("LCID", LCID))
            sqlArr.Add(New SQL2.FieldValue("messageId", messageId))
            sqlArr.Add(New SQL2.FieldValue("messageXML", messageXML))
            If (saveDeleted) Then sqlArr.Add(New SQL2.FieldValue("Deleted", deleted))

            save = SQL2.saveRow(tableName, sqlArr, "GUID", messageGUID, False)
        End Function

        ''' <summary>
        ''' Returns non-deleted messages ordered by type after filling gaps from
        ''' App_Data\base_configuration.bin: each template whose messageType and LCID pair is
        ''' missing is saved as a new active row with a fresh GUID, and the table is re-read when
        ''' anything was added. The path comes from HttpContext.Current, so this needs a running web
        ''' request; the file must deserialize with the ImportExport key string.
        ''' </summary>
        Private Shared Function getAndCheckMessages() As DataTable
            Dim condition As String
            condition = "Deleted=0"
            Dim DT_ConfigMessages As DataTable = SQL2.SELECT_FROM_TABLE(tableName, "*", "MessageType", SQL2.OrderBY.ASC, condition, 0)
            'hier die für das 'binary' benötigten messagetypes überprüfen
            Dim sqlStringFile As String = String.Format("{0}App_Data\base_configuration.bin", System.Web.HttpContext.Current.Request.PhysicalApplicationPath)

            Dim addedMessages As Boolean = False
            Dim filecontent As Byte()
            Dim filePath As String = ""
            filecontent = HelpersBrileVia.InOut.FileToByteArray(filePath, sqlStringFile)
            Dim DS As DataSet = HelpersBrileVia.Data.DeserializeDataset(filecontent, True, "YOUR_CRYPT_KEY")
            ' A template file without a table named like the messages table adds nothing and the
            ' stored rows are returned as they are.
            If (DS.Tables.Contains(tableName)) Then
                Dim dtMessageTemplates As DataTable = DS.Tables(tableName)
                For Each drMessageTemplate As DataRow In dtMessageTemplates.Rows
                    Dim messageType As AutoprovConsts.MessageTypes = CInt(drMessageTemplate("messageType"))
                    Dim LCID As String = CStr(drMessageTemplate("LCID"))
                    Dim Condition2 As String = String.Format("messageType={0} AND LCID='{1}'", CInt(messageType), LCID)
                    If (DT_ConfigMessages.Select(Condition2).Length = 0) Then
                        Save(HelpersBrileVia.Common.NewGUID(32), 1, CInt(messageType), LCID, CInt(drMessageTemplate("messageId")), CStr(drMessageTemplate("messageXML")), CInt(drMessageTemplate("Deleted")), True)
                        addedMessages = True
                    End If
                Next
            End If
            If (addedMessages) Then
                DT_ConfigMessages = SQL2.SELECT_FROM_TABLE(tableName, "*", "MessageType", SQL2.OrderBY.ASC, condition, 0)
            End If

            Return DT_ConfigMessages
        End Function

        ''' <summary>
        ''' Returns the checked messages with a Boolean boolActive column, plus the MessageTypes
        ''' enum table, under the names Messages and MessageTypes.
        ''' </summary>
        Public Shared Function getMessages() As DataSet
            Dim DT As DataTable = getAndCheckMessages()

            DT.Columns.Add(New DataColumn("boolActive", GetType(Boolean)))
            For Each DR As DataRow In DT.Rows
                DR("boolActive") = CBool(DR("active"))
            Next

            Dim DS As New DataSet()
            DS.Tables.Add(DT)
            DS.Tables.Add(Converts.EnumToDataTable(GetType(AutoprovConsts.MessageTypes), True))
            DS.Tables(0).TableName = "Messages"
            DS.Tables(1).TableName = "MessageTypes"
            Return DS
        End Function

        ''' <summary>
        ''' A list starting with a blank entry of type -1, then one entry per stored message row
        ''' named after its MessageTypes member, so a type stored for several LCIDs appears once per
        ''' row.
        ''' </summary>
        Public Shared Function getAvailableMessages() As DataTable
            Dim DS As DataSet = getMessages()
            Dim DT As New DataTable
            DT.Columns.Add(New DataColumn("messageType", GetType(Integer)))
            DT.Columns.Add(New DataColumn("Message", GetType(String)))

            Dim DR As DataRow = DT.NewRow
            DR("messageType") = -1
            DR("Message") = ""
            DT.Rows.Add(DR)

            For Each DRow As DataRow In DS.Tables("Messages").Rows
                DR = DT.NewRow
                DR("messageType") = DRow("messageType")
                Dim messageType As AutoprovConsts.MessageTypes = CInt(DRow("messageType"))
                Dim messageText As String = System.Enum.GetName(GetType(AutoprovConsts.MessageTypes), messageType)
                DR("Message") = messageText
                DT.Rows.Add(DR)
            Next

            Return DT
        End Function

    End Class

#End Region

#Region "Forms"

    ''' <summary>
    ''' Reads and writes forms.
    ''' </summary>
    Public Class Forms

        Private Shared tableName As String = db.GetTableName(AutoprovConsts.dbTables.ninja_forms)

        ''' <summary>
        ''' Writes the form row keyed by formGUID, with formType stored as its integer.
        ''' </summary>
        Public Shared Function Save(ByVal formGUID As String, ByVal isActive As Integer, ByVal formType As AutoprovConsts.FormType, ByVal description As String, ByVal content As String, ByVal width As Integer, ByVal height As Integer, ByVal positioning As Integer) As Boolean
            Dim sqlArr As New ArrayList
            sqlArr.Add(New SQL2.FieldValue("GUID", formGUID))
            sqlArr.Add(New SQL2.FieldValue("isActive", isActive))
            sqlArr.Add(New SQL2.FieldValue("formType", CInt(formType)))
            sqlArr.Add(New SQL2.FieldValue("description", description))
            sqlArr.Add(New SQL2.FieldValue("content", content))
            sqlArr.Add(New SQL2.FieldValue("width", width))
            sqlArr.Add(New SQL2.FieldValue("height", height))
            sqlArr.Add(New SQL2.FieldValue("positioning", positioning))

            save = SQL2.SaveRow(tableName, sqlArr, "GUID", formGUID, False)
        End Function

        ''' <summary>
        ''' Non-deleted forms of one type.
        ''' </summary>
        Public Shared Function getForms(ByVal formType As AutoprovConsts.FormType) As DataTable
            Dim where As String = String.Format("Deleted=0 AND FormType={0}", CInt(formType))
            Return SQL2.SELECT_FROM_TABLE(tableName, where, 0)
        End Function

    End Class

#End Region

#Region "Logs"

    ''' <summary>
    ''' Reads request logs with scheme names added.
    ''' </summary>
    Public Class Logs

        Private Shared tableName As String = db.GetTableName(AutoprovConsts.dbTables.ninja_logs)

        ''' <summary>
        ''' Log rows newest first, limited to one scheme or, for a non-super-admin with a scheme
        ''' list, to those schemes; otherwise every row. Scheme descriptions are filled in only when
        ''' no single scheme was requested, with "unknown!" for a GUID missing from the schemes
        ''' table. Both GUID columns are dropped before returning.
        ''' </summary>
        Public Shared Function getLogs(ByVal schemeGUID As String, ByVal accountGUID As String, ByVal agentIsSuperAdmin As Boolean, ByVal agentSchemes As ArrayList) As DataTable
            Dim fieldNames As String = "schemeGUID, accountGUID, reqLIC, reqLCID, LicenseKey, VersionID, WindowsUser, LocalIP, reqDisplayName, reqUsername, reqAuthUsername, reqPassword, reqIntUsername, reqIntPassword, errorIndex, CreatedDate"
            Dim strWhere As String = ""
            If (schemeGUID > "") Then
                strWhere = String.Format("SchemeGUID='{0}'", Common.SqlEscape(schemeGUID))
            ElseIf (agentIsSuperAdmin = False) And Not agentSchemes Is Nothing Then
                strWhere = String.Format("SchemeGUID IN ({0})", HelpersBrileVia.Common.ArrayToString(agentSchemes, ",", "'", "'"))
            End If
            Dim DT As DataTable = SQL2.SELECT_FROM_TABLE(tableName, fieldNames, "CreatedDate", SQL2.OrderBY.DESC, strWhere, 0)
            DT.Columns.Add(New DataColumn("Scheme", GetType(String)))
            DT.Columns.Add(New DataColumn("foundAccount", GetType(Boolean)))

            ' All schemes are read, deleted ones included, so logs of deleted schemes still get a
            ' description.
            Dim DT_Schemes As DataTable = SQL2.GetDataTable("SELECT GUID, Description FROM " & DB.GetTableName(AutoprovConsts.dbTables.ninja_schemes))
            For Each DR As DataRow In DT.Rows
                If (schemeGUID = "" AndAlso DR("schemeGUID") > "") Then
                    Dim DRS As DataRow() = DT_Schemes.Select("GUID='" & DR("schemeGUID") & "'")
                    If (DRS.Length > 0) Then
                        DR("Scheme") = DRS(0).Item("Description")
                    Else
                        DR("Scheme") = "unknown!"
                    End If
                End If

                ' foundAccount is True wherever an account GUID was logged.
                DR("foundAccount") = DR("accountGUID") > ""
            Next
            DT.Columns.Remove("schemeGUID")
            DT.Columns.Remove("accountGUID")

            Return DT

        End Function

    End Class

#End Region

#Region "pollRequests"

    ''' <summary>
    ''' Reads recent poll requests.
    ''' </summary>
    Public Class pollRequests

        ''' <summary>
        ''' Poll requests of the last 60 minutes, optionally for one scheme, with each row's scheme
        ''' description added and SchemeGUID dropped. A GUID without a non-deleted scheme gives an
        ''' empty Select result, so indexing it throws; the exception is swallowed and that row's
        ''' scheme stays DBNull.
        ''' </summary>
        Public Shared Function getPolls(ByVal schemeGUID As String) As DataTable
            'check dbType
            Dim dbTypeOfThisSystem As SQL2.dbTypes = SQL2.GetDbType

            'select logs for last 60 minutes
            Dim sqlSelect As New Text.StringBuilder
            sqlSelect.AppendFormat("SELECT PollDate, LICID, SchemeGUID FROM {0}", DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_requests))
            If dbTypeOfThisSystem = SQL2.dbTypes.MySql Then
                sqlSelect.AppendFormat(" WHERE PollDate>'{0}'", HelpersBrileVia.Common.MySqlDate(Date.Now.AddMinutes(-60), True))
            ElseIf dbTypeOfThisSystem = SQL2.dbTypes.OleDb Then
                sqlSelect.AppendFormat(" WHERE PollDate>#{0}#", HelpersBrileVia.Common.OleDbDate(Date.Now.AddMinutes(-60), True))
            ElseIf dbTypeOfThisSystem = SQL2.dbTypes.Sqlite Then
                sqlSelect.AppendFormat(" WHERE PollDate>{0}", HelpersBrileVia.Common.SQLiteDate(Date.Now.AddMinutes(-60)))
            End If
            If schemeGUID > "" Then
                sqlSelect.AppendFormat(" AND SchemeGUID='{0}'", Common.SqlEscape(schemeGUID))
            End If

            Dim schemeGUIDs As DataTable = Queries2.Schemes.getSchemesList(True, Nothing)

            Dim DT_Polls As DataTable = SQL2.GetDataTable(sqlSelect.ToString)
            DT_Polls.Columns.Add(New DataColumn("scheme", GetType(String)))
            For Each DR As DataRow In DT_Polls.Rows
                Try
                    DR("scheme") = schemeGUIDs.Select(String.Format("GUID='{0}'", DR("SchemeGUID")))(0).Item("Description")
                Catch ex As Exception

                End Try
            Next
            DT_Polls.Columns.Remove("SchemeGUID")

            Return DT_Polls
        End Function

    End Class

#End Region

#Region "Files"

    ''' <summary>
    ''' Stores and reads the files of a scheme.
    ''' </summary>
    Public Class Files

        ''' <summary>
        ''' Files of a scheme ordered by name; FileBytes is read only with getFileBytes, so lists
        ''' can leave the contents out.
        ''' </summary>
        Public Shared Function GetFiles(ByVal schemeGUID As String, ByVal getFileBytes As Boolean) As DataTable
            Dim tableName As String = db.GetTableName(AutoprovConsts.dbTables.ninja_files)
            Dim fieldNames As String = "GUID, FileName, FileSize"
            If getFileBytes Then fieldNames = fieldNames & ", FileBytes"
            Dim where As String = String.Format("SchemeGUID='{0}'", Common.SqlEscape(schemeGUID))
            GetFiles = SQL2.SELECT_FROM_TABLE(tableName, fieldNames, "FileName", SQL2.OrderBY.ASC, where, 0)
        End Function

        ''' <summary>
        ''' Reads one file row by GUID, FileBytes included.
        ''' </summary>
        Public Shared Function GetFile(ByVal fileGUID As String) As DataRow
            Dim tableName As String = db.GetTableName(AutoprovConsts.dbTables.ninja_files)
            Return SQL2.SELECT_ROW_FROM_TABLE(tableName, fileGUID, "GUID", "")

        End Function

        ''' <summary>
        ''' True when the scheme already holds a file of that exact name.
        ''' </summary>
        Public Shared Function FileExists(ByVal schemeGUID As String, ByVal fileName As String) As Boolean
            Dim tableName As String = db.GetTableName(AutoprovConsts.dbTables.ninja_files)
            Dim strWhere As String = String.Format("SchemeGUID='{0}' AND FileName='{1}'", Common.SqlEscape(schemeGUID), Common.SqlEscape(fileName))
            Dim cntFiles As Integer = SQL2.SELECT_COUNT_FROM_TABLE(tableName, strWhere)
            Return (cntFiles > 0)
        End Function

        ''' <summary>
        ''' Passes no key value to SaveRow and stamps CreatedDate with the current time.
        ''' </summary>
        Public Shared Function SaveFile(ByVal schemeGUID As String, ByVal fileName As String, ByVal fileSize As Double, ByVal fileBytes As Byte()) As Boolean
            Dim tableName As String = db.GetTableName(AutoprovConsts.dbTables.ninja_files)

            Dim arr As New ArrayList
            arr.Add(New SQL2.FieldValue("SchemeGUID", schemeGUID))
            arr.Add(New SQL2.FieldValue("FileName", fileName))
            arr.Add(New SQL2.FieldValue("FileSize", fileSize))
            arr.Add(New SQL2.FieldValue("FileBytes", fileBytes))
            arr.Add(New SQL2.FieldValue("CreatedDate", Date.Now))

            Return SQL2.SaveRow(tableName, arr, "GUID", "", False)
        End Function

    End Class

#End Region

#Region "Settings"

    ''' <summary>
    ''' Application settings keyed by setting type.
    ''' </summary>
    Public Class Settings

        ''' <summary>
        ''' Settings are keyed by the integer of settingType, with the enum name stored next to it;
        ''' settingData is sent only when given, so saving a value alone leaves the data column out
        ''' of the write.
        ''' </summary>
        Public Shared Function SaveSetting(ByVal settingType As AutoprovConsts.Intern.SettingType, ByVal settingValue As String, Optional ByVal settingData As Byte() = Nothing) As Boolean
            Dim arr As New ArrayList
            arr.Add(New SQL2.FieldValue("settingType", CInt(settingType)))
            arr.Add(New SQL2.FieldValue("settingName", [Enum].GetName(GetType(AutoprovConsts.Intern.SettingType), settingType)))
            arr.Add(New SQL2.FieldValue("settingValue", settingValue))
            If (Not settingData Is Nothing) Then arr.Add(New SQL2.FieldValue("settingData", settingData))

            Return SQL2.SaveRow(DB.GetTableName(AutoprovConsts.dbTables.ninja_app_settings), arr, "settingType", CInt(settingType), False)
        End Function

        ''' <summary>
        ''' Reads settingValue of the row for that setting type.
        ''' </summary>
        Public Shared Function GetSettingValue(ByVal settingType As AutoprovConsts.Intern.SettingType) As String
            Dim tableName As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_app_settings)
            Dim where As String = String.Format("SettingType={0}", CInt(settingType))
            GetSettingValue = SQL2.SELECT_SCALAR_FROM_TABLE(tableName, "settingValue", where, GetType(String))
        End Function

        ''' <summary>
        ''' Reads the settingData bytes of the row for that setting type.
        ''' </summary>
        Public Shared Function GetSettingData(ByVal settingType As AutoprovConsts.Intern.SettingType) As Byte()
            Dim tableName As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_app_settings)
            Dim where As String = String.Format("SettingType={0}", CInt(settingType))
            GetSettingData = SQL2.SELECT_SCALAR_FROM_TABLE(tableName, "settingData", where, GetType(Byte()))
        End Function

    End Class

#End Region

#Region "Poll Stats"

    ''' <summary>
    ''' Reads and writes poll counter rows and groups them into intervals.
    ''' </summary>
    Public Class PollStats

        Private Shared _tableName As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_counter)

        ''' <summary>
        ''' Poll counters of one scheme from ten seconds before periodStart onward, oldest first;
        ''' the margin lets a counter stamped just before the period start be included.
        ''' </summary>
        Public Shared Function GetPollStats(ByVal schemeGUID As String, ByVal periodStart As Date) As DataTable
            Dim dbTypeOfThisSystem As SQL2.dbTypes = SQL2.GetDbType
            Dim sqlStmt As New Text.StringBuilder
            periodStart = periodStart.AddSeconds(-10)

            sqlStmt.AppendFormat("SchemeGUID='{0}' AND", Common.SqlEscape(schemeGUID))
            If dbTypeOfThisSystem = SQL2.dbTypes.MySql Then
                sqlStmt.AppendFormat(" CreatedDate>='{0}'", HelpersBrileVia.Common.MySqlDate(periodStart, True))
            ElseIf dbTypeOfThisSystem = SQL2.dbTypes.OleDb Then
                sqlStmt.AppendFormat(" CreatedDate>=#{0}#", HelpersBrileVia.Common.OleDbDate(periodStart, True))
            ElseIf dbTypeOfThisSystem = SQL2.dbTypes.Sqlite Then
                sqlStmt.AppendFormat(" CreatedDate>={0}", HelpersBrileVia.Common.SQLiteDate(periodStart))
            End If

            Return SQL2.SELECT_FROM_TABLE(_tableName, _
                "PollCount, CreatedDate", _
                "CreatedDate", SQL2.OrderBY.ASC, _
                sqlStmt.ToString, 0)
        End Function

        ''' <summary>
        ''' Groups all counters since ten seconds before periodStart into intervals of interval
        ''' seconds, each reported as one row stamped with its upper bound and its polls summed over
        ''' schemes. A bucket starts at the first row's date and closes when a later row reaches its
        ''' upper bound; that row opens the next bucket, so gaps without rows give no rows. Example:
        ''' interval 60 and rows at 0, 20, 70, 100 and 140 seconds emit buckets ending at 60 and
        ''' 130.
        ''' </summary>
        Public Shared Function GetPollStats(ByVal periodStart As Date, ByVal interval As Integer) As DataTable
            Dim dbTypeOfThisSystem As SQL2.dbTypes = SQL2.GetDbType
            Dim sqlStmt As New Text.StringBuilder
            periodStart = periodStart.AddSeconds(-10)
            If dbTypeOfThisSystem = SQL2.dbTypes.MySql Then
                sqlStmt.AppendFormat(" CreatedDate>='{0}'", HelpersBrileVia.Common.MySqlDate(periodStart, True))
            ElseIf dbTypeOfThisSystem = SQL2.dbTypes.OleDb Then
                sqlStmt.AppendFormat(" CreatedDate>=#{0}#", HelpersBrileVia.Common.OleDbDate(periodStart, True))
            ElseIf dbTypeOfThisSystem = SQL2.dbTypes.Sqlite Then
                sqlStmt.AppendFormat(" CreatedDate>={0}", HelpersBrileVia.Common.SQLiteDate(periodStart))
            End If

            ' The scheme list uses the same condition as the rows, since GetIntervalPollsCount
            ' sums once per listed scheme.
            Dim allSchemes As ArrayList = SQL2.GetArrayList( _
                String.Format("SELECT DISTINCT(SchemeGUID) FROM {0} WHERE {1}", _
                    _tableName, _
                    sqlStmt.ToString))

            'get all installation logs
            Dim dtPolls As DataTable = SQL2.SELECT_FROM_TABLE(_tableName, _
                "SchemeGUID, PollCount, CreatedDate", _
                "CreatedDate", SQL2.OrderBY.ASC, _
                sqlStmt.ToString, 0)

            'iterate the intervals
            Dim dtResult As DataTable = dtPolls.Clone
            ' The result keeps only PollCount and CreatedDate.
            dtResult.Columns.Remove("SchemeGUID")

            If dtPolls.Rows.Count > 0 Then
                Dim curLowerBound As Date = dtPolls.Rows(0)("CreatedDate")
                Dim curUpperBound As Date = curLowerBound.AddSeconds(interval)
                For cnt As Integer = 0 To dtPolls.Rows.Count - 1
                    Dim pollDate As Date = dtPolls.Rows(cnt)("CreatedDate")
                    If pollDate >= curUpperBound Then
                        Dim DRnew As DataRow = dtResult.NewRow
                        DRnew("PollCount") = GetIntervalPollsCount(curLowerBound, curUpperBound, allSchemes, dtPolls)
                        DRnew("CreatedDate") = curUpperBound
                        dtResult.Rows.Add(DRnew)

                        curLowerBound = CDate(dtPolls.Rows(cnt)("CreatedDate"))
                        curUpperBound = curLowerBound.AddSeconds(interval)
                    End If
                Next
            End If

            Return dtResult
        End Function

        ''' <summary>
        ''' For each scheme takes its highest PollCount after lowerBound up to and including
        ''' upperBound, then adds these up, so each scheme counts once per window. Example: scheme A
        ''' with 5 and 8 and scheme B with 3 give 11. The bounds pass through MySqlDate text and
        ''' back to Date before the filter.
        ''' </summary>
        Private Shared Function GetIntervalPollsCount(ByVal lowerBound As Date, ByVal upperBound As Date, ByVal schemes As ArrayList, ByVal dtPolls As DataTable) As Integer
            Dim schemePollCount As Integer
            Dim pollLowerBound As Date = CDate(HelpersBrileVia.Common.MySqlDate(lowerBound, True))
            Dim pollUpperBound As Date = CDate(HelpersBrileVia.Common.MySqlDate(upperBound, True))

            'iterate the list of active schemes
            schemePollCount = 0

            For Each schemeGUID As String In schemes
                Dim matches As DataRow() = dtPolls.Select( _
                        String.Format("SchemeGUID='{0}' AND CreatedDate>'{1}' AND CreatedDate<='{2}'", schemeGUID, pollLowerBound, pollUpperBound), _
                    "PollCount DESC")

                If matches.Count > 0 Then
                    schemePollCount += matches(0)("PollCount")
                End If
            Next

            Return schemePollCount
        End Function

        ''' <summary>
        ''' Writes a counter row under a freshly generated GUID, used both as the GUID field and as
        ''' the SaveRow key.
        ''' </summary>
        Public Shared Function SavePollCounter(ByVal schemeGUID As String, ByVal pollCount As Integer, ByVal createdDate As Date) As Boolean
            Dim arr As New ArrayList
            Dim counterGUID As String = HelpersBrileVia.Common.NewGUID(32)
            arr.Add(New SQL2.FieldValue("GUID", counterGUID))
            arr.Add(New SQL2.FieldValue("SchemeGUID", schemeGUID))
            arr.Add(New SQL2.FieldValue("PollCount", pollCount))
            arr.Add(New SQL2.FieldValue("CreatedDate", createdDate))

            Return SQL2.SaveRow(_tableName, arr, "GUID", counterGUID, False)
        End Function

    End Class

#End Region

#Region "Licensing"

    ''' <summary>
    ''' License keys with their phone IDs, logs and params.
    ''' </summary>
    Public Class Licensing

        ''' <summary>
        ''' The four table names are resolved once when Licensing is first used.
        ''' </summary>
        Private Shared _dbTable_keysLicenseCodes As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes)
        Private Shared _dbTable_keysLicenseCodesPhoneIDs As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes_phoneids)
        Private Shared _dbTable_keysLicenseCodesParams As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes_params)
        Private Shared _dbTable_keysLicenseCodesLogs As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes_logs)

        ''' <summary>
        ''' Pages license keys by filter and returns them with their phone IDs, the logs of those
        ''' keys and phone IDs, and the scheme list, under the caller's four table names. Empty
        ''' filter strings and TestKey -1 add no condition; dashes are stripped from the key filter,
        ''' so AB-CD searches LIKE '%ABCD%'. Count gets the total for the key filters, before paging
        ''' and phone ID narrowing.
        ''' </summary>
        Public Shared Function GetLicenseKeys(ByRef Count As Integer, ByVal dmLicenseKeys As String, ByVal dmPhoneIDs As String, ByVal dmLogs As String, ByVal dmSchemes As String, ByVal filter As Structures.Licensing.Filter) As DataSet
            Dim DS As New DataSet

            Dim sqlWhere_LicenseKeys As New Text.StringBuilder
            Dim DTLicenseKeys As DataTable

            If filter.SchemeGUID > "" Then
                ' Each part adds AND only when something precedes it, so the condition never
                ' starts with AND.
                If sqlWhere_LicenseKeys.Length > 0 Then sqlWhere_LicenseKeys.Append(" AND ")
                sqlWhere_LicenseKeys.AppendFormat("SchemeGUID='{0}'", Common.SqlEscape(filter.SchemeGUID))
            End If
            If filter.CustomerNumber > "" Then
                If sqlWhere_LicenseKeys.Length > 0 Then sqlWhere_LicenseKeys.Append(" AND ")
                sqlWhere_LicenseKeys.AppendFormat("CustomerNumber LIKE '%{0}%'", Common.SqlEscape(filter.CustomerNumber))
            End If
            If filter.InvoiceNumber > "" Then
                If sqlWhere_LicenseKeys.Length > 0 Then sqlWhere_LicenseKeys.Append(" AND ")
                sqlWhere_LicenseKeys.AppendFormat("InvoiceNumber LIKE '%{0}%'", Common.SqlEscape(filter.InvoiceNumber))
            End If
            If filter.LicenseKey > "" Then
                If sqlWhere_LicenseKeys.Length > 0 Then sqlWhere_LicenseKeys.Append(" AND ")
                Dim LicKeyFilterPattern As String = Replace(filter.LicenseKey, "-", "")
                sqlWhere_LicenseKeys.AppendFormat("LicenseKey LIKE '%{0}%'", Common.SqlEscape(LicKeyFilterPattern))
            End If
            If filter.TestKey > -1 Then
                If sqlWhere_LicenseKeys.Length > 0 Then sqlWhere_LicenseKeys.Append(" AND ")
                sqlWhere_LicenseKeys.AppendFormat("IsTestKey={0}", filter.TestKey)
            End If
            Count = SQL2.SELECT_COUNT_FROM_TABLE(_dbTable_keysLicenseCodes, sqlWhere_LicenseKeys.ToString)
            ' The page offset is PageSize times PageIndex: PageSize 20 and PageIndex 2 skip 40
            ' rows and return rows 41 to 60.
            DTLicenseKeys = SQL2.SELECT_FROM_TABLE(_dbTable_keysLicenseCodes, "*", "LicenseDate", SQL2.OrderBY.DESC, sqlWhere_LicenseKeys.ToString, filter.PageSize * filter.PageIndex, filter.PageSize)

            Dim arrLicenseKeys As New ArrayList
            For Each DR As DataRow In DTLicenseKeys.Rows
                arrLicenseKeys.Add(DR("LicenseKey"))
            Next
            ' A placeholder keeps the IN lists below non-empty when the page holds no keys.
            If arrLicenseKeys.Count = 0 Then arrLicenseKeys.Add("")

            Dim sqlWhere_PhoneIDs As New Text.StringBuilder
            sqlWhere_PhoneIDs.AppendFormat("LicenseKey IN ({0})", HelpersBrileVia.Common.ArrayToString(arrLicenseKeys, ",", "'", "'"))
            If filter.PhoneID > "" Then
                sqlWhere_PhoneIDs.AppendFormat(" AND (PhoneID LIKE '%{0}%' OR MD5 LIKE '%{0}%')", Common.SqlEscape(filter.PhoneID))
            End If
            Dim DTPhoneIDs As DataTable = SQL2.SELECT_FROM_TABLE(_dbTable_keysLicenseCodesPhoneIDs, "*", "CreatedDate", SQL2.OrderBY.DESC, sqlWhere_PhoneIDs.ToString, 0)

            Dim arrPhoneIDs As New ArrayList
            For Each DR As DataRow In DTPhoneIDs.Rows
                arrPhoneIDs.Add(DR("PhoneID"))
            Next
            If arrPhoneIDs.Count = 0 Then arrPhoneIDs.Add("")

            Dim sqlWhere_Logs As New Text.StringBuilder
            sqlWhere_Logs.AppendFormat("LicenseKey IN ({0})", HelpersBrileVia.Common.ArrayToString(arrLicenseKeys, ",", "'", "'"))
            sqlWhere_Logs.AppendFormat(" AND PhoneID IN ({0})", HelpersBrileVia.Common.ArrayToString(arrPhoneIDs, ",", "'", "'"))

            Dim DTLogs As DataTable = SQL2.SELECT_FROM_TABLE(_dbTable_keysLicenseCodesLogs, "*", "CreatedDate", SQL2.OrderBY.DESC, sqlWhere_Logs.ToString, 0)

            ' With a phone ID filter the page is reduced to keys having at least one matching
            ' phone ID; the list comes from DTPhoneIDs, which already carries that filter.
            If filter.PhoneID > "" Then
                Dim DTFiltered As DataTable = DTLicenseKeys.Clone
                Dim arrFilteredLicKeys As New ArrayList
                For Each DR As DataRow In DTPhoneIDs.Rows
                    arrFilteredLicKeys.Add(DR("LicenseKey"))
                Next
                If arrFilteredLicKeys.Count = 0 Then arrFilteredLicKeys.Add("''")
                For Each DR As DataRow In DTLicenseKeys.Select(String.Format("LicenseKey IN ({0})", HelpersBrileVia.Common.ArrayToString(arrFilteredLicKeys, ",", "'", "'")))
                    DTFiltered.ImportRow(DR)
                Next
                DTLicenseKeys = DTFiltered
            End If

            DS.Tables.Add(DTLicenseKeys)
            DS.Tables.Add(DTPhoneIDs)
            DS.Tables.Add(DTLogs)
            DS.Tables.Add(Queries2.Schemes.getSchemesList(True, Nothing))

            DS.Tables(0).TableName = dmLicenseKeys
            DS.Tables(1).TableName = dmPhoneIDs
            DS.Tables(2).TableName = dmLogs
            DS.Tables(3).TableName = dmSchemes

            Return DS
        End Function

        ''' <summary>
        ''' Reads one license key row by GUID through the condition overload.
        ''' </summary>
        Public Shared Function GetLicenseKey(ByVal licenseGUID As String) As DataRow
            Dim sqlWhere As String = String.Format("GUID='{0}'", Common.SqlEscape(licenseGUID))
            Return SQL2.SELECT_ROW_FROM_TABLE(_dbTable_keysLicenseCodes, sqlWhere, True)
        End Function

        ''' <summary>
        ''' Writes only validUntil of the license row.
        ''' </summary>
        Public Shared Function SetLicenseValidUntil(ByVal theGUID As String, ByVal validUntil As Date) As Boolean
            Dim arr As New ArrayList
            arr.Add(New SQL2.FieldValue("validUntil", validUntil))

            Return SQL2.SaveRow(_dbTable_keysLicenseCodes, arr, "GUID", theGUID, False)
        End Function
        ''' <summary>
        ''' LicenseDate is written only for a year after 1899, so passing Date's default value keeps
        ''' the stored date.
        ''' </summary>
        Public Shared Function SetLicenseNewValues(ByVal theGUID As String, ByVal licenseKey As String, ByVal licenseCounter As Integer, ByVal factor As Double, ByVal licenseDate As Date) As Boolean
            Dim arr As New ArrayList
            arr.Add(New SQL2.FieldValue("LicenseKey", licenseKey))
            arr.Add(New SQL2.FieldValue("LicenseCounter", licenseCounter))
            arr.Add(New SQL2.FieldValue("Factor", factor))
            If licenseDate.Year > 1899 Then arr.Add(New SQL2.FieldValue("LicenseDate", licenseDate))

            Return SQL2.SaveRow(_dbTable_keysLicenseCodes, arr, "GUID", theGUID, False)
        End Function

        ''' <summary>
        ''' Reads the Params text stored for one license code.
        ''' </summary>
        Public Shared Function GetLicenseKeyParams(ByVal licenseGUID As String) As String
            Dim sqlWhere As String = String.Format("LicenseCodeGUID='{0}'", Common.SqlEscape(licenseGUID))
            Return SQL2.SELECT_SCALAR_FROM_TABLE(_dbTable_keysLicenseCodesParams, "Params", sqlWhere, GetType(String))
        End Function

        ''' <summary>
        ''' Keyed on LicenseCodeGUID instead of GUID, with a freshly generated GUID in the field
        ''' list on every call.
        ''' </summary>
        Public Shared Function SaveLicenseParams(ByVal licenseCodeGUID As String, ByVal params As String) As Boolean
            Dim arr As New ArrayList
            arr.Add(New SQL2.FieldValue("GUID", HelpersBrileVia.Common.NewGUID(32)))
            arr.Add(New SQL2.FieldValue("Params", params))

            Return SQL2.SaveRow(_dbTable_keysLicenseCodesParams, arr, "LicenseCodeGUID", licenseCodeGUID, False)
        End Function

        ''' <summary>
        ''' Deletes the params rows of one license code by LicenseCodeGUID.
        ''' </summary>
        Public Shared Function RemoveLicenseParams(ByVal licenseCodeGUID As String) As Boolean
            Return SQL2.DELETE_FROM_TABLE(_dbTable_keysLicenseCodesParams, licenseCodeGUID, "LicenseCodeGUID")
        End Function
    End Class

#End Region

End Class
