Namespace BO

    Partial Public NotInheritable Class CreditorClaimBO

        ''' <summary>
        ''' Adds to the data set the claims of participants of construction tied to one building
        ''' that entered the registry by the date (or have no entry date), with _have_group_id set
        ''' for the claims that belong to a group of claims.
        ''' </summary>
        Public Shared Sub GetByBuildingIncluded(ByVal buildingId As Guid, ByVal includedBy As Date, ByVal ds As CreditorRegistryDS, ByVal transaction As IDbTransaction)
            Dim adapter As New UpperTableAdapter("CreditorClaim", "SELECT CC.* FROM CreditorClaim AS CC", "claim_id") With {.Transaction = transaction}
            adapter.Fill(ds.CreditorClaim, "CC.building_id = @p0 AND (CC.date_in IS NULL OR CC.date_in <= @p1) ORDER BY CC.number_line", buildingId, includedBy)
            For Each row As CreditorRegistryDS.CreditorClaimRow In ds.CreditorClaim
                If row.RowState = DataRowState.Unchanged Then
                    row._have_group_id = Not row.Isclaim_group_idNull()
                    row.AcceptChanges()
                End If
            Next
        End Sub

    End Class

End Namespace
