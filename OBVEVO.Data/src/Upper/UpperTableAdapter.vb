''' <summary>
''' The adapter the business objects below use for tables that have no TableAdapter of their own:
''' one database table with its select, read with a condition and written back by its key, as
''' TableAdapterBase does it.
''' </summary>
Friend NotInheritable Class UpperTableAdapter
    Inherits TableAdapterBase

    Public Sub New(ByVal dbTable As String, ByVal selectText As String, ByVal ParamArray keyColumns As String())
        MyBase.New(dbTable, selectText, keyColumns)
    End Sub

    Public Function Fill(ByVal table As DataTable, ByVal condition As String, ByVal ParamArray values As Object()) As Integer
        Return FillWhere(table, condition, values)
    End Function

    Public Function Run(ByVal text As String, ByVal ParamArray values As Object()) As Integer
        Return Execute(text, values)
    End Function

    ''' <summary>Writes the given columns of the table's changed rows, found by the first key column.</summary>
    Public Sub UpdateColumns(ByVal table As DataTable, ByVal dbTable As String, ByVal key As String, ByVal ParamArray columns As String())
        For Each row As DataRow In table.Select(Nothing, Nothing, DataViewRowState.ModifiedCurrent)
            Dim sets As String = String.Join(", ", columns.Select(Function(c, i) c & " = @p" & i))
            Run(String.Format("UPDATE {0} SET {1} WHERE {2} = @p{3}", dbTable, sets, key, columns.Length),
                columns.Select(Function(c) row(c)).Concat({row(key)}).ToArray())
            row.AcceptChanges()
        Next
    End Sub

End Class
