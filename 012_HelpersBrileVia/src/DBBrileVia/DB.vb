' Wraps a Devart UniConnection and an optional UniTransaction. The parameterless and name-based
' constructors build a new connection from a configured connection string. The other two adopt a
' connection and transaction that already exist, so several helpers can share one unit of work.
' BeginTransaction must run before CommitTransaction or RollbackTransaction, because those act on
' the stored transaction.
Imports HelpersBrileVia
Imports Devart.Data.Universal
Imports System.Configuration
Imports BrileVia

Namespace Global.DBBrileVia
Public Class DB
    ''' <summary>
    ''' This initializer runs before every constructor body, so the "DB" entry is read even when
    ''' another name or an existing transaction is supplied.
    ''' </summary>
    Private _connectionString As String = ConfigurationManager.ConnectionStrings("DB").ConnectionString
    Private _connection As UniConnection = Nothing
    Private _transaction As UniTransaction = Nothing

    Public Sub New()
        _connection = New UniConnection(_connectionString)
    End Sub
    Public Sub New(c As UniConnection, t As UniTransaction)
        _connection = c
        _transaction = t
    End Sub
    Public Sub New(connectionStringName As String)
        SetConnectionString(connectionStringName)
    End Sub
    ''' <summary>
    ''' The connection comes from the transaction itself, so the two always belong together.
    ''' </summary>
    Public Sub New(transaction As UniTransaction)
        _connection = transaction.Connection
        _transaction = transaction
    End Sub
    Public Sub SetConnectionString(connectionStringName As String)
        _connectionString = ConfigurationManager.ConnectionStrings(connectionStringName).ConnectionString
        _connection = New UniConnection(_connectionString)
    End Sub
    Public Sub BeginTransaction()
        _transaction = _connection.BeginTransaction()
    End Sub
    Public Sub CommitTransaction()
        _transaction.Commit()
    End Sub
    Public Sub RollbackTransaction()
        _transaction.Rollback()
    End Sub
    Public ReadOnly Property Connection As UniConnection
        Get
            Return _connection
        End Get
    End Property
    Public ReadOnly Property Transaction As UniTransaction
        Get
            Return _transaction
        End Get
    End Property
    Public ReadOnly Property ConnectionString As String
        Get
            Return _connectionString
        End Get
    End Property
End Class
End Namespace
