Namespace ItemListCreditorClaim.BO

    ''' <summary>
    ''' The links between claims secured by pledge and the pledged items of the estate
    ''' (ItemListCreditorClaim rows), as the procedure's export and import carry them. The links
    ''' the forms make one by one stand in 032's GARTARO.Data.CS.ItemListCreditorClaim.BO.
    ''' </summary>
    Public NotInheritable Class ItemListCreditorClaimBO

        Private Sub New()
        End Sub

        ''' <summary>The links of the procedure's claims.</summary>
        Public Shared Function GetAllByManProcId(ByVal manProcId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As ItemListCreditorClaimDS
            Dim ds As New ItemListCreditorClaimDS()
            Call New Data.BO.BOQuery(transaction).Fill(ds.ItemListCreditorClaimTable,
                "SELECT ILCC.claim_id, ILCC.item_id FROM ItemListCreditorClaim AS ILCC WHERE ILCC.claim_id IN (SELECT CC.claim_id FROM CreditorClaim AS CC WHERE CC.manproc_id = @p0)", manProcId)
            ds.AcceptChanges()
            Return ds
        End Function

        ''' <summary>Writes the data set's added and deleted links (a link is its claim and item).</summary>
        Public Shared Sub UpdateAll(ByVal ds As ItemListCreditorClaimDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Data.BO.BOQuery.InTransaction(transaction, Sub(tr)
                                                           Dim query As New Data.BO.BOQuery(tr)
                                                           For Each row As ItemListCreditorClaimDS.ItemListCreditorClaimTableRow In ds.ItemListCreditorClaimTable.Select(Nothing, Nothing, DataViewRowState.Added Or DataViewRowState.Deleted)
                                                               If row.RowState = DataRowState.Deleted Then
                                                                   query.Run("DELETE FROM ItemListCreditorClaim WHERE claim_id = @p0 AND item_id = @p1", row("claim_id", DataRowVersion.Original), row("item_id", DataRowVersion.Original))
                                                               Else
                                                                   query.Run("INSERT INTO ItemListCreditorClaim (claim_id, item_id) VALUES (@p0, @p1)", row.claim_id, row.item_id)
                                                               End If
                                                               row.AcceptChanges()
                                                           Next
                                                       End Sub)
        End Sub

    End Class

End Namespace
