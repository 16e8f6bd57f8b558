Namespace BO.FA

    ' The period copy of the financial analysis form (PeriodCopyForm).
    Partial Public NotInheritable Class FinanalizDataBO

        ''' <summary>
        ''' Copies the balance lines of one row (by date order) into another row.
        ''' </summary>
        Public Shared Sub CopyRows(ByVal ds As FInanalizDataNbDS, ByVal fromIndex As Integer, ByVal toIndex As Integer)
            Dim rows As List(Of FInanalizDataNbDS.FinanalizDataNbRow) = ds.FinanalizDataNb.Where(Function(r) r.RowState <> DataRowState.Deleted).OrderBy(Function(r) r.date_pick).ToList()
            Dim source As FInanalizDataNbDS.FinanalizDataNbRow = rows(fromIndex), target As FInanalizDataNbDS.FinanalizDataNbRow = rows(toIndex)
            For Each column As DataColumn In ds.FinanalizDataNb.Columns
                If column.DataType IsNot GetType(Double) Then Continue For
                target(column) = source(column)
            Next
        End Sub

    End Class

End Namespace
