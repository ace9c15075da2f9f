Imports System.Text
Imports System.Collections.Generic
Imports System.IO
Imports System.Web
Imports System.Xml
Imports Devart.Data.Universal
Public Class SQL2

    Public Enum dbTypes
        NotSet = -1
        MySQL = 0
        OleDB = 1
        SQLite = 2
        MySQL_SERVER = MySQL
        SQL_SERVER_ODBC = OleDB
        ADODB_Access_Internal = OleDB
    End Enum

    Public Const appVars_allowCloseDbConnection As String = "AppAllowCloseDbConnection"
    ''' <summary>
    ''' Application key whose value GetDbType and GetDbConnection cast to List(Of DB_Connection); it
    ''' must be set before any query helper runs.
    ''' </summary>
    Public Const appVars_dbConnections As String = "AppDbConnections"
    ''' <summary>
    ''' Session key holding the Index of the DB_Connection the current user works with; a missing or
    ''' unreadable value counts as 0.
    ''' </summary>
    Public Const sessVars_dbConnectionIndex As String = "SessDbConnectionIndex"


    ''' <summary>
    ''' One configured connection. Index is what the session value is matched against, DBType picks
    ''' the nested backend class and ConnectionString is handed to UniConnection as is.
    ''' ReadDbConnections creates these from XML and SaveDbConnections writes them back.
    ''' </summary>
    Public Class DB_Connection
        Public Index As Integer
        Public ServerID As String
        Public DBType As dbTypes
        Public ConnectionString As String
        Public Sub New(_index As Integer, _serverId As String, _dbType As dbTypes, _connectionString As String)
            Index = _index
            ServerID = _serverId
            DBType = _dbType
            ConnectionString = _connectionString
        End Sub
    End Class

#Region "DB SCHEMA"
    ''' <summary>
    ''' When True, DELETE_FROM_TABLE, CLEAR_TABLE and DROP_TABLE record their SQL through
    ''' WRITE_DB_LOG before executing it. Being Shared, the flag applies to every request in the
    ''' application domain.
    ''' </summary>
    Private Shared _writeDbLogs As Boolean = False
    Public Shared WriteOnly Property WriteDbLogs As Boolean
        Set(value As Boolean)
            _writeDbLogs = value
        End Set
    End Property

    ''' <summary>
    ''' Table that WRITE_DB_LOG saves into; it needs the columns GUID, agentGUID, callerFunction,
    ''' dbTable and sqlQuery.
    ''' </summary>
    Private Shared _dbLogsTableName As String = ""
    Public Shared WriteOnly Property DbLogsTableName As String
        Set(value As String)
            _dbLogsTableName = value
        End Set
    End Property

    ''' <summary>
    ''' Copied into the callerFunction column of each log row. Being Shared, it holds whatever value
    ''' any caller set last, so it should be set right before the logged call.
    ''' </summary>
    Private Shared _callerFunction As String = ""
    Public Shared WriteOnly Property CallerFunction As String
        Set(value As String)
            _callerFunction = value
        End Set
    End Property

    ''' <summary>
    ''' Formats a MySQL connection string for UniConnection. Example: host "db", port 3306, database
    ''' "app", user "u", pwd "p", timeout 15 gives "provider=MySQL; Host=db; Port=3306;
    ''' Database=app; User=u; Pwd=p; Connect Timeout=15; Pooling=false". With pooling off, every
    ''' GetDbConnection call opens a fresh physical connection.
    ''' </summary>
    Public Shared Function BuildConnectionString_MYSQL(host As String, port As Integer, database As String, user As String, pwd As String, connectTimeout As Integer) As String
        ' The Integer arguments are converted to String to fit the array, which String.Format then
        ' takes as its argument list, so element n fills placeholder {n}.
        Dim sConnString As String() = {
            host, port, database, user, pwd, connectTimeout
        }
        Return String.Format("provider=MySQL; Host={0}; Port={1}; Database={2}; User={3}; Pwd={4}; Connect Timeout={5}; Pooling=false", sConnString)
    End Function

    Public Shared Function BuildConnectionString_SQLITE(dataSource As String) As String
        Return String.Format("provider=SQLite; FailIfMissing=false; Locking=Normal; Data Source={0};", dataSource)
    End Function

    ''' <summary>
    ''' The "MS Access" provider token is what OleDB.GetOleDBConnection replaces with the Jet
    ''' provider name, so this one string serves both UniConnection and the OleDbConnection built
    ''' from it.
    ''' </summary>
    Public Shared Function BuildConnectionString_OLEDB(dataSource As String) As String
        Return String.Format("provider=MS Access; Data Source={0};", dataSource)
    End Function

    ''' <summary>
    ''' Reads every db_connection element under /&lt;rootNodeName&gt;/db_connections; for
    ''' rootNodeName "config" the XPath is "/config/db_connections/db_connection". Each element
    ''' needs index, id, type and connection_string children. Any failure (missing file, bad XML,
    ''' missing child, non-numeric index or type) is stored in ex and reading stops, so the returned
    ''' list holds only the entries read before it. ex is assigned only on failure, so callers
    ''' should pass Nothing and test it afterwards.
    ''' </summary>
    Public Shared Function ReadDbConnections(ByVal IniConfigFilePath As String, ByVal rootNodeName As String, ByRef ex As Exception) As List(Of DB_Connection)
        Dim DBconnections As New List(Of DB_Connection)

        Dim doc As New XmlDocument
        Try
            doc.Load(IniConfigFilePath)
            Dim root As XmlElement = doc.DocumentElement
            Dim XPathStr As String = String.Format("/{0}/db_connections/db_connection", rootNodeName)
            Dim nodes As XmlNodeList = root.SelectNodes(XPathStr)
            Dim ConStr As String
            Dim node As XmlNode
            Dim nodeIndex As Integer
            Dim nodeID As String
            Dim nodeType As Integer
            For Each node In nodes
                ' InnerXml is converted to Integer implicitly; a non-numeric text throws and ends
                ' the loop through the Catch below.
                nodeIndex = node.SelectSingleNode("index").InnerXml
                nodeID = node.SelectSingleNode("id").InnerXml
                ' Read as a number and stored as dbTypes without a range check: "2" selects
                ' SQLite, while a value such as "7" is kept and later matches no dispatch branch.
                nodeType = node.SelectSingleNode("type").InnerXml
                ConStr = node.SelectSingleNode("connection_string").InnerXml
                DBconnections.Add(New DB_Connection(nodeIndex, nodeID, nodeType, ConStr))
            Next
        Catch ex1 As Exception
            ex = ex1
        End Try

        Return DBconnections
    End Function

    ''' <summary>
    ''' Rewrites the db_connections block of the XML file from dbConnections, leaving the rest of
    ''' the document in place. Each element of the ArrayList must be a DB_Connection or the loop
    ''' cast throws. Errors while creating, reloading or saving propagate to the caller; reaching
    ''' the end returns True.
    ''' </summary>
    Public Shared Function SaveDbConnections(ByVal IniConfigFilePath As String, ByVal rootNodeName As String, dbConnections As ArrayList) As Boolean
        Dim doc As New XmlDocument
        Try
            doc.Load(IniConfigFilePath)
        Catch ex As Exception
            'if the file does not exist. it will create it.
            File.Delete(IniConfigFilePath)
            ' Any load failure, not only a missing file, lands here: the file is deleted and
            ' replaced by an indented UTF-8 document holding just an empty root element, so the
            ' content of an unreadable file is lost.
            Dim xw As XmlTextWriter = New XmlTextWriter(IniConfigFilePath, System.Text.Encoding.UTF8)
            xw.Formatting = Global.System.Xml.Formatting.Indented
            xw.Indentation = 2
            xw.WriteStartDocument(True)
            xw.WriteStartElement(rootNodeName)
            xw.WriteEndElement()
            xw.WriteEndDocument()
            ' The writer must be closed to flush and release the file before XmlDocument.Load
            ' reopens it.
            xw.Close()
            ' Reloading from disk gives doc the new root element that the XPath steps below attach
            ' to.
            doc.Load(IniConfigFilePath)
        End Try
        Dim xPathStr As String = String.Format("/{0}/db_connections", rootNodeName)
        Dim xPathTemplateStr As String = String.Format("{0}/db_connection", xPathStr)
        ' The lookup on the next line relies on this call leaving a node at
        ' /<root>/db_connections; if none exists, RemoveAll is called on Nothing and throws.
        XML.MakeXPath(doc, doc, xPathStr, "")
        Dim rootNode As XmlNode = doc.SelectSingleNode(xPathStr)
        ' RemoveAll clears children and attributes, so the saved list replaces the previous
        ' entries instead of adding to them.
        rootNode.RemoveAll()
        Dim tempNode As XmlNode
        For Each dbConnection As DB_Connection In dbConnections
            tempNode = doc.CreateElement("db_connection")
            XML.MakeXPath(doc, tempNode, "index", dbConnection.Index)
            XML.MakeXPath(doc, tempNode, "id", dbConnection.ServerID)
            XML.MakeXPath(doc, tempNode, "type", dbConnection.DBType)
            XML.MakeXPath(doc, tempNode, "connection_string", dbConnection.ConnectionString)
            rootNode.AppendChild(tempNode)
        Next
        doc.Save(IniConfigFilePath)
        Return True
    End Function

    ''' <summary>
    ''' Resolves the backend for the current request. The session index (default 0) is matched
    ''' against each entry's Index; the loop does not stop at the first match, so with duplicate
    ''' Index values the last matching entry decides here while GetDbConnection takes the first.
    ''' With no match the first entry of the list is used, and an empty list gives NotSet. Example:
    ''' session index 3 and entries with Index 1 and 2 yield the type of the entry with Index 1.
    ''' </summary>
    Public Shared Function GetDbType() As dbTypes
        Dim dbType As dbTypes = dbTypes.NotSet
        Dim appVars As HttpApplicationState = HttpContext.Current.Application

        Dim currentDbConnectionIndex As Integer = 0
        Try
            ' HttpContext.Current.Session is Nothing in requests without session state; the empty
            ' Catch then keeps index 0. A Nothing session value converts to 0 as well.
            currentDbConnectionIndex = HttpContext.Current.Session(sessVars_dbConnectionIndex)
        Catch ex As Exception
        End Try
        ' The Application value must already be set: For Each over Nothing throws before any
        ' fallback is reached.
        For Each dbConnection As DB_Connection In appVars.Item(appVars_dbConnections)
            If dbConnection.Index = currentDbConnectionIndex Then
                dbType = dbConnection.DBType
            End If
        Next
        If dbType = dbTypes.NotSet And CType(appVars.Item(appVars_dbConnections), List(Of DB_Connection)).Count > 0 Then
            dbType = CType(appVars.Item(appVars_dbConnections), List(Of DB_Connection)).Item(0).DBType
        End If

        Return dbType
    End Function

    ''' <summary>
    ''' Returns a new UniConnection for the same entry GetDbType would pick (first match on the
    ''' session index, otherwise the first entry), or Nothing when the list is empty. The caller
    ''' owns the object and must close and dispose it. With Open True an opening failure is
    ''' swallowed, so callers test State = Open before use, as each backend method here does.
    ''' </summary>
    Public Shared Function GetDbConnection(Open As Boolean) As UniConnection
        Dim sqlConnection As UniConnection = Nothing

        Dim appVars As HttpApplicationState = HttpContext.Current.Application


        Dim currentDbConnectionIndex As Integer = 0
        Try
            currentDbConnectionIndex = HttpContext.Current.Session(sessVars_dbConnectionIndex)
        Catch ex As Exception
        End Try
        For Each dbConnection As DB_Connection In appVars.Item(appVars_dbConnections)
            If dbConnection.Index = currentDbConnectionIndex Then
                sqlConnection = New UniConnection(dbConnection.ConnectionString)
                Exit For
            End If
        Next

        If sqlConnection Is Nothing And CType(appVars.Item(appVars_dbConnections), List(Of DB_Connection)).Count > 0 Then
            Dim constr As String = CType(appVars.Item(appVars_dbConnections), List(Of DB_Connection)).Item(0).ConnectionString
            sqlConnection = New UniConnection(constr)
        End If

        If Open And Not sqlConnection Is Nothing Then
            ' A new UniConnection starts closed, so Open normally runs; the check only skips it if
            ' the connection is already open.
            If sqlConnection.State <> ConnectionState.Open Then
                Try
                    sqlConnection.Open()
                Catch ex As Exception

                End Try
            End If
        End If
        Return sqlConnection
    End Function

    ''' <summary>
    ''' Creates an empty Access database file through ADOX with the Jet 4.0 provider. Returns False
    ''' when the file already exists, without touching err; on a creation error err receives the
    ''' exception message and the result is False.
    ''' </summary>
    Public Shared Function CreateADODatabase(oleDbFilePath As String, ByRef err As String) As Boolean
        Dim success As Boolean
        Dim dbFile As New IO.FileInfo(oleDbFilePath)
        success = False
        If Not dbFile.Exists Then
            Try
                Dim cat As New ADOX.Catalog()
                cat.Create(" Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & oleDbFilePath)
                cat = Nothing
                success = True
            Catch ex As Exception
                err = ex.Message
            End Try
        End If
        Return success
    End Function

    ''' <summary>
    ''' Opens a connection for the current selection and closes it again; True means the open
    ''' succeeded. Under an OleDB selection this tests the UniConnection built from the "MS Access"
    ''' string, not the OleDbConnection the OleDB class uses.
    ''' </summary>
    Public Shared Function DbIsAccessible() As Boolean
        Dim accessible As Boolean = False

        Dim UniConStr As UniConnection = GetDbConnection(True)
        If Not UniConStr Is Nothing AndAlso UniConStr.State = ConnectionState.Open Then
            accessible = True
            UniConStr.Close()
        End If

        Return accessible
    End Function

    ''' <summary>
    ''' Rewrites a trailing " limit N" into SELECT TOP N for Access. Example: "SELECT * FROM `t`
    ''' WHERE a=1 LIMIT 5;" splits into q1 "SELECT * FROM `t` WHERE a=1" and q2 "5;"; q2 reduces to
    ''' "5", and the result is "SELECT TOP 5 * FROM `t` WHERE a=1". When the remainder is not
    ''' numeric the query is returned unchanged, limit clause included.
    ''' </summary>
    Private Shared Function TranslateQueryForOleDB(query As String) As String
        Dim limitClause As String = " limit "
        ' The lowercase copy makes the search case-insensitive, but the clause needs a space on
        ' both sides and must not start at position 0.
        If query.ToLower().IndexOf(limitClause) > 0 Then
            Dim q1 As String = Left(query, query.ToLower().IndexOf(limitClause))
            Dim q2 As String = Right(query, query.Length - query.ToLower().IndexOf(limitClause) - limitClause.Length)
            q2 = Replace(q2, " ", "")
            q2 = Replace(q2, ";", "")
            If IsNumeric(q2) Then
                Dim limitCount As Integer = CType(q2, Integer)
                ' TOP 0 is not produced: LIMIT 0 becomes TOP 1, so SELECT_FROM_TABLE_LIMIT_0 can
                ' return one row under OleDB instead of none.
                If limitCount = 0 Then limitCount = 1
                ' Replace compares case-sensitively, so only uppercase "SELECT " is rewritten, and
                ' every occurrence gets the TOP clause, subqueries included.
                query = Replace(q1, "SELECT ", String.Format("SELECT TOP {0} ", limitCount))
            End If
        End If
        Return query
    End Function

    ''' <summary>
    ''' SQLite accepts the LIMIT syntax the other helpers build, so the query passes through
    ''' unchanged and the dispatch code stays parallel to the OleDB path.
    ''' </summary>
    Private Shared Function TranslateQueryForSQLite(query As String) As String
        Return query
    End Function

#End Region

#Region "QUICK FUNCTIONS"


    ''' <summary>
    ''' Sort direction for the column-list SELECT overloads. NULL and None alias NotSet, and
    ''' ascending aliases ASC; QUERY_SELECT_FROM_TABLE adds ORDER BY only for values other than
    ''' NotSet and writes DESC only for DESC.
    ''' </summary>
    Public Enum OrderBY
        NotSet = 0
        ASC = 1
        DESC = 2
        NULL = NotSet
        None = NotSet
        ascending = ASC
    End Enum

    ''' <summary>
    ''' The Integer limit is converted to String for QUERY_SELECT_FROM_TABLE; the default 0 becomes
    ''' "0", which adds no LIMIT clause.
    ''' </summary>
    Public Shared Function SELECT_FROM_TABLE(ByVal tableName As String, Optional ByVal condition As String = "", Optional limit As Integer = 0) As DataTable
        Return GetDataTable(QUERY_SELECT_FROM_TABLE(tableName, condition, limit))
    End Function

    Public Shared Function SELECT_FROM_TABLE(ByVal tableName As String, ByVal columns As String, ByVal orderByColumn As String, ByVal orderBy As OrderBY, Optional ByVal condition As String = "", Optional limit As Integer = 0) As DataTable
        Return GetDataTable(QUERY_SELECT_FROM_TABLE(tableName, columns, orderByColumn, orderBy, condition, limit))
    End Function

    Public Shared Function SELECT_FROM_TABLE(ByVal tableName As String, ByVal columns As String, ByVal orderByColumn As String, ByVal orderBy As OrderBY, ByVal condition As String, limitIndex As Integer, ByVal limitLength As Integer) As DataTable
        ' The two numbers become the string "index,length": 20 and 10 give "20,10" and the clause
        ' " LIMIT 20, 10", which in MySQL and SQLite syntax skips 20 rows and returns the next 10.
        Return GetDataTable(QUERY_SELECT_FROM_TABLE(tableName, columns, orderByColumn, orderBy, condition, String.Format("{0},{1}", limitIndex, limitLength)))
    End Function

    ''' <summary>
    ''' Selects no rows, so the returned table carries only the column layout; CheckDB.CheckTable
    ''' and SELECT_EMPTY_ROW_FROM_TABLE use it for that. On a missing table the backend query
    ''' throws, which CheckTable takes as the signal to create it.
    ''' </summary>
    Public Shared Function SELECT_FROM_TABLE_LIMIT_0(ByVal tableName As String) As DataTable
        Return GetDataTable(String.Format("SELECT * FROM `{0}` LIMIT 0", tableName))
    End Function

    ''' <summary>
    ''' The row is built from the empty table's schema but not added to it, so filling it in inserts
    ''' nothing by itself.
    ''' </summary>
    Public Shared Function SELECT_EMPTY_ROW_FROM_TABLE(ByVal tableName As String) As DataRow
        Dim dt As DataTable = SELECT_FROM_TABLE_LIMIT_0(tableName)
        Dim emptyRow As DataRow = dt.NewRow
        Return emptyRow
    End Function

    ''' <summary>
    ''' Returns the first row matching the raw WHERE text in conditions, or Nothing when none match;
    ''' the text is inserted unescaped.
    ''' </summary>
    Public Shared Function SELECT_ROW_FROM_TABLE(ByVal tableName As String, ByVal conditions As String, useOnlyConditions As Boolean) As DataRow
        Dim row As DataRow = Nothing
        Dim dt As DataTable = GetDataTable(QUERY_SELECT_FROM_TABLE(tableName, conditions))
        If dt.Rows.Count > 0 Then
            row = dt.Rows(0)
        End If
        Return row
    End Function

    ''' <summary>
    ''' Looks a row up by one field. The value is quoted and escaped unless it is numeric and the
    ''' field name lacks "guid": "42" on field "ID" gives WHERE ID=42, while "42" on "GUID" gives
    ''' WHERE GUID='42' and "ab'c" gives 'ab''c'. moreConditions is appended with AND; the &gt; ""
    ''' test also treats Nothing as empty.
    ''' </summary>
    Public Shared Function SELECT_ROW_FROM_TABLE(ByVal tableName As String, ByVal conditionValue As String, Optional ByVal conditionField As String = "GUID", Optional moreConditions As String = "") As DataRow
        Dim row As DataRow = Nothing
        Dim query As New StringBuilder
        If Not IsNumeric(conditionValue) Or conditionField.ToLower.IndexOf("guid") > -1 Then conditionValue = String.Format("'{0}'", EscapeSqlValue(conditionValue))
        query.AppendFormat("SELECT * FROM `{0}` WHERE {1}={2}", tableName, conditionField, conditionValue)
        If moreConditions > "" Then query.AppendFormat(" AND {0}", moreConditions)
        Dim dt As DataTable = GetDataTable(query.ToString())
        If dt.Rows.Count > 0 Then
            row = dt.Rows(0)
        End If
        Return row
    End Function

    ''' <summary>
    ''' Counts rows with an optional raw WHERE text. The scalar passes through NotNullValue with
    ''' Integer before CInt; when no backend branch runs or the connection cannot open, GetScalar
    ''' hands it Nothing.
    ''' </summary>
    Public Shared Function SELECT_COUNT_FROM_TABLE(ByVal tableName As String, Optional ByVal condition As String = "") As Integer
        Dim query As New StringBuilder
        query.AppendFormat("SELECT COUNT(*) FROM `{0}`", tableName)
        If condition > "" Then query.AppendFormat(" WHERE {0}", condition)
        Return CInt(NotNullValue(GetScalar(query), GetType(Integer)))
    End Function

    ''' <summary>
    ''' Builds "SELECT &lt;fieldName&gt; FROM `&lt;table&gt;` [WHERE ...]" and returns the first
    ''' value run through NotNullValue with fieldType. Under SQLite, GetScalar has already turned
    ''' results of date-like select lists into Date, so fieldType should match that.
    ''' </summary>
    Public Shared Function SELECT_SCALAR_FROM_TABLE(ByVal tableName As String, ByVal fieldName As String, ByVal condition As String, ByVal fieldType As Type) As Object
        Dim query As New StringBuilder
        query.AppendFormat("SELECT {0} FROM `{1}`", fieldName, tableName)
        If condition > "" Then query.AppendFormat(" WHERE {0}", condition)
        Return NotNullValue(GetScalar(query), fieldType)
    End Function

    Public Shared Function SELECT_SCALAR_FROM_TABLE(ByVal query As String, ByVal fieldType As Type) As Object
        Return NotNullValue(GetScalar(query), fieldType)
    End Function

    ''' <summary>
    ''' Deletes by one key value using the same quoting rule as the single-field
    ''' SELECT_ROW_FROM_TABLE. With logging on, the log row is saved before the DELETE runs, so it
    ''' exists even when nothing is deleted. The result is False when no row was removed.
    ''' </summary>
    Public Shared Function DELETE_FROM_TABLE(ByVal tableName As String, ByVal GUID As String, Optional ByVal GUIDField As String = "GUID") As Boolean
        Dim query As New StringBuilder
        If Not IsNumeric(GUID) Or GUIDField.ToLower.IndexOf("guid") > -1 Then GUID = String.Format("'{0}'", EscapeSqlValue(GUID))
        query.AppendFormat("DELETE FROM `{0}` WHERE {1}={2}", tableName, GUIDField, GUID)
        If _writeDbLogs Then WRITE_DB_LOG("", _callerFunction, tableName, query.ToString())
        Return ExecuteCommand(query)
    End Function

    ''' <summary>
    ''' The condition text is required and placed after WHERE without escaping.
    ''' </summary>
    Public Shared Function DELETE_FROM_TABLE(ByVal tableName As String, ByVal condition As StringBuilder) As Boolean
        Dim query As New StringBuilder
        query.AppendFormat("DELETE FROM `{0}` WHERE {1}", tableName, condition)
        If _writeDbLogs Then WRITE_DB_LOG("", _callerFunction, tableName, query.ToString())
        Return ExecuteCommand(query)
    End Function

    ''' <summary>
    ''' Removes every row but keeps the table, unlike DROP_TABLE.
    ''' </summary>
    Public Shared Function CLEAR_TABLE(ByVal tableName As String) As Boolean
        Dim query As New StringBuilder
        query.AppendFormat("DELETE FROM `{0}`", tableName)
        If _writeDbLogs Then WRITE_DB_LOG("", _callerFunction, tableName, query.ToString())
        Return ExecuteCommand(query)
    End Function

    Public Shared Function DROP_TABLE(ByVal tableName As String) As Boolean
        Dim query As New StringBuilder
        query.AppendFormat("DROP TABLE `{0}`", tableName)
        If _writeDbLogs Then WRITE_DB_LOG("", _callerFunction, tableName, query.ToString())
        Return ExecuteCommand(query)
    End Function

#Region "LOGS"

    ''' <summary>
    ''' Saves one row into _dbLogsTableName through SaveRow under a new key, so the lookup finds
    ''' nothing and SetRowValues takes the insert path. Every caller here passes an empty agentGUID.
    ''' Any exception is swallowed and the function then returns False, the Boolean default.
    ''' </summary>
    Private Shared Function WRITE_DB_LOG(agentGUID As String, callerFunction As String, dbTable As String, sqlQuery As String) As Boolean
        Try
            Dim fieldValues As New ArrayList
            ' Used both as the GUID field value and as the lookup key; SetRowValues keeps it
            ' unless a row with that key already exists.
            Dim logGUID As String = NewGUID(32)
            fieldValues.Add(New FieldValue("GUID", logGUID))
            fieldValues.Add(New FieldValue("agentGUID", agentGUID))
            fieldValues.Add(New FieldValue("callerFunction", callerFunction))
            fieldValues.Add(New FieldValue("dbTable", dbTable))
            fieldValues.Add(New FieldValue("sqlQuery", sqlQuery))
            Return SaveRow(_dbLogsTableName, fieldValues, "GUID", logGUID, False)
        Catch ex As Exception
        End Try
    End Function

#End Region

#End Region

#Region "TEMP COLUMNS CLASS"

    ''' <summary>
    ''' Pairs a Double column with a DateTime column named "TEMP_COL_" plus its name, e.g.
    ''' "lastLogin" and "TEMP_COL_lastLogin". GetDataTable and GetDataRow fill the temporary column,
    ''' drop the original and give the temporary one the original name, because a DataColumn's type
    ''' cannot be changed once the table holds data.
    ''' </summary>
    Private Class TempDataColumn
        Public ColName As String
        Public TempColName As String
        Public Sub New(inColName As String)
            ColName = inColName
            TempColName = String.Format("TEMP_COL_{0}", inColName)
        End Sub
    End Class

#End Region

#Region "GET TABLE"

    ''' <summary>
    ''' Runs a query on the current backend and normalises the result: every cell is rewritten
    ''' through NotNullValue with its column type, and under SQLite date-like Double columns are
    ''' replaced by DateTime columns of the same name. If GetDbType yields a value with no branch,
    ''' DT stays Nothing and the column access below throws.
    ''' </summary>
    Public Shared Function GetDataTable(query As String) As DataTable
        Dim DT As DataTable = Nothing
        Dim dbType As dbTypes = GetDbType()
        Select Case dbType
            Case dbTypes.MySQL
                DT = MySQL.GetDataTable(query)
            Case dbTypes.OleDB
                DT = OleDB.GetDataTable(TranslateQueryForOleDB(query))
            Case dbTypes.SQLite
                DT = SQLite.GetDataTable(TranslateQueryForSQLite(query))
        End Select

        'to FILL SQLite date fields that are strored as REAL
        'the code is SLOW so the select * from table should be avoided if table have such fields.
        Dim dtColumns As DataColumnCollection = DT.Columns
        ' Filled only under SQLite; for other backends it stays empty, so the conversion and
        ' rename loops do nothing.
        Dim dateColumns As New ArrayList
        If dbType = dbTypes.SQLite Then
            For Each dtCol As DataColumn In dtColumns
                If dtCol.DataType Is GetType(Double) Then
                    ' A Double column counts as a date when its lowercase name contains
                    ' "timestamp" or "date" or equals "lastlogin" or "validuntil": "createdDate"
                    ' qualifies, "updated" does not.
                    If dtCol.ColumnName.ToLower.IndexOf("timestamp") > -1 Or dtCol.ColumnName.ToLower.IndexOf("date") > -1 Or dtCol.ColumnName.ToLower = "lastlogin" Or dtCol.ColumnName.ToLower = "validuntil" Then
                        dateColumns.Add(New TempDataColumn(dtCol.ColumnName))
                    End If
                End If
            Next

            For Each dateColumn As TempDataColumn In dateColumns
                ' dtColumns refers to this same collection, so the temporary columns are also
                ' visited by the row loop below; they come last, after their source columns have
                ' already written into them.
                DT.Columns.Add(New DataColumn(dateColumn.TempColName, GetType(DateTime)))
            Next
        End If

        For Each dtRow As DataRow In DT.Rows
            For Each dtCol As DataColumn In dtColumns

                ' Runs before the conversion in the same iteration, so Converts.JulianToDate reads
                ' the value NotNullValue produced rather than a raw DBNull.
                dtRow(dtCol.ColumnName) = NotNullValue(dtRow(dtCol.ColumnName), dtCol.DataType)

                If dbType = dbTypes.SQLite And dtCol.DataType Is GetType(Double) And dateColumns.Count > 0 Then
                    For Each dateColumn As TempDataColumn In dateColumns
                        If dateColumn.ColName = dtCol.ColumnName Then
                            ' The source column's Double is converted by Converts.JulianToDate
                            ' into the temporary DateTime column of the same row.
                            dtRow(dateColumn.TempColName) = Converts.JulianToDate(CType(dtRow(dtCol.ColumnName), Double))
                        End If
                    Next
                End If
            Next
        Next

        For Each dateColumn As TempDataColumn In dateColumns
            ' The original must be removed before the rename, since two columns cannot share a
            ' name; the converted column ends up last in the column order.
            DT.Columns.Remove(dateColumn.ColName)
            DT.Columns(dateColumn.TempColName).ColumnName = dateColumn.ColName
        Next

        Return DT
    End Function

    ''' <summary>
    ''' Returns the first row of GetDataTable's result, or Nothing when there are no rows. Under
    ''' SQLite it repeats the date step on that row with a narrower name test (only "timestamp" or
    ''' "date"), applied to columns still typed Double after GetDataTable. The row stays attached to
    ''' its table, reachable through DR.Table.
    ''' </summary>
    Public Shared Function GetDataRow(query As String) As DataRow
        Dim DR As DataRow = Nothing
        Dim dt As DataTable = GetDataTable(query)

        If dt.Rows.Count > 0 Then
            DR = dt.Rows(0)
            Dim dtColumns As DataColumnCollection = dt.Columns
            Dim dateColumns As New ArrayList
            Dim dbType As dbTypes = GetDbType()

            If dbType = dbTypes.SQLite Then
                For Each dtCol As DataColumn In dtColumns
                    If dtCol.DataType Is GetType(Double) Then
                        If dtCol.ColumnName.ToLower.IndexOf("timestamp") > -1 Or dtCol.ColumnName.ToLower.IndexOf("date") > -1 Then
                            dateColumns.Add(New TempDataColumn(dtCol.ColumnName))
                        End If
                    End If
                Next

                For Each dateColumn As TempDataColumn In dateColumns
                    dt.Columns.Add(New DataColumn(dateColumn.TempColName, GetType(DateTime)))
                Next
            End If

            For Each dtCol As DataColumn In dtColumns

                DR(dtCol.ColumnName) = NotNullValue(DR(dtCol.ColumnName), dtCol.DataType)

                If dbType = dbTypes.SQLite And dtCol.DataType Is GetType(Double) And dateColumns.Count > 0 Then
                    For Each dateColumn As TempDataColumn In dateColumns
                        If dateColumn.ColName = dtCol.ColumnName Then
                            DR(dateColumn.TempColName) = Converts.JulianToDate(CType(DR(dtCol.ColumnName), Double))
                        End If
                    Next
                End If
            Next

            For Each dateColumn As TempDataColumn In dateColumns
                dt.Columns.Remove(dateColumn.ColName)
                dt.Columns(dateColumn.TempColName).ColumnName = dateColumn.ColName
            Next
        End If
        Return DR
    End Function

    ''' <summary>
    ''' Returns the first column of the first row from the current backend, or Nothing when
    ''' GetDbType gives a value with no branch; OleDB and SQLite queries pass through their
    ''' translate step first.
    ''' </summary>
    Public Shared Function GetScalar(query As String) As Object
        Dim scalarValue As Object = Nothing
        Select Case GetDbType()
            Case dbTypes.MySQL
                scalarValue = MySQL.GetScalar(query)
            Case dbTypes.OleDB
                scalarValue = OleDB.GetScalar(TranslateQueryForOleDB(query))
            Case dbTypes.SQLite
                scalarValue = SQLite.GetScalar(TranslateQueryForSQLite(query))
        End Select
        Return scalarValue
    End Function

    ''' <summary>
    ''' Collects column 0 of every result row into an ArrayList; DBNull values are kept as they are.
    ''' </summary>
    Public Shared Function GetArrayList(query As String) As ArrayList
        Dim AL As ArrayList = Nothing
        Select Case GetDbType()
            Case dbTypes.MySQL
                AL = MySQL.GetArrayList(query)
            Case dbTypes.OleDB
                AL = OleDB.GetArrayList(TranslateQueryForOleDB(query))
            Case dbTypes.SQLite
                AL = SQLite.GetArrayList(TranslateQueryForSQLite(query))
        End Select
        Return AL
    End Function

#End Region

#Region "EXECUTE COMMAND"

    ''' <summary>
    ''' Runs a non-query on the current backend. The affected-row count from ExecuteNonQuery is
    ''' converted to Boolean, so 0 gives False and any other count gives True; a valid statement
    ''' that touches no row therefore reports False.
    ''' </summary>
    Public Shared Function ExecuteCommand(query As String) As Boolean
        Dim executed As Boolean = False
        Select Case GetDbType()
            Case dbTypes.MySQL
                executed = MySQL.ExecuteCommand(query)
            Case dbTypes.OleDB
                executed = OleDB.ExecuteCommand(TranslateQueryForOleDB(query))
            Case dbTypes.SQLite
                executed = SQLite.ExecuteCommand(TranslateQueryForSQLite(query))
        End Select
        Return executed
    End Function

#End Region

#Region "SAVE ROW"

    ''' <summary>
    ''' Inserts or updates one row keyed by guidField = guidValue on the current backend. The
    ''' backend selects the matching rows, SetRowValues either fills a new row (no match, or
    ''' forceInsert) or overwrites the matched rows, and a command builder writes the changes. True
    ''' means at least one row was written.
    ''' </summary>
    Public Shared Function SaveRow(ByVal tableName As String, ByVal fieldValues As ArrayList, ByVal guidField As String, ByVal guidValue As Object, Optional ByVal forceInsert As Boolean = False) As Boolean
        Dim executed As Boolean = False
        Dim dbtype = GetDbType()
        Select Case dbtype
            Case dbTypes.MySQL
                executed = MySQL.SaveRow(dbtype, tableName, fieldValues, guidField, guidValue, forceInsert)
            Case dbTypes.OleDB
                executed = OleDB.SaveRow(dbtype, tableName, fieldValues, guidField, guidValue, forceInsert)
            Case dbTypes.SQLite
                executed = SQLite.SaveRow(dbtype, tableName, fieldValues, guidField, guidValue, forceInsert)
        End Select
        Return executed
    End Function


    ''' <summary>
    ''' Same as the ArrayList overload for a typed list; the matching SetRowValues overload reports
    ''' an unknown column by name.
    ''' </summary>
    Public Shared Function SaveRow(ByVal tableName As String, ByVal fieldValues As List(Of FieldValue), ByVal guidField As String, ByVal guidValue As Object, Optional ByVal forceInsert As Boolean = False) As Boolean
        Dim executed As Boolean = False
        Dim dbtype = GetDbType()
        Select Case dbtype
            Case dbTypes.MySQL
                executed = MySQL.SaveRow(dbtype, tableName, fieldValues, guidField, guidValue, forceInsert)
            Case dbTypes.OleDB
                executed = OleDB.SaveRow(dbtype, tableName, fieldValues, guidField, guidValue, forceInsert)
            Case dbTypes.SQLite
                executed = SQLite.SaveRow(dbtype, tableName, fieldValues, guidField, guidValue, forceInsert)
        End Select
        Return executed
    End Function

    ''' <summary>
    ''' Inserts every element of insertTableRows as a new row in one adapter update. All elements
    ''' must be of the type of the first one, either List(Of FieldValue) or ArrayList of FieldValue.
    ''' countUpdates receives the number of rows written.
    ''' </summary>
    Public Shared Function SaveMultiRow(ByVal tableName As String, ByVal insertTableRows As ArrayList, ByVal guidField As String, ByVal guidFieldType As Type, Optional ByRef countUpdates As Integer = 0) As Boolean
        Dim executed As Boolean = False
        Dim dbtype = GetDbType()
        Select Case dbtype
            Case dbTypes.MySQL
                executed = MySQL.SaveMultiRows(dbtype, tableName, insertTableRows, guidField, guidFieldType, countUpdates)
            Case dbTypes.OleDB
                executed = OleDB.SaveMultiRows(dbtype, tableName, insertTableRows, guidField, guidFieldType, countUpdates)
            Case dbTypes.SQLite
                executed = SQLite.SaveMultiRows(dbtype, tableName, insertTableRows, guidField, guidFieldType, countUpdates)
        End Select
        Return executed
    End Function


    ''' <summary>
    ''' One column assignment for SaveRow, SaveMultiRow and WRITE_DB_LOG. The constructor calls
    ''' GetDbType, so it needs the same HttpContext and Application state as the query helpers.
    ''' </summary>
    Public Structure FieldValue
        Public ColumnName As String
        Public Value As Object
        Sub New(inColumnName As String, inValue As Object)
            ColumnName = inColumnName
            Dim columnName_Lcase As String = ColumnName.ToLower()
            If GetDbType() = dbTypes.SQLite Then
                ' SQLite date names are those containing "timestamp" or "date", or equal to
                ' "create_dt" or "mod_dt"; other columns keep inValue untouched.
                If columnName_Lcase.IndexOf("timestamp") > -1 Or columnName_Lcase.IndexOf("date") > -1 Or columnName_Lcase = "create_dt" Or columnName_Lcase = "mod_dt" Then
                    'SQLite fields tha are dates, should be stored as decimals.
                    If inValue Is DBNull.Value Then
                        ' DBNull becomes a fixed placeholder Date and stays a Date here;
                        ' SetRowValues later converts DateTime values through
                        ' Converts.DateToJulian when the target column is Double.
                        Dim NullDate As New Date(1899, 12, 31)
                        inValue = NullDate
                    ElseIf TypeOf inValue Is Date Then
                        ' A real Date is converted now, so the stored Value is already a Double.
                        inValue = Converts.DateToJulian(CType(inValue, Date))
                    End If
                End If
            End If
            Value = inValue
        End Sub
    End Structure

    ''' <summary>
    ''' Applies fieldValues to the table loaded by a SaveRow or SaveMultiRows call. Insert path
    ''' (table empty or forceInsert): a new row gets defaults column by column, then the field
    ''' values, and is added. Update path: every loaded row receives every field value. Each element
    ''' must be a FieldValue and each ColumnName an existing column; here an unknown name ends in a
    ''' NullReferenceException.
    ''' </summary>
    Private Shared Sub SetRowValues(ByRef DT As DataTable, ByVal dbType As dbTypes, ByVal tableName As String, ByVal forceInsert As Boolean, ByVal fieldValues As ArrayList, ByVal guidField As String, ByVal guidValue As Object)
        If DT.Rows.Count = 0 Or forceInsert Then
            Dim DR As DataRow = DT.NewRow
            Dim fieldType As Type
            For Each column As DataColumn In DT.Columns
                fieldType = column.DataType
                Select Case column.ColumnName.ToLower
                    Case guidField.ToLower
                        ' String keys get a value now: NewGUID(32) when guidValue is empty or
                        ' forceInsert is set, otherwise guidValue itself.
                        If fieldType Is GetType(String) Then
                            If guidValue = "" Or forceInsert Then
                                guidValue = NewGUID(32)
                            End If
                            DR(column) = guidValue
                        Else
                            ' Non-string keys are left empty; allowing DBNull keeps Rows.Add from
                            ' rejecting the row with no key value.
                            column.AllowDBNull = True
                        End If
                    ' Creation and change stamps are set only on the insert path, as DateTime or
                    ' as a Double through Converts.DateToJulian depending on the column type; a
                    ' FieldValue for the same column overwrites them below.
                    Case "createddate", "changeddate"
                        If fieldType Is GetType(DateTime) Then
                            DR(column) = Now()
                        ElseIf fieldType Is GetType(Double) Then
                            DR(column) = Converts.DateToJulian(Now())
                        End If
                    Case "robotimestamp"
                        ' Under MySQL the column may stay null; under SQLite it gets the current
                        ' time as a Double; under OleDB it is left as NewRow created it.
                        If dbType = dbTypes.MySQL Then
                            column.AllowDBNull = True
                        ElseIf dbType = dbTypes.SQLite Then
                            DR(column) = Converts.DateToJulian(Now())
                        End If
                    Case Else
                        ' Every other column passes through NotNullValue with its type, starting
                        ' from NewRow's DBNull or column default.
                        DR(column) = NotNullValue(DR(column), fieldType)
                End Select
            Next

            For Each fieldItem As FieldValue In fieldValues
                Dim columnName As String = fieldItem.ColumnName
                Dim fieldValue_Value As Object = fieldItem.Value
                ' DateTime values headed for Double columns are converted with
                ' Converts.DateToJulian before NotNullValue; FieldValue has already done this for
                ' SQLite date names, so this also covers other names.
                If TypeOf fieldValue_Value Is DateTime And DT.Columns(columnName).DataType Is GetType(Double) Then
                    fieldValue_Value = Converts.DateToJulian(fieldValue_Value)
                End If
                fieldValue_Value = NotNullValue(fieldValue_Value, DT.Columns(columnName).DataType)

                Select Case fieldItem.ColumnName.ToLower
                    Case guidField.ToLower
                        If DT.Columns(columnName).DataType Is GetType(String) Then
                            ' A supplied string key is replaced by NewGUID(32) when it is empty or
                            ' already present in the table: saving key "abc" while a row with GUID
                            ' "abc" exists stores the new row under a fresh key. OrElse skips the
                            ' count query for empty values.
                            If fieldValue_Value = "" OrElse SELECT_COUNT_FROM_TABLE(tableName, String.Format("{0}='{1}'", guidField, EscapeSqlValue(fieldValue_Value))) > 0 Then
                                fieldValue_Value = NewGUID(32)
                            End If
                        End If
                End Select

                DR(columnName) = fieldValue_Value
            Next
            DT.Rows.Add(DR)
        Else
            Dim fieldType As Type
            For Each DR As DataRow In DT.Rows
                For Each fieldItem As FieldValue In fieldValues
                    Dim columnName As String = fieldItem.ColumnName
                    fieldType = DT.Columns(columnName).DataType
                    Dim fieldValue_Value As Object = fieldItem.Value
                    ' On the update path any field whose name contains "timetamp" gets the current
                    ' time regardless of the supplied value.
                    If fieldItem.ColumnName.ToLower.IndexOf("timetamp") > -1 Then fieldValue_Value = Now()
                    If TypeOf fieldValue_Value Is DateTime And fieldType Is GetType(Double) Then
                        fieldValue_Value = Converts.DateToJulian(fieldValue_Value)
                    End If
                    ' Values are type-normalised on this path, but keys are never regenerated.
                    DR(columnName) = NotNullValue(fieldValue_Value, fieldType)
                Next
            Next
        End If

    End Sub


    ''' <summary>
    ''' Same two-path logic as the ArrayList overload for a typed list; it differs only in checking
    ''' each ColumnName first and throwing a message that names the column and table.
    ''' </summary>
    Private Shared Sub SetRowValues(ByRef DT As DataTable, ByVal dbType As dbTypes, ByVal tableName As String, ByVal forceInsert As Boolean, ByVal fieldValues As List(Of FieldValue), ByVal guidField As String, ByVal guidValue As Object)
        If DT.Rows.Count = 0 Or forceInsert Then
            Dim DR As DataRow = DT.NewRow
            Dim fieldType As Type
            For Each column As DataColumn In DT.Columns
                fieldType = column.DataType
                Select Case column.ColumnName.ToLower
                    Case guidField.ToLower
                        If fieldType Is GetType(String) Then
                            If guidValue = "" Or forceInsert Then
                                guidValue = NewGUID(32)
                            End If
                            DR(column) = guidValue
                        Else
                            column.AllowDBNull = True
                        End If
                    Case "createddate", "changeddate"
                        If fieldType Is GetType(DateTime) Then
                            DR(column) = Now()
                        ElseIf fieldType Is GetType(Double) Then
                            DR(column) = Converts.DateToJulian(Now())
                        End If
                    Case "robotimestamp"
                        If dbType = dbTypes.MySQL Then
                            column.AllowDBNull = True
                        ElseIf dbType = dbTypes.SQLite Then
                            DR(column) = Converts.DateToJulian(Now())
                        End If
                    Case Else
                        DR(column) = NotNullValue(DR(column), fieldType)
                End Select
            Next

            For Each fieldItem As FieldValue In fieldValues
                Dim columnName As String = fieldItem.ColumnName
                Dim fieldValue_Value As Object = fieldItem.Value
                ' Checked before the column's type is read, so an unknown name fails with this
                ' message instead of a NullReferenceException; the update path below does the
                ' same.
                If DT.Columns(columnName) Is Nothing Then
                    Throw New Exception(String.Format("Column ""{0}"" seem not to exist in table ""{1}""!", columnName, DT.TableName))
                End If

                If TypeOf fieldValue_Value Is DateTime And DT.Columns(columnName).DataType Is GetType(Double) Then
                    fieldValue_Value = Converts.DateToJulian(fieldValue_Value)
                End If
                fieldValue_Value = NotNullValue(fieldValue_Value, DT.Columns(columnName).DataType)

                Select Case fieldItem.ColumnName.ToLower
                    Case guidField.ToLower
                        If DT.Columns(columnName).DataType Is GetType(String) Then
                            If fieldValue_Value = "" OrElse SELECT_COUNT_FROM_TABLE(tableName, String.Format("{0}='{1}'", guidField, EscapeSqlValue(fieldValue_Value))) > 0 Then
                                fieldValue_Value = NewGUID(32)
                            End If
                        End If
                End Select

                DR(columnName) = fieldValue_Value
            Next
            DT.Rows.Add(DR)
        Else
            Dim fieldType As Type
            For Each DR As DataRow In DT.Rows
                For Each fieldItem As FieldValue In fieldValues
                    Dim columnName As String = fieldItem.ColumnName
                    If DT.Columns(columnName) Is Nothing Then
                        Throw New Exception(String.Format("Column ""{0}"" seem not to exist in table ""{1}""!", columnName, DT.TableName))
                    End If
                    fieldType = DT.Columns(columnName).DataType

                    Dim fieldValue_Value As Object = fieldItem.Value
                    If fieldItem.ColumnName.ToLower.IndexOf("timetamp") > -1 Then fieldValue_Value = Now()
                    If TypeOf fieldValue_Value Is DateTime And fieldType Is GetType(Double) Then
                        fieldValue_Value = Converts.DateToJulian(fieldValue_Value)
                    End If
                    DR(columnName) = NotNullValue(fieldValue_Value, fieldType)

                Next
            Next
        End If

    End Sub



#End Region

#Region "QUERY ATTACHMENTS"

    ''' <summary>
    ''' The StringBuilder overloads forward the built text to the String versions, so both forms
    ''' share the dispatch and translate steps.
    ''' </summary>
    Public Shared Function GetDataTable(query As StringBuilder) As DataTable
        Return GetDataTable(query.ToString)
    End Function

    Public Shared Function GetScalar(query As StringBuilder) As Object
        Return GetScalar(query.ToString)
    End Function

    Public Shared Function GetArrayList(query As StringBuilder) As ArrayList
        Return GetArrayList(query.ToString)
    End Function

    Public Shared Function ExecuteCommand(query As StringBuilder) As Boolean
        Return ExecuteCommand(query.ToString)
    End Function

#End Region

#Region "GET QUERY"

    ''' <summary>
    ''' Builds "SELECT * FROM `&lt;table&gt;`" with optional raw WHERE text and a LIMIT from a
    ''' string. "5" gives " LIMIT 5"; "0", "-3" or "abc" give no LIMIT; "10,20" gives " LIMIT 10,
    ''' 20" without checking either part; three or more parts give no LIMIT.
    ''' </summary>
    Private Shared Function QUERY_SELECT_FROM_TABLE(ByVal tableName As String, Optional ByVal condition As String = "", Optional ByVal limit As String = "") As String
        Dim query As New StringBuilder
        query.AppendFormat("SELECT * FROM `{0}`", tableName)
        If condition > "" Then query.AppendFormat(" WHERE {0}", condition)
        If limit > "" Then
            Dim limitParts = Split(limit, ",")
            If limitParts.Length = 1 Then
                If IsNumeric(limitParts(0)) AndAlso CType(limitParts(0), Integer) > 0 Then
                    query.AppendFormat(" LIMIT {0}", limit)
                End If
            ElseIf limitParts.Length = 2 Then
                query.AppendFormat(" LIMIT {0}, {1}", limitParts(0), limitParts(1))
            End If
        End If
        Return query.ToString
    End Function

    ''' <summary>
    ''' Same as the other builder with an explicit column list and a sort. Clause order is WHERE,
    ''' ORDER BY, LIMIT; ORDER BY needs both a direction other than NotSet and a non-empty column,
    ''' e.g. DESC on "name" gives " ORDER BY name DESC", and ASC or ascending gives ASC.
    ''' </summary>
    Private Shared Function QUERY_SELECT_FROM_TABLE(ByVal tableName As String, ByVal columns As String, ByVal orderByColumn As String, ByVal orderBy As OrderBY, Optional ByVal condition As String = "", Optional ByVal limit As String = "") As String
        Dim query As New StringBuilder
        query.AppendFormat("SELECT {0} FROM `{1}`", columns, tableName)
        If condition > "" Then query.AppendFormat(" WHERE {0}", condition)
        If Not orderBy = OrderBY.NotSet And orderByColumn > "" Then query.AppendFormat(" ORDER BY {0} {1}", orderByColumn, IIf(orderBy = OrderBY.DESC, "DESC", "ASC"))
        If limit > "" Then
            Dim limitParts = Split(limit, ",")
            If limitParts.Length = 1 Then
                If IsNumeric(limitParts(0)) AndAlso CType(limitParts(0), Integer) > 0 Then
                    query.AppendFormat(" LIMIT {0}", limit)
                End If
            ElseIf limitParts.Length = 2 Then
                query.AppendFormat(" LIMIT {0}, {1}", limitParts(0), limitParts(1))
            End If
        End If
        Return query.ToString
    End Function

    ''' <summary>
    ''' Doubles single quotes for every backend and, under MySQL only, first doubles backslashes.
    ''' Example under MySQL: a\'b becomes a\\'b and then a\\''b. Nothing formats to an empty string.
    ''' </summary>
    Private Shared Function EscapeSqlValue(ByVal value As Object) As String
        Dim text As String = String.Format("{0}", value)
        If GetDbType() = dbTypes.MySQL Then text = Replace(text, "\", "\\")
        Return Replace(text, "'", "''")
    End Function

#End Region

#Region "SCHEMA CHECK"

    ''' <summary>
    ''' Hands the field list to the current backend's CheckDB.CheckTable. The elements must be that
    ''' backend's TableField structure (MySQL.CheckDB.TableField and so on), since each CheckTable
    ''' casts every element to its own type.
    ''' </summary>
    Public Shared Sub CheckDBTable(ByVal tableName As String, ByVal tableFields As ArrayList)
        Select Case GetDbType()
            Case dbTypes.MySQL
                MySQL.CheckDB.CheckTable(tableName, tableFields)
            Case dbTypes.OleDB
                OleDB.CheckDB.CheckTable(tableName, tableFields)
            Case dbTypes.SQLite
                SQLite.CheckDB.CheckTable(tableName, tableFields)
        End Select
    End Sub

#End Region


#Region "MYSQL"
    ''' <summary>
    ''' MySQL backend. Each method gets a fresh opened connection from GetDbConnection, does one
    ''' operation, then closes and disposes it. When the connection does not open, the methods
    ''' return an empty table or list, Nothing or False instead of throwing; exceptions from the
    ''' query itself reach the caller.
    ''' </summary>
    Public Class MySQL


#Region "GET TABLE"

        ''' <summary>
        ''' Fill also creates the columns, so an empty result still carries the column layout that
        ''' SELECT_FROM_TABLE_LIMIT_0 relies on.
        ''' </summary>
        Friend Shared Function GetDataTable(query As String) As DataTable
            Dim DT As New DataTable
            Dim UniConStr As UniConnection = GetDbConnection(True)
            If Not UniConStr Is Nothing AndAlso UniConStr.State = ConnectionState.Open Then
                Dim DA As New UniDataAdapter(query, UniConStr)
                DA.Fill(DT)
                UniConStr.Close()
                UniConStr.Dispose()
                DA.Dispose()
            End If
            Return DT
        End Function


#End Region

#Region "GET SCALAR"

        Friend Shared Function GetScalar(query As String) As Object
            Dim scalarValue As Object = Nothing
            Dim UniConStr As UniConnection = GetDbConnection(True)
            If Not UniConStr Is Nothing AndAlso UniConStr.State = ConnectionState.Open Then
                Dim DC As New UniCommand(query, UniConStr)
                scalarValue = DC.ExecuteScalar()
                UniConStr.Close()
                UniConStr.Dispose()
                DC.Dispose()
            End If
            Return scalarValue
        End Function

#End Region

#Region "GET ARRAY LIST"

        Friend Shared Function GetArrayList(query As String) As ArrayList
            Dim AL As New ArrayList
            Dim UniConStr As UniConnection = GetDbConnection(True)
            If Not UniConStr Is Nothing AndAlso UniConStr.State = ConnectionState.Open Then
                Dim DC As New UniCommand(query, UniConStr)
                Dim DR As UniDataReader = DC.ExecuteReader()
                Do While DR.Read()
                    AL.Add(DR.GetValue(0))
                Loop
                DR.Close()
                UniConStr.Close()
                UniConStr.Dispose()
                DC.Dispose()
            End If
            Return AL
        End Function

#End Region

#Region "EXECUTE COMMAND"

        Friend Shared Function ExecuteCommand(query As String) As Boolean
            Dim executed As Boolean = False
            Dim UniConStr As UniConnection = GetDbConnection(True)
            If Not UniConStr Is Nothing AndAlso UniConStr.State = ConnectionState.Open Then
                Dim DC As New UniCommand(query, UniConStr)
                ' The Integer row count is narrowed to Boolean: any nonzero count is True.
                executed = DC.ExecuteNonQuery()
                UniConStr.Close()
                UniConStr.Dispose()
                DC.Dispose()
            End If
            Return executed
        End Function

#End Region

#Region "SAVE ROW/S"

        ''' <summary>
        ''' Upserts one row. The key condition quotes and escapes string keys and writes other keys
        ''' raw: 7 on "ID" gives ID=7, "x'y" on "GUID" gives GUID='x''y'. FillSchema with
        ''' SchemaType.Source loads key and nullability information into DT before Fill, which
        ''' SetRowValues and the command builder use. With ContinueUpdateOnError a failing row gets
        ''' an error mark instead of throwing, and Update counts only rows written, so the result is
        ''' then False.
        ''' </summary>
        Friend Shared Function SaveRow(ByVal dbType As dbTypes, ByVal tableName As String, ByVal fieldValues As ArrayList, ByVal guidField As String, ByVal guidValue As Object, ByVal forceInsert As Boolean) As Boolean

            Dim rowsAffected As Integer = 0
            Dim condition As String = IIf(TypeOf guidValue Is String, String.Format("{0}='{1}'", guidField, EscapeSqlValue(guidValue)), String.Format("{0}={1}", guidField, guidValue))
            Dim query As String = QUERY_SELECT_FROM_TABLE(tableName, condition)

            Dim UniConStr As UniConnection = GetDbConnection(True)
            Dim DA As New UniDataAdapter(query, UniConStr)
            Dim DT As New DataTable
            If Not UniConStr Is Nothing AndAlso UniConStr.State = ConnectionState.Open Then
                DA.FillSchema(DT, SchemaType.Source)
                DA.Fill(DT)
                SetRowValues(DT, dbType, tableName, forceInsert, fieldValues, guidField, guidValue)
                ' The builder derives INSERT, UPDATE and DELETE from the adapter's SELECT and
                ' needs key information for that; SetAllValues False limits UPDATE to changed
                ' columns.
                Dim CBvc As New UniCommandBuilder(DA)
                CBvc.SetAllValues = False
                DA.ContinueUpdateOnError = True
                DA.InsertCommand = CBvc.GetInsertCommand()
                DA.UpdateCommand = CBvc.GetUpdateCommand()
                DA.DeleteCommand = CBvc.GetDeleteCommand()
                rowsAffected = DA.Update(DT)
                DT.AcceptChanges()
                UniConStr.Close()
                UniConStr.Dispose()
                CBvc.Dispose()
                DA.Dispose()
            End If
            Return rowsAffected > 0
        End Function

        ''' <summary>
        ''' Typed-list twin of the SaveRow above; the two bodies match line for line and need the
        ''' same changes.
        ''' </summary>
        Friend Shared Function SaveRow(ByVal dbType As dbTypes, ByVal tableName As String, ByVal fieldValues As List(Of FieldValue), ByVal guidField As String, ByVal guidValue As Object, ByVal forceInsert As Boolean) As Boolean

            Dim rowsAffected As Integer = 0
            Dim condition As String = IIf(TypeOf guidValue Is String, String.Format("{0}='{1}'", guidField, EscapeSqlValue(guidValue)), String.Format("{0}={1}", guidField, guidValue))
            Dim query As String = QUERY_SELECT_FROM_TABLE(tableName, condition)

            Dim UniConStr As UniConnection = GetDbConnection(True)
            Dim DA As New UniDataAdapter(query, UniConStr)
            Dim DT As New DataTable
            If Not UniConStr Is Nothing AndAlso UniConStr.State = ConnectionState.Open Then
                DA.FillSchema(DT, SchemaType.Source)
                DA.Fill(DT)
                SetRowValues(DT, dbType, tableName, forceInsert, fieldValues, guidField, guidValue)
                Dim CBvc As New UniCommandBuilder(DA)
                CBvc.SetAllValues = False
                DA.ContinueUpdateOnError = True
                DA.InsertCommand = CBvc.GetInsertCommand()
                DA.UpdateCommand = CBvc.GetUpdateCommand()
                DA.DeleteCommand = CBvc.GetDeleteCommand()
                rowsAffected = DA.Update(DT)
                DT.AcceptChanges()
                UniConStr.Close()
                UniConStr.Dispose()
                CBvc.Dispose()
                DA.Dispose()
            End If
            Return rowsAffected > 0
        End Function

        ''' <summary>
        ''' Inserts many rows in one Update. The SELECT uses key = 0 for Integer keys and key = ''
        ''' otherwise (e.g. "ID=0" or "GUID=''") to load the table layout; each SetRowValues call
        ''' gets forceInsert True and an empty guidValue, so every element adds a new row and any
        ''' loaded rows are left as they are. An empty list returns False at once.
        ''' </summary>
        Friend Shared Function SaveMultiRows(ByVal dbType As dbTypes, ByVal tableName As String, ByVal insertTableRows As ArrayList, ByVal guidField As String, ByVal guidFieldType As Type, Optional ByRef countUpdates As Integer = 0) As Boolean
            If insertTableRows.Count = 0 Then Return False

            Dim condition As String = String.Format("{0}={1}", guidField, IIf(guidFieldType Is GetType(Integer), "0", "''"))
            Dim query As String = QUERY_SELECT_FROM_TABLE(tableName, condition)
            Dim UniConStr As UniConnection = GetDbConnection(True)
            Dim DA As New UniDataAdapter(query, UniConStr)
            Dim DT As New DataTable
            If Not UniConStr Is Nothing AndAlso UniConStr.State = ConnectionState.Open Then

                DA.FillSchema(DT, SchemaType.Mapped)
                DA.Fill(DT)

                ' The first element decides the loop; a later element of another type fails the
                ' For Each cast, and a first element of neither type adds nothing, so Update
                ' writes no rows.
                If TypeOf insertTableRows.Item(0) Is List(Of FieldValue) Then
                    For Each fieldValues As List(Of FieldValue) In insertTableRows
                        SetRowValues(DT, dbType, tableName, True, fieldValues, guidField, "")
                    Next
                ElseIf TypeOf insertTableRows.Item(0) Is ArrayList Then
                    For Each fieldValues As ArrayList In insertTableRows
                        SetRowValues(DT, dbType, tableName, True, fieldValues, guidField, "")
                    Next
                End If

                Dim CBvc As New UniCommandBuilder(DA)
                CBvc.SetAllValues = False
                DA.ContinueUpdateOnError = True
                DA.InsertCommand = CBvc.GetInsertCommand()
                DA.UpdateCommand = CBvc.GetUpdateCommand()
                DA.DeleteCommand = CBvc.GetDeleteCommand()
                countUpdates = DA.Update(DT)
                DT.AcceptChanges()
                UniConStr.Close()
                UniConStr.Dispose()
                CBvc.Dispose()
                DA.Dispose()
            End If
            Return countUpdates > 0
        End Function

#End Region


        ''' <summary>
        ''' Brings a MySQL table in line with a field list: creates it when it cannot be read,
        ''' otherwise adds columns that are missing. Column types and the timestamp and engine
        ''' syntax depend on the server version read at the start of each CheckTable.
        ''' </summary>
        Public Class CheckDB

            ''' <summary>
            ''' Shared and set by SetServerMajorVersion; 0 means the version has not been read or
            ''' was not numeric, which GetFieldType, SetField and CreateTable treat as an old
            ''' server.
            ''' </summary>
            Private Shared _ServerMajorVersion As Integer = 0
            Private Shared _ServerMinorVersion As Integer = 0

            ''' <summary>
            ''' Splits ServerVersion on dots: a version "5.7.x" sets major 5 and minor 7. A
            ''' non-numeric part leaves the earlier value in place; the connection is closed and
            ''' disposed afterwards.
            ''' </summary>
            Private Shared Sub SetServerMajorVersion()
                Dim UniConStr As UniConnection = GetDbConnection(True)
                If Not UniConStr Is Nothing Then
                    Dim verParts As String() = Split(UniConStr.ServerVersion, ".")
                    ' Split always returns at least one element, so verParts(0) exists even for an
                    ' empty version string.
                    If IsNumeric(verParts(0)) Then
                        _ServerMajorVersion = verParts(0)
                    End If
                    If verParts.Length > 1 AndAlso IsNumeric(verParts(1)) Then
                        _ServerMinorVersion = verParts(1)
                    End If
                    UniConStr.Close()
                    UniConStr.Dispose()

                End If
            End Sub

            ''' <summary>
            ''' Reads the columns through a LIMIT 0 SELECT and adds each missing field with
            ''' AddField. Any exception, whether from the SELECT on a missing table or from an
            ''' ALTER, moves to CreateTable with the whole list; existing fields are not dropped or
            ''' retyped here.
            ''' </summary>
            Public Shared Sub CheckTable(ByVal tableName As String, ByVal tableFields As ArrayList)
                SetServerMajorVersion()

                Try
                    Dim dt As DataTable = SELECT_FROM_TABLE_LIMIT_0(tableName)

                    For Each tf As TableField In tableFields
                        If Not dt.Columns.Contains(tf.fieldName) Then
                            AddField(tableName, tf)
                        End If
                    Next
                Catch ex As Exception
                    CreateTable(tableName, tableFields)
                End Try
            End Sub

            ''' <summary>
            ''' Base members count up from 0 in declaration order (varchar_12 is 0, [decimal] is
            ''' 22); the aliases after them reuse those values, so GetFieldType needs no case of its
            ''' own for an alias. Adding a base member anywhere but after [decimal] shifts the
            ''' numbers of the base members below it.
            ''' </summary>
            Public Enum FieldTypes
                varchar_12 = 0
                varchar_17
                varchar_20
                varchar_32
                varchar_40
                varchar_255
                tinyint_1_unsigned
                tinyint_2
                int_unsigned
                double_
                time_stamp
                date_time
                date_
                text
                blob
                mediumblob
                largeblob
                varchar_64
                int
                bigint
                smallint
                longtext
                [decimal]
                ' the names the CheckDB tables of HelpersAutoprov use
                Text_64 = varchar_64
                varchar64 = varchar_64
                FieldType_Char_Unicode = varchar_64
                Text_Mittel = varchar_255
                varchar255 = varchar_255
                FieldType_Varchar = varchar_255
                FieldType_Quote_Unicode = varchar_255
                VarChar = varchar_255
                Text_Unlimited = text
                FieldType_Text_Unicode = text
                varchar_max = text
                Boolean_0_1 = tinyint_1_unsigned
                FieldType_BoolInt = tinyint_1_unsigned
                [Boolean] = tinyint_1_unsigned
                Date_Only = date_
                FieldType_Date = date_time
                datetime = date_time
                timestamp = time_stamp
                FieldType_TimeStamp = time_stamp
                Number_Integer = int
                FieldType_Int = int
                FieldType_Long = int
                Number = int
                Number_BigInteger = bigint
                FieldType_BigInt = bigint
                FieldType_Double = double_
                Binary_Large = largeblob
                FieldType_Longblob = largeblob
                Currency = [decimal]
            End Enum

            ''' <summary>
            ''' Maps a field type to its MySQL column type text; a value with no case returns an
            ''' empty string.
            ''' </summary>
            Private Shared Function GetFieldType(ByVal fieldType As FieldTypes) As String
                Dim fType As String = ""
                Select Case fieldType
                    Case FieldTypes.varchar_12
                        fType = "VARCHAR(12)"
                    Case FieldTypes.varchar_17
                        fType = "VARCHAR(17)"
                    Case FieldTypes.varchar_20
                        fType = "VARCHAR(20)"
                    Case FieldTypes.varchar_32
                        fType = "VARCHAR(32)"
                    Case FieldTypes.varchar_40
                        fType = "VARCHAR(40)"
                    Case FieldTypes.varchar_255
                        fType = "VARCHAR(255)"
                    Case FieldTypes.tinyint_1_unsigned
                        fType = "TINYINT(1) UNSIGNED"
                    Case FieldTypes.tinyint_2
                        fType = "TINYINT(2)"
                    Case FieldTypes.int_unsigned
                        fType = "INT UNSIGNED"
                    Case FieldTypes.double_
                        fType = "DOUBLE"
                    Case FieldTypes.time_stamp
                        ' Newer than 5.4 means major above 5, or major 5 with minor above 4: 5.5
                        ' and 8.0 give TIMESTAMP, 5.1 and 4.1 give TIMESTAMP(14).
                        If _ServerMajorVersion > 5 Or (_ServerMajorVersion = 5 And _ServerMinorVersion > 4) Then
                            fType = "TIMESTAMP"
                        Else
                            fType = "TIMESTAMP(14)"
                        End If
                    Case FieldTypes.date_
                        fType = "DATE"
                    Case FieldTypes.date_time
                        fType = "DATETIME"
                    Case FieldTypes.text
                        fType = "TEXT"
                    Case FieldTypes.blob
                        fType = "BLOB"
                    Case FieldTypes.mediumblob
                        fType = "MEDIUMBLOB"
                    Case FieldTypes.largeblob
                        fType = "LONGBLOB"
                    Case FieldTypes.varchar_64
                        fType = "VARCHAR(64)"
                    Case FieldTypes.int
                        fType = "INT"
                    Case FieldTypes.bigint
                        fType = "BIGINT"
                    Case FieldTypes.smallint
                        fType = "SMALLINT"
                    Case FieldTypes.longtext
                        fType = "LONGTEXT"
                    Case FieldTypes.decimal
                        fType = "DECIMAL(10,2)"
                End Select
                Return fType
            End Function

            ''' <summary>
            ''' Describes one MySQL column for CreateTable and AddField. allowNull False adds NOT
            ''' NULL plus a type default when defaultValue is empty; addAfterField only affects
            ''' AddField; isAutoIncrement replaces any DEFAULT.
            ''' </summary>
            Structure TableField
                Public fieldName As String
                Public fieldType As FieldTypes
                Public addAfterField As String
                Public allowNull As Boolean
                Public defaultValue As String
                Public isPrimaryKey As Boolean
                Public isAutoIncrement As Boolean

                Public Sub New(ByVal inFieldName As String, _
                               ByVal inFieldType As FieldTypes, _
                               Optional ByVal inAddAfterField As String = "", _
                               Optional ByVal inAllowNull As Boolean = False, _
                               Optional ByVal inDefaultValue As String = "", _
                               Optional ByVal inIsPrimaryKey As Boolean = False, _
                               Optional ByVal inIsAutoIncrement As Boolean = False)
                    fieldName = inFieldName
                    fieldType = inFieldType
                    addAfterField = inAddAfterField
                    allowNull = inAllowNull
                    defaultValue = inDefaultValue
                    isPrimaryKey = inIsPrimaryKey
                    isAutoIncrement = inIsAutoIncrement
                End Sub
            End Structure

            ''' <summary>
            ''' Builds CREATE TABLE from the fields, each of which SetField ends with a comma. With
            ''' a primary key field the PRIMARY KEY clause follows that last comma; without one the
            ''' comma is removed. If several fields are flagged, the last one wins. The table gets
            ''' utf8 collation and character set and the MyISAM engine, using the keyword TYPE below
            ''' server version 5 and ENGINE otherwise.
            ''' </summary>
            Private Shared Function CreateTable(ByVal dbTable As String, ByVal tableFields As ArrayList) As Boolean
                Dim pimarykeyField As String = ""

                Dim sb As New System.Text.StringBuilder
                sb.AppendFormat("CREATE TABLE `{0}` (", dbTable)
                For Each tf As TableField In tableFields
                    sb.Append(SetField(tf))
                    If tf.isPrimaryKey Then
                        pimarykeyField = tf.fieldName
                    End If
                Next
                If pimarykeyField > "" Then
                    sb.AppendFormat(" PRIMARY KEY GUID ({0})", pimarykeyField)
                Else
                    sb.Remove(sb.Length - 1, 1)
                End If
                sb.Append(")")
                sb.Append(" COLLATE='utf8_general_ci'")
                sb.Append(" CHARACTER SET='utf8'")
                sb.AppendFormat(" {0}=MyISAM", IIf(_ServerMajorVersion < 5, "TYPE", "ENGINE"))

                Return ExecuteCommand(sb.ToString())
            End Function

            ''' <summary>
            ''' Builds " `name` TYPE ...," for one field. Example: an int field "count" with no
            ''' default gives " `count` INT NOT NULL DEFAULT '0',". tf is passed ByVal, so filling
            ''' in a default here does not change the caller's structure.
            ''' </summary>
            Private Shared Function SetField(ByVal tf As TableField) As String
                Dim fdfn As String = ""
                Dim sb As New System.Text.StringBuilder
                sb.AppendFormat(" `{0}`", tf.fieldName)
                sb.AppendFormat(" {0}", GetFieldType(tf.fieldType))

                ' Timestamp columns ignore allowNull, defaultValue and isAutoIncrement. Server 5.7
                ' (minor above 5) gets DEFAULT CURRENT_TIMESTAMP ON UPDATE CURRENT_TIMESTAMP; 5.5
                ' and also 8.0 (minor 0) get the NULL variant; servers below 5 get no extra
                ' clause.
                If tf.fieldType = FieldTypes.time_stamp Then
                    If _ServerMajorVersion > 4 Then
                        If _ServerMinorVersion > 5 Then
                            sb.Append(" DEFAULT CURRENT_TIMESTAMP ON UPDATE CURRENT_TIMESTAMP")
                        Else
                            sb.Append(" NULL DEFAULT CURRENT_TIMESTAMP ON UPDATE CURRENT_TIMESTAMP")
                        End If
                    End If
                Else
                    If Not tf.allowNull Then
                        sb.Append(" NOT NULL")
                        ' Default for NOT NULL columns without an explicit one: a fixed
                        ' placeholder date formatted by MySqlDate for date and datetime, "0" for
                        ' the numeric types, and none for text and binary types.
                        If tf.defaultValue = "" Then
                            Select Case tf.fieldType
                                Case FieldTypes.date_
                                    Dim d As New Date(1899, 12, 31)
                                    tf.defaultValue = MySqlDate(d, False)
                                Case FieldTypes.date_time
                                    Dim d As New Date(1899, 12, 31)
                                    tf.defaultValue = MySqlDate(d, True)
                                Case FieldTypes.tinyint_1_unsigned, FieldTypes.tinyint_2, FieldTypes.int_unsigned, FieldTypes.double_, FieldTypes.int, FieldTypes.bigint, FieldTypes.smallint, FieldTypes.decimal
                                    tf.defaultValue = "0"
                                Case Else
                                    tf.defaultValue = ""
                            End Select
                        End If
                    End If

                    ' Auto-increment takes precedence; otherwise a non-empty default is written in
                    ' single quotes, e.g. DEFAULT '0'.
                    If tf.isAutoIncrement Then
                        sb.Append(" AUTO_INCREMENT")
                    ElseIf Not tf.defaultValue = "" Then
                        sb.AppendFormat(" DEFAULT '{0}'", tf.defaultValue)
                    End If
                End If
                sb.Append(",")
                Return sb.ToString
            End Function

            ''' <summary>
            ''' Adds one column: SetField's trailing comma is trimmed and AFTER is appended when
            ''' addAfterField is set, e.g. ALTER TABLE `t` ADD `count` INT NOT NULL DEFAULT '0'
            ''' AFTER `name`. The ExecuteCommand result is not checked.
            ''' </summary>
            Private Shared Sub AddField(ByVal tableName As String, ByVal tf As TableField)
                Dim sb As New System.Text.StringBuilder
                sb.AppendFormat("ALTER TABLE `{0}`", tableName)
                sb.AppendFormat(" ADD {0}", SetField(tf).TrimEnd(","c))
                If tf.addAfterField > "" Then sb.AppendFormat(" AFTER `{0}`", tf.addAfterField)
                ExecuteCommand(sb.ToString())

            End Sub

            ''' <summary>
            ''' Renames a column and sets its type from GetFieldType in one CHANGE statement; names
            ''' are not wrapped in backquotes here.
            ''' </summary>
            Private Sub RenameColumn(ByVal tableName As String, ByVal oldColumnName As String, ByVal newColumnName As String, fieldType As FieldTypes)
                Dim query As String = String.Format("ALTER TABLE {0} CHANGE {1} {2} {3}", tableName, oldColumnName, newColumnName, GetFieldType(fieldType))
                ExecuteCommand(query)
            End Sub

            ''' <summary>
            ''' Drops one column, with table and column names in backquotes.
            ''' </summary>
            Private Sub DropColumn(ByVal tableName As String, ByVal columnName As String)
                Dim query As String = String.Format("ALTER TABLE `{0}` DROP COLUMN `{1}`", tableName, columnName)
                ExecuteCommand(query)
            End Sub
        End Class

    End Class

#End Region


#Region "OLEDB"
    ''' <summary>
    ''' Access backend through System.Data.OleDb. The UniConnection from GetDbConnection(False) only
    ''' supplies the connection string, which GetOleDBConnection turns into an OleDbConnection. Each
    ''' method opens and closes its own connection; unlike the MySQL and SQLite classes, a failed
    ''' Open throws to the caller. Queries from the SQL2 dispatchers arrive already passed through
    ''' TranslateQueryForOleDB.
    ''' </summary>
    Public Class OleDB

#Region "GET TABLE"

        ''' <summary>
        ''' Closes the UniConnection if it is not closed and builds an OleDbConnection with "MS
        ''' Access" replaced by the Jet provider name: "provider=MS Access; Data Source=app.mdb;"
        ''' becomes "provider=Microsoft.Jet.OLEDB.4.0; Data Source=app.mdb;". A Nothing argument, as
        ''' when no connection is configured, throws.
        ''' </summary>
        Private Shared Function GetOleDBConnection(dbConnection As UniConnection) As Global.System.Data.OleDb.OleDbConnection
            If Not dbConnection.State = ConnectionState.Closed Then dbConnection.Close()
            Return New Global.System.Data.OleDb.OleDbConnection(Replace(dbConnection.ConnectionString, "MS Access", "Microsoft.Jet.OLEDB.4.0"))
        End Function

        Friend Shared Function GetDataTable(query As String) As DataTable
            Dim DT As New DataTable
            Dim UniConStr As UniConnection = GetDbConnection(False)
            Dim OleDbConnection As Global.System.Data.OleDb.OleDbConnection = GetOleDBConnection(UniConStr)
            ' A newly created OleDbConnection is Closed, so Open runs here on every call.
            If OleDbConnection.State = ConnectionState.Closed Or _
                OleDbConnection.State = ConnectionState.Broken Then
                OleDbConnection.Open()
            End If
            If OleDbConnection.State = ConnectionState.Open Then
                Dim DA As New Global.System.Data.OleDb.OleDbDataAdapter(query, OleDbConnection)
                DA.Fill(DT)
                OleDbConnection.Close()
                OleDbConnection.Dispose()
                DA.Dispose()
            End If
            Return DT
        End Function

#End Region

#Region "GET SCALAR"

        Friend Shared Function GetScalar(query As String) As Object
            Dim scalarValue As Object = Nothing
            Dim UniConStr As UniConnection = GetDbConnection(False)
            Dim OleDbConnection As Global.System.Data.OleDb.OleDbConnection = GetOleDBConnection(UniConStr)
            If OleDbConnection.State = ConnectionState.Closed Or _
                OleDbConnection.State = ConnectionState.Broken Then
                OleDbConnection.Open()
            End If
            If OleDbConnection.State = ConnectionState.Open Then
                Dim DC As New Global.System.Data.OleDb.OleDbCommand(query, OleDbConnection)
                scalarValue = DC.ExecuteScalar()
                OleDbConnection.Close()
                OleDbConnection.Dispose()
                DC.Dispose()
            End If
            Return scalarValue
        End Function

#End Region

#Region "GET ARRAY LIST"

        Friend Shared Function GetArrayList(query As String) As ArrayList
            Dim AL As New ArrayList
            Dim UniConStr As UniConnection = GetDbConnection(False)
            Dim OleDbConnection As Global.System.Data.OleDb.OleDbConnection = GetOleDBConnection(UniConStr)
            If OleDbConnection.State = ConnectionState.Closed Or _
                OleDbConnection.State = ConnectionState.Broken Then
                OleDbConnection.Open()
            End If
            If OleDbConnection.State = ConnectionState.Open Then
                Dim DC As New Global.System.Data.OleDb.OleDbCommand(query, OleDbConnection)
                Dim DR As Global.System.Data.OleDb.OleDbDataReader = DC.ExecuteReader
                Do While DR.Read()
                    AL.Add(DR.GetValue(0))
                Loop
                DR.Close()
                OleDbConnection.Close()
                OleDbConnection.Dispose()
                DC.Dispose()
            End If
            Return AL
        End Function

#End Region

#Region "EXECUTE COMMAND"

        Friend Shared Function ExecuteCommand(query As String) As Boolean
            Dim executed As Boolean = False
            Dim UniConStr As UniConnection = GetDbConnection(False)
            Dim OleDbConnection As Global.System.Data.OleDb.OleDbConnection = GetOleDBConnection(UniConStr)
            If OleDbConnection.State = ConnectionState.Closed Or _
                OleDbConnection.State = ConnectionState.Broken Then
                OleDbConnection.Open()
            End If
            If OleDbConnection.State = ConnectionState.Open Then
                Dim DC As New Global.System.Data.OleDb.OleDbCommand(query, OleDbConnection)
                executed = DC.ExecuteNonQuery()
                OleDbConnection.Close()
                OleDbConnection.Dispose()
                DC.Dispose()
            End If
            Return executed
        End Function

#End Region

#Region "SAVE ROW/S"

        ''' <summary>
        ''' Access upsert with the same key condition as the MySQL version. There is no FillSchema
        ''' call, so DT's columns come from Fill alone. The command builder quotes identifiers with
        ''' backquotes and needs a key column in the queried table to generate UPDATE and DELETE;
        ''' SetAllValues False limits UPDATE to changed columns, and ContinueUpdateOnError keeps
        ''' failing rows from throwing.
        ''' </summary>
        Friend Shared Function SaveRow(ByVal dbType As dbTypes, ByVal tableName As String, ByVal fieldValues As ArrayList, ByVal guidField As String, ByVal guidValue As Object, ByVal forceInsert As Boolean) As Boolean
            Dim rowsAffected As Integer = 0
            Dim condition As String = IIf(TypeOf guidValue Is String, String.Format("{0}='{1}'", guidField, EscapeSqlValue(guidValue)), String.Format("{0}={1}", guidField, guidValue))
            Dim query As String = QUERY_SELECT_FROM_TABLE(tableName, condition)
            Dim UniConStr As UniConnection = GetDbConnection(False)
            Dim OleDbConnection As Global.System.Data.OleDb.OleDbConnection = GetOleDBConnection(UniConStr)
            Dim OleDbAdapter As New Global.System.Data.OleDb.OleDbDataAdapter(query, OleDbConnection)
            Dim DT As New DataTable
            If OleDbConnection.State = ConnectionState.Closed Or _
                OleDbConnection.State = ConnectionState.Broken Then
                OleDbConnection.Open()
            End If
            If OleDbConnection.State = ConnectionState.Open Then
                OleDbAdapter.Fill(DT)
                SetRowValues(DT, dbType, tableName, forceInsert, fieldValues, guidField, guidValue)
                Dim OleDbCommandBulder As New Global.System.Data.OleDb.OleDbCommandBuilder(OleDbAdapter)
                OleDbCommandBulder.SetAllValues = False
                OleDbCommandBulder.QuotePrefix = "`"
                OleDbCommandBulder.QuoteSuffix = "`"
                OleDbAdapter.ContinueUpdateOnError = True
                OleDbAdapter.InsertCommand = OleDbCommandBulder.GetInsertCommand()
                OleDbAdapter.UpdateCommand = OleDbCommandBulder.GetUpdateCommand()
                OleDbAdapter.DeleteCommand = OleDbCommandBulder.GetDeleteCommand()
                rowsAffected = OleDbAdapter.Update(DT)
                DT.AcceptChanges()
                OleDbConnection.Close()
                OleDbConnection.Dispose()
                OleDbCommandBulder.Dispose()
                OleDbAdapter.Dispose()
            End If
            Return rowsAffected > 0
        End Function

        ''' <summary>
        ''' Typed-list twin of the SaveRow above; the two bodies match line for line.
        ''' </summary>
        Friend Shared Function SaveRow(ByVal dbType As dbTypes, ByVal tableName As String, ByVal fieldValues As List(Of FieldValue), ByVal guidField As String, ByVal guidValue As Object, ByVal forceInsert As Boolean) As Boolean
            Dim rowsAffected As Integer = 0
            Dim condition As String = IIf(TypeOf guidValue Is String, String.Format("{0}='{1}'", guidField, EscapeSqlValue(guidValue)), String.Format("{0}={1}", guidField, guidValue))
            Dim query As String = QUERY_SELECT_FROM_TABLE(tableName, condition)
            Dim UniConStr As UniConnection = GetDbConnection(False)
            Dim OleDbConnection As Global.System.Data.OleDb.OleDbConnection = GetOleDBConnection(UniConStr)
            Dim OleDbAdapter As New Global.System.Data.OleDb.OleDbDataAdapter(query, OleDbConnection)
            Dim DT As New DataTable
            If OleDbConnection.State = ConnectionState.Closed Or _
                OleDbConnection.State = ConnectionState.Broken Then
                OleDbConnection.Open()
            End If
            If OleDbConnection.State = ConnectionState.Open Then
                OleDbAdapter.Fill(DT)
                SetRowValues(DT, dbType, tableName, forceInsert, fieldValues, guidField, guidValue)
                Dim OleDbCommandBulder As New Global.System.Data.OleDb.OleDbCommandBuilder(OleDbAdapter)
                OleDbCommandBulder.SetAllValues = False
                OleDbCommandBulder.QuotePrefix = "`"
                OleDbCommandBulder.QuoteSuffix = "`"
                OleDbAdapter.ContinueUpdateOnError = True
                OleDbAdapter.InsertCommand = OleDbCommandBulder.GetInsertCommand()
                OleDbAdapter.UpdateCommand = OleDbCommandBulder.GetUpdateCommand()
                OleDbAdapter.DeleteCommand = OleDbCommandBulder.GetDeleteCommand()
                rowsAffected = OleDbAdapter.Update(DT)
                DT.AcceptChanges()
                OleDbConnection.Close()
                OleDbConnection.Dispose()
                OleDbCommandBulder.Dispose()
                OleDbAdapter.Dispose()
            End If
            Return rowsAffected > 0
        End Function

        ''' <summary>
        ''' Bulk insert for Access; the key condition comes from a format string ("GUID=''" or
        ''' "ID=0") and the SELECT is written directly rather than through QUERY_SELECT_FROM_TABLE.
        ''' As in the MySQL version, each element becomes a new row through SetRowValues with
        ''' forceInsert True.
        ''' </summary>
        Friend Shared Function SaveMultiRows(ByVal dbType As dbTypes, ByVal tableName As String, ByVal insertTableRows As ArrayList, ByVal guidField As String, ByVal guidFieldType As Type, Optional ByRef countUpdates As Integer = 0) As Boolean
            If insertTableRows.Count = 0 Then Return False

            Dim condition As String = "{0}=''"
            If guidFieldType Is GetType(Integer) Then condition = "{0}=0"
            condition = String.Format(condition, guidField)

            Dim query As String = String.Format("SELECT * FROM `{0}` WHERE {1}", tableName, condition)
            Dim UniConStr As UniConnection = GetDbConnection(False)
            Dim OleDbConnection As Global.System.Data.OleDb.OleDbConnection = GetOleDBConnection(UniConStr)
            Dim OleDbAdapter As New Global.System.Data.OleDb.OleDbDataAdapter(query, OleDbConnection)
            Dim DT As New DataTable
            If OleDbConnection.State = ConnectionState.Closed Or _
                OleDbConnection.State = ConnectionState.Broken Then
                OleDbConnection.Open()
            End If
            If OleDbConnection.State = ConnectionState.Open Then
                OleDbAdapter.Fill(DT)
                If TypeOf insertTableRows.Item(0) Is List(Of FieldValue) Then
                    For Each fieldValues As List(Of FieldValue) In insertTableRows
                        SetRowValues(DT, dbType, tableName, True, fieldValues, guidField, "")
                    Next
                ElseIf TypeOf insertTableRows.Item(0) Is ArrayList Then
                    For Each fieldValues As ArrayList In insertTableRows
                        SetRowValues(DT, dbType, tableName, True, fieldValues, guidField, "")
                    Next
                End If
                Dim OleDbCommandBulder As New Global.System.Data.OleDb.OleDbCommandBuilder(OleDbAdapter)
                OleDbCommandBulder.SetAllValues = False
                OleDbCommandBulder.QuotePrefix = "`"
                OleDbCommandBulder.QuoteSuffix = "`"
                OleDbAdapter.ContinueUpdateOnError = True
                OleDbAdapter.InsertCommand = OleDbCommandBulder.GetInsertCommand()
                OleDbAdapter.UpdateCommand = OleDbCommandBulder.GetUpdateCommand()
                OleDbAdapter.DeleteCommand = OleDbCommandBulder.GetDeleteCommand()
                countUpdates = OleDbAdapter.Update(DT)
                DT.AcceptChanges()
                OleDbConnection.Close()
                OleDbConnection.Dispose()
                OleDbAdapter.Dispose()
            End If
            Return countUpdates > 0
        End Function

#End Region

        ''' <summary>
        ''' Brings an Access table in line with a field list, following the same read, add-missing,
        ''' create-on-exception pattern as the MySQL CheckDB.
        ''' </summary>
        Public Class CheckDB

            ''' <summary>
            ''' Under OleDB the LIMIT 0 query becomes TOP 1, so one row may be read; only the column
            ''' names matter here.
            ''' </summary>
            Public Shared Sub CheckTable(ByVal tableName As String, ByVal tableFields As ArrayList)

                Try
                    Dim dt As DataTable = SELECT_FROM_TABLE_LIMIT_0(tableName)

                    For Each tf As TableField In tableFields
                        If Not dt.Columns.Contains(tf.fieldName) Then
                            AlterTable(tableName, tf)
                        End If
                    Next
                Catch ex As Exception
                    CreateTable(tableName, tableFields)
                End Try
            End Sub


            ''' <summary>
            ''' Base members carry explicit numbers 0 to 18 and the aliases reuse them, so
            ''' GetFieldType covers each alias through its base value.
            ''' </summary>
            Public Enum FieldTypes
                autoincrement = 0
                nvarchar_12 = 1
                nvarchar_20 = 2
                nvarchar_21 = 3
                nvarchar_32 = 4
                nvarchar_40 = 5
                nvarchar_50 = 6
                nvarchar_64 = 7
                nvarchar_100 = 8
                nvarchar_255 = 9
                byte_ = 10
                smallint = 11
                int = 12
                double_ = 13
                date_ = 14
                date_time = 15
                memo = 16
                OLE_Object = 17
                yesNo = 18
                ' the names the CheckDB tables of HelpersAutoprov use
                isText = nvarchar_64
                ftText = nvarchar_255
                db_Text = nvarchar_255
                VarChar = nvarchar_255
                Text = nvarchar_255
                ftMemo = memo
                ftMemoUnindexed = memo
                db_Memo = memo
                db_MemoHTML = memo
                LongText = memo
                ftYesNo = yesNo
                db_Boolean = yesNo
                ftDate = date_time
                db_Date = date_time
                DateTime = date_time
                ftInt = int
                ftBigInt = int
                ftLcid = int
                db_Integer = int
                db_Long_Integer = int
                [Long] = int
                ftDouble = double_
                ftLongVarBinary = OLE_Object
                db_Byte = byte_
            End Enum

            ''' <summary>
            ''' Maps a field type to its Access SQL type name; autoincrement maps to AUTOINCREMENT,
            ''' and an unmapped value gives an empty string.
            ''' </summary>
            Private Shared Function GetFieldType(ByVal fieldType As FieldTypes) As String
                Dim fType As String = ""
                Select Case fieldType
                    Case FieldTypes.autoincrement
                        fType = "AUTOINCREMENT"
                    Case FieldTypes.nvarchar_12
                        fType = "NVARCHAR(12)"
                    Case FieldTypes.nvarchar_20
                        fType = "NVARCHAR(20)"
                    Case FieldTypes.nvarchar_21
                        fType = "NVARCHAR(21)"
                    Case FieldTypes.nvarchar_32
                        fType = "NVARCHAR(32)"
                    Case FieldTypes.nvarchar_40
                        fType = "NVARCHAR(40)"
                    Case FieldTypes.nvarchar_50
                        fType = "NVARCHAR(50)"
                    Case FieldTypes.nvarchar_64
                        fType = "NVARCHAR(64)"
                    Case FieldTypes.nvarchar_100
                        fType = "NVARCHAR(100)"
                    Case FieldTypes.nvarchar_255
                        fType = "NVARCHAR(255)"
                    Case FieldTypes.byte_
                        fType = "BYTE"
                    Case FieldTypes.date_
                        fType = "DATE"
                    Case FieldTypes.date_time
                        fType = "DATETIME"
                    Case FieldTypes.double_
                        fType = "DOUBLE"
                    Case FieldTypes.int
                        fType = "INTEGER"
                    Case FieldTypes.memo
                        fType = "MEMO"
                    Case FieldTypes.smallint
                        fType = "SMALLINT"
                    Case FieldTypes.OLE_Object
                        fType = "OLEObject"
                    Case FieldTypes.yesNo
                        fType = "YESNO"
                End Select
                Return fType
            End Function

            ''' <summary>
            ''' Describes one Access column. defaultValue is used only by AlterTable, and
            ''' isPrimaryKey only by SetField during CreateTable.
            ''' </summary>
            Structure TableField
                Public fieldName As String
                Public fieldType As FieldTypes
                Public defaultValue As String
                Public isPrimaryKey As Boolean

                Public Sub New(ByVal inFieldName As String, _
                               ByVal inFieldType As FieldTypes, _
                               Optional ByVal inDefaultValue As String = "", _
                               Optional ByVal inIsPrimaryKey As Boolean = False)
                    fieldName = inFieldName
                    fieldType = inFieldType
                    defaultValue = inDefaultValue
                    isPrimaryKey = inIsPrimaryKey
                End Sub
            End Structure

            Private Shared Sub AlterTable(ByVal tableName As String, ByVal tableField As TableField)
                Dim sb As New System.Text.StringBuilder
                ' Added columns are always NOT NULL, with the default in double quotes: a field n
                ' of type int with default "0" gives ALTER TABLE `t` ADD COLUMN n INTEGER DEFAULT
                ' "0" NOT NULL, and an empty default gives DEFAULT "". The column name is not
                ' quoted here.
                sb.AppendFormat("ALTER TABLE `{0}` ADD COLUMN {1} {2} DEFAULT ""{3}"" NOT NULL", tableName, tableField.fieldName, GetFieldType(tableField.fieldType), tableField.defaultValue)
                ExecuteCommand(sb.ToString)
            End Sub

            ''' <summary>
            ''' Joins the SetField output of each field and drops the last comma before closing the
            ''' list; defaultValue is not written at creation.
            ''' </summary>
            Private Shared Sub CreateTable(ByVal tableName As String, ByVal tableFields As ArrayList)
                Dim sb As New System.Text.StringBuilder

                sb.AppendFormat("CREATE TABLE `{0}` (", tableName)
                For Each tableField As TableField In tableFields
                    sb.Append(SetField(tableField))
                Next
                sb.Remove(sb.Length - 1, 1)
                sb.Append(")")
                ExecuteCommand(sb.ToString)
            End Sub

            ''' <summary>
            ''' The format text uses {0} twice, once as the quoted column name and once inside the
            ''' constraint name: an autoincrement primary key "ID" gives "`ID` AUTOINCREMENT NOT
            ''' NULL UNIQUE CONSTRAINT pkID PRIMARY KEY,".
            ''' </summary>
            Private Shared Function SetField(ByVal tableField As TableField) As String
                Dim sb As New System.Text.StringBuilder
                sb.Append("`{0}` {1}")
                If tableField.isPrimaryKey Then
                    sb.Append(" NOT NULL UNIQUE CONSTRAINT pk{0} PRIMARY KEY")
                End If
                sb.Append(",")
                Return String.Format(sb.ToString, tableField.fieldName, GetFieldType(tableField.fieldType))
            End Function

        End Class


    End Class
#End Region

#Region "SQLITE"
    ''' <summary>
    ''' SQLite backend on UniConnection, built like the MySQL class; GetScalar also converts date
    ''' results, and the save methods correct the table qualifier in the builder's commands.
    ''' </summary>
    Public Class SQLite

#Region "GET TABLE"

        Friend Shared Function GetDataTable(query As String) As DataTable
            Dim DT As New DataTable
            Dim UniConStr As UniConnection = GetDbConnection(True)
            If Not UniConStr Is Nothing AndAlso UniConStr.State = ConnectionState.Open Then
                Dim DA As New UniDataAdapter(query, UniConStr)
                DA.Fill(DT)
                UniConStr.Close()
                UniConStr.Dispose()
                DA.Dispose()
            End If
            Return DT
        End Function


#End Region

#Region "GET SCALAR"

        ''' <summary>
        ''' After fetching, the text before the first " FROM" is checked; if it contains "date" or
        ''' "timestamp" in any case, the value is treated as a date. Example: "SELECT changedDate
        ''' FROM `t` WHERE GUID='a'" yields a Date, while "SELECT COUNT(*) FROM `t`" keeps its
        ''' number. The search for " FROM" is case-sensitive, so a lowercase "from" skips the
        ''' conversion.
        ''' </summary>
        Friend Shared Function GetScalar(query As String) As Object
            Dim scalarValue As Object = Nothing
            Dim UniConStr As UniConnection = GetDbConnection(True)
            If Not UniConStr Is Nothing AndAlso UniConStr.State = ConnectionState.Open Then
                Dim DC As New UniCommand(query, UniConStr)
                scalarValue = DC.ExecuteScalar()
                UniConStr.Close()
                UniConStr.Dispose()
                DC.Dispose()
            End If

            If query > "" AndAlso query.IndexOf(" FROM") > -1 Then
                Dim column As String
                column = Left(query, query.IndexOf(" FROM"))
                If column > "" Then
                    If column.ToLower.IndexOf("date") > -1 Or column.ToLower.IndexOf("timestamp") > -1 Then
                        ' DBNull, zero and Nothing (which VB compares equal to 0, as when the
                        ' connection did not open) become a fixed placeholder date; other values
                        ' go through Converts.JulianToDate.
                        If scalarValue Is DBNull.Value OrElse scalarValue = 0 Then
                            Dim NullDate As Date = New Date(1899, 12, 31)
                            scalarValue = NullDate
                        Else 'SQLite fields tha are dates, should be stored as decimals.
                            scalarValue = Converts.JulianToDate(CType(scalarValue, Double))
                        End If
                    End If
                End If
            End If

            Return scalarValue
        End Function

#End Region

#Region "GET ARRAY LIST"

        Friend Shared Function GetArrayList(query As String) As ArrayList
            Dim AL As New ArrayList
            Dim UniConStr As UniConnection = GetDbConnection(True)
            If Not UniConStr Is Nothing AndAlso UniConStr.State = ConnectionState.Open Then
                Dim DC As New UniCommand(query, UniConStr)
                Dim DR As UniDataReader = DC.ExecuteReader()
                Do While DR.Read()
                    AL.Add(DR.GetValue(0))
                Loop
                DR.Close()
                UniConStr.Close()
                UniConStr.Dispose()
                DC.Dispose()
            End If
            Return AL
        End Function

#End Region

#Region "EXECUTE COMMAND"

        Friend Shared Function ExecuteCommand(query As String) As Boolean
            Dim executed As Boolean = False
            Dim UniConStr As UniConnection = GetDbConnection(True)
            If Not UniConStr Is Nothing AndAlso UniConStr.State = ConnectionState.Open Then
                Dim DC As New UniCommand(query, UniConStr)
                executed = DC.ExecuteNonQuery()
                UniConStr.Close()
                UniConStr.Dispose()
                DC.Dispose()
            End If
            Return executed
        End Function

#End Region

#Region "SAVE ROW/S"

        ''' <summary>
        ''' SQLite upsert with the same key condition and row logic as the MySQL version, but
        ''' FillSchema uses SchemaType.Mapped.
        ''' </summary>
        Friend Shared Function SaveRow(ByVal dbType As dbTypes, ByVal tableName As String, ByVal fieldValues As ArrayList, ByVal guidField As String, ByVal guidValue As Object, ByVal forceInsert As Boolean) As Boolean
            Dim rowsAffected As Integer = 0
            Dim condition As String = IIf(TypeOf guidValue Is String, String.Format("{0}='{1}'", guidField, EscapeSqlValue(guidValue)), String.Format("{0}={1}", guidField, guidValue))
            Dim query As String = QUERY_SELECT_FROM_TABLE(tableName, condition)
            Dim UniConStr As UniConnection = GetDbConnection(True)
            Dim DA As New UniDataAdapter(query, UniConStr)
            Dim DT As New DataTable
            If Not UniConStr Is Nothing AndAlso UniConStr.State = ConnectionState.Open Then
                DA.FillSchema(DT, SchemaType.Mapped)
                DA.Fill(DT)
                SetRowValues(DT, dbType, tableName, forceInsert, fieldValues, guidField, guidValue)
                Dim CBvc As New UniCommandBuilder(DA)
                CBvc.SetAllValues = False
                DA.ContinueUpdateOnError = True
                DA.InsertCommand = CBvc.GetInsertCommand()
                DA.UpdateCommand = CBvc.GetUpdateCommand()
                DA.DeleteCommand = CBvc.GetDeleteCommand()
                ' Every "main.main." in the generated command texts is collapsed to "main." before
                ' Update runs, so a qualifier main.main.t becomes main.t.
                DA.InsertCommand.CommandText = Replace(DA.InsertCommand.CommandText, "main.main.", "main.")
                DA.UpdateCommand.CommandText = Replace(DA.UpdateCommand.CommandText, "main.main.", "main.")
                DA.DeleteCommand.CommandText = Replace(DA.DeleteCommand.CommandText, "main.main.", "main.")
                rowsAffected = DA.Update(DT)
                DT.AcceptChanges()
                UniConStr.Close()
                UniConStr.Dispose()
                CBvc.Dispose()
                DA.Dispose()
            End If
            Return rowsAffected > 0
        End Function

        ''' <summary>
        ''' Typed-list twin of the SaveRow above, with the same qualifier correction.
        ''' </summary>
        Friend Shared Function SaveRow(ByVal dbType As dbTypes, ByVal tableName As String, ByVal fieldValues As List(Of FieldValue), ByVal guidField As String, ByVal guidValue As Object, ByVal forceInsert As Boolean) As Boolean
            Dim rowsAffected As Integer = 0
            Dim condition As String = IIf(TypeOf guidValue Is String, String.Format("{0}='{1}'", guidField, EscapeSqlValue(guidValue)), String.Format("{0}={1}", guidField, guidValue))
            Dim query As String = QUERY_SELECT_FROM_TABLE(tableName, condition)
            Dim UniConStr As UniConnection = GetDbConnection(True)
            Dim DA As New UniDataAdapter(query, UniConStr)
            Dim DT As New DataTable
            If Not UniConStr Is Nothing AndAlso UniConStr.State = ConnectionState.Open Then
                DA.FillSchema(DT, SchemaType.Mapped)
                DA.Fill(DT)
                SetRowValues(DT, dbType, tableName, forceInsert, fieldValues, guidField, guidValue)
                Dim CBvc As New UniCommandBuilder(DA)
                CBvc.SetAllValues = False
                DA.ContinueUpdateOnError = True
                DA.InsertCommand = CBvc.GetInsertCommand()
                DA.UpdateCommand = CBvc.GetUpdateCommand()
                DA.DeleteCommand = CBvc.GetDeleteCommand()
                DA.InsertCommand.CommandText = Replace(DA.InsertCommand.CommandText, "main.main.", "main.")
                DA.UpdateCommand.CommandText = Replace(DA.UpdateCommand.CommandText, "main.main.", "main.")
                DA.DeleteCommand.CommandText = Replace(DA.DeleteCommand.CommandText, "main.main.", "main.")
                rowsAffected = DA.Update(DT)
                DT.AcceptChanges()
                UniConStr.Close()
                UniConStr.Dispose()
                CBvc.Dispose()
                DA.Dispose()
            End If
            Return rowsAffected > 0
        End Function

        ''' <summary>
        ''' Bulk insert for SQLite, following the same flow as the MySQL version.
        ''' </summary>
        Friend Shared Function SaveMultiRows(ByVal dbType As dbTypes, ByVal tableName As String, ByVal insertTableRows As ArrayList, ByVal guidField As String, ByVal guidFieldType As Type, Optional ByRef countUpdates As Integer = 0) As Boolean
            If insertTableRows.Count = 0 Then Return False

            Dim condition As String = "{0}=''"
            If guidFieldType Is GetType(Integer) Then condition = "{0}=0"
            condition = String.Format(condition, guidField)

            Dim query As String = String.Format("SELECT * FROM `{0}` WHERE {1}", tableName, condition)
            Dim UniConStr As UniConnection = GetDbConnection(True)
            Dim DA As New UniDataAdapter(query, UniConStr)
            Dim DT As New DataTable
            If Not UniConStr Is Nothing AndAlso UniConStr.State = ConnectionState.Open Then
                DA.FillSchema(DT, SchemaType.Mapped)
                DA.Fill(DT)
                If TypeOf insertTableRows.Item(0) Is List(Of FieldValue) Then
                    For Each fieldValues As List(Of FieldValue) In insertTableRows
                        SetRowValues(DT, dbType, tableName, True, fieldValues, guidField, "")
                    Next
                ElseIf TypeOf insertTableRows.Item(0) Is ArrayList Then
                    For Each fieldValues As ArrayList In insertTableRows
                        SetRowValues(DT, dbType, tableName, True, fieldValues, guidField, "")
                    Next
                End If
                Dim CBvc As New UniCommandBuilder(DA)
                CBvc.SetAllValues = False
                DA.ContinueUpdateOnError = True
                DA.InsertCommand = CBvc.GetInsertCommand()
                DA.UpdateCommand = CBvc.GetUpdateCommand()
                DA.DeleteCommand = CBvc.GetDeleteCommand()
                ' Unlike SaveRow, only "main.main." directly followed by this table name is
                ' collapsed, e.g. main.main.logs to main.logs for table "logs"; Replace matches
                ' the table name case-sensitively.
                Dim replaceFrom As String = String.Format("main.main.{0}", tableName)
                Dim replaceTo As String = String.Format("main.{0}", tableName)
                DA.InsertCommand.CommandText = Replace(DA.InsertCommand.CommandText, replaceFrom, replaceTo)
                DA.UpdateCommand.CommandText = Replace(DA.UpdateCommand.CommandText, replaceFrom, replaceTo)
                DA.DeleteCommand.CommandText = Replace(DA.DeleteCommand.CommandText, replaceFrom, replaceTo)
                countUpdates = DA.Update(DT)
                DT.AcceptChanges()
                UniConStr.Close()
                UniConStr.Dispose()
                DA.Dispose()
            End If
            Return countUpdates > 0
        End Function

#End Region

        ''' <summary>
        ''' Brings a SQLite table in line with a field list using the same read, add-missing,
        ''' create-on-exception pattern as the other CheckDB classes.
        ''' </summary>
        Public Class CheckDB


            Public Shared Sub CheckTable(ByVal tableName As String, ByVal tableFields As ArrayList)

                Try
                    Dim dt As DataTable = SELECT_FROM_TABLE_LIMIT_0(tableName)

                    For Each tf As TableField In tableFields
                        If Not dt.Columns.Contains(tf.fieldName) Then
                            AlterTableAddColumn(tableName, tf)
                        End If
                    Next
                Catch ex As Exception
                    CreateTable(tableName, tableFields)
                End Try
            End Sub

            ''' <summary>
            ''' Base members count 0 to 4 in declaration order, which must match the name array in
            ''' GetFieldType; the aliases reuse those values.
            ''' </summary>
            Public Enum FieldTypes
                [NULL]
                INTEGER_
                FLOAT
                [TEXT]
                BLOB
                ' the names the CheckDB tables of HelpersAutoprov use; dates are stored as FLOAT (Julian days)
                db_Text = [TEXT]
                db_NText = [TEXT]
                vchar = [TEXT]
                ftString = [TEXT]
                db_Numeric = INTEGER_
                numb = INTEGER_
                ftInteger = INTEGER_
                db_Date = FLOAT
                [Date] = FLOAT
                ftDate = FLOAT
            End Enum

            Private Shared Function GetFieldType(ByVal fieldType As FieldTypes) As String
                ' The enum value indexes the array, so INTEGER_ (1) yields "INTEGER_" and then
                ' "INTEGER" once underscores are removed; a value outside 0 to 4 throws
                ' IndexOutOfRangeException.
                Dim fType As String = {"NULL", "INTEGER_", "FLOAT", "TEXT", "BLOB"}(fieldType)
                fType = Replace(fType, "_", "")
                Return fType
            End Function

            ''' <summary>
            ''' Describes one SQLite column. defaultValue must be passed to the constructor but
            ''' SetField does not write it; isAutoIncrement has effect only together with
            ''' isPrimaryKey.
            ''' </summary>
            Structure TableField
                Public fieldName As String
                Public fieldType As FieldTypes
                Public defaultValue As String
                Public isPrimaryKey As Boolean
                Public isAutoIncrement As Boolean

                Public Sub New(ByVal inFieldName As String, _
                               ByVal inFieldType As FieldTypes, _
                               ByVal inDefaultValue As String, _
                               Optional ByVal inIsPrimaryKey As Boolean = False, _
                               Optional ByVal inIsAutoIncrement As Boolean = False)
                    fieldName = inFieldName
                    fieldType = inFieldType
                    defaultValue = inDefaultValue
                    isPrimaryKey = inIsPrimaryKey
                    isAutoIncrement = inIsAutoIncrement
                End Sub
            End Structure

            ''' <summary>
            ''' Adds one column using SetField without the trailing comma; table and column names
            ''' are not quoted here.
            ''' </summary>
            Private Shared Sub AlterTableAddColumn(ByVal tableName As String, ByVal tableField As TableField)
                Dim sb As New System.Text.StringBuilder
                sb.AppendFormat("ALTER TABLE {0} ADD COLUMN {1}", tableName, SetField(tableField, False))
                ExecuteCommand(sb.ToString)
            End Sub

            ''' <summary>
            ''' Example: fields ("id", INTEGER_, "", True, True) and ("name", TEXT, "") give "CREATE
            ''' TABLE t (id INTEGER PRIMARY KEY AUTOINCREMENT,name TEXT)" once the last comma is
            ''' removed.
            ''' </summary>
            Private Shared Sub CreateTable(ByVal tableName As String, ByVal tableFields As ArrayList)
                Dim sb As New System.Text.StringBuilder

                sb.AppendFormat("CREATE TABLE {0} (", tableName)
                For Each tableField As TableField In tableFields
                    sb.Append(SetField(tableField, True))
                Next
                sb.Remove(sb.Length - 1, 1)
                sb.Append(")")
                ExecuteCommand(sb.ToString)
            End Sub

            ''' <summary>
            ''' Builds "name TYPE" plus PRIMARY KEY and, for primary keys only, AUTOINCREMENT;
            ''' appendComma is True from CreateTable and False from AlterTableAddColumn.
            ''' </summary>
            Private Shared Function SetField(ByVal tableField As TableField, appendComma As Boolean) As String
                Dim sb As New System.Text.StringBuilder
                sb.Append("{0} {1}")
                If tableField.isPrimaryKey Then
                    sb.Append(" PRIMARY KEY")
                    If tableField.isAutoIncrement Then
                        sb.Append(" AUTOINCREMENT")
                    End If
                End If
                If appendComma Then sb.Append(",")
                Return String.Format(sb.ToString, tableField.fieldName, GetFieldType(tableField.fieldType))
            End Function

        End Class

    End Class
#End Region


End Class
