Imports GARTARO.Domain
Imports GARTARO.Settings

Namespace BO

    ''' <summary>An expense the data exchange added for an EFRSB message: its date and sum.</summary>
    Public Class OutcomeAddedEventArgs
        Inherits EventArgs

        Public Sub New(ByVal paymentDate As Date, ByVal sum As Decimal)
            Me.PaymentDate = paymentDate
            Me.Sum = sum
        End Sub

        Public ReadOnly Property PaymentDate As Date
        Public ReadOnly Property Sum As Decimal
    End Class

    ''' <summary>An EFRSB message number that already has an expense, and the debtor it is booked to.</summary>
    Public Class FedresursMsgNumberAccountTransactionInfo
        Public Property FedresursMessageNum As Long
        Public Property DebtorName As String
    End Class

    ''' <summary>
    ''' The data exchange's expenses for the publications of a procedure's EFRSB messages: one
    ''' expense a message published since 16.09.2019 whose number has none yet (AccountTransaction.
    ''' fedresurs_message_num, of any debtor), priced by the settings' cost at the publication date
    ''' (a citizen's or a company's). Paid from the manager's own funds, or from the debtor's funds
    ''' through the debtor's account of type 1. All are written in one transaction.
    ''' </summary>
    Public Class ElrolorOutcomesBO

        Private Shared ReadOnly StartDate As New Date(2019, 9, 16)

        Public Event AddedOutcome(ByVal sender As Object, ByVal e As OutcomeAddedEventArgs)
        Public Event SkippedDublicateOutcome(ByVal info As FedresursMsgNumberAccountTransactionInfo)

        ''' <summary>Adds the expenses and returns how many were added.</summary>
        Public Function AddOutcomesOnElrolorMessages(ByVal manProcId As Guid, ByVal isDeptorPayer As Boolean, ByVal userId As Guid, ByVal isConfirmed As Boolean) As Integer
            Dim debtors As DeptorDS = DeptorBO.GetByManprocId(manProcId)
            If debtors.Deptor.Count = 0 Then Return 0
            Dim debtor As DeptorDS.DeptorRow = debtors.Deptor(0)
            Dim group As AccountingGroupsEnum = If(isDeptorPayer, AccountingGroupsEnum.DebtorsFounds, AccountingGroupsEnum.OwnFoundsAU)
            Dim accounts As AccountDS = AccountBO.GetByGroupAndManprocId(manProcId, group)
            If accounts.Account.Count = 0 Then Throw New InvalidOperationException(group.ToString())
            Dim debtorAccountId As Guid = Guid.Empty
            If isDeptorPayer Then
                Dim debtorAccounts As DeptorAccountDS = DeptorAccountBO.GetByDeptorIdAndAccountType(debtor.deptor_id, 1)
                If debtorAccounts.DeptorAccount.Count = 0 Then Throw New InvalidOperationException(NameOf(DeptorAccountDS))
                debtorAccountId = debtorAccounts.DeptorAccount(0).deptor_account_id
            End If
            Dim physical As Boolean = DeptorBO.IsPhysical(debtor)
            Dim added As Integer = 0
            Dim transaction As IDbTransaction = DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted)
            Try
                Dim query As New BOQuery(transaction)
                Dim messages As New DataTable()
                query.Fill(messages, "SELECT message_number, publish_date FROM ElrolorMessages WHERE debtor_id = @p0 AND publish_date >= @p1 ORDER BY message_id", debtor.deptor_id, StartDate)
                Dim booked As New DataTable()
                query.Fill(booked, "SELECT T.fedresurs_message_num, MP.deptor_id FROM AccountTransaction T JOIN Account A ON A.account_id = T.account_id " &
                                   "JOIN ManagerProcedure MP ON MP.manproc_id = A.manproc_id WHERE T.fedresurs_message_num IS NOT NULL")
                Dim bookedDebtors As New Dictionary(Of Long, Guid)()
                For Each row As DataRow In booked.Rows
                    Dim bookedNumber As Long
                    If Long.TryParse(CStr(row(0)).Trim(), bookedNumber) AndAlso Not bookedDebtors.ContainsKey(bookedNumber) Then bookedDebtors.Add(bookedNumber, CType(row(1), Guid))
                Next
                For Each message As DataRow In messages.Rows
                    Dim number As Long
                    If message.IsNull(0) OrElse Not Long.TryParse(CStr(message(0)).Trim(), number) Then Continue For
                    If bookedDebtors.ContainsKey(number) Then
                        Dim owners As DeptorDS = DeptorBO.GetById(bookedDebtors(number))
                        RaiseEvent SkippedDublicateOutcome(New FedresursMsgNumberAccountTransactionInfo() With {
                            .FedresursMessageNum = number, .DebtorName = If(owners.Deptor.Count = 0, String.Empty, DeptorBO.GetShortDebtorName(owners.Deptor(0)))})
                        Continue For
                    End If
                    Dim published As Date = CDate(message(1)).Date
                    Dim cost As GARTARO.Settings.Model.ElrolorPairCost = CType(CommonSettings.AMASettings, GARTARO.Settings.Interfaces.IAMAPSettings).ElrolorOutcomesCost(published)
                    Dim sum As Decimal = If(cost Is Nothing, 0D, If(physical, cost.PersonCost, cost.CompanyCost))
                    Dim ds As New AccountDS()
                    Dim outcome As AccountDS.AccountTransactionRow = AccountTransactionBO.NewAccountTransactionRow(ds)
                    outcome.account_id = accounts.Account(0).account_id
                    If isDeptorPayer Then outcome.deptor_account_id = debtorAccountId
                    outcome.transaction_type = DBCommon.AccountingTypeEnum.Outcome
                    outcome.amount = -sum
                    outcome.payment_date = published
                    outcome.transaction_date = published
                    outcome.is_outcome_on_procedure = True
                    outcome.outcome_is_confirmed = isConfirmed
                    outcome.author = userId
                    outcome.fedresurs_message_num = number.ToString()
                    outcome.payment_basing = Description(number, published)
                    ds.AccountTransaction.AddAccountTransactionRow(outcome)
                    AccountTransactionBO.Update(ds, transaction)
                    bookedDebtors.Add(number, debtor.deptor_id)
                    added += 1
                    RaiseEvent AddedOutcome(Me, New OutcomeAddedEventArgs(published, sum))
                Next
                transaction.Commit()
            Catch
                If transaction.Connection IsNot Nothing AndAlso transaction.Connection.State <> ConnectionState.Closed Then transaction.Rollback()
                Throw
            End Try
            Return added
        End Function

        ''' <summary>The message's number and publication day (day, ru-RU month name in the genitive).</summary>
        Private Shared Function Description(ByVal number As Long, ByVal published As Date) As String
            Dim month As String = New Globalization.CultureInfo("ru-RU").DateTimeFormat.MonthGenitiveNames(published.Month - 1)
            Return String.Join(" ", published.Day, month, number)
        End Function

    End Class

End Namespace
