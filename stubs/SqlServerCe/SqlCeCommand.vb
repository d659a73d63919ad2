' Replacement for SQL Server Compact's commands: the SQL CE dialect is turned into SQLite's and
' run through Mono.Data.Sqlite.
Imports System.Data.Common
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace System.Data.SqlServerCe

    Public Class SqlCeCommand
        Inherits DbCommand

        Private strCommandText As String = String.Empty
        Private objConnection As SqlCeConnection
        Private objParameters As New SqlCeParameterCollection
        Private objTransaction As DbTransaction

        Public Sub New()
        End Sub

        Public Sub New(ByVal CommandText As String)
            strCommandText = CommandText
        End Sub

        Public Sub New(ByVal CommandText As String, ByVal Connection As SqlCeConnection)
            strCommandText = CommandText
            objConnection = Connection
        End Sub

        Public Overrides Property CommandText() As String
            Get
                Return strCommandText
            End Get
            Set(ByVal Value As String)
                strCommandText = Value
            End Set
        End Property

        Public Overrides Property CommandTimeout() As Integer
        Public Overrides Property CommandType() As CommandType = CommandType.Text
        Public Overrides Property DesignTimeVisible() As Boolean
        Public Overrides Property UpdatedRowSource() As UpdateRowSource

        Public Shadows Property Connection() As SqlCeConnection
            Get
                Return objConnection
            End Get
            Set(ByVal Value As SqlCeConnection)
                objConnection = Value
            End Set
        End Property

        Protected Overrides Property DbConnection() As DbConnection
            Get
                Return objConnection
            End Get
            Set(ByVal Value As DbConnection)
                objConnection = CType(Value, SqlCeConnection)
            End Set
        End Property

        Protected Overrides Property DbTransaction() As DbTransaction
            Get
                Return objTransaction
            End Get
            Set(ByVal Value As DbTransaction)
                objTransaction = Value
            End Set
        End Property

        Public Shadows ReadOnly Property Parameters() As SqlCeParameterCollection
            Get
                Return objParameters
            End Get
        End Property

        Protected Overrides ReadOnly Property DbParameterCollection() As DbParameterCollection
            Get
                Return objParameters
            End Get
        End Property

        Protected Overrides Function CreateDbParameter() As DbParameter
            Return New SqlCeParameter()
        End Function

        Public Overrides Sub Cancel()
        End Sub

        Public Overrides Sub Prepare()
        End Sub

        Public Overrides Function ExecuteNonQuery() As Integer
            Using objCommand As SqliteCommand = Build()
                Try
                    Return objCommand.ExecuteNonQuery()
                Catch ex As SqliteException
                    Throw New SqlCeException(ex.Message, ex)
                End Try
            End Using
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Using objCommand As SqliteCommand = Build()
                Try
                    Return SqlCeDataReader.ToInt32(objCommand.ExecuteScalar())
                Catch ex As SqliteException
                    Throw New SqlCeException(ex.Message, ex)
                End Try
            End Using
        End Function

        Public Shadows Function ExecuteReader() As SqlCeDataReader
            Return CType(ExecuteDbDataReader(CommandBehavior.Default), SqlCeDataReader)
        End Function

        Protected Overrides Function ExecuteDbDataReader(ByVal behavior As CommandBehavior) As DbDataReader
            Dim objCommand As SqliteCommand = Build()
            Try
                Return New SqlCeDataReader(objCommand.ExecuteReader(behavior))
            Catch ex As SqliteException
                Throw New SqlCeException(ex.Message, ex)
            End Try
        End Function

        ' The SQLite command for this text: '?' placeholders become @p0, @p1, ... and take the
        ' parameters in their order, whatever their names; named ones are bound by name.
        Private Function Build() As SqliteCommand
            Dim intPositional As Integer = 0
            Dim strSql As String = Translate(strCommandText, intPositional)
            Dim objCommand As New SqliteCommand(strSql, objConnection.Inner)
            Dim intIndex As Integer = 0
            For Each objParameter As SqlCeParameter In objParameters
                Dim strName As String
                If intPositional > 0 Then
                    strName = "@p" & intIndex
                ElseIf objParameter.ParameterName.StartsWith("@") Then
                    strName = objParameter.ParameterName
                Else
                    strName = "@" & objParameter.ParameterName
                End If
                Dim objValue As Object = objParameter.Value
                If objValue Is Nothing Then objValue = DBNull.Value
                objCommand.Parameters.Add(New SqliteParameter(strName, objValue))
                intIndex += 1
            Next
            Return objCommand
        End Function

        ' Turns the SQL CE dialect into SQLite's: '?' outside quotes, @@IDENTITY, IDENTITY keys
        ' and SQL CE's comparison of text without regard to case.
        Friend Shared Function Translate(ByVal Sql As String, ByRef Positional As Integer) As String
            Dim objResult As New StringBuilder
            Dim booQuoted As Boolean = False
            For Each chrNext As Char In Sql
                If chrNext = "'"c Then booQuoted = Not booQuoted
                If chrNext = "?"c AndAlso Not booQuoted Then
                    objResult.Append("@p" & Positional)
                    Positional += 1
                Else
                    objResult.Append(chrNext)
                End If
            Next
            Dim strSql As String = objResult.ToString()
            strSql = Regex.Replace(strSql, "@@IDENTITY", "last_insert_rowid()", RegexOptions.IgnoreCase)
            strSql = Regex.Replace(strSql, "\bint\s+IDENTITY\s*\(\s*\d+\s*,\s*\d+\s*\)(\s+NOT\s+NULL)?\s+PRIMARY\s+KEY", _
                                   "INTEGER PRIMARY KEY AUTOINCREMENT", RegexOptions.IgnoreCase)
            strSql = Regex.Replace(strSql, "\b(nvarchar\s*\(\s*\d+\s*\)|nchar\s*\(\s*\d+\s*\)|ntext)", _
                                   "$1 COLLATE NOCASE", RegexOptions.IgnoreCase)
            Return strSql
        End Function

    End Class

End Namespace
