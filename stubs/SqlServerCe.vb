' Stand-in for SQL Server Compact (System.Data.SqlServerCe), which no registry here serves: the
' members that the library calls, handing the work on to System.Data.SQLite, so an .sdf file is an
' SQLite file. What the library's SQL uses and SQLite lacks (TOP n, GETDATE(),
' INFORMATION_SCHEMA.TABLES) is rewritten before a statement runs.
Imports System.Data
Imports System.Data.SQLite
Imports System.Text.RegularExpressions

Namespace System.Data.SqlServerCe

    Public Enum CommitMode
        Immediate = 1
    End Enum

    ''' <summary>
    ''' Builds an SQL Server Compact connection string; only Data Source reaches SQLite.
    ''' </summary>
    Public Class SqlCeConnectionStringBuilder
        Public Property DataSource As String
        Public Property Password As String
        Public Property MaxBufferSize As Integer
        Public Property MaxDatabaseSize As Integer
        Public Property FlushInterval As Integer
        Public Property AutoshrinkThreshold As Integer

        Public ReadOnly Property ConnectionString As String
            Get
                Return String.Format("Data Source={0};Password={1};Max Buffer Size={2};Max Database Size={3};Flush Interval={4};Autoshrink Threshold={5}",
                                     DataSource, Password, MaxBufferSize, MaxDatabaseSize, FlushInterval, AutoshrinkThreshold)
            End Get
        End Property

        Friend Shared Function GetDataSource(connectionString As String) As String
            Dim match As Match = Regex.Match(connectionString, "(?:^|;)\s*Data Source\s*=\s*([^;]*)", RegexOptions.IgnoreCase)
            Return match.Groups(1).Value.Trim()
        End Function

        Friend Shared Function ToSQLite(connectionString As String) As String
            ' Password and every other setting are dropped, so the file is never encrypted, unlike
            ' SQL Server Compact, which encrypts a database given a password.
            Return New SQLiteConnectionStringBuilder() With {.DataSource = GetDataSource(connectionString)}.ConnectionString
        End Function
    End Class

    ''' <summary>
    ''' Creates the database file that a connection string names.
    ''' </summary>
    Public Class SqlCeEngine
        Implements IDisposable

        Private ReadOnly _connectionString As String

        Public Sub New(connectionString As String)
            _connectionString = connectionString
        End Sub

        Public Sub CreateDatabase()
            ' Opening creates a missing SQLite file and simply opens an existing one, whereas SQL
            ' Server Compact's CreateDatabase throws when the file already exists.
            Using connection As New SQLiteConnection(SqlCeConnectionStringBuilder.ToSQLite(_connectionString))
                connection.Open()
            End Using
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class SqlCeConnection
        Implements IDisposable

        Friend ReadOnly Inner As SQLiteConnection
        Private ReadOnly _database As String

        Public Sub New(connectionString As String)
            _database = SqlCeConnectionStringBuilder.GetDataSource(connectionString)
            Inner = New SQLiteConnection(SqlCeConnectionStringBuilder.ToSQLite(connectionString))
        End Sub

        Public ReadOnly Property Database As String
            Get
                Return _database
            End Get
        End Property

        Public ReadOnly Property State As ConnectionState
            Get
                Return Inner.State
            End Get
        End Property

        Public Sub Open()
            Inner.Open()
        End Sub

        Public Sub Close()
            Inner.Close()
        End Sub

        Public Function BeginTransaction() As SqlCeTransaction
            Return New SqlCeTransaction(Inner.BeginTransaction())
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Inner.Dispose()
        End Sub
    End Class

    Public Class SqlCeTransaction
        Implements IDisposable

        Private ReadOnly _inner As SQLiteTransaction

        Friend Sub New(inner As SQLiteTransaction)
            _inner = inner
        End Sub

        ''' <summary>
        ''' SQLite writes a committed transaction at once, whatever the mode.
        ''' </summary>
        Public Sub Commit(mode As CommitMode)
            _inner.Commit()
        End Sub

        ''' <summary>
        ''' Rolls back what was not committed.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            _inner.Dispose()
        End Sub
    End Class

    Public Class SqlCeParameter
        Public Property ParameterName As String
        Public Property Value As Object

        Public Sub New(parameterName As String, value As Object)
            Me.ParameterName = parameterName
            Me.Value = value
        End Sub
    End Class

    Public Class SqlCeParameterCollection
        Inherits ObjectModel.Collection(Of SqlCeParameter)

        Public Overloads Function Add(parameter As SqlCeParameter) As SqlCeParameter
            MyBase.Add(parameter)
            Return parameter
        End Function

        Public Function AddWithValue(parameterName As String, value As Object) As SqlCeParameter
            Return Add(New SqlCeParameter(parameterName, value))
        End Function
    End Class

    Public Class SqlCeCommand
        Implements IDisposable

        Public Property Connection As SqlCeConnection
        Public Property CommandText As String
        Public ReadOnly Property Parameters As New SqlCeParameterCollection()

        Public Sub New()
        End Sub

        Public Sub New(commandText As String, connection As SqlCeConnection)
            Me.CommandText = commandText
            Me.Connection = connection
        End Sub

        Public Function ExecuteNonQuery() As Integer
            Using command As SQLiteCommand = CreateCommand()
                Return command.ExecuteNonQuery()
            End Using
        End Function

        Public Function ExecuteScalar() As Object
            Using command As SQLiteCommand = CreateCommand()
                Return ToSqlCeValue(command.ExecuteScalar())
            End Using
        End Function

        Public Function ExecuteReader() As SqlCeDataReader
            Dim command As SQLiteCommand = CreateCommand()
            Return New SqlCeDataReader(command, command.ExecuteReader())
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        ''' <summary>
        ''' SQL Server Compact gives COUNT(*) and INT columns as Integer where SQLite gives Long.
        ''' </summary>
        Friend Shared Function ToSqlCeValue(value As Object) As Object
            ' Every Long in Integer range is narrowed, so a BIGINT column gives Integer here,
            ' whereas SQL Server Compact gives Long for it.
            If TypeOf value Is Long AndAlso CLng(value) >= Integer.MinValue AndAlso CLng(value) <= Integer.MaxValue Then
                Return CInt(value)
            End If
            Return value
        End Function

        Private Function CreateCommand() As SQLiteCommand
            Dim command As New SQLiteCommand(ToSQLite(CommandText), Connection.Inner)
            For Each parameter As SqlCeParameter In Parameters
                command.Parameters.AddWithValue(parameter.ParameterName, If(parameter.Value, DBNull.Value))
            Next
            Return command
        End Function

        ''' <summary>
        ''' Rewrites the SQL Server Compact forms that SQLite does not know.
        ''' </summary>
        Friend Shared Function ToSQLite(sql As String) As String
            ' SQLite's datetime() returns text, so GETDATE() yields a text value here, not the
            ' DateTime that SQL Server Compact returns.
            sql = Regex.Replace(sql, "\bGETDATE\(\)", "datetime('now', 'localtime')", RegexOptions.IgnoreCase)
            sql = Regex.Replace(sql, "\bINFORMATION_SCHEMA\.TABLES\b", "(SELECT name AS TABLE_NAME FROM sqlite_master WHERE type = 'table')", RegexOptions.IgnoreCase)
            ' Only the first TOP is rewritten, and its LIMIT is appended to the end of the whole
            ' statement, so a TOP inside a subquery limits the outer query instead.
            Dim top As Match = Regex.Match(sql, "\bSELECT\s+TOP\s*\(?\s*(\d+)\s*\)?\s", RegexOptions.IgnoreCase)
            If top.Success Then
                sql = sql.Remove(top.Index, top.Length).Insert(top.Index, "SELECT ")
                sql = sql.TrimEnd().TrimEnd(";"c) & " LIMIT " & top.Groups(1).Value
            End If
            Return sql
        End Function
    End Class

    Public Class SqlCeDataReader
        Implements IDisposable

        Private ReadOnly _command As SQLiteCommand
        Private ReadOnly _reader As SQLiteDataReader

        Friend Sub New(command As SQLiteCommand, reader As SQLiteDataReader)
            _command = command
            _reader = reader
        End Sub

        Default Public ReadOnly Property Item(name As String) As Object
            Get
                Return SqlCeCommand.ToSqlCeValue(_reader(name))
            End Get
        End Property

        Default Public ReadOnly Property Item(ordinal As Integer) As Object
            Get
                Return SqlCeCommand.ToSqlCeValue(_reader(ordinal))
            End Get
        End Property

        Public Function Read() As Boolean
            Return _reader.Read()
        End Function

        Public Sub Close()
            _reader.Close()
            _command.Dispose()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

End Namespace
