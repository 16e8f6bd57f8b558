Imports OBVEVO.Data

Namespace CreditorClaims
Partial Public Class ItemEditForm

    ''' <summary>The account entry of the item's bank account (ItemList.bank holds the debtor account's id).</summary>
    Private Function MatchesItemBank(ByVal record As ClaimRecord) As Boolean
        Return record.DebtorAccount IsNot Nothing AndAlso Not record.DebtorAccount.Isdeptor_account_idNull() AndAlso record.DebtorAccount.deptor_account_id = ItemListRow.bank
    End Function
End Class
End Namespace
