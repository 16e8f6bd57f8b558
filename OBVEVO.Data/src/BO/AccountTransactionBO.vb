Imports GARTARO.Domain
Imports OBVEVO.Data.AccountDSTableAdapters
Imports OBVEVO.Data.InternalDSTableAdapters

Namespace BO

    ''' <summary>
    ''' The money operations of the procedures' accounts (AccountTransaction): incomes (positive
    ''' amounts), expenses (negative), transfers (two legs of opposite sign sharing merge_id),
    ''' corrections and the opening balances; the accounting views and balances made of them.
    ''' </summary>
    Public NotInheritable Class AccountTransactionBO

        ''' <summary>The kinds of operation the expense reports tell apart (transaction_type).</summary>
        Public Enum AccountTransactionType
            ''' <summary>A correction of the balance: positive adds, negative takes away.</summary>
            BalanceHolding = DBCommon.AccountingTypeEnum.Correction
        End Enum

        ''' <summary>The kinds of operation the database updates write (transaction_type).</summary>
        Public Enum AccountTransactionTypes
            ''' <summary>The opening balance an account gets when it is made.</summary>
            Initial = DBCommon.AccountingTypeEnum.Zero
        End Enum

        Private Const Income As Integer = DBCommon.AccountingTypeEnum.Income
        Private Const Outcome As Integer = DBCommon.AccountingTypeEnum.Outcome
        Private Const Transfer As Integer = DBCommon.AccountingTypeEnum.Transfer
        Private Const Initial As Integer = DBCommon.AccountingTypeEnum.Zero

        ''' <summary>The category of the payments of the living wage to a citizen debtor.</summary>
        Private Const LivingWageCategory As String = "Выплата прожиточного минимума"

        Private Sub New()
        End Sub

        Private Shared Function Adapter(Optional ByVal transaction As IDbTransaction = Nothing) As AccountTransactionTableAdapter
            Return New AccountTransactionTableAdapter() With {.Transaction = transaction}
        End Function

        Private Shared Function Read(ByVal fill As Func(Of AccountTransactionTableAdapter, AccountDS.AccountTransactionDataTable, Integer), Optional ByVal transaction As IDbTransaction = Nothing) As AccountDS
            Dim result As New AccountDS()
            fill(Adapter(transaction), result.AccountTransaction)
            Return result
        End Function

        ''' <summary>
        ''' Whether an operation counts in a balance: incomes, corrections and opening balances
        ''' always; expenses and transfers once confirmed.
        ''' </summary>
        Friend Shared Function Counts(ByVal transactionType As Integer, ByVal confirmed As Boolean) As Boolean
            Return confirmed OrElse (transactionType <> Outcome AndAlso transactionType <> Transfer)
        End Function

        ''' <summary>A new operation row of the data set (not yet added): new id, made now, not confirmed.</summary>
        Public Shared Function NewAccountTransactionRow(ByVal ds As AccountDS) As AccountDS.AccountTransactionRow
            Dim row As AccountDS.AccountTransactionRow = ds.AccountTransaction.NewAccountTransactionRow()
            row.transaction_id = Guid.NewGuid()
            row.date_created = Date.Now
            row.transaction_date = Date.Today
            row.outcome_is_confirmed = False
            row.has_pinned_file = False
            Return row
        End Function

        ''' <summary>Writes the changed operations (added, changed, deleted rows).</summary>
        Public Shared Sub Update(ByVal ds As AccountDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Adapter(transaction).Update(ds.AccountTransaction)
        End Sub

        Public Shared Sub UpdateAll(ByVal ds As AccountDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Adapter(transaction).Update(ds.AccountTransaction)
        End Sub

        Public Shared Sub Delete(ByVal transactionIds As IEnumerable(Of Guid), Optional ByVal transaction As IDbTransaction = Nothing)
            Dim adapter As AccountTransactionTableAdapter = AccountTransactionBO.Adapter(transaction)
            For Each id As Guid In transactionIds
                adapter.DeleteById(id)
            Next
        End Sub

        ''' <summary>An operation; for a transfer also its other leg (second row).</summary>
        Public Shared Function GetById(ByVal transactionId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As AccountDS
            Return Read(Function(a, t) a.FillById(t, transactionId), transaction)
        End Function

        Public Shared Function GetByAccountId(ByVal accountId As Guid) As AccountDS
            Return Read(Function(a, t) a.FillByAccountId(t, accountId))
        End Function

        ''' <summary>Whether an account has operations other than its opening balance.</summary>
        Public Shared Function CheckAccountTransactionsByAccountId(ByVal accountId As Guid) As Boolean
            Return Adapter().CountByAccountId(accountId, Initial) > 0
        End Function

        ''' <summary>The operations of the sale of an estate item.</summary>
        Public Shared Function GetRecordForItemId(ByVal itemId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As AccountDS
            Return Read(Function(a, t) a.FillByLink(t, "sale_item_id", itemId), transaction)
        End Function

        ''' <summary>The operations of the sale of a receivable.</summary>
        Public Shared Function GetRecordForDebtoDebtId(ByVal debtorDebtId As Guid) As AccountDS
            Return Read(Function(a, t) a.FillByLink(t, "sale_debtor_debt_id", debtorDebtId))
        End Function

        ''' <summary>The payments of a current (post-petition) claim.</summary>
        Public Shared Function GetByCurrentClaimId(ByVal claimId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As AccountDS
            Return Read(Function(a, t) a.FillByLink(t, "cur_claim_id", claimId), transaction)
        End Function

        ''' <summary>The repayments of a receivable: incomes tied to it, those of its exact sum or the others.</summary>
        Public Shared Function GetAllIncomeTransactionByDebtorDebtId(ByVal debtorDebtId As Guid, ByVal isDebtExact As Boolean) As AccountDS
            Dim result As AccountDS = Read(Function(a, t) a.FillByLink(t, "debtor_debt_id", debtorDebtId))
            For Each row As AccountDS.AccountTransactionRow In result.AccountTransaction.ToList()
                If row.Istransaction_typeNull() OrElse row.transaction_type <> Income OrElse (Not row.Isis_debt_exactNull() AndAlso row.is_debt_exact) <> isDebtExact Then result.AccountTransaction.RemoveAccountTransactionRow(row)
            Next
            Return result
        End Function

        Public Shared Function GetByManprocIdTransactionType(ByVal manProcId As Guid, ByVal transactionType As DBCommon.AccountingTypeEnum) As AccountDS
            Return Read(Function(a, t) a.FillByManProcIdWhere(t, manProcId, "T.transaction_type = @p1", CInt(transactionType)))
        End Function

        ''' <summary>The operations of a kind with their documents, for the export of a procedure.</summary>
        Public Shared Function GetByManprocIdTransactionType2(ByVal manProcId As Guid, ByVal transactionType As DBCommon.AccountingTypeEnum) As AccountDS
            Return GetByManprocIdTransactionType(manProcId, transactionType)
        End Function

        Public Shared Function GetIncomeForManProcId(ByVal manProcId As Guid) As AccountDS
            Return GetByManprocIdTransactionType(manProcId, DBCommon.AccountingTypeEnum.Income)
        End Function

        ''' <summary>The incomes of the procedure not tied to another receivable: those free or tied to this one.</summary>
        Public Shared Function GetIncomeForManProcIdAndDebtorDebtId(ByVal manProcId As Guid, ByVal debtorDebtId As Guid) As AccountDS
            Return Read(Function(a, t) a.FillByManProcIdWhere(t, manProcId, "T.transaction_type = @p1 AND (T.debtor_debt_id IS NULL OR T.debtor_debt_id = @p2)", Income, debtorDebtId))
        End Function

        ''' <summary>The operations made in a period (transaction_date, both days included).</summary>
        Public Shared Function GetByManProcIdForPeriod(ByVal manProcId As Guid, ByVal fromDate As Date, ByVal tillDate As Date) As AccountDS
            Return Read(Function(a, t) a.FillByManProcIdWhere(t, manProcId, "T.transaction_date >= @p1 AND T.transaction_date < @p2", fromDate.Date, tillDate.Date.AddDays(1)))
        End Function

        ''' <summary>The opening balances of the procedure's accounts.</summary>
        Public Shared Function GetSystemAmountsByManprocId(ByVal manProcId As Guid) As AccountDS
            Return Read(Function(a, t) a.FillByManProcIdWhere(t, manProcId, "T.transaction_type = @p1", Initial))
        End Function

        ''' <summary>The payments of the living wage the procedure made to the debtor.</summary>
        Public Shared Function GetOutcomeForManProcIdLivingWage(ByVal manProcId As Guid) As AccountDS
            Return Read(Function(a, t) a.FillByManProcIdWhere(t, manProcId, "T.transaction_type = @p1 AND T.category = @p2", Outcome, LivingWageCategory))
        End Function

        ''' <summary>The payments of current claims (cur_claim_id set) other than opening balances (ids and confirmation).</summary>
        Public Shared Function GetIdsAndOutcomeIsConfirmedByManProcId(ByVal manProcId As Guid) As AccountDS
            Return Read(Function(a, t) a.FillByManProcIdWhere(t, manProcId, "T.transaction_type <> @p1 AND T.cur_claim_id IS NOT NULL", Initial))
        End Function

        Public Shared Sub UpdateHasPinnedFile(ByVal transactionId As Guid, ByVal hasPinnedFile As Boolean, Optional ByVal transaction As IDbTransaction = Nothing)
            Adapter(transaction).UpdateColumn("transaction_id", transactionId, "has_pinned_file", hasPinnedFile)
        End Sub

        ''' <summary>Takes the "has files" mark off all operations (before the file store is walked again).</summary>
        Public Shared Sub UpdateHasPinnedFileAllToFalse()
            Call New BOQuery().Run("UPDATE AccountTransaction SET has_pinned_file = @p0", False)
        End Sub

        ''' <summary>
        ''' The payment basis written when the user writes none: the document ("платёжное поручение
        ''' № 5 от 01.02.2024"), the kind of operation and the notes, each given part once.
        ''' </summary>
        Public Shared Function GetAutoBasingInfo(ByVal docnum As String, ByVal doctype As String, ByVal subcategory As String, ByVal notes As String, ByVal docDate As String, ByVal withoutNotes As Boolean) As String
            Dim document As String = (If(doctype, "").Trim() & If(String.IsNullOrWhiteSpace(docnum), "", " № " & docnum.Trim())).Trim()
            If document <> "" AndAlso Not String.IsNullOrWhiteSpace(docDate) Then document &= " от " & docDate.Trim()
            Dim parts As String() = {document, If(subcategory, "").Trim(), If(withoutNotes, "", If(notes, "").Trim())}
            Return String.Join(". ", parts.Where(Function(p) p <> ""))
        End Function

#Region "Accounting views (InternalDS)"

        ''' <summary>
        ''' Fills a view table with the operations of a procedure's account (all accounts for
        ''' Guid.Empty), newest first, and gives AccountingAll rows their running balance: each
        ''' row's balance is that of its account up to it, so the first row holds the balance.
        ''' </summary>
        Private Shared Function ReadView(ByVal table As DataTable, ByVal manProcId As Guid, ByVal accountId As Guid, ByVal condition As String, ByVal filterWhere As String,
                                         ByVal filterParams As IList, ByVal connection As IDbConnection, ByVal ParamArray values As Object()) As InternalDS
            Dim adapter As New AccountingTableAdapter() With {.Connection = connection}
            Dim fullCondition As String = AccountingTableAdapter.OfAccount & If(String.IsNullOrEmpty(condition), "", " AND " & condition) &
                " ORDER BY AccountTransaction.payment_date DESC, AccountTransaction.transaction_date DESC"
            If String.IsNullOrWhiteSpace(filterWhere) Then
                adapter.FillByAccount(table, manProcId, accountId, condition, values)
            Else
                FillFiltered(adapter, table, AccountingTableAdapter.SelectText, filterWhere, filterParams, fullCondition, {CObj(manProcId), CObj(accountId)}.Concat(values).ToArray())
            End If
            Dim all As InternalDS.AccountingAllDataTable = TryCast(table, InternalDS.AccountingAllDataTable)
            If all IsNot Nothing Then
                Dim balance As Decimal = 0D
                For i As Integer = all.Count - 1 To 0 Step -1
                    Dim row As InternalDS.AccountingAllRow = all(i)
                    If Not row.IsamountNull() AndAlso Counts(If(row.Istransaction_typeNull(), 0, row.transaction_type), Not row.Isoutcome_is_confirmedNull() AndAlso row.outcome_is_confirmed) Then balance += row.amount
                    row.balance = balance
                Next
                all.AcceptChanges()
            End If
            Return DirectCast(table.DataSet, InternalDS)
        End Function

        ''' <summary>All operations of a procedure's account (Guid.Empty: of all its accounts), with the opening balances or without.</summary>
        Public Shared Function GetAll(ByVal manProcId As Guid, ByVal accountId As Guid, ByVal withInitial As Boolean, Optional ByVal connection As IDbConnection = Nothing) As InternalDS
            Return ReadView(New InternalDS().AccountingAll, manProcId, accountId, "(@p2 OR AccountTransaction.transaction_type <> @p3)", Nothing, Nothing, connection, withInitial, Initial)
        End Function

        ''' <summary>The operations of the accounting register that the user's filter finds.</summary>
        Public Shared Function GetByFilter(ByVal manProcId As Guid, ByVal accountId As Guid, ByVal filterWhere As String, ByVal filterParams As IList, ByVal withInitial As Boolean) As InternalDS
            Return ReadView(New InternalDS().AccountingAll, manProcId, accountId, "(@p2 OR AccountTransaction.transaction_type <> @p3)", filterWhere, filterParams, Nothing, withInitial, Initial)
        End Function

        ''' <summary>The incomes of an account (Guid.Empty: of all accounts), through the user's filter when one is given.</summary>
        Public Shared Function GetIncome(ByVal manProcId As Guid, ByVal accountId As Guid, ByVal filterWhere As String, ByVal filterParams As IList) As InternalDS
            Return ReadView(New InternalDS().AccountingIncome, manProcId, accountId, "AccountTransaction.transaction_type = @p2", filterWhere, filterParams, Nothing, Income)
        End Function

        ''' <summary>The expenses of an account (Guid.Empty: of all accounts), through the user's filter when one is given.</summary>
        Public Shared Function GetOutcome(ByVal manProcId As Guid, ByVal accountId As Guid, ByVal filterWhere As String, ByVal filterParams As IList) As InternalDS
            Return ReadView(New InternalDS().AccountingOutcome, manProcId, accountId, "AccountTransaction.transaction_type = @p2", filterWhere, filterParams, Nothing, Outcome)
        End Function

        ''' <summary>The expenses of the procedure, for its report of current expenses.</summary>
        Public Shared Function GetTransactionOnProcedure(ByVal connection As IDbConnection, ByVal manProcId As Guid) As InternalDS
            Return ReadView(New InternalDS().AccountingOutcome, manProcId, Guid.Empty, "AccountTransaction.transaction_type = @p2", Nothing, Nothing, connection, Outcome)
        End Function

        ''' <summary>The incomes of an account and the confirmed transfers it received.</summary>
        Public Shared Function GetIncomesTransferIsConfirmed(ByVal manProcId As Guid, ByVal accountId As Guid) As InternalDS
            Return ReadView(New InternalDS().AccountingAll, manProcId, accountId,
                "(AccountTransaction.transaction_type = @p2 OR (AccountTransaction.transaction_type = @p3 AND AccountTransaction.amount > 0 AND AccountTransaction.outcome_is_confirmed = TRUE))",
                Nothing, Nothing, Nothing, Income, Transfer)
        End Function

        ''' <summary>
        ''' The accounting summary of the chosen accounts: incomes and transfers, expenses
        ''' (confirmed ones, or all), in the chosen period, newest first, the first 50 when asked.
        ''' </summary>
        Public Shared Function GetAccountSummary(ByVal manProcId As Guid, ByVal accountIds As IEnumerable(Of Guid), ByVal settings As AccountSummarySettings) As InternalDS
            Dim result As New InternalDS()
            ReadView(result.AccountingSummary, manProcId, Guid.Empty, Nothing, Nothing, Nothing, Nothing)
            Dim chosen As New HashSet(Of Guid)(accountIds)
            Dim kept As Integer = 0
            For Each row As DataRow In result.AccountingSummary.Rows.Cast(Of DataRow)().ToList()
                Dim type As Integer = If(row.IsNull("transaction_type"), 0, CInt(row("transaction_type")))
                Dim confirmed As Boolean = Not row.IsNull("outcome_is_confirmed") AndAlso CBool(row("outcome_is_confirmed"))
                Dim day As Date = If(row.IsNull("payment_date"), If(row.IsNull("transaction_date"), Date.MinValue, CDate(row("transaction_date"))), CDate(row("payment_date"))).Date
                Dim show As Boolean = chosen.Contains(DirectCast(row("account_id"), Guid)) AndAlso type <> Initial AndAlso
                    If(type = Outcome, settings.ShowOutcomes AndAlso (confirmed OrElse settings.ShowUnacceptedOutcomes), settings.ShowIncomes) AndAlso
                    (settings.ShowForAllTime OrElse ((Not settings.DateBegin.HasValue OrElse day >= settings.DateBegin.Value.Date) AndAlso day <= settings.DateEnd.Date)) AndAlso
                    (Not settings.ShowFirst50Rows OrElse kept < 50)
                If show Then kept += 1 Else row.Delete()
            Next
            result.AccountingSummary.AcceptChanges()
            Return result
        End Function

        ''' <summary>The balance lines of the report: incomes, confirmed expenses and the rest ("Остаток").</summary>
        Public Shared Function GetBalanceGridTableData(ByVal manProcId As Guid) As BalanceGridDS
            Dim all As InternalDS.AccountingAllDataTable = GetAll(manProcId, Guid.Empty, True).AccountingAll
            Dim counted As List(Of InternalDS.AccountingAllRow) = all.Where(Function(r) Not r.IsamountNull() AndAlso Counts(r.transaction_type, Not r.Isoutcome_is_confirmedNull() AndAlso r.outcome_is_confirmed)).ToList()
            Dim result As New BalanceGridDS()
            result.BalanceGridData.AddBalanceGridDataRow("Поступления", counted.Where(Function(r) r.transaction_type = Income).Sum(Function(r) r.amount))
            result.BalanceGridData.AddBalanceGridDataRow("Расходы", -counted.Where(Function(r) r.transaction_type = Outcome).Sum(Function(r) r.amount))
            result.BalanceGridData.AddBalanceGridDataRow("Остаток", If(all.Count = 0, 0D, all(0).balance))
            Return result
        End Function

#End Region

#Region "Sale of estate"

        ''' <summary>The account an operation of the sale goes to: the given one, else the procedure's main account.</summary>
        Private Shared Function SaleAccount(ByVal manProcId As Guid, ByVal accountId As Guid, ByVal group As AccountingGroupsEnum) As Guid
            Dim accounts As AccountDS = AccountBO.GetAll(manProcId)
            If group = AccountingGroupsEnum.DebtorsFounds AndAlso accounts.Account.Any(Function(a) a.account_id = accountId) Then Return accountId
            Dim found As AccountDS.AccountRow = accounts.Account.FirstOrDefault(Function(a) Not a.Isaccount_groupNull() AndAlso a.account_group = group)
            Return If(found Is Nothing, accountId, found.account_id)
        End Function

        ''' <summary>
        ''' A new (not yet saved) income from the sale of an estate item, on the given account or
        ''' the procedure's main one; the editor the caller opens saves it.
        ''' </summary>
        Public Shared Function CreateNewIncomeForSaleObject(ByVal manProcId As Guid, ByVal accountId As Guid, ByVal amount As Decimal, ByVal payer As String, ByVal itemId As Guid,
                                                            ByVal doAfterSave As Boolean, ByVal isPosted As Boolean) As AccountDS
            Dim result As New AccountDS()
            Dim row As AccountDS.AccountTransactionRow = NewAccountTransactionRow(result)
            row.account_id = SaleAccount(manProcId, accountId, AccountingGroupsEnum.DebtorsFounds)
            row.transaction_type = Income
            row.amount = amount
            row.payer = payer
            row.payment_date = Date.Today
            If itemId <> Guid.Empty Then row.sale_item_id = itemId
            row.income_is_confirmed = isPosted
            result.AccountTransaction.AddAccountTransactionRow(row)
            Return result
        End Function

        ''' <summary>
        ''' A new (not yet saved) transfer of the deposit paid for an estate item from the
        ''' deposits account to the main one: two legs sharing merge_id, the outgoing one first.
        ''' </summary>
        Public Shared Function CreateNewTransferForSaleObject(ByVal manProcId As Guid, ByVal accountId As Guid, ByVal amount As Decimal, ByVal itemId As Guid,
                                                              ByVal doAfterSave As Boolean, ByVal details As String, ByVal isPosted As Boolean) As AccountDS
            Dim result As New AccountDS()
            Dim mergeId As Guid = Guid.NewGuid()
            Dim legs As New List(Of KeyValuePair(Of Guid, Decimal)) From {
                New KeyValuePair(Of Guid, Decimal)(SaleAccount(manProcId, accountId, AccountingGroupsEnum.Makings), -amount),
                New KeyValuePair(Of Guid, Decimal)(SaleAccount(manProcId, accountId, AccountingGroupsEnum.DebtorsFounds), amount)}
            For Each leg As KeyValuePair(Of Guid, Decimal) In legs
                Dim row As AccountDS.AccountTransactionRow = NewAccountTransactionRow(result)
                row.account_id = leg.Key
                row.transaction_type = Transfer
                row.amount = leg.Value
                row.merge_id = mergeId
                row.payment_date = Date.Today
                row.notes = "Перенос задатка" & If(details, "")
                If itemId <> Guid.Empty Then row.sale_item_id = itemId
                row.outcome_is_confirmed = isPosted
                result.AccountTransaction.AddAccountTransactionRow(row)
            Next
            Return result
        End Function

#End Region

#Region "Budget calculators"

        ''' <summary>
        ''' The sum of a procedure's operations of a kind paid up to a day (the confirmed ones for
        ''' expenses), of the given categories (AccountCategory ids; none: all), as a positive sum.
        ''' </summary>
        Private Shared Function SumAtDate(ByVal manProcId As Guid, ByVal transactionType As Integer, ByVal atDate As Date, ByVal categoryIds As IEnumerable(Of Guid)) As Decimal
            Dim names As HashSet(Of String) = Nothing
            If categoryIds IsNot Nothing Then
                names = New HashSet(Of String)(categoryIds.SelectMany(Function(id) AccountCategoryBO.GetById(id).AccountCategory.Select(Function(c) c.category_name)))
            End If
            Dim rows = Read(Function(a, t) a.FillByManProcIdWhere(t, manProcId, "T.transaction_type = @p1 AND COALESCE(T.payment_date, T.transaction_date) <= @p2", transactionType, atDate.Date.AddDays(1).AddTicks(-1))).AccountTransaction
            Return Math.Abs(rows.Where(Function(r) Not r.IsamountNull() AndAlso Counts(transactionType, Not r.Isoutcome_is_confirmedNull() AndAlso r.outcome_is_confirmed) AndAlso
                (names Is Nothing OrElse (Not r.IscategoryNull() AndAlso names.Contains(r.category)))).Sum(Function(r) r.amount))
        End Function

        ''' <summary>The procedure's incomes as the budget counts them.</summary>
        Public Class IncomeCalculator
            Private ReadOnly _manProcId As Guid

            Public Sub New(ByVal manProcId As Guid)
                _manProcId = manProcId
            End Sub

            Public Function CalcTotalAtDate(ByVal atDate As Date, ByVal categoryIds As Guid()) As Decimal
                Return SumAtDate(_manProcId, Income, atDate, categoryIds)
            End Function

            Public Function CalcTotalAtDateForCategory(ByVal atDate As Date, ByVal categoryId As Guid) As Decimal
                Return SumAtDate(_manProcId, Income, atDate, {categoryId})
            End Function
        End Class

        ''' <summary>The procedure's expenses as the budget and the inventory of expenses count them.</summary>
        Public Class OutcomeCalculator
            Private ReadOnly _manProcId As Guid

            Public Sub New(ByVal manProcId As Guid)
                _manProcId = manProcId
            End Sub

            Public Function CalcTotalAtDate(ByVal atDate As Date, ByVal categoryIds As Guid()) As Decimal
                Return SumAtDate(_manProcId, Outcome, atDate, categoryIds)
            End Function

            Public Function CalcTotalAtDateForCategory(ByVal atDate As Date, ByVal categoryId As Guid) As Decimal
                Return SumAtDate(_manProcId, Outcome, atDate, {categoryId})
            End Function

            ''' <summary>All expenses of the procedure.</summary>
            Public Function GetAll() As InternalDS.AccountingOutcomeDataTable
                Return GetOutcome(_manProcId, Guid.Empty, Nothing, Nothing).AccountingOutcome
            End Function
        End Class

#End Region

    End Class

End Namespace
