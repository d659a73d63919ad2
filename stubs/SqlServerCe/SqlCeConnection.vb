' Replacement for SQL Server Compact (System.Data.SqlServerCe), which does not exist on Linux.
' The database file is an SQLite file; the work is handed on to Mono.Data.Sqlite.
Imports System.Data.Common
Imports Mono.Data.Sqlite

Namespace System.Data.SqlServerCe

    Public Class SqlCeConnection
        Inherits DbConnection

        Private strConnection As String
        Friend Inner As SqliteConnection

        Public Sub New(ByVal ConnectionString As String)
            Me.ConnectionString = ConnectionString
        End Sub

        ' The file named by "data source" in a SQL CE connection string.
        Friend Shared Function DataSourceOf(ByVal ConnectionString As String) As String
            Dim objBuilder As New DbConnectionStringBuilder
            objBuilder.ConnectionString = ConnectionString
            Return CStr(objBuilder("data source"))
        End Function

        Public Overrides Property ConnectionString() As String
            Get
                Return strConnection
            End Get
            Set(ByVal Value As String)
                strConnection = Value
                Inner = New SqliteConnection("Data Source=" & DataSourceOf(Value))
            End Set
        End Property

        Public Overrides ReadOnly Property Database() As String
            Get
                Return DataSource
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource() As String
            Get
                Return DataSourceOf(strConnection)
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion() As String
            Get
                Return Inner.ServerVersion
            End Get
        End Property

        Public Overrides ReadOnly Property State() As ConnectionState
            Get
                Return Inner.State
            End Get
        End Property

        Public Overrides Sub Open()
            Try
                Inner.Open()
            Catch ex As SqliteException
                Throw New SqlCeException(ex.Message, ex)
            End Try
        End Sub

        Public Overrides Sub Close()
            Inner.Close()
        End Sub

        Public Overrides Sub ChangeDatabase(ByVal databaseName As String)
            Throw New NotSupportedException()
        End Sub

        Protected Overrides Function BeginDbTransaction(ByVal isolationLevel As IsolationLevel) As DbTransaction
            Throw New NotSupportedException()
        End Function

        Public Shadows Function CreateCommand() As SqlCeCommand
            Return New SqlCeCommand(String.Empty, Me)
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return CreateCommand()
        End Function

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then Inner.Dispose()
            MyBase.Dispose(disposing)
        End Sub

    End Class

    Public Class SqlCeEngine
        Implements IDisposable

        Private strConnection As String

        Public Sub New(ByVal ConnectionString As String)
            strConnection = ConnectionString
        End Sub

        ' Makes the empty database file; like SQL CE it refuses to overwrite an existing one.
        Public Sub CreateDatabase()
            Dim strFile As String = SqlCeConnection.DataSourceOf(strConnection)
            If IO.File.Exists(strFile) Then
                Throw New SqlCeException("The database file already exists: " & strFile, Nothing)
            End If
            SqliteConnection.CreateFile(strFile)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

    Public Class SqlCeException
        Inherits DbException

        Public Sub New(ByVal Message As String, ByVal InnerException As Exception)
            MyBase.New(Message, InnerException)
        End Sub

    End Class

End Namespace
