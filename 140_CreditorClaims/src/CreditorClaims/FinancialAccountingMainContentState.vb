' Holds the view state of the accounting summary screen. It loads the system transaction amounts
' for the current AMAState.ManProcId, works out the period bounds from the user's filter settings
' and the operation dates, and builds two balance rows with per-account totals: confirmed-only and
' all. BalanceDataSource builds these rows lazily in a fixed order because the sums filter by
' PeriodEnd, and PeriodEnd can depend on the computed last operation date. DS_AccountingSummary
' separately fetches the summary table for the listed accounts with the same filter settings,
' which are read lazily from the user's stored JSON. ClearDataSource drops the cached data so that
' the next access rebuilds it.
Imports OBVEVO.Common.CS.Utils
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.DBCommon
Imports GARTARO.Domain
Imports GARTARO.Data.CS.Account.Model

Namespace CreditorClaims
    Public Class AccountingSummaryView
        Inherits AccountingViewState

        ''' <summary>
        ''' Starts at Date.MinValue and Date.MaxValue. FillFirstLastDates replaces both only when at
        ''' least one transaction was loaded.
        ''' </summary>
        Private _FirstOperationDate As Date = Nothing
        Private _LastOperationDate As Date = Date.MaxValue

        Private _Summs As List(Of SummaryTransaction)

        Private _RowsSource As List(Of BalanceRow)

        Private _AccountsFilterSettings As AccountSummarySettings

        Private FDataSource As InternalDS

        Public Sub New(ByVal view As OBVEVO.UIBase.IView)
            MyBase.New(view)
        End Sub

        Public Overrides ReadOnly Property DataSource() As System.Data.DataTable
            Get
                ' Reading DS_AccountingSummary triggers the lazy load of the summary data.
                Return CType(DS_AccountingSummary.AccountingSummary, Global.System.Data.DataTable)
            End Get
        End Property

        Public ReadOnly Property FirstOperationDate As Date
            Get
                Return _FirstOperationDate.Date
            End Get
        End Property

        Public ReadOnly Property LastOperationDate As Date
            Get
                Return _LastOperationDate.Date
            End Get
        End Property

        Public ReadOnly Property MaxOperationDate As Date
            Get
                ' For a dated filter, this returns the later of the filter end date and the last
                ' operation date. If the filter ends ten days after the last operation date, the
                ' filter end is returned.
                If (AccountsFilterSettings.ShowForAllTime = False AndAlso AccountsFilterSettings.DateEnd.Date > LastOperationDate) Then
                    Return AccountsFilterSettings.DateEnd.Date
                Else
                    Return LastOperationDate
                End If
            End Get
        End Property

        Public ReadOnly Property PeriodBegin As Date
            Get
                If Not AccountsFilterSettings.ShowForAllTime Then
                    If AccountsFilterSettings.DateBegin.HasValue Then
                        Return AccountsFilterSettings.DateBegin.Value
                    Else
                        ' When no begin date is set, the period starts at the first operation date
                        ' but never after PeriodEnd. A filter ending before the first operation
                        ' gives a zero-length period at PeriodEnd.
                        If FirstOperationDate < PeriodEnd Then
                            Return FirstOperationDate
                        Else
                            Return PeriodEnd
                        End If
                    End If
                Else
                    Return FirstOperationDate
                End If
            End Get
        End Property

        Public ReadOnly Property PeriodEnd As Date
            Get
                If Not AccountsFilterSettings.ShowForAllTime Then
                    ' This date is not truncated here. GetAccountsFilterSettings truncates it only
                    ' for settings loaded from the stored JSON.
                    Return AccountsFilterSettings.DateEnd

                Else
                    Return LastOperationDate
                End If
            End Get
        End Property

        Public ReadOnly Property BalanceDataSource() As IList(Of BalanceRow)
            Get
                ' The order of the steps matters. The sums need the two rows to exist and need
                ' PeriodEnd, which for all-time filters comes from the dates computed just before.
                If _RowsSource Is Nothing Then
                    Fillsumms()
                    AddAccountsToRowsSource()
                    FillFirstLastDates()
                    AddAccountsSummToRowsSource()
                End If

                Return _RowsSource
            End Get
        End Property

        Public Property AccountsFilterSettings As AccountSummarySettings
            Get
                ' Loaded from the user's record on first read. A value set through the setter
                ' replaces it until the object is discarded.
                If _AccountsFilterSettings Is Nothing Then
                    _AccountsFilterSettings = GetAccountsFilterSettings()
                End If

                Return _AccountsFilterSettings
            End Get
            Set(value As AccountSummarySettings)
                _AccountsFilterSettings = value
            End Set
        End Property

        Private Function HasAccounts(ByVal deptorId As Guid, ByVal accountType As AccountingTypeEnum) As Boolean
            ' True when the debtor has at least one account of the given type. The enum is passed
            ' as its integer value.
            Return DeptorAccountBO.GetByDeptorIdAndAccountType(deptorId, CInt(accountType)).DeptorAccount.Count > 0
        End Function


        Private Sub Fillsumms()
            ' Income rows take the income confirmation flag. Every other type, Transfer included,
            ' takes the outcome flag.
            Dim operationsDS As AccountDS = AccountTransactionBO.GetSystemAmountsByManprocId(AMAState.ManProcId)

            _Summs = New List(Of SummaryTransaction)()

            For Each row As AccountDS.AccountTransactionRow In operationsDS.AccountTransaction
                Dim summItem As New SummaryTransaction

                summItem._transactionId = row.transaction_id
                summItem._accountId = row.account_id
                ' The time part is dropped so that the comparisons with PeriodEnd and the
                ' operation dates work on whole days.
                summItem._transactionDate = row.transaction_date.Date
                summItem._amount = row.amount
                summItem._transactionType = CType(row.transaction_type, AccountingTypeEnum)

                If summItem._transactionType = AccountingTypeEnum.Income Then
                    summItem.IsConfirmed = row.income_is_confirmed
                Else
                    summItem.IsConfirmed = row.outcome_is_confirmed
                End If

                _Summs.Add(summItem)
            Next
        End Sub

        Private Sub FillFirstLastDates()
            If _Summs IsNot Nothing AndAlso _Summs.Count > 0 Then
                Dim filterSettings As AccountSummarySettings = Me.AccountsFilterSettings

                ' Takes the first and last non-Zero transactions in the order the rows were
                ' returned, not by searching for the minimum or maximum date.
                Dim ts As SummaryTransaction = _Summs.Where(Function(sum) sum._transactionType <> AccountingTypeEnum.Zero) _
                                                       .FirstOrDefault

                If ts IsNot Nothing Then
                    _FirstOperationDate = ts._transactionDate.Date
                Else
                    _FirstOperationDate = Date.Now.Date
                End If

                ts = _Summs.Where(Function(sum) sum._transactionType <> AccountingTypeEnum.Zero).LastOrDefault

                If ts IsNot Nothing Then
                    _LastOperationDate = ts._transactionDate.Date

                    ' The last operation date is never earlier than today, so an all-time period
                    ' always extends to the current day.
                    If _LastOperationDate < Date.Now.Date Then
                        _LastOperationDate = Date.Now.Date
                    End If
                Else
                    _LastOperationDate = Date.Now.Date
                End If
            End If
        End Sub

        Private Sub AddAccountsToRowsSource()
            ' The two rows are read back by index in AddAccountsSummToRowsSource. The first row
            ' receives the confirmed-only totals and the second row receives all totals.
            _RowsSource = New List(Of BalanceRow)

            _RowsSource.Add(New BalanceRow With {.Name = "Остаток (подтвержденный документами)"})
            _RowsSource.Add(New BalanceRow With {.Name = "с учетом неподтвержденных операций"})
        End Sub

        Public Sub Refresh()
            ' The summary table is refetched only in the first-50-rows mode. The balance rows are
            ' always re-summed from the cached transactions, which are not reloaded here.
            If AccountsFilterSettings.ShowFirst50Rows Then
                FDataSource = GetAccountsSummary()
            End If

            AddAccountsSummToRowsSource()
        End Sub

        Private Sub AddAccountsSummToRowsSource()
            ' Does nothing until BalanceDataSource has created exactly the two rows. If _Summs is
            ' Nothing, the rows keep their previous totals.
            If _RowsSource IsNot Nothing AndAlso _RowsSource.Count = 2 Then
                Dim rowCurrent As BalanceRow = _RowsSource(0)
                Dim rowConf As BalanceRow = _RowsSource(1)
                Dim accountsSumm As Dictionary(Of Guid, Decimal)
                Dim accountsSummConf As Dictionary(Of Guid, Decimal)

                If _Summs IsNot Nothing Then
                    accountsSumm = New Dictionary(Of Guid, Decimal)()
                    accountsSummConf = New Dictionary(Of Guid, Decimal)()

                    ' Transactions dated after PeriodEnd are excluded. PeriodBegin is not applied,
                    ' so each total is the running balance up to the period end.
                    Dim filteredSumms = _Summs.Where(Function(item) item._transactionDate <= PeriodEnd)

                    For Each transaction As SummaryTransaction In filteredSumms
                        AddSumToDic(accountsSumm, transaction)

                        If transaction.IsConfirmed Then
                            AddSumToDic(accountsSummConf, transaction)
                        End If
                    Next

                    Dim accs As AccountDS = AccountBO.GetByGroupAndManprocId(AMAState.ManProcId, AccountingGroupsEnum.Makings, Nothing)
                    Dim acc As AccountDS.AccountRow = Nothing

                    If accs.Account.Any() Then
                        acc = accs.Account.First()
                    End If

                    ' The starting balances of the debtor's deposit (Makings) accounts go onto the first
                    ' deposit account group, only if that group already has a transaction up to PeriodEnd.
                    If acc IsNot Nothing Then
                        Dim startBalance = New Decimal(AccountGroupInfoHelper.GetBalanceSumByType(AMAState.ManProcId, GARTARO.Data.CS.ImportBankStatement.Model.AccountTypeEnum.Makings))

                        If (accountsSumm.ContainsKey(acc.account_id)) Then
                            accountsSumm(acc.account_id) += startBalance
                        End If

                        If (accountsSummConf.ContainsKey(acc.account_id)) Then
                            accountsSummConf(acc.account_id) += startBalance
                        End If
                    End If

                    ' The second row gets every transaction and the first row gets only the
                    ' confirmed ones. The names rowConf and rowCurrent do not match that order.
                    rowConf.AccountsSum = accountsSumm
                    rowCurrent.AccountsSum = accountsSummConf
                End If
            End If
        End Sub

        Private Sub AddSumToDic(ByVal accountsSumm As Dictionary(Of Guid, Decimal), transaction As SummaryTransaction)
            ' Amounts are added as stored, whatever their type. Two transactions of 100 and -30 on
            ' one account give 70.
            If Not accountsSumm.ContainsKey(transaction._accountId) Then
                accountsSumm.Add(transaction._accountId, 0)
            End If

            accountsSumm(transaction._accountId) += transaction._amount
        End Sub

        Public Property DS_AccountingSummary() As InternalDS
            Get
                ' Runs CheckFirstLoading before every read, even when the data is already cached.
                CheckFirstLoading()

                If FDataSource Is Nothing Then
                    FDataSource = GetAccountsSummary()
                End If

                Return FDataSource
            End Get
            Set(ByVal value As InternalDS)
                FDataSource = value
            End Set
        End Property

        Private Function GetAccountsSummary() As InternalDS
            Dim accountsSummaryFilterSettings As AccountSummarySettings = Me.AccountsFilterSettings.Clone()

            ' UseShowAllSettings replaces the whole filter with the show-all settings. When not in
            ' first-50-rows mode, the date limits are switched off by forcing ShowForAllTime.
            If accountsSummaryFilterSettings.UseShowAllSettings Then
                accountsSummaryFilterSettings = AccountSummarySettings.GetShowAllRowsSettings()
            End If

            If Not accountsSummaryFilterSettings.ShowFirst50Rows Then
                accountsSummaryFilterSettings.ShowForAllTime = True

            End If

            ' Only accounts flagged for the accounting summary are passed to the summary query.
            Dim accounts As AccountDS.AccountDataTable = OBVEVO.Data.BO.AccountBO.GetAccountsByManProcIdAndShowInAccountingSummary(AMAState.ManProcId, True, Nothing).Account
            Dim accountids = accounts.Select(Function(acc As AccountDS.AccountRow) acc.account_id)

            Return OBVEVO.Data.BO.AccountTransactionBO.GetAccountSummary(AMAState.ManProcId, accountids, accountsSummaryFilterSettings)
        End Function

        Public Overrides Sub ClearDataSource()
            ' The filter settings are kept. Only the loaded data is reset, so the rows and dates
            ' are recomputed on the next access.
            FDataSource = Nothing
            _RowsSource = Nothing
            _Summs = Nothing
        End Sub

        Private Function GetAccountsFilterSettings() As AccountSummarySettings
            Dim result As AccountSummarySettings = Nothing
            Dim controlADS As UserDS = UserBO.GetById(WorkspaceState.CurrentUser.Id)

            If controlADS.User.Count > 0 Then
                Dim row As UserDS.UserRow = controlADS.User(0)

                If Not row.Isaccount_summary_settingsNull AndAlso
                   Not String.IsNullOrEmpty(row.account_summary_settings) Then
                    result = Newtonsoft.Json.JsonConvert.DeserializeObject(Of AccountSummarySettings)(row.account_summary_settings)

                    ' Stored dates are cut to midnight so that they compare by day with the
                    ' truncated transaction dates.
                    If result.DateBegin IsNot Nothing Then
                        result.DateBegin = result.DateBegin.Value.Date
                    End If

                    result.DateEnd = result.DateEnd.Date
                End If
            End If

            ' With no stored settings, every operation type is shown, over all time, in
            ' first-50-rows mode.
            If result Is Nothing Then
                result = New AccountSummarySettings()
                result.ShowIncomes = True
                result.ShowOutcomes = True
                result.ShowOutcomesOnBankCommision = True
                result.ShowPaymentsWithoutBankCommision = True
                result.ShowUnacceptedOutcomes = True
                result.ShowForAllTime = True
                result.ShowFirst50Rows = True
            End If

            Return result
        End Function

#Region "Фильтры"

        Public Overrides ReadOnly Property IndexColumnName() As System.String
            Get
                Return "transaction_id"
            End Get
        End Property

        Public Overrides ReadOnly Property AMAFilterType() As OBVEVO.Data.BO.AMAFilterTypes
            Get
                Return AMAFilterTypes.AccountTransactions
            End Get
        End Property

        Public Overrides ReadOnly Property FilterSpec() As GARTARO.Filters.Core.FilterItemsSpecs
            Get
                Return OBVEVO.Data.AccountingFO.F
            End Get
        End Property

        Public Overrides ReadOnly Property PredefinedFilters() As System.Collections.IList
            Get
                ' Each read returns a new empty list, so there are no predefined filters.
                Dim list As New System.Collections.ArrayList
                Return list
            End Get
        End Property

        Public Overrides ReadOnly Property SecondPredefinedFilters() As System.Collections.IList
            Get
                Dim list As New System.Collections.ArrayList
                Return list
            End Get
        End Property

#End Region

        ''' <summary>
        ''' A single loaded transaction kept in memory for summing per account.
        ''' </summary>
        Private Class SummaryTransaction
            Private Fconfirmd As Boolean

            Public _transactionId As Guid
            Public _accountId As Guid
            Public _amount As Decimal
            Public _transactionDate As Date
            Public _transactionType As OBVEVO.Data.DBCommon.AccountingTypeEnum

            Public Property IsConfirmed As Boolean
                Get
                    ' Only transfers, incomes and outcomes use the stored confirmation flag. Every
                    ' other type counts as confirmed and is included in both totals.
                    Select Case _transactionType
                        Case AccountingTypeEnum.Transfer, AccountingTypeEnum.Income, AccountingTypeEnum.Outcome
                            Return Fconfirmd
                        Case Else
                            Return True
                    End Select
                End Get
                Set(value As Boolean)
                    Fconfirmd = value
                End Set
            End Property
        End Class
    End Class

    ''' <summary>
    ''' One summary line: a label plus totals keyed by account id.
    ''' </summary>
    Public Class BalanceRow
        Public Property Name() As String
        Public Property AccountsSum As Dictionary(Of Guid, Decimal)
    End Class
End Namespace
