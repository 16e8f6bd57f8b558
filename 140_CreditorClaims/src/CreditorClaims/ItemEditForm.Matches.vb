Imports OBVEVO.Data

Namespace CreditorClaims
Partial Public Class ItemEditForm

    ''' <summary>The account entry of the item's bank account (ItemList.bank holds the debtor account's id).</summary>
    Private Function MatchesItemBank(ByVal record As ClaimRecord) As Boolean
        Return record.DebtorAccount IsNot Nothing AndAlso Not record.DebtorAccount.Isdeptor_account_idNull() AndAlso record.DebtorAccount.deptor_account_id = ItemListRow.bank
    End Function

    ''' <summary>The names of the files just attached; the list then selects the first of them.</summary>
    Private Class AttachedFileNameMatcher
        Public Property FileNames As List(Of String)

        Public Function MatchesFirstName(ByVal file As GARTARO.Data.CS.AttachedFile.AttachedFileInfo) As Boolean
            Return file.Name = FileNames(0)
        End Function
    End Class
End Class
End Namespace
