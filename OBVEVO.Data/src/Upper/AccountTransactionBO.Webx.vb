Namespace BO

    ' Members of AccountTransactionBO that the datamart exports of 026/085 (and 100, 132, 140) call.
    Partial Public NotInheritable Class AccountTransactionBO

        ''' <summary>
        ''' The operations paying out the procedure's claims (the outcome_id of its claim histories),
        ''' each with whether the payment is confirmed.
        ''' </summary>
        Public Shared Function GetIdsAndOutcomeIsConfirmedByManprocIdAndHistories(ByVal manProcId As Guid) As Dictionary(Of Guid, Boolean)
            Dim table As New DataTable()
            Call New BOQuery().Fill(table,
                "SELECT DISTINCT AT.transaction_id, AT.outcome_is_confirmed FROM AccountTransaction AS AT " &
                "INNER JOIN CreditorClaimHistory AS CCH ON CCH.outcome_id = AT.transaction_id " &
                "INNER JOIN CreditorClaim AS CC ON CC.claim_id = CCH.claim_id " &
                "INNER JOIN CreditorRegistry AS CR ON CR.registry_id = CC.registry_id WHERE CR.manproc_id = @p0", manProcId)
            Return table.Rows.Cast(Of DataRow)().ToDictionary(Function(r) CType(r("transaction_id"), Guid),
                                                              Function(r) Not IsDBNull(r("outcome_is_confirmed")) AndAlso CBool(r("outcome_is_confirmed")))
        End Function

    End Class

End Namespace
