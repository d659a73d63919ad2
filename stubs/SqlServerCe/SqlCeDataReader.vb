' Replacement for SQL Server Compact's data reader (see SqlCeConnection.vb). SQL CE's int is
' 32 bits; SQLite hands out 64-bit integers, which are given back as Int32.
Imports System.Data.Common
Imports Mono.Data.Sqlite

Namespace System.Data.SqlServerCe

    Public Class SqlCeDataReader
        Inherits DbDataReader

        Private objInner As SqliteDataReader

        Friend Sub New(ByVal Inner As SqliteDataReader)
            objInner = Inner
        End Sub

        Friend Shared Function ToInt32(ByVal Value As Object) As Object
            If TypeOf Value Is Long AndAlso CLng(Value) >= Integer.MinValue AndAlso CLng(Value) <= Integer.MaxValue Then
                Return CInt(Value)
            End If
            Return Value
        End Function

        Public Overrides Function GetFieldType(ByVal ordinal As Integer) As Type
            Dim objType As Type = objInner.GetFieldType(ordinal)
            If objType Is GetType(Long) Then Return GetType(Integer)
            Return objType
        End Function

        Public Overrides Function GetValue(ByVal ordinal As Integer) As Object
            Return ToInt32(objInner.GetValue(ordinal))
        End Function

        Public Overrides Function GetValues(ByVal values() As Object) As Integer
            Dim intCount As Integer = Math.Min(values.Length, FieldCount)
            For intIndex As Integer = 0 To intCount - 1
                values(intIndex) = GetValue(intIndex)
            Next
            Return intCount
        End Function

        Public Overrides Function GetSchemaTable() As DataTable
            Dim tblSchema As DataTable = objInner.GetSchemaTable()
            For Each rowColumn As DataRow In tblSchema.Rows
                If rowColumn("DataType") Is GetType(Long) Then rowColumn("DataType") = GetType(Integer)
            Next
            Return tblSchema
        End Function

        Public Overrides Function Read() As Boolean
            Try
                Return objInner.Read()
            Catch ex As SqliteException
                Throw New SqlCeException(ex.Message, ex)
            End Try
        End Function

        Public Overrides Sub Close()
            objInner.Close()
        End Sub

        Default Public Overloads Overrides ReadOnly Property Item(ByVal ordinal As Integer) As Object
            Get
                Return GetValue(ordinal)
            End Get
        End Property

        Default Public Overloads Overrides ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return GetValue(GetOrdinal(name))
            End Get
        End Property

        Public Overrides Function GetInt32(ByVal ordinal As Integer) As Integer
            Return CInt(GetValue(ordinal))
        End Function

        Public Overrides Function GetString(ByVal ordinal As Integer) As String
            Return CStr(GetValue(ordinal))
        End Function

        Public Overrides Function GetOrdinal(ByVal name As String) As Integer
            Return objInner.GetOrdinal(name)
        End Function

        Public Overrides Function GetName(ByVal ordinal As Integer) As String
            Return objInner.GetName(ordinal)
        End Function

        Public Overrides Function IsDBNull(ByVal ordinal As Integer) As Boolean
            Return objInner.IsDBNull(ordinal)
        End Function

        Public Overrides ReadOnly Property FieldCount() As Integer
            Get
                Return objInner.FieldCount
            End Get
        End Property

        Public Overrides ReadOnly Property HasRows() As Boolean
            Get
                Return objInner.HasRows
            End Get
        End Property

        Public Overrides ReadOnly Property IsClosed() As Boolean
            Get
                Return objInner.IsClosed
            End Get
        End Property

        Public Overrides ReadOnly Property RecordsAffected() As Integer
            Get
                Return objInner.RecordsAffected
            End Get
        End Property

        Public Overrides ReadOnly Property Depth() As Integer
            Get
                Return objInner.Depth
            End Get
        End Property

        Public Overrides Function NextResult() As Boolean
            Return objInner.NextResult()
        End Function

        Public Overrides Function GetEnumerator() As IEnumerator
            Return New DbEnumerator(Me)
        End Function

        Public Overrides Function GetDataTypeName(ByVal ordinal As Integer) As String
            Return objInner.GetDataTypeName(ordinal)
        End Function

        Public Overrides Function GetBoolean(ByVal ordinal As Integer) As Boolean
            Return CBool(GetValue(ordinal))
        End Function

        Public Overrides Function GetByte(ByVal ordinal As Integer) As Byte
            Return CByte(GetValue(ordinal))
        End Function

        Public Overrides Function GetBytes(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer() As Byte, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            Return objInner.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetChar(ByVal ordinal As Integer) As Char
            Return CChar(GetValue(ordinal))
        End Function

        Public Overrides Function GetChars(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer() As Char, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            Return objInner.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetDateTime(ByVal ordinal As Integer) As Date
            Return CDate(GetValue(ordinal))
        End Function

        Public Overrides Function GetDecimal(ByVal ordinal As Integer) As Decimal
            Return CDec(GetValue(ordinal))
        End Function

        Public Overrides Function GetDouble(ByVal ordinal As Integer) As Double
            Return CDbl(GetValue(ordinal))
        End Function

        Public Overrides Function GetFloat(ByVal ordinal As Integer) As Single
            Return CSng(GetValue(ordinal))
        End Function

        Public Overrides Function GetGuid(ByVal ordinal As Integer) As Guid
            Return CType(GetValue(ordinal), Guid)
        End Function

        Public Overrides Function GetInt16(ByVal ordinal As Integer) As Short
            Return CShort(GetValue(ordinal))
        End Function

        Public Overrides Function GetInt64(ByVal ordinal As Integer) As Long
            Return CLng(GetValue(ordinal))
        End Function

    End Class

End Namespace
