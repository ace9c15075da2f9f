' Stand-in for Devart.Data.Universal (dotConnect Universal), the outside data-access library of SQL2 and DB.vb.
' Only the members those callers use. The work is handed on to MySqlConnector for "provider=MySQL" and to
' Mono.Data.Sqlite for "provider=SQLite"; other providers are not supported here.
Imports System.Data
Imports System.Data.Common

Namespace Global.Devart.Data.Universal

    Friend Module Providers
        ' Picks the backend from provider= and keeps only the keys that backend knows.
        Function Factory(connStr As String, ByRef backendStr As String) As DbProviderFactory
            Dim given As New DbConnectionStringBuilder()
            given.ConnectionString = connStr
            Dim provider As String = If(given.ContainsKey("provider"), CStr(given("provider")), "")
            Dim f As DbProviderFactory
            Select Case provider.Trim().ToLowerInvariant()
                Case "mysql"
                    f = MySqlConnector.MySqlConnectorFactory.Instance
                Case "sqlite"
                    f = Mono.Data.Sqlite.SqliteFactory.Instance
                Case Else
                    Return Nothing
            End Select
            Dim known As DbConnectionStringBuilder = f.CreateConnectionStringBuilder()
            If f Is Mono.Data.Sqlite.SqliteFactory.Instance Then
                ' Mono.Data.Sqlite reads only these; FailIfMissing and Locking are left out.
                known = New DbConnectionStringBuilder()
                If given.ContainsKey("data source") Then known("Data Source") = given("data source")
                known("Version") = 3
            Else
                For Each key As String In given.Keys
                    Try
                        If key <> "provider" Then known(key) = given(key)
                    Catch ex As ArgumentException
                        ' a key the backend does not know is left out
                    End Try
                Next
            End If
            backendStr = known.ConnectionString
            Return f
        End Function
    End Module

    Public Class UniConnection
        Implements IDisposable
        Private ReadOnly _connectionString As String
        Friend ReadOnly Factory As DbProviderFactory
        Friend ReadOnly Inner As DbConnection

        Public Sub New(connectionString As String)
            _connectionString = connectionString
            Dim backend As String = Nothing
            Factory = Providers.Factory(connectionString, backend)
            If Factory Is Nothing Then Return ' other providers (MS Access) fail on Open
            Inner = Factory.CreateConnection()
            Inner.ConnectionString = backend
        End Sub

        Public ReadOnly Property ConnectionString As String
            Get
                Return _connectionString
            End Get
        End Property
        Public ReadOnly Property State As ConnectionState
            Get
                Return If(Inner Is Nothing, ConnectionState.Closed, Inner.State)
            End Get
        End Property
        Public ReadOnly Property ServerVersion As String
            Get
                ' MariaDB announces itself as "5.5.5-<real version>" to old clients; the real version is given.
                Dim v As String = Inner.ServerVersion
                Return If(v.StartsWith("5.5.5-"), v.Substring(6), v)
            End Get
        End Property
        Public Sub Open()
            If Inner Is Nothing Then Throw New NotSupportedException("Only the providers MySQL and SQLite run here: " & _connectionString)
            Inner.Open()
        End Sub
        Public Sub Close()
            If Inner IsNot Nothing Then Inner.Close()
        End Sub
        Public Function BeginTransaction() As UniTransaction
            Return New UniTransaction(Me, Inner.BeginTransaction())
        End Function
        Public Sub Dispose() Implements IDisposable.Dispose
            If Inner IsNot Nothing Then Inner.Dispose()
        End Sub
    End Class

    Public Class UniTransaction
        Private ReadOnly _connection As UniConnection
        Friend ReadOnly Inner As DbTransaction
        Friend Sub New(c As UniConnection, t As DbTransaction)
            _connection = c
            Inner = t
        End Sub
        Public ReadOnly Property Connection As UniConnection
            Get
                Return _connection
            End Get
        End Property
        Public Sub Commit()
            Inner.Commit()
        End Sub
        Public Sub Rollback()
            Inner.Rollback()
        End Sub
    End Class

    Public Class UniCommand
        Friend ReadOnly Inner As DbCommand
        Friend Sub New(inner As DbCommand)
            Me.Inner = inner
        End Sub
        Public Sub New(commandText As String, connection As UniConnection)
            Inner = connection.Inner.CreateCommand()
            Inner.CommandText = commandText
        End Sub
        Public Property CommandText As String
            Get
                Return Inner.CommandText
            End Get
            Set(value As String)
                Inner.CommandText = value
            End Set
        End Property
        Public Function ExecuteScalar() As Object
            Return Inner.ExecuteScalar()
        End Function
        Public Function ExecuteNonQuery() As Integer
            Return Inner.ExecuteNonQuery()
        End Function
        Public Function ExecuteReader() As UniDataReader
            Return New UniDataReader(Inner.ExecuteReader())
        End Function
        Public Sub Dispose()
            Inner.Dispose()
        End Sub
    End Class

    Public Class UniDataReader
        Private ReadOnly _inner As DbDataReader
        Friend Sub New(inner As DbDataReader)
            _inner = inner
        End Sub
        Public Function Read() As Boolean
            Return _inner.Read()
        End Function
        Public Function GetValue(i As Integer) As Object
            Return _inner.GetValue(i)
        End Function
        Public Sub Close()
            _inner.Close()
        End Sub
    End Class

    Public Class UniDataAdapter
        Friend ReadOnly Inner As DbDataAdapter
        Friend ReadOnly Factory As DbProviderFactory

        Public Sub New(selectCommandText As String, connection As UniConnection)
            Factory = connection.Factory
            Inner = Factory.CreateDataAdapter()
            Inner.SelectCommand = New UniCommand(selectCommandText, connection).Inner
        End Sub
        Public Property ContinueUpdateOnError As Boolean
            Get
                Return Inner.ContinueUpdateOnError
            End Get
            Set(value As Boolean)
                Inner.ContinueUpdateOnError = value
            End Set
        End Property
        ' The adapter's commands are the backend's; a wrapper is made when one is read.
        Public Property InsertCommand As UniCommand
            Get
                Return New UniCommand(Inner.InsertCommand)
            End Get
            Set(value As UniCommand)
                Inner.InsertCommand = value.Inner
            End Set
        End Property
        Public Property UpdateCommand As UniCommand
            Get
                Return New UniCommand(Inner.UpdateCommand)
            End Get
            Set(value As UniCommand)
                Inner.UpdateCommand = value.Inner
            End Set
        End Property
        Public Property DeleteCommand As UniCommand
            Get
                Return New UniCommand(Inner.DeleteCommand)
            End Get
            Set(value As UniCommand)
                Inner.DeleteCommand = value.Inner
            End Set
        End Property
        Public Function Fill(dataTable As DataTable) As Integer
            Return Inner.Fill(dataTable)
        End Function
        Public Function FillSchema(dataTable As DataTable, schemaType As SchemaType) As DataTable
            Return Inner.FillSchema(dataTable, schemaType)
        End Function
        Public Function Update(dataTable As DataTable) As Integer
            Return Inner.Update(dataTable)
        End Function
        Public Sub Dispose()
            Inner.Dispose()
        End Sub
    End Class

    Public Class UniCommandBuilder
        Private ReadOnly _inner As DbCommandBuilder
        ' Kept for the callers; the backend's builder writes every column of the row.
        Public Property SetAllValues As Boolean

        Public Sub New(adapter As UniDataAdapter)
            _inner = adapter.Factory.CreateCommandBuilder()
            _inner.DataAdapter = adapter.Inner
        End Sub
        Public Function GetInsertCommand() As UniCommand
            Return New UniCommand(_inner.GetInsertCommand())
        End Function
        Public Function GetUpdateCommand() As UniCommand
            Return New UniCommand(_inner.GetUpdateCommand())
        End Function
        Public Function GetDeleteCommand() As UniCommand
            Return New UniCommand(_inner.GetDeleteCommand())
        End Function
        Public Sub Dispose()
            _inner.Dispose()
        End Sub
    End Class

End Namespace
