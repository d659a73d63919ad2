' Replacement for SQL Server Compact's parameters (see SqlCeConnection.vb).
Imports System.Data.Common
Imports System.Collections.Generic

Namespace System.Data.SqlServerCe

    Public Class SqlCeParameter
        Inherits DbParameter

        Public Sub New()
        End Sub

        Public Sub New(ByVal ParameterName As String, ByVal Value As Object)
            Me.ParameterName = ParameterName
            Me.Value = Value
        End Sub

        Public Sub New(ByVal ParameterName As String, ByVal DbType As SqlDbType)
            Me.ParameterName = ParameterName
            Me.SqlDbType = DbType
        End Sub

        Public Sub New(ByVal ParameterName As String, ByVal DbType As SqlDbType, ByVal Size As Integer, ByVal SourceColumn As String)
            Me.New(ParameterName, DbType)
            Me.Size = Size
            Me.SourceColumn = SourceColumn
        End Sub

        Public Property SqlDbType() As SqlDbType
        Public Overrides Property DbType() As DbType
        Public Overrides Property Direction() As ParameterDirection = ParameterDirection.Input
        Public Overrides Property IsNullable() As Boolean
        Public Overrides Property ParameterName() As String = String.Empty
        Public Overrides Property Size() As Integer
        Public Overrides Property SourceColumn() As String = String.Empty
        Public Overrides Property SourceColumnNullMapping() As Boolean
        Public Overrides Property SourceVersion() As DataRowVersion = DataRowVersion.Current
        Public Overrides Property Value() As Object

        Public Overrides Sub ResetDbType()
        End Sub

    End Class

    Public Class SqlCeParameterCollection
        Inherits DbParameterCollection

        Private objList As New List(Of SqlCeParameter)

        Public Overloads Function Add(ByVal Parameter As SqlCeParameter) As SqlCeParameter
            objList.Add(Parameter)
            Return Parameter
        End Function

        Public Overloads Function Add(ByVal ParameterName As String, ByVal DbType As SqlDbType) As SqlCeParameter
            Return Add(New SqlCeParameter(ParameterName, DbType))
        End Function

        Public Overloads Function Add(ByVal ParameterName As String, ByVal Value As Object) As SqlCeParameter
            Return Add(New SqlCeParameter(ParameterName, Value))
        End Function

        Public Overloads Overrides Function Add(ByVal value As Object) As Integer
            objList.Add(CType(value, SqlCeParameter))
            Return objList.Count - 1
        End Function

        Public Overrides Sub AddRange(ByVal values As Array)
            For Each objValue As Object In values
                Add(objValue)
            Next
        End Sub

        Public Overrides Sub Clear()
            objList.Clear()
        End Sub

        Public Overloads Overrides Function Contains(ByVal value As Object) As Boolean
            Return objList.Contains(TryCast(value, SqlCeParameter))
        End Function

        Public Overloads Overrides Function Contains(ByVal value As String) As Boolean
            Return IndexOf(value) >= 0
        End Function

        Public Overrides Sub CopyTo(ByVal array As Array, ByVal index As Integer)
            CType(objList, ICollection).CopyTo(array, index)
        End Sub

        Public Overrides ReadOnly Property Count() As Integer
            Get
                Return objList.Count
            End Get
        End Property

        Public Overrides Function GetEnumerator() As IEnumerator
            Return objList.GetEnumerator()
        End Function

        Protected Overloads Overrides Function GetParameter(ByVal index As Integer) As DbParameter
            Return objList(index)
        End Function

        Protected Overloads Overrides Function GetParameter(ByVal parameterName As String) As DbParameter
            Return objList(IndexOf(parameterName))
        End Function

        Public Overloads Overrides Function IndexOf(ByVal value As Object) As Integer
            Return objList.IndexOf(TryCast(value, SqlCeParameter))
        End Function

        Public Overloads Overrides Function IndexOf(ByVal parameterName As String) As Integer
            Return objList.FindIndex(Function(p) String.Equals(p.ParameterName, parameterName, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Overrides Sub Insert(ByVal index As Integer, ByVal value As Object)
            objList.Insert(index, CType(value, SqlCeParameter))
        End Sub

        Public Overrides Sub Remove(ByVal value As Object)
            objList.Remove(CType(value, SqlCeParameter))
        End Sub

        Public Overloads Overrides Sub RemoveAt(ByVal index As Integer)
            objList.RemoveAt(index)
        End Sub

        Public Overloads Overrides Sub RemoveAt(ByVal parameterName As String)
            objList.RemoveAt(IndexOf(parameterName))
        End Sub

        Protected Overloads Overrides Sub SetParameter(ByVal index As Integer, ByVal value As DbParameter)
            objList(index) = CType(value, SqlCeParameter)
        End Sub

        Protected Overloads Overrides Sub SetParameter(ByVal parameterName As String, ByVal value As DbParameter)
            objList(IndexOf(parameterName)) = CType(value, SqlCeParameter)
        End Sub

        Public Overrides ReadOnly Property SyncRoot() As Object
            Get
                Return objList
            End Get
        End Property

    End Class

End Namespace
