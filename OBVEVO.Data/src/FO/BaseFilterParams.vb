Imports System.Data.Common
Imports System.Text
Imports GARTARO.Filters.Core

''' <summary>
''' The condition a user's filter (GARTARO.Filters) adds to a list's select: its text with the
''' prefix asked for (" WHERE " by default) and its parameters in order.
''' </summary>
Public Class BaseFilterParams

    Public Property FilterWhere As String = String.Empty
    Public Property FilterParams As New ArrayList()

    Public Sub New(ByVal filter As NamedCustomDBFilter, Optional ByVal wherePrefix As String = " WHERE ")
        If filter Is Nothing OrElse filter.FieldFilters.Count = 0 Then Return
        Dim text As New StringBuilder()
        filter.PrepareWhereCondition(filter.FieldSpecificators.Table, text)
        If text.Length > 0 Then FilterWhere = wherePrefix & text.ToString()
        filter.PrepareParameters(filter.FieldSpecificators.Table, FilterParams)
    End Sub

    ''' <summary>The condition alone, without its WHERE prefix; empty without a filter.</summary>
    Friend Shared Function Condition(ByVal filter As BaseFilterParams) As String
        If filter Is Nothing OrElse String.IsNullOrEmpty(filter.FilterWhere) Then Return String.Empty
        Dim text As String = filter.FilterWhere.Trim()
        If text.StartsWith("WHERE ", StringComparison.OrdinalIgnoreCase) Then text = text.Substring(6)
        Return text
    End Function

    ''' <summary>
    ''' The condition alone, with the tables the filter names (FO.AMADataMap: "Table.column") put
    ''' as the select that takes it names them (pairs of table and alias, e.g. "CreditorRegistry", "CR").
    ''' </summary>
    Friend Shared Function Condition(ByVal filter As BaseFilterParams, ByVal ParamArray tableAliases As String()) As String
        Dim text As String = Condition(filter)
        For i As Integer = 0 To tableAliases.Length - 2 Step 2
            text = System.Text.RegularExpressions.Regex.Replace(text, "\b" & tableAliases(i) & "\.", tableAliases(i + 1) & ".")
        Next
        Return text
    End Function

    ''' <summary>
    ''' Adds the rows a select finds to the table: the values as @p0, @p1 … and a filter's parameters
    ''' by their own names, on the transaction's connection, the given one or DB.g_Connection.
    ''' </summary>
    Friend Shared Function Fill(ByVal table As DataTable, ByVal text As String, ByVal filterParams As IList, ByVal transaction As IDbTransaction, ByVal connection As IDbConnection, ByVal ParamArray values As Object()) As Integer
        Dim conn As IDbConnection = If(transaction IsNot Nothing, transaction.Connection, If(connection, DB.g_Connection))
        Using command As IDbCommand = conn.CreateCommand()
            command.CommandText = text
            command.Transaction = transaction
            For i As Integer = 0 To values.Length - 1
                AddParameter(command, "@p" & i, values(i))
            Next
            If filterParams IsNot Nothing Then
                For Each source As IDataParameter In filterParams
                    AddParameter(command, If(source.ParameterName.StartsWith("@"), source.ParameterName, "@" & source.ParameterName), source.Value)
                Next
            End If
            Dim adapter As DbDataAdapter = DirectCast(conn.GetAdapter(), DbDataAdapter)
            adapter.SelectCommand = DirectCast(command, DbCommand)
            Return adapter.Fill(table)
        End Using
    End Function

    Private Shared Sub AddParameter(ByVal command As IDbCommand, ByVal name As String, ByVal value As Object)
        Dim parameter As IDbDataParameter = command.CreateParameter()
        parameter.ParameterName = name
        parameter.Value = If(value, DBNull.Value)
        If TypeOf value Is Guid Then parameter.DbType = DbType.Guid
        If TypeOf value Is Byte Then parameter.Value = CShort(DirectCast(value, Byte))
        command.Parameters.Add(parameter)
    End Sub

End Class
