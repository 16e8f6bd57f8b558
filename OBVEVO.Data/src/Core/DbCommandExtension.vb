Imports System.Data.OleDb
Imports System.Runtime.CompilerServices
Imports Npgsql

''' <summary>Parameter and adapter helpers for commands of either server kind.</summary>
Public Module DbCommandExtension

    ''' <summary>A parameter bound to a source column, for the adapter's update commands.</summary>
    <Extension()>
    Public Sub AddParameterWithoutValue(ByVal command As IDbCommand, ByVal parameterName As String, ByVal type As DbType, ByVal size As Integer, ByVal sourceColumn As String)
        Dim parameter As IDbDataParameter = command.CreateParameter()
        parameter.ParameterName = parameterName
        parameter.DbType = type
        If size > 0 Then parameter.Size = size
        parameter.SourceColumn = sourceColumn
        command.Parameters.Add(parameter)
    End Sub

    <Extension()>
    Public Sub AddParameterWithValue(ByVal command As IDbCommand, ByVal parameterName As String, ByVal value As Object, ByVal type As DbType)
        Dim parameter As IDbDataParameter = command.CreateParameter()
        parameter.ParameterName = parameterName
        parameter.DbType = type
        parameter.Value = If(value, DBNull.Value)
        command.Parameters.Add(parameter)
    End Sub

    ''' <summary>An empty data adapter of the connection's server kind.</summary>
    <Extension()>
    Public Function GetAdapter(ByVal connection As IDbConnection) As IDbDataAdapter
        If TypeOf connection Is NpgsqlConnection Then Return New NpgsqlDataAdapter()
        If TypeOf connection Is OleDbConnection Then Return New OleDbDataAdapter()
        Throw New NotImplementedException("Данный тип подключения не поддерживается")
    End Function

End Module
