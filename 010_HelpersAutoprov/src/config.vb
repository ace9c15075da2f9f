' Loads application settings from XML "field" tables, where each row pairs an id with a value, and
' returns selected values through ByRef parameters. SystemConfig reads a path the caller gives and
' takes only the software folder. Config reads system.config in the data folder. It writes that
' file with default rows when it is absent, and after every read it adds back any missing table,
' column or default row. GetAppConfiguration relies on ReadAppConfiguration for that completed
' DataSet, and CheckFieldRows must create the table before its columns and the columns before its
' rows.
Imports System.Data
Imports System.IO
Imports System.Linq


Imports System.Web
Imports System.Web.UI

Imports System.Xml

Imports HelpersBrileVia
Imports HelpersAutoprov.AutoprovConsts

Public Class SystemConfig
    ''' <summary>
    ''' Returns True when the file holds a field table with id and value columns, even if no
    ''' software_folder_path row exists. softwareFolder is changed only by a non-empty value, so the
    ''' caller's incoming value acts as the default. Errors from ReadXml are not handled here and
    ''' reach the caller.
    ''' </summary>
    Public Shared Function SetVariables(ByRef softwareFolder As String, WC_CONFIG_DATA_PATH As String) As Boolean
        Dim settingsAlreadyInitialized As Boolean = False

        Dim ds As New DataSet
        ds.ReadXml(GetXmlPath(WC_CONFIG_DATA_PATH))

        If ds.Tables.Count > 0 AndAlso ds.Tables.Contains("field") Then
            Dim field As DataTable = ds.Tables("field")

            If field.Columns.Contains("id") And field.Columns.Contains("value") Then
                settingsAlreadyInitialized = True

                ' When several rows share the software_folder_path id, the last non-empty one
                ' wins.
                For Each fld As DataRow In field.Rows
                    Dim fldValue As String = HelpersBrileVia.Common.NotNullValue(fld("value"), GetType(String))
                    If fldValue > "" Then
                        Dim fldId As String = fld("id")

                        If fldId = "software_folder_path" Then
                            softwareFolder = fldValue
                        End If
                    End If
                Next
            End If
        End If

        Return settingsAlreadyInitialized
    End Function

    ''' <summary>
    ''' A rooted path, or one whose second character begins ":\", is used as is. Any other path is prefixed with the
    ''' application root of the current request, so an HttpContext is needed; "App_Data\x.config"
    ''' becomes "&lt;app root&gt;App_Data\x.config".
    ''' </summary>
    Private Shared Function GetXmlPath(WC_CONFIG_DATA_PATH As String) As String
        Dim dsPath As String = WC_CONFIG_DATA_PATH
        ' An empty path, or one of two characters or fewer, is returned unchanged without touching
        ' HttpContext.
        If dsPath > "" AndAlso dsPath.Length > 2 AndAlso Not dsPath.Substring(1).StartsWith(":\") AndAlso Not IO.Path.IsPathRooted(dsPath) Then
            Dim request As HttpRequest = HttpContext.Current.Request
            dsPath = request.PhysicalApplicationPath & dsPath
        End If

        Return dsPath
    End Function
End Class

Public Class Config
    ''' <summary>
    ''' Each ByRef argument keeps the caller's value unless a matching row has a non-empty value, so
    ''' callers pass their defaults in. The result is True only when ReadAppConfiguration succeeded.
    ''' In that case CheckFieldRows has already ensured the field table and its id and value
    ''' columns, so the inner checks hold.
    ''' </summary>
    Public Shared Function GetAppConfiguration(ByRef softwareFolderPath As String, ByRef pageTitle As String, ByRef countAccounts As Integer, ByRef countAgents As Integer, ByRef countAllLogs As Integer, _
                               ByRef countGroups As Integer, ByRef countLogs As Integer, ByRef countSchemes As Integer _
                               ) As Boolean
        Dim settingsAlreadyInitialized As Boolean = False
        Dim ds As DataSet = Nothing

        If ReadAppConfiguration(ds) Then
            If ds.Tables.Count > 0 AndAlso ds.Tables.Contains("field") Then
                Dim field As DataTable = ds.Tables("field")

                If field.Columns.Contains("id") And field.Columns.Contains("value") Then
                    settingsAlreadyInitialized = True

                    ' With duplicate ids, the last non-empty row decides the value.
                    For Each fld As DataRow In field.Rows
                        Dim fldValue As String = HelpersBrileVia.Common.NotNullValue(fld("value"), GetType(String))
                        If fldValue > "" Then
                            Dim fldId As String = fld("id")

                            If fldId = "software_folder_path" Then
                                softwareFolderPath = fldValue
                            ElseIf fldId = "page_title" Then
                                pageTitle = fldValue
                            ElseIf fldId = "recordset_count_accounts" Then
                                ' IsNumeric guards the implicit conversion of the string to
                                ' Integer, so a value such as "abc" leaves countAccounts as the
                                ' caller passed it. The same applies to each count below.
                                If IsNumeric(fldValue) Then
                                    countAccounts = fldValue
                                End If
                            ElseIf fldId = "recordset_count_agents" Then
                                If IsNumeric(fldValue) Then
                                    countAgents = fldValue
                                End If
                            ElseIf fldId = "recordset_count_alllogs" Then
                                If IsNumeric(fldValue) Then
                                    countAllLogs = fldValue
                                End If
                            ElseIf fldId = "recordset_count_groups" Then
                                If IsNumeric(fldValue) Then
                                    countGroups = fldValue
                                End If
                            ElseIf fldId = "recordset_count_logs" Then
                                If IsNumeric(fldValue) Then
                                    countLogs = fldValue
                                End If
                            ElseIf fldId = "recordset_count_schemes" Then
                                If IsNumeric(fldValue) Then
                                    countSchemes = fldValue
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        End If

        ' This also runs when the read failed, so an empty path always falls back to the data
        ' folder (INI.AppDataFolder), and that value is passed to XML.SetNodeValue for the software_folder_path node.
        If softwareFolderPath = "" Then
            ' Also reached when the read worked but the stored value is empty, including a default
            ' placed by CheckFieldRows, and the caller passed no path.
            softwareFolderPath = INI.AppDataFolder
            Dim pathXMLConfig As String = IO.Path.Combine(INI.AppDataFolder, "system.config")
            XML.SetNodeValue(pathXMLConfig, "field[id=""software_folder_path""]", softwareFolderPath)
        End If

        Return settingsAlreadyInitialized
    End Function

    ''' <summary>
    ''' Always leaves ds with the field table, its four columns and every default row, even when the
    ''' file could not be read. The Boolean reports only whether ReadXml succeeded.
    ''' </summary>
    Public Shared Function ReadAppConfiguration(ByRef ds As DataSet) As Boolean
        Dim successfullyReaded As Boolean = True
        ds = New DataSet("NinjaAutoprov")
        Dim DBConfigData As String = IO.Path.Combine(INI.AppDataFolder, "system.config")

        Dim file As New FileInfo(DBConfigData)

        ' A missing file is first written with the default rows so there is something to read.
        ' Clear then removes the rows but keeps the table and columns, so the ReadXml below fills
        ' the same schema instead of doubling the defaults.
        If Not file.Exists Then
            CheckFieldRows(ds)
            ds.WriteXml(DBConfigData)
            ds.Clear()
        End If

        Try
            ds.ReadXml(Common.System_GetFilePath(DBConfigData))
        Catch
            successfullyReaded = False
        End Try

        ' Rows missing from an existing file are restored here in memory only; the file itself is
        ' not rewritten.
        CheckFieldRows(ds)

        Return successfullyReaded
    End Function

    Private Shared Sub CheckFieldRows(ByRef ds As DataSet)
        Dim field As DataTable = ds.Tables("field")
        ' tbl is ByRef, so when the table is missing, field receives the newly created table and
        ' the calls below work on it.
        CheckFieldTable(ds, field, "field")

        CheckFieldColumn(field, "id", GetType(String))
        CheckFieldColumn(field, "value", GetType(String))
        CheckFieldColumn(field, "type", GetType(String))
        CheckFieldColumn(field, "columns", GetType(String))

        CheckFieldRow(field, "page_title", WebConfig.DEFAULT_PAGE_TITLE, "TextBox", 55)
        CheckFieldRow(field, "software_folder_path", WebConfig.DEFAULT_SOFTWARE_FOLDER_PATH, "TextBox", 55)
        CheckFieldRow(field, "recordset_count_schemes", WebConfig.DEFAULT_COUNT_SCHEMES, "TextBox", 3)
        CheckFieldRow(field, "recordset_count_groups", WebConfig.DEFAULT_COUNT_GROUPS, "TextBox", 3)
        CheckFieldRow(field, "recordset_count_accounts", WebConfig.DEFAULT_COUNT_ACCOUNTS, "TextBox", 3)
        CheckFieldRow(field, "recordset_count_agents", WebConfig.DEFAULT_COUNT_AGENTS, "TextBox", 3)
        CheckFieldRow(field, "recordset_count_logs", WebConfig.DEFAULT_COUNT_LOGS, "TextBox", 3)
        CheckFieldRow(field, "recordset_count_alllogs", WebConfig.DEFAULT_COUNT_ALL_LOGS, "TextBox", 3)
    End Sub
    Private Shared Sub CheckFieldTable(ByRef ds As DataSet, ByRef tbl As DataTable, tableName As String)
        If tbl Is Nothing Then
            tbl = New DataTable
            tbl.TableName = tableName
            ds.Tables.Add(tbl)
        End If
    End Sub
    Private Shared Sub CheckFieldColumn(ByRef field As DataTable, colName As String, colType As Type)
        If Not field.Columns.Contains(colName) Then
            field.Columns.Add(New DataColumn(colName, colType))
        End If
    End Sub
    ''' <summary>
    ''' A row is added only when no row has this id, so stored values, even empty ones, are never
    ''' replaced by the default. A columns value of 0 or less leaves that cell null.
    ''' </summary>
    Private Shared Sub CheckFieldRow(ByRef field As DataTable, id As String, value As String, type As String, Optional columns As Integer = 0)
        If field.Select("id='" & id & "'").Length = 0 Then
            Dim defPort As DataRow = field.NewRow()
            defPort("id") = id
            defPort("value") = value
            defPort("type") = type
            If columns > 0 Then defPort("columns") = columns
            field.Rows.Add(defPort)
        End If
    End Sub
End Class
