Imports OBVEVO.Data.FInanalizDataNbDSTableAdapters

Namespace BO.FA

    ''' <summary>The balance data of the financial analyses on their dates, in the lines of the forms since 2011 (FinanalizDataNb).</summary>
    Public NotInheritable Class FinanalizDataBO

        Private Sub New()
        End Sub

        Private Shared Function Read(ByVal transaction As IDbTransaction, ByVal condition As String, ByVal ParamArray values As Object()) As FInanalizDataNbDS
            Dim result As New FInanalizDataNbDS()
            Call New FinanalizDataNbTableAdapter() With {.Transaction = transaction}.FillWhere2(result.FinanalizDataNb, condition, values)
            Return result
        End Function

        ''' <summary>A new balance row of the data set (not yet added) with a new id.</summary>
        Public Shared Function NewFinanalizRow(ByVal ds As FInanalizDataNbDS) As FInanalizDataNbDS.FinanalizDataNbRow
            Dim row As FInanalizDataNbDS.FinanalizDataNbRow = ds.FinanalizDataNb.NewFinanalizDataNbRow()
            row.data_id = Guid.NewGuid()
            Return row
        End Function

        ''' <summary>The balances of an analysis, by date.</summary>
        Public Shared Function GetList(ByVal finanalizId As Guid) As FInanalizDataNbDS
            Return Read(Nothing, "FD.finanaliz_id = @p0", finanalizId)
        End Function

        ''' <summary>The balances of the procedure's active analysis.</summary>
        Public Shared Function GetActive(ByVal manProcId As Guid) As FInanalizDataNbDS
            Return Read(Nothing, "FD.finanaliz_id IN (SELECT F.finanaliz_id FROM Finanaliz AS F WHERE F.manproc_id = @p0 AND F.active = TRUE)", manProcId)
        End Function

        ''' <summary>The latest balance (one row at most) of the procedure's active analysis, else of its latest one.</summary>
        Public Shared Function GetLast(ByVal manProcId As Guid) As FInanalizDataNbDS
            Dim result As FInanalizDataNbDS = Read(Nothing, "FD.finanaliz_id = (SELECT F.finanaliz_id FROM Finanaliz AS F WHERE F.manproc_id = @p0 ORDER BY F.active DESC, F.date_created DESC LIMIT 1)", manProcId)
            While result.FinanalizDataNb.Count > 1
                result.FinanalizDataNb.RemoveFinanalizDataNbRow(result.FinanalizDataNb(0))
            End While
            Return result
        End Function

        ''' <summary>Saves the added balance rows (and the others changed).</summary>
        Public Shared Sub Create(ByVal ds As FInanalizDataNbDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Call New FinanalizDataNbTableAdapter() With {.Transaction = transaction}.Update(ds.FinanalizDataNb)
        End Sub

        Public Shared Sub Update(ByVal ds As FInanalizDataNbDS)
            Call New FinanalizDataNbTableAdapter().Update(ds.FinanalizDataNb)
        End Sub

        Public Shared Sub UpdateAll(ByVal ds As FInanalizDataNbDS)
            Call New FinanalizDataNbTableAdapter().Update(ds.FinanalizDataNb)
        End Sub

        ''' <summary>
        ''' Fills the balance lines of a row (by date order) by straight-line interpolation between
        ''' the rows before and after it, by their dates.
        ''' </summary>
        Public Shared Sub InterpolateRowData(ByVal ds As FInanalizDataNbDS, ByVal rowIndex As Integer)
            Dim rows As List(Of FInanalizDataNbDS.FinanalizDataNbRow) = ds.FinanalizDataNb.Where(Function(r) r.RowState <> DataRowState.Deleted).OrderBy(Function(r) r.date_pick).ToList()
            If rowIndex <= 0 OrElse rowIndex >= rows.Count - 1 Then Return
            Dim before As FInanalizDataNbDS.FinanalizDataNbRow = rows(rowIndex - 1), target As FInanalizDataNbDS.FinanalizDataNbRow = rows(rowIndex), after As FInanalizDataNbDS.FinanalizDataNbRow = rows(rowIndex + 1)
            Dim span As Double = (after.date_pick - before.date_pick).TotalDays
            Dim share As Double = If(span = 0, 0.5, (target.date_pick - before.date_pick).TotalDays / span)
            For Each column As DataColumn In ds.FinanalizDataNb.Columns
                If column.DataType IsNot GetType(Double) Then Continue For
                Dim a As Double = If(before.IsNull(column), 0, CDbl(before(column))), b As Double = If(after.IsNull(column), 0, CDbl(after(column)))
                target(column) = Math.Round(a + (b - a) * share, 2)
            Next
        End Sub

    End Class

End Namespace
