Imports System.Data.Common

''' <summary>
''' What the TableAdapters share: each reads one typed table with its select
''' (the table's own columns plus the names it takes from other tables) on DB.g_Connection, or on
''' the connection of the transaction it is given, and writes a table's added, changed and
''' deleted rows back to its database table by the key columns. Values always travel as
''' parameters (@p0, @p1 … in the order they appear, which suits both PostgreSQL and OLE DB).
''' </summary>
Public MustInherit Class TableAdapterBase

    Private Shared ReadOnly s_dbColumns As New Dictionary(Of String, HashSet(Of String))(StringComparer.OrdinalIgnoreCase)

    Private ReadOnly _dbTable As String
    Private ReadOnly _keyColumns As String()
    Private ReadOnly _selectText As String

    ''' <param name="dbTable">The database table Update writes.</param>
    ''' <param name="selectText">The select of the typed table, without WHERE and ORDER BY.</param>
    ''' <param name="keyColumns">The columns that find a row of dbTable.</param>
    Protected Sub New(ByVal dbTable As String, ByVal selectText As String, ByVal ParamArray keyColumns As String())
        _dbTable = dbTable
        _selectText = selectText
        _keyColumns = keyColumns
    End Sub

    ''' <summary>The transaction the adapter works in; Nothing works on DB.g_Connection alone.</summary>
    Public Property Transaction As IDbTransaction

    ''' <summary>The connection of the transaction, else the one set here, else DB.g_Connection.</summary>
    Public Property Connection As IDbConnection
        Get
            If Transaction IsNot Nothing Then Return Transaction.Connection
            If _connection IsNot Nothing Then Return _connection
            Return DB.g_Connection
        End Get
        Set(ByVal value As IDbConnection)
            _connection = value
        End Set
    End Property
    Private _connection As IDbConnection

    ''' <summary>Adds the rows the select finds with the given condition (and order) to the table.</summary>
    Protected Function FillWhere(ByVal table As DataTable, ByVal condition As String, ByVal ParamArray values As Object()) As Integer
        Dim text As String = _selectText
        If Not String.IsNullOrEmpty(condition) Then
            text &= If(condition.TrimStart().StartsWith("ORDER BY", StringComparison.OrdinalIgnoreCase), " ", " WHERE ") & condition
        End If
        Return FillText(table, text, values)
    End Function

    ''' <summary>Adds the rows a whole select finds to the table.</summary>
    Protected Function FillText(ByVal table As DataTable, ByVal text As String, ByVal ParamArray values As Object()) As Integer
        Using command As IDbCommand = CreateCommand(text, values)
            Dim adapter As DbDataAdapter = DirectCast(Connection.GetAdapter(), DbDataAdapter)
            adapter.SelectCommand = DirectCast(command, DbCommand)
            Dim count As Integer = adapter.Fill(table)
            OnFilled(table)
            Return count
        End Using
    End Function

    ''' <summary>Runs a statement with its parameters and returns the rows it touched.</summary>
    Protected Function Execute(ByVal text As String, ByVal ParamArray values As Object()) As Integer
        Using command As IDbCommand = CreateCommand(text, values)
            Return command.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>Runs a query with its parameters and returns the first value (Nothing for none or NULL).</summary>
    Protected Function Scalar(ByVal text As String, ByVal ParamArray values As Object()) As Object
        Using command As IDbCommand = CreateCommand(text, values)
            Dim result As Object = command.ExecuteScalar()
            Return If(TypeOf result Is DBNull, Nothing, result)
        End Using
    End Function

    ''' <summary>Lets an adapter set the columns it computes once the rows are read.</summary>
    Protected Overridable Sub OnFilled(ByVal table As DataTable)
    End Sub

    ''' <summary>
    ''' Writes the table's changes to the database table: added rows are inserted, changed rows
    ''' updated and deleted rows deleted, each found by its original key. Only the columns the
    ''' database table has are written, and an added row's empty ones not at all. The written rows
    ''' are accepted.
    ''' </summary>
    Public Function Update(ByVal table As DataTable) As Integer
        Dim columns As New List(Of DataColumn)
        Dim dbColumns As HashSet(Of String) = GetDbColumns()
        For Each column As DataColumn In table.Columns
            If dbColumns.Contains(column.ColumnName) Then columns.Add(column)
        Next
        Dim count As Integer = 0
        For Each row As DataRow In table.Select(Nothing, Nothing, DataViewRowState.Deleted Or DataViewRowState.ModifiedCurrent Or DataViewRowState.Added)
            Select Case row.RowState
                Case DataRowState.Added
                    ' Empty columns are left out, so that the table's defaults apply to them.
                    Dim given As List(Of DataColumn) = columns.Where(Function(c) Not row.IsNull(c)).ToList()
                    count += Execute(String.Format("INSERT INTO {0} ({1}) VALUES ({2})", _dbTable,
                        String.Join(", ", given.Select(Function(c) c.ColumnName)),
                        String.Join(", ", given.Select(Function(c, i) "@p" & i))),
                        given.Select(Function(c) row(c)).ToArray())
                Case DataRowState.Modified
                    Dim values As List(Of Object) = columns.Select(Function(c) row(c)).ToList()
                    Dim sets As String = String.Join(", ", columns.Select(Function(c, i) c.ColumnName & " = @p" & i))
                    count += Execute(String.Format("UPDATE {0} SET {1} WHERE {2}", _dbTable, sets, KeyCondition(values.Count)),
                        values.Concat(_keyColumns.Select(Function(k) row(k, DataRowVersion.Original))).ToArray())
                Case DataRowState.Deleted
                    count += Execute(String.Format("DELETE FROM {0} WHERE {1}", _dbTable, KeyCondition(0)),
                        _keyColumns.Select(Function(k) row(k, DataRowVersion.Original)).ToArray())
            End Select
            row.AcceptChanges()
        Next
        Return count
    End Function

    Private Function KeyCondition(ByVal firstIndex As Integer) As String
        Return String.Join(" AND ", _keyColumns.Select(Function(k, i) k & " = @p" & (firstIndex + i)))
    End Function

    ''' <summary>The column names of the database table, read once per table and database.</summary>
    Private Function GetDbColumns() As HashSet(Of String)
        Dim key As String = Connection.ConnectionString & "|" & _dbTable
        SyncLock s_dbColumns
            Dim result As HashSet(Of String) = Nothing
            If s_dbColumns.TryGetValue(key, result) Then Return result
            result = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Using command As IDbCommand = CreateCommand("SELECT * FROM " & _dbTable & " WHERE 1 = 0")
                Using reader As IDataReader = command.ExecuteReader()
                    For i As Integer = 0 To reader.FieldCount - 1
                        result.Add(reader.GetName(i))
                    Next
                End Using
            End Using
            s_dbColumns(key) = result
            Return result
        End SyncLock
    End Function

    Private Function CreateCommand(ByVal text As String, ByVal ParamArray values As Object()) As IDbCommand
        Dim command As IDbCommand = Connection.CreateCommand()
        command.CommandText = text
        command.Transaction = Transaction
        For i As Integer = 0 To values.Length - 1
            Dim parameter As IDbDataParameter = command.CreateParameter()
            parameter.ParameterName = "@p" & i
            Dim value As Object = If(values(i), DBNull.Value)
            parameter.Value = value
            If TypeOf value Is Guid Then parameter.DbType = DbType.Guid
            If TypeOf value Is Byte Then parameter.DbType = DbType.Int16 : parameter.Value = CShort(DirectCast(value, Byte))
            ' A text value goes untyped, so PostgreSQL takes it as the column's own type (a number kept as text in a row).
            If TypeOf value Is String AndAlso TypeOf parameter Is Npgsql.NpgsqlParameter Then DirectCast(parameter, Npgsql.NpgsqlParameter).NpgsqlDbType = NpgsqlTypes.NpgsqlDbType.Unknown
            command.Parameters.Add(parameter)
        Next
        Return command
    End Function

End Class
