Imports OBVEVO.Data

Namespace ManagerProcedureForms
    Partial Public Class ClaimWorkflow

        ''' <summary>
        ''' Writes the revocation mark back into the claim row: the reverse of FillRevocationMarkData,
        ''' with Nothing stored as null.
        ''' </summary>
        Public Shared Sub ApplyRevocationMarkData(revocationMarkData As ClaimReviewInfo, claimRow As CreditorRegistryDS.CreditorClaimRow)
            If revocationMarkData Is Nothing Then
                Throw New ArgumentNullException("revocationMarkData")
            End If

            If claimRow Is Nothing Then
                Throw New ArgumentNullException("claimRow")
            End If

            claimRow.review_sent = CShort(revocationMarkData.ReviewSent)

            If revocationMarkData.DateReviewSent.HasValue Then
                claimRow.date_review_sent = revocationMarkData.DateReviewSent.Value
            Else
                claimRow.Setdate_review_sentNull()
            End If

            If revocationMarkData.StatedClaimAmount.HasValue Then
                claimRow.stated_claim_amount = revocationMarkData.StatedClaimAmount.Value
            Else
                claimRow.Setstated_claim_amountNull()
            End If
        End Sub
    End Class
End Namespace
