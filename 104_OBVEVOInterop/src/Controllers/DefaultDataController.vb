' Builds a procedure's default account rows inside an AccountDS. AddNewAccount adds one account
' whose flags and name follow from its accounting group, together with a zero opening-balance
' transaction, and GetAccountNameByType supplies the display name.
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain
Imports GARTARO.Domain

Namespace OBVEVO.Interop.Controllers
    Public Class DefaultDataController

        ''' <summary>
        ''' Only adds rows to accountDS; nothing is written to the database here. Each call creates
        ''' a new account_id and links its opening transaction to it.
        ''' </summary>
        Public Shared Sub AddNewAccount(ByVal accountDS As AccountDS, ByVal manProcId As Guid, ByVal accountType As AccountingGroupsEnum)
            Dim account As AccountDS.AccountRow = AccountBO.NewAccountRow(accountDS)
            account.account_id = Guid.NewGuid()
            account.manproc_id = manProcId
            ' Only the manager's own funds stay out of the report, and only DebtorsFounds (the main account) is marked
            ' as main.
            account.inreport = (accountType <> AccountingGroupsEnum.OwnFoundsAU)
            account.is_main = (accountType = AccountingGroupsEnum.DebtorsFounds)
            account.account_name = GetAccountNameByType(accountType)
            ' Stores the enum's integer value.
            account.account_group = CInt(accountType)
            account.is_show_in_accounting_summary = True
            accountDS.Account.AddAccountRow(account)

            ' Начальный баланс
            Dim row As AccountDS.AccountTransactionRow = _
                AccountTransactionBO.NewAccountTransactionRow(accountDS)
            ' The opening balance is always zero, and all three dates take the local current time.
            row.transaction_id = Guid.NewGuid()
            row.account_id = account.account_id
            row.amount = 0
            row.transaction_type = DBCommon.AccountTransactionType.BeginingBalance
            row.transaction_date = DateTime.Now
            row.payment_date = DateTime.Now
            row.date_created = DateTime.Now
            accountDS.AccountTransaction.AddAccountTransactionRow(row)
        End Sub

        ''' <summary>
        ''' Groups not listed get an empty name.
        ''' </summary>
        Public Shared Function GetAccountNameByType(ByVal accountType As AccountingGroupsEnum) As String
            Select Case accountType
                Case AccountingGroupsEnum.OwnFoundsAU
                    Return "Собственные средства АУ"
                Case AccountingGroupsEnum.DebtorsFounds
                    Return "Основной"
                Case AccountingGroupsEnum.Cashbox
                    Return "Касса"
                Case AccountingGroupsEnum.Mortgage
                    Return "Залоговый"
                Case AccountingGroupsEnum.Makings
                    Return "Задатки"
                Case Else
                    Return String.Empty
            End Select
        End Function


    End Class
End Namespace
