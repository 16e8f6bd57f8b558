Imports System.Data.Common

Namespace BO

    ''' <summary>
    ''' What the BOs of correspondence, accounts, meetings, estate and documents share: saving the
    ''' new rows of a data set, reading through a user's filter, and the number of a letter.
    ''' </summary>
    Friend Module BORows

        ''' <summary>
        ''' Saves the rows of a table that a Create is given: a first row that is not yet in its
        ''' table is added, rows without an id get a new one, then the table is written. Returns the
        ''' id of the first row (Guid.Empty for an empty table).
        ''' </summary>
        Public Function SaveNew(ByVal adapter As TableAdapterBase, ByVal table As DataTable, ByVal idColumn As String) As Guid
            If table.Rows.Count = 0 Then Return Guid.Empty
            For Each row As DataRow In table.Rows
                If row.RowState <> DataRowState.Deleted AndAlso (row.IsNull(idColumn) OrElse DirectCast(row(idColumn), Guid) = Guid.Empty) Then row(idColumn) = Guid.NewGuid()
            Next
            Dim first As DataRow = table.Rows(0)
            Dim id As Guid = If(first.RowState = DataRowState.Deleted, Guid.Empty, DirectCast(first(idColumn), Guid))
            adapter.Update(table)
            Return id
        End Function

        ''' <summary>
        ''' Fills a table with a select, the condition a user's filter builds (" WHERE …" with its
        ''' named parameters, or empty) and a condition of the caller's own with the values @p0,
        ''' @p1 … in order, on the adapter's connection.
        ''' </summary>
        Public Function FillFiltered(ByVal adapter As TableAdapterBase, ByVal table As DataTable, ByVal selectText As String, ByVal filterWhere As String,
                                     ByVal filterParams As IList, ByVal condition As String, ByVal ParamArray values As Object()) As Integer
            Dim text As String = selectText & If(String.IsNullOrWhiteSpace(filterWhere), " WHERE ", " " & filterWhere.Trim() & " AND ") & condition
            Using command As IDbCommand = adapter.Connection.CreateCommand()
                command.CommandText = text
                command.Transaction = adapter.Transaction
                For i As Integer = 0 To values.Length - 1
                    AddParameter(command, "@p" & i, values(i))
                Next
                If filterParams IsNot Nothing Then
                    For Each given As IDataParameter In filterParams
                        AddParameter(command, If(given.ParameterName.StartsWith("@"), given.ParameterName, "@" & given.ParameterName), given.Value)
                    Next
                End If
                Dim dataAdapter As DbDataAdapter = DirectCast(adapter.Connection.GetAdapter(), DbDataAdapter)
                dataAdapter.SelectCommand = DirectCast(command, DbCommand)
                Return dataAdapter.Fill(table)
            End Using
        End Function

        Private Sub AddParameter(ByVal command As IDbCommand, ByVal name As String, ByVal value As Object)
            Dim parameter As IDbDataParameter = command.CreateParameter()
            parameter.ParameterName = name
            parameter.Value = If(value, DBNull.Value)
            If TypeOf value Is Guid Then parameter.DbType = DbType.Guid
            If TypeOf value Is String AndAlso TypeOf parameter Is Npgsql.NpgsqlParameter Then DirectCast(parameter, Npgsql.NpgsqlParameter).NpgsqlDbType = NpgsqlTypes.NpgsqlDbType.Unknown
            command.Parameters.Add(parameter)
        End Sub

        ''' <summary>
        ''' The number a letter's text number stands for: its first run of digits ("12",
        ''' "12/АУ", "АУ-12" → 12); Nothing when it has none.
        ''' </summary>
        Public Function MailNumberValue(ByVal text As String) As Long?
            If text Is Nothing Then Return Nothing
            Dim digits As String = New String(text.SkipWhile(Function(c) Not Char.IsDigit(c)).TakeWhile(Function(c) Char.IsDigit(c)).ToArray())
            Dim value As Long
            If digits.Length = 0 OrElse Not Long.TryParse(digits, value) Then Return Nothing
            Return value
        End Function

        ''' <summary>
        ''' One more than the greatest number among the numbers of a register's rows that the
        ''' condition finds (1 for none); numbers without digits do not count.
        ''' </summary>
        Public Function NextNumber(ByVal dbTable As String, ByVal numberColumn As String, ByVal condition As String, ByVal transaction As IDbTransaction, ByVal ParamArray values As Object()) As Long
            Dim numbers As New DataTable()
            Call New BOQuery(transaction).Fill(numbers, "SELECT " & numberColumn & " FROM " & dbTable & " WHERE " & condition, values)
            Dim found As List(Of Long) = numbers.Rows.Cast(Of DataRow)().Select(Function(r) MailNumberValue(If(r.IsNull(0), Nothing, Convert.ToString(r(0))))).
                Where(Function(n) n.HasValue).Select(Function(n) n.Value).ToList()
            Return If(found.Count = 0, 0L, found.Max()) + 1L
        End Function

    End Module

End Namespace
