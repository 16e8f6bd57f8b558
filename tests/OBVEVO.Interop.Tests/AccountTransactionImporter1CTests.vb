Imports System.Windows.Forms
Imports OBVEVO.Data
Imports OBVEVO.Interop

''' <summary>
''' The import of a procedure's incomes and expenses from the 1C 7.7 ledger (AccountTransactionImporter1C
''' with its progress window), 1C being the stand-in over a registered base.
''' </summary>
<Collection("database")>
Public Class AccountTransactionImporter1CTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()
    Private ReadOnly _infobase As Infobase1C

    Public Sub New()
        _infobase = New Infobase1C(
            "<infobase calculatedTo='2024-03-31'>" &
            "<entry date='2024-03-05' debit='51' credit='62' sum='1000' description='Оплата от покупателя'/>" &
            "<entry date='2024-03-10' debit='60' credit='51.1' sum='250.5' description='Оплата поставщику'/>" &
            "<entry date='2024-03-12' debit='510' credit='10' sum='50' description='Другой счет'/>" &
            "<entry date='2024-04-02' debit='51' credit='62' sum='70' description='После периода'/>" &
            "</infobase>")
    End Sub

    <Fact>
    Public Sub EntriesOnTheChosenAccountBecomeIncomesAndExpenses()
        ' As after the login: the rows are written in the signed-in user's name.
        Dim user As New GARTARO.Domain.User() With {.Id = Guid.NewGuid(), .Login = "manager"}
        AccessInspector.Initialise(user)
        Dim manProcId = Guid.NewGuid()
        Dim accounts As New AccountDS()
        Dim account = accounts.Account.NewAccountRow()
        account.account_id = Guid.NewGuid()
        account.manproc_id = manProcId
        account.account_name = "Основной"
        accounts.Account.AddAccountRow(account)
        BO.AccountBO.Update(accounts)

        Dim importer As New AccountTransactionImporter1C(manProcId, Guid.NewGuid())
        Using owner As New Form()
            ' Index 1 of the form's list is account 51 (with its sub-accounts, not 510).
            Assert.True(importer.Import(owner, #3/1/2024#, #3/31/2024#, 1, account.account_id, Guid.Empty))
        End Using

        Dim ds = BO.AccountTransactionBO.GetByAccountId(account.account_id)
        Dim rows = ds.AccountTransaction.OrderBy(Function(r) r.transaction_date).ToList()
        Assert.Equal(2, rows.Count)
        Assert.Equal((CInt(DBCommon.AccountingTypeEnum.Income), 1000D, #3/5/2024#, "Оплата от покупателя"),
                     (rows(0).transaction_type, rows(0).amount, rows(0).transaction_date, rows(0).payment_basing))
        ' An expense is negative, as every other writer stores it.
        Assert.Equal((CInt(DBCommon.AccountingTypeEnum.Outcome), -250.5D, #3/10/2024#), (rows(1).transaction_type, rows(1).amount, rows(1).transaction_date))
        Assert.All(rows, Sub(r) Assert.Equal(user.Id, r.author))
        ' Once confirmed, the imported expense lowers the account's balance.
        rows(1).outcome_is_confirmed = True
        BO.AccountTransactionBO.Update(ds)
        Assert.Equal(749.5D, BO.AccountBO.CalculateRestAmount(account.account_id, #3/31/2024#))
        Assert.Contains("Импорт из 1С успешно закончен.", File.ReadAllText(importer.LogFileName))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _infobase.Dispose()
        _database.Dispose()
    End Sub
End Class
