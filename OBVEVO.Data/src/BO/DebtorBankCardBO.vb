Imports OBVEVO.Data.DebtorBankCardDSTableAdapters

Namespace BO

    ''' <summary>The state of a debtor's bank card (DebtorBankCard.card_status), each under more than one name.</summary>
    Public Enum CardStatus As Byte
        Active = 0
        Closed = 1
        Blocked = 2
        Open = Active
        Close = Closed
        Deactive = Closed
        Block = Blocked
        Lock = Blocked
        IsBlock = Blocked
    End Enum

    ''' <summary>The debtor's bank cards (DebtorBankCard rows), each tied to an account by its number.</summary>
    Public NotInheritable Class DebtorBankCardBO

        Private Sub New()
        End Sub

        Private Shared Function Find(ByVal condition As String, ByVal values As Object(), Optional ByVal connection As IDbConnection = Nothing) As DebtorBankCardDS
            Dim result As New DebtorBankCardDS()
            Call New DebtorBankCardTableAdapter() With {.Connection = connection}.FillBy(result.DebtorBankCard, condition, values)
            Return result
        End Function

        Public Shared Function GetById(ByVal cardId As Guid) As DebtorBankCardDS
            Return Find("BC.card_id = @p0", {cardId})
        End Function

        Public Shared Function GetByDebtorId(ByVal debtorId As Guid, Optional ByVal connection As IDbConnection = Nothing) As DebtorBankCardDS
            Return Find("BC.debtor_id = @p0 ORDER BY BC.transfer_date, BC.card_num", {debtorId}, connection)
        End Function

        ''' <summary>The debtor's cards of the account with the given number.</summary>
        Public Shared Function GetByAccountNumber(ByVal accountNumber As String, ByVal debtorId As Guid) As DebtorBankCardDS
            Return Find("BC.account_num = @p0 AND BC.debtor_id = @p1", {accountNumber, debtorId})
        End Function

        ''' <summary>The numbers of the debtor's cards, as they were entered.</summary>
        Public Shared Function GetCardNums(ByVal debtorId As Guid) As List(Of String)
            Return GetByDebtorId(debtorId).DebtorBankCard.Where(Function(r) Not r.Iscard_numNull()).Select(Function(r) r.card_num).ToList()
        End Function

        ''' <summary>The states a card (and its account) can be put in, for the card form's choice: value and name.</summary>
        Public Shared Function GetMeasures() As List(Of Object)
            Return New List(Of Object) From {
                New With {.id = CInt(CardStatus.Active), .name = "Активна"},
                New With {.id = CInt(CardStatus.Closed), .name = "Закрыта"},
                New With {.id = CInt(CardStatus.Blocked), .name = "Заблокирована"}}
        End Function

        ''' <summary>A new card row of the data set (not yet added) with a new id, active.</summary>
        Public Shared Function NewDebtorBankCardRow(ByVal ds As DebtorBankCardDS) As DebtorBankCardDS.DebtorBankCardRow
            Dim row As DebtorBankCardDS.DebtorBankCardRow = ds.DebtorBankCard.NewDebtorBankCardRow()
            row.card_id = Guid.NewGuid()
            row.card_status = CardStatus.Active
            row.is_virtual = False
            Return row
        End Function

        Public Shared Sub Create(ByVal ds As DebtorBankCardDS)
            Update(ds)
        End Sub

        Public Shared Sub Update(ByVal ds As DebtorBankCardDS)
            Call New DebtorBankCardTableAdapter().Update(ds.DebtorBankCard)
        End Sub

        Public Shared Sub Delete(ByVal cardId As Guid)
            Call New BOQuery().Run("DELETE FROM DebtorBankCard WHERE card_id = @p0", cardId)
        End Sub

        ''' <summary>Puts a card in the state, noting today as the date of the change.</summary>
        Public Shared Sub UpdateBankCardState(ByVal cardId As Guid, ByVal status As CardStatus)
            Call New BOQuery().Run("UPDATE DebtorBankCard SET card_status = @p0, status_changed_date = @p1 WHERE card_id = @p2", CShort(status), Date.Today, cardId)
        End Sub

    End Class

End Namespace
