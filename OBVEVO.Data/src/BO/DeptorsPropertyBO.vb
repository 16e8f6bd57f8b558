Imports OBVEVO.Data.DeptorsPropertyDSTableAdapters

Namespace BO

    ''' <summary>The property of a citizen debtor in a procedure (DeptorsProperty rows), numbered by PropNumber.</summary>
    Public NotInheritable Class DeptorsPropertyBO

        Private Sub New()
        End Sub

        Private Const SelectText As String = "SELECT DP.* FROM DeptorsProperty AS DP"

        Private Shared Function Find(ByVal condition As String, ByVal ParamArray values As Object()) As DeptorsPropertyDS
            Dim result As New DeptorsPropertyDS()
            Call New DeptorsPropertyTableAdapter().FillBy(result.DeptorsProperty, condition, values)
            Return result
        End Function

        Public Shared Function GetByID(ByVal id As Guid) As DeptorsPropertyDS
            Return Find("DP.ID = @p0", id)
        End Function

        ''' <summary>The procedure's property rows that a user's filter (its condition with " WHERE " and its parameters) finds.</summary>
        Public Shared Function GetByFilter(ByVal manProcId As Guid, ByVal filterWhere As String, ByVal filterParams As ArrayList) As DeptorsPropertyDS
            Dim condition As String = BaseFilterParams.Condition(New BaseFilterParams(Nothing) With {.FilterWhere = If(filterWhere, String.Empty)}, "DeptorsProperty", "DP")
            Dim result As New DeptorsPropertyDS()
            BaseFilterParams.Fill(result.DeptorsProperty, SelectText & " WHERE DP.manproc_id = @p0" & If(condition = "", "", " AND (" & condition & ")") & " ORDER BY DP.PropNumber",
                filterParams, Nothing, Nothing, manProcId)
            result.AcceptChanges()
            Return result
        End Function

        ''' <summary>
        ''' The procedure's property rows, with a flag (a boolean column) only those that have it
        ''' set; an empty flag gives them all.
        ''' </summary>
        Public Shared Function GetFiltered(ByVal manProcId As Guid, ByVal flag As String) As DeptorsPropertyDS
            If String.IsNullOrWhiteSpace(flag) Then Return Find("DP.manproc_id = @p0 ORDER BY DP.PropNumber", manProcId)
            Dim column As DataColumn = New DeptorsPropertyDS().DeptorsProperty.Columns(flag.Trim())
            If column Is Nothing OrElse column.DataType IsNot GetType(Boolean) Then Throw New ArgumentException("Нет такого признака имущества должника: " & flag, NameOf(flag))
            Return Find("DP.manproc_id = @p0 AND DP." & column.ColumnName & " = @p1 ORDER BY DP.PropNumber", manProcId, True)
        End Function

        ''' <summary>The greatest number of the procedure's property rows (0 without one).</summary>
        Public Shared Function GetLastNumber(ByVal manProcId As Guid) As Long
            Dim value As Object = New BOQuery().Value("SELECT MAX(PropNumber) FROM DeptorsProperty WHERE manproc_id = @p0", manProcId)
            Return If(value Is Nothing, 0L, Convert.ToInt64(value))
        End Function

        ''' <summary>A new property row of the data set (not yet added) with a new id.</summary>
        Public Shared Function NewDeptorsPropertyRow(ByVal ds As DeptorsPropertyDS) As DeptorsPropertyDS.DeptorsPropertyRow
            Dim row As DeptorsPropertyDS.DeptorsPropertyRow = ds.DeptorsProperty.NewDeptorsPropertyRow()
            row.ID = Guid.NewGuid()
            Return row
        End Function

        Public Shared Sub Create(ByVal ds As DeptorsPropertyDS)
            Update(ds)
        End Sub

        Public Shared Sub Update(ByVal ds As DeptorsPropertyDS)
            For Each row As DeptorsPropertyDS.DeptorsPropertyRow In ds.DeptorsProperty
                If row.RowState = DataRowState.Added AndAlso row.IsIDNull() Then row.ID = Guid.NewGuid()
            Next
            Call New DeptorsPropertyTableAdapter().Update(ds.DeptorsProperty)
        End Sub

        Public Shared Sub Delete(ByVal id As Guid)
            Call New BOQuery().Run("DELETE FROM DeptorsProperty WHERE ID = @p0", id)
        End Sub

    End Class

End Namespace
