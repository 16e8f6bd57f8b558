Imports OBVEVO.Data

''' <summary>
''' A debtor's bank card saved from its card page (132 DebtorCardForm.SaveDebtorCardExternal, as the page calls it
''' through window.external), over a database made from the schema: the debtor's account of the card's number follows
''' the card's status.
''' </summary>
<Collection("database")>
Public Class DebtorBankCardTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()

    <Fact>
    Public Sub BlockingACardBlocksItsAccount()
        Dim debtorId = Guid.NewGuid()
        Dim cardId = Guid.NewGuid()
        Dim accountId = Guid.NewGuid()
        SchemaDatabase.Execute("INSERT INTO DebtorBankCard (card_id, debtor_id, account_num, bank_name, bank_address, card_num, card_exp_date, card_status, is_virtual, comments) VALUES (@p0, @p1, '40817810000000000001', 'ПАО Банк', 'г. Москва', '1234 5678 9012 3456', '12/27', 0, false, '')",
                               cardId, debtorId)
        SchemaDatabase.Execute("INSERT INTO DeptorAccount (deptor_account_id, deptor_id, account, is_active, is_blocked, is_close) VALUES (@p0, @p1, '40817810000000000001', true, false, false)",
                               accountId, debtorId)
        Dim page = "{""bankName"":""ПАО Банк"",""bankAddress"":""г. Москва"",""bankAccount"":""40817810000000000001"",""cardNumber"":""1234 5678 9012 3456"",""cardValidDate"":""12/27"",""cardStatus"":2,""isCardVirtual"":false,""cardGivenDate"":"""",""isCardGiven"":false,""notes"":"""",""statusChangedDate"":""2024-03-01""}"

        Using form As New ManagerProcedureForms.DebtorCardForm(debtorId, Guid.NewGuid(), Guid.NewGuid(), cardId, False, True)
            form.SaveDebtorCardExternal(page)
            Assert.True(form._accountUpdated)
        End Using

        Dim account = BO.DeptorAccountBO.GetById(accountId).DeptorAccount.Single()
        Assert.True(account.is_blocked)
        Assert.False(account.is_active)
        Assert.Equal(New Date(2024, 3, 1), account.blocked_date)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _database.Dispose()
    End Sub
End Class
