' Replacement for SQL Server Compact's data adapter and command builder (see SqlCeConnection.vb).
' The filling and updating is done by System.Data's own DbDataAdapter and DbCommandBuilder.
Imports System.Data.Common

Namespace System.Data.SqlServerCe

    Public Delegate Sub SqlCeRowUpdatedEventHandler(ByVal sender As Object, ByVal e As SqlCeRowUpdatedEventArgs)

    Public Class SqlCeRowUpdatedEventArgs
        Inherits RowUpdatedEventArgs

        Public Sub New(ByVal Row As DataRow, ByVal Command As IDbCommand, ByVal StatementType As StatementType, ByVal TableMapping As DataTableMapping)
            MyBase.New(Row, Command, StatementType, TableMapping)
        End Sub

    End Class

    Public Class SqlCeDataAdapter
        Inherits DbDataAdapter

        Public Event RowUpdated As SqlCeRowUpdatedEventHandler
        Public Event RowUpdating As EventHandler(Of RowUpdatingEventArgs)

        Public Sub New(ByVal SelectCommandText As String, ByVal Connection As SqlCeConnection)
            SelectCommand = New SqlCeCommand(SelectCommandText, Connection)
        End Sub

        Public Shadows Property SelectCommand() As SqlCeCommand
            Get
                Return CType(MyBase.SelectCommand, SqlCeCommand)
            End Get
            Set(ByVal Value As SqlCeCommand)
                MyBase.SelectCommand = Value
            End Set
        End Property

        Public Shadows Property UpdateCommand() As SqlCeCommand
            Get
                Return CType(MyBase.UpdateCommand, SqlCeCommand)
            End Get
            Set(ByVal Value As SqlCeCommand)
                MyBase.UpdateCommand = Value
            End Set
        End Property

        Public Shadows Property DeleteCommand() As SqlCeCommand
            Get
                Return CType(MyBase.DeleteCommand, SqlCeCommand)
            End Get
            Set(ByVal Value As SqlCeCommand)
                MyBase.DeleteCommand = Value
            End Set
        End Property

        Protected Overrides Function CreateRowUpdatedEvent(ByVal dataRow As DataRow, ByVal command As IDbCommand, ByVal statementType As StatementType, ByVal tableMapping As DataTableMapping) As RowUpdatedEventArgs
            Return New SqlCeRowUpdatedEventArgs(dataRow, command, statementType, tableMapping)
        End Function

        Protected Overrides Sub OnRowUpdated(ByVal value As RowUpdatedEventArgs)
            RaiseEvent RowUpdated(Me, CType(value, SqlCeRowUpdatedEventArgs))
        End Sub

        Protected Overrides Sub OnRowUpdating(ByVal value As RowUpdatingEventArgs)
            RaiseEvent RowUpdating(Me, value)
        End Sub

    End Class

    Public Class SqlCeCommandBuilder
        Inherits DbCommandBuilder

        Public Sub New(ByVal Adapter As SqlCeDataAdapter)
            DataAdapter = Adapter
        End Sub

        Protected Overrides Sub ApplyParameterInfo(ByVal parameter As DbParameter, ByVal datarow As DataRow, ByVal statementType As StatementType, ByVal whereClause As Boolean)
        End Sub

        Protected Overloads Overrides Function GetParameterName(ByVal parameterOrdinal As Integer) As String
            Return "@p" & parameterOrdinal
        End Function

        Protected Overloads Overrides Function GetParameterName(ByVal parameterName As String) As String
            Return "@" & parameterName
        End Function

        Protected Overrides Function GetParameterPlaceholder(ByVal parameterOrdinal As Integer) As String
            Return "@p" & parameterOrdinal
        End Function

        Protected Overrides Sub SetRowUpdatingHandler(ByVal adapter As DbDataAdapter)
            If adapter Is DataAdapter Then
                RemoveHandler CType(adapter, SqlCeDataAdapter).RowUpdating, AddressOf HandleRowUpdating
            Else
                AddHandler CType(adapter, SqlCeDataAdapter).RowUpdating, AddressOf HandleRowUpdating
            End If
        End Sub

        Private Sub HandleRowUpdating(ByVal sender As Object, ByVal e As RowUpdatingEventArgs)
            RowUpdatingHandler(e)
        End Sub

    End Class

End Namespace
