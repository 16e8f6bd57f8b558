Imports OBVEVO.Data

Namespace CreditorClaims
Partial Public Class CreditorClaimForm

    ''' <summary>The history record whose expense (outcome_id) the form was opened from.</summary>
    Private Function IsLinkedToOutcome(row As CreditorRegistryDS.CreditorClaimHistoryRow) As Boolean
        Return Not row.Isoutcome_idNull() AndAlso row.outcome_id = OpenExpenseId
    End Function

    ''' <summary>The registry row the claim belongs to.</summary>
    Private Function MatchesRegistry(row As CreditorRegistryDS.CreditorRegistryRow) As Boolean
        Return row.registry_id = GetClaimRow.registry_id
    End Function

    ''' <summary>A co-owner that is not among the contacts excluded from the group.</summary>
    Private Function IsNotExcluded(contactId As Guid) As Boolean
        Return Not ExcludedContactIds.Contains(contactId)
    End Function
End Class
End Namespace
