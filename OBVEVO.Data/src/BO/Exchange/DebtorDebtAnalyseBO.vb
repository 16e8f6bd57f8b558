Imports OBVEVO.Data.DeptorsDebtDSTableAdapters

Namespace BO

    ''' <summary>
    ''' The analysis of the debts owed to the debtor (DeptorsDebt rows) by the analytics service,
    ''' as the data exchange runs it: the debts still to be sent, the revision reached, and the
    ''' analyses received written into the debts.
    ''' </summary>
    Public Class DebtorDebtAnalyseBO

        ''' <summary>
        ''' The debts of the procedure that may be sent (allow_send_to_mimelio) and have no request
        ''' yet; the debt's window clears analyse_request_hash when the debt changes.
        ''' </summary>
        Public Function GetUnsendedDebtsByManProcId(ByVal manProcId As Guid) As DeptorsDebtDS
            Dim result As New DeptorsDebtDS()
            Dim adapter As New DeptorsDebtTableAdapter()
            adapter.FillBy(result.DeptorsDebt, "DD.manproc_id = @p0 AND DD.allow_send_to_mimelio = @p1 AND COALESCE(DD.analyse_request_hash, '') = ''", manProcId, True)
            Return result
        End Function

        ''' <summary>The greatest analysis revision stored in the debts (0 without one).</summary>
        Public Function GetMaxRevision() As Integer
            Dim value As Object = New BOQuery().Value("SELECT MAX(CAST(NULLIF(analyse_revision, '') AS integer)) FROM DeptorsDebt")
            If value Is Nothing OrElse IsDBNull(value) Then Return 0
            Return CInt(value)
        End Function

        ''' <summary>
        ''' Writes each analysis (DebtAnalyticData by the debt's ID: Revision, ShortDescription,
        ''' MimelioPrice, MimelioUrl) into its debt and returns the debts written; IDs with no debt
        ''' are passed over.
        ''' </summary>
        Public Function UpdateDebitorDebtAnalyses(ByVal analyses As IDictionary) As IEnumerable(Of DeptorsDebtDS.DeptorsDebtRow)
            Dim updated As New List(Of DeptorsDebtDS.DeptorsDebtRow)()
            For Each entry As DictionaryEntry In analyses
                Dim ds As DeptorsDebtDS = DeptorDebtsBO.GetByID(CType(entry.Key, Guid))
                If ds.DeptorsDebt.Count = 0 Then Continue For
                Dim row As DeptorsDebtDS.DeptorsDebtRow = ds.DeptorsDebt(0)
                Dim analysis As Object = entry.Value
                row.analyse_revision = CStr(analysis.Revision)
                row.analyse_data = analysis.ShortDescription
                row.analyse_price = analysis.MimelioPrice
                row.analyse_url = analysis.MimelioUrl
                DeptorDebtsBO.Update(ds)
                updated.Add(row)
            Next
            Return updated
        End Function

    End Class

End Namespace
