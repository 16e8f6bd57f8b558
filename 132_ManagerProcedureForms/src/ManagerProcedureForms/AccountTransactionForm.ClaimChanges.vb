' Copies the edited form fields into account transaction rows and, when the saved row is linked to
' a current creditor claim, detects, checks and applies the resulting claim changes.
' FillTransactionRows writes the main row and, for transfers, its paired row. HasClaimChanges
' compares the stored row with the form and sets the shared fields _isOptionJ (date), _isOptionK
' (amount), _categoryChanged and _claimStatusChanged. ValidateClaimChanges reads those fields to
' reject edits that break claim rules and to choose between repayment and status outputs.
' UpdateClaimHistory then writes claim and history updates through _dbTransaction, so the flags
' must be set before either of these two methods runs.
Imports GARTARO.Data.CS.BankruptcyEstate.SelectionCollateralProperty
Imports OBVEVO
Imports OBVEVO.Common
Imports OBVEVO.Common.Validation
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.DBCommon

Namespace ManagerProcedureForms
    Partial Public Class AccountTransactionForm
        Inherits Form

        ''' <summary>
        ''' Writes form values into mainRow according to _accountingType; each value goes to
        ''' SetDbValue as a string together with its target DB type. pairRow is assigned only in the
        ''' Transfer branch, and newClaimId only when an outcome creates a new current claim;
        ''' otherwise both keep the values the caller passed in.
        ''' </summary>
        Private Sub FillTransactionRows(ByRef mainRow As AccountDS.AccountTransactionRow, ByRef pairRow As AccountDS.AccountTransactionRow, ByRef newClaimId As Guid)
            Dim transactionTable As AccountDS.AccountTransactionDataTable = _accountData.AccountTransaction
            Select Case _accountingType
                Case AccountingTypeEnum.Income
                    ' Income goes to the target account with a positive amount. show_in_report
                    ' receives the inverse of cbReportShown, so a checked box stores False.
                    SetDbValue(mainRow, "account_id", Util.FormatGuid(CType(cmbAccountTarget.SelectedItem, DataUtils.NameIdComboItem).ID), DBTypeEnum.Guid)
                    ' NumberStyles.Currency lets the text carry a currency symbol and group
                    ' separators; the parsed number is turned back into a string for SetDbValue,
                    ' so "1500" is stored as 1500.
                    SetDbValue(mainRow, "amount", Double.Parse(tbAmount.Text, System.Globalization.NumberStyles.Currency).ToString, DBTypeEnum.Currency)
                    SetDbValue(mainRow, "subcategory", tbSubcategory.Text, DBTypeEnum.String)
                    SetDbValue(mainRow, "is_outcome_on_procedure", CStr(cbOutcomeOnProcedure.Checked), DBTypeEnum.Boolean)
                    SetDbValue(mainRow, "income_is_confirmed", CStr(cbIsConfirmed.Checked), DBTypeEnum.Boolean)
                    SetDbValue(mainRow, "show_in_report", CStr(Not cbReportShown.Checked), DBTypeEnum.Boolean)
                Case AccountingTypeEnum.Outcome
                    SetDbValue(mainRow, "account_id", Util.FormatGuid(CType(cmbAccountTarget.SelectedItem, DataUtils.NameIdComboItem).ID), DBTypeEnum.Guid)
                    ' An outcome is stored as a negative amount by prefixing "-" to the parsed
                    ' value, so an entry of "250.5" becomes -250.5.
                    SetDbValue(mainRow, "amount", "-" & Double.Parse(tbAmount.Text.Trim(), System.Globalization.NumberStyles.Currency).ToString(), DBTypeEnum.Currency)
                    SetDbValue(mainRow, "subcategory", listDebit.ComboBox.Text, DBTypeEnum.String)
                    SetDbValue(mainRow, "outcome_is_confirmed", CStr(cbIsConfirmed.Checked), DBTypeEnum.Boolean)
                    ' A new claim id is generated only when the queue combo is enabled, the "не
                    ' добавлять" (do not add) entry is not selected, the transaction is not linked
                    ' to the procedure and no current claim is set yet. The id reaches the caller
                    ' through the ByRef parameter.
                    If cmbCurClaimsQueue.Enabled AndAlso Not cmbCurClaimsQueue.SelectedItem.Equals("не добавлять") AndAlso Not IsLinkedToProcedure AndAlso _curClaimId.Equals(Guid.Empty) Then
                        newClaimId = Guid.NewGuid()
                        SetDbValue(mainRow, "cur_claim_id", newClaimId.ToString(), DBTypeEnum.Guid)
                    End If
                    SetDbValue(mainRow, "is_outcome_on_procedure", CStr(cbOutcomeOnProcedure.Checked), DBTypeEnum.Boolean)
                Case AccountingTypeEnum.Transfer
                    ' A transfer is stored as two rows, and the second row of the table becomes
                    ' the paired leg, so the table must already hold at least two rows. The
                    ' current sign of mainRow.amount decides which leg mainRow stands for.
                    pairRow = _accountData.AccountTransaction.Item(1)
                    Dim _debtorAccountSource As AccountEntry = CType(cmbDebtorAccountSource.SelectedItem, AccountEntry)
                    Dim _debtorAccountTarget As AccountEntry = CType(cmbDebtorAccountTarget.SelectedItem, AccountEntry)
                    'Исходный и кории - это расход
                    If mainRow.amount < 0 Then
                        ' mainRow already holds a negative amount, so it stays the debit leg: it
                        ' gets the source account and -amount, while pairRow gets the target
                        ' account and +amount. For example, 100 gives -100 on source and +100 on
                        ' target.
                        SetDbValue(mainRow, "account_id", Util.FormatGuid(CType(cmbAccountSource.SelectedItem, DataUtils.NameIdComboItem).ID), DBTypeEnum.Guid)
                        SetDbValue(mainRow, "amount", "-" & Double.Parse(tbAmount.Text.Trim(), System.Globalization.NumberStyles.Currency).ToString(), DBTypeEnum.Currency)
                        SetDbValue(pairRow, "account_id", Util.FormatGuid(CType(cmbAccountTarget.SelectedItem, DataUtils.NameIdComboItem).ID), DBTypeEnum.Guid)
                        SetDbValue(pairRow, "amount", Double.Parse(tbAmount.Text.Trim(), System.Globalization.NumberStyles.Currency).ToString(), DBTypeEnum.Currency)
                        SetDbValue(mainRow, "outcome_is_confirmed", CStr(cbIsConfirmed.Checked), DBTypeEnum.Boolean)
                        SetDbValue(pairRow, "outcome_is_confirmed", CStr(cbIsConfirmed.Checked), DBTypeEnum.Boolean)
                        SetDbValue(mainRow, "subcategory", listDebit.ComboBox.Text, DBTypeEnum.String)
                        SetDbValue(mainRow, "is_outcome_on_procedure", CStr(cbOutcomeOnProcedure.Checked), DBTypeEnum.Boolean)
                        SetDbValue(pairRow, "is_outcome_on_procedure", CStr(cbOutcomeOnProcedure.Checked), DBTypeEnum.Boolean)
                        ' Each leg gets the debtor account of its own side; when the combo entry
                        ' has no DebtorAccount, the column is set to null instead of being left
                        ' stale.
                        If _debtorAccountSource.DebtorAccount Is Nothing Then
                            mainRow.Setdeptor_account_idNull()
                        Else
                            SetDbValue(mainRow, "deptor_account_id", Util.FormatGuid(_debtorAccountSource.DebtorAccount.deptor_account_id), DBTypeEnum.Guid)
                        End If
                        If _debtorAccountTarget.DebtorAccount Is Nothing Then
                            pairRow.Setdeptor_account_idNull()
                        Else
                            SetDbValue(pairRow, "deptor_account_id", Util.FormatGuid(_debtorAccountTarget.DebtorAccount.deptor_account_id), DBTypeEnum.Guid)
                        End If
                    Else
                        ' mainRow is not negative, so it is the credit leg: it gets the target
                        ' account and the positive amount, and pairRow gets the source account and
                        ' the negated amount. The debtor accounts below are swapped in the same
                        ' way.
                        SetDbValue(mainRow, "account_id", Util.FormatGuid(CType(cmbAccountTarget.SelectedItem, DataUtils.NameIdComboItem).ID), DBTypeEnum.Guid)
                        SetDbValue(mainRow, "amount", Double.Parse(tbAmount.Text, System.Globalization.NumberStyles.Currency).ToString, DBTypeEnum.Currency)
                        SetDbValue(pairRow, "account_id", Util.FormatGuid(CType(cmbAccountSource.SelectedItem, DataUtils.NameIdComboItem).ID), DBTypeEnum.Guid)
                        SetDbValue(pairRow, "amount", "-" & Double.Parse(tbAmount.Text.Trim(), System.Globalization.NumberStyles.Currency).ToString(), DBTypeEnum.Currency)
                        SetDbValue(mainRow, "outcome_is_confirmed", CStr(cbIsConfirmed.Checked), DBTypeEnum.Boolean)
                        SetDbValue(pairRow, "outcome_is_confirmed", CStr(cbIsConfirmed.Checked), DBTypeEnum.Boolean)
                        SetDbValue(mainRow, "subcategory", listDebit.ComboBox.Text, DBTypeEnum.String)
                        SetDbValue(mainRow, "is_outcome_on_procedure", CStr(cbOutcomeOnProcedure.Checked), DBTypeEnum.Boolean)
                        SetDbValue(pairRow, "is_outcome_on_procedure", CStr(cbOutcomeOnProcedure.Checked), DBTypeEnum.Boolean)
                        If _debtorAccountSource.DebtorAccount Is Nothing Then
                            pairRow.Setdeptor_account_idNull()
                        Else
                            SetDbValue(pairRow, "deptor_account_id", Util.FormatGuid(_debtorAccountSource.DebtorAccount.deptor_account_id), DBTypeEnum.Guid)
                        End If
                        If _debtorAccountTarget.DebtorAccount Is Nothing Then
                            mainRow.Setdeptor_account_idNull()
                        Else
                            SetDbValue(mainRow, "deptor_account_id", Util.FormatGuid(_debtorAccountTarget.DebtorAccount.deptor_account_id), DBTypeEnum.Guid)
                        End If
                    End If
                    ' The paired leg takes the same payment basing rule as the main row: null when
                    ' automatic basing is checked, otherwise the text box value.
                    If cbAutoBasing.Checked Then
                        pairRow.Setpayment_basingNull()
                    Else
                        pairRow.payment_basing = tbPaymentBasing.Text
                    End If
            End Select
            ' The fields from here on apply to every accounting type.
            SetDbValue(mainRow, "docnum", tbDocNum.Text, DBTypeEnum.String)
            SetDbValue(mainRow, "doctype", tbDocType.Text, DBTypeEnum.String)
            ' An invalid transaction date is replaced by today's short date in the control itself,
            ' so the user sees the substituted value and the stored date always parses.
            If Not ValidationContext.DateIsValid(mtbTransactionDate, False) Then
                mtbTransactionDate.Text = Date.Now.ToShortDateString()
            End If
            SetDbValue(mainRow, "transaction_date", mtbTransactionDate.Text, DBTypeEnum.DateTime)
            SetDbValue(mainRow, "category", cmbCategory.Text, DBTypeEnum.String)
            SetDbValue(mainRow, "notes", tbNotes.Text, DBTypeEnum.String)
            ' Unlike the transaction date, the payment date is written from the text as it stands,
            ' with no fallback.
            SetDbValue(mainRow, "payment_date", mtbPaymentDate.Text, DBTypeEnum.DateTime)
            SetDbValue(mainRow, "payer", tbPayer.Text, DBTypeEnum.String)
            SetDbValue(mainRow, "payer_inn", _payerInn, DBTypeEnum.String)
            If cbAutoBasing.Checked Then
                mainRow.Setpayment_basingNull()
            Else
                mainRow.payment_basing = tbPaymentBasing.Text
            End If
            ' pairRow is non-Nothing after the Transfer branch or when the caller passed one in.
            ' Shared fields are copied so both legs agree. Nullable columns are copied only when
            ' mainRow has a value, so a null never overwrites what the pair already holds.
            If Not pairRow Is Nothing Then
                pairRow.transaction_date = mainRow.transaction_date
                pairRow.payment_date = mainRow.payment_date
                pairRow.category = mainRow.category
                pairRow.subcategory = mainRow.subcategory
                pairRow.notes = mainRow.notes
                If Not mainRow.IsdocnumNull Then pairRow.docnum = mainRow.docnum
                If Not mainRow.IsdoctypeNull Then pairRow.doctype = mainRow.doctype
                If Not mainRow.Issale_item_idNull Then pairRow.sale_item_id = mainRow.sale_item_id
                If Not mainRow.Issale_debtor_debt_idNull Then pairRow.sale_debtor_debt_id = mainRow.sale_debtor_debt_id
            End If
            ' The Transfer branch already set debtor accounts per leg, so only single-row
            ' transactions take the debtor account from the target combo here.
            If _accountingType = AccountingTypeEnum.Income OrElse _accountingType = AccountingTypeEnum.Outcome Then
                Dim _debtorAccountTarget As AccountEntry = CType(cmbDebtorAccountTarget.SelectedItem, AccountEntry)
                If _debtorAccountTarget.DebtorAccount Is Nothing Then
                    mainRow.Setdeptor_account_idNull()
                Else
                    SetDbValue(mainRow, "deptor_account_id", Util.FormatGuid(_debtorAccountTarget.DebtorAccount.deptor_account_id), DBTypeEnum.Guid)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns True when the claim change dialog should be shown, and sets the shared change
        ''' flags as a side effect. The checks run only when the registry dataset exists, no
        ''' document type is required and the row has a non-empty cur_claim_id; otherwise the result
        ''' is False and no flag is touched. Flags are only ever set to True here, never cleared.
        ''' </summary>
        Private Function HasClaimChanges(ByVal row As AccountDS.AccountTransactionRow, ByVal oldAmount As Double) As Boolean
            Dim _needShowForm As Boolean = False
            If GetCreditorRegistryDS() IsNot Nothing AndAlso Not IsDocumentTypeRequired AndAlso
               Not row.Iscur_claim_idNull AndAlso row.cur_claim_id <> Guid.Empty Then
                'Проверка изменения даты платежа расхода
                If Not row.Ispayment_dateNull Then
                    ' The stored payment date is compared with the masked text converted by CDate,
                    ' so a date typed in a different format but with the same value does not count
                    ' as a change.
                    If Not row.payment_date.Equals(CDate(mtbPaymentDate.Text)) Then
                        _needShowForm = True
                        _isOptionJ = True
                    End If
                End If
                'Проверка изменения суммы произведенных платежей по основному расходу
                If oldAmount <> tbAmount.Text Then
                    ' The text is converted to a number for the comparison with oldAmount, so a
                    ' mere formatting difference such as trailing zeros does not count as an
                    ' amount change.
                    _needShowForm = True
                    _isOptionK = True
                End If
                'Проверка изменения назначения расхода
                If Not row.category.Equals(cmbCategory.Text) Then
                    _needShowForm = True
                    _categoryChanged = True
                End If
                ' Collateral checks run only when the claim is linked to this transaction and its
                ' queue is not 12. A changed mortgaged-property flag between the current and old
                ' claim rows wins; otherwise a change in the collateral selection compared with
                ' its snapshot triggers the dialog.
                If AccountTransactionHelper.IsClaimLinkedToTransaction(TransactionRow, GetClaimRow) AndAlso GetClaimRow._queue <> 12 Then
                    'Проверка статуса заложенности имущества в основном требовании 
                    If GetClaimRow IsNot Nothing AndAlso
                       GetOldClaimRow IsNot Nothing AndAlso
                       GetClaimRow.is_mortgaged_property <> GetOldClaimRow.is_mortgaged_property Then
                        _needShowForm = True
                    ElseIf SelectionCollateralPropertyController.CheckChangesBySelected(_selectionList, _selectionSnapshot) Then
                        _needShowForm = True
                    End If
                End If
                'Проверка изменения главной очереди
                If _hasNonZeroGroupFlag OrElse _groupZeroFlagA OrElse _groupZeroFlagB OrElse _groupZeroFlagC Then
                    ' The account row is read through _dbTransaction to learn its group. The
                    ' non-zero flag matches groups 1, 3 and 4, and any of the three zero flags
                    ' matches group 0; a match marks the claim status as changed.
                    Dim _accountRow As AccountDS.AccountRow = AccountBO.GetByIdWithoutOpenTransaction(row.account_id, _dbTransaction).Account(0)
                    If (_hasNonZeroGroupFlag AndAlso _accountRow.account_group = 1) OrElse
                       (_hasNonZeroGroupFlag AndAlso _accountRow.account_group = 3) OrElse
                       (_hasNonZeroGroupFlag AndAlso _accountRow.account_group = 4) OrElse
                       (_groupZeroFlagA AndAlso _accountRow.account_group = 0) OrElse
                       (_groupZeroFlagB AndAlso _accountRow.account_group = 0) OrElse
                       (_groupZeroFlagC AndAlso _accountRow.account_group = 0) Then
                        _needShowForm = True
                        _claimStatusChanged = True
                    End If
                End If
                'Проверяем доступность возврата текущего требования расхода при изменении его данных
                Dim _creditorClaimRow As CreditorRegistryDS.CreditorClaimRow = GetCreditorRegistryDS.CreditorClaim.FirstOrDefault
                ' This overrides every check above: the dialog is shown only when a first claim
                ' exists with queue 11 to 15 inclusive. Queue 10 returns False and queue 13 keeps
                ' the result, while the flags set above stay set either way.
                If _creditorClaimRow Is Nothing OrElse
                   _creditorClaimRow._queue < 11 OrElse
                   _creditorClaimRow._queue > 15 Then
                    _needShowForm = False
                End If
                'Ставим галку в форме переквалификации по умолчанию, т.к. форму покажем при любом изменении
                cbOpenFormDialogCreateClaimCur.Checked = Not IsDocumentTypeRequired
            End If
            Return _needShowForm
        End Function

        ''' <summary>
        ''' Checks the edits flagged by HasClaimChanges against the claim and its history. It shows
        ''' an alert and returns False on the first violation; otherwise it returns True after
        ''' filling the ByRef outputs. updateClaim is assigned only for a category change on a
        ''' repayment transfer, and markUnpaid or markPaid only when the status changed. Pending
        ''' changes are collected into one message.
        ''' </summary>
        Private Function ValidateClaimChanges(ByRef updateClaim As Boolean, ByRef isRepayment As Boolean, ByRef markUnpaid As Boolean, ByRef markPaid As Boolean) As Boolean
            Dim _errorText As New Text.StringBuilder()
            ' First throws on an empty claim table, so at least one claim row must be loaded
            ' before this runs.
            Dim _firstCreditorClaimRow As CreditorRegistryDS.CreditorClaimRow = GetCreditorRegistryDS.CreditorClaim.First()
            ' The linked history row is the first one that passes both IsClaimActive and
            ' HasLinkedOutcome; Nothing means no such payment record exists.
            Dim _findCreditorClaimHistoryRow As CreditorRegistryDS.CreditorClaimHistoryRow = GetCreditorRegistryDS.CreditorClaimHistory.Where(AddressOf Global.CreditorClaims.AccountTransactionForm.CallbackCache.Instance.IsClaimActive).FirstOrDefault(AddressOf HasLinkedOutcome)
            Dim _parsedAmount As Decimal = Decimal.Parse(tbAmount.Text.Trim(), System.Globalization.NumberStyles.Currency)
            Dim _sumPaid As Decimal = ClaimHistoryHelper.SumPaidAmounts(GetCreditorRegistryDS)
            ' This counts active history rows regardless of their linked outcome, and later
            ' decides whether a claim may be marked paid.
            Dim _countLinked As Integer = GetCreditorRegistryDS.CreditorClaimHistory.Where(AddressOf Global.CreditorClaims.AccountTransactionForm.CallbackCache.Instance.IsClaimActive).Count()
            ' The transaction counts as a repayment when the claim has no transaction id or was
            ' created by a different transaction, and only if a linked history row exists (next
            ' line).
            isRepayment = _firstCreditorClaimRow.Istransaction_idNull OrElse _firstCreditorClaimRow.transaction_id <> GetTransactionIdForLinkedClaim
            If isRepayment AndAlso _findCreditorClaimHistoryRow Is Nothing Then isRepayment = False
            If (_isOptionK OrElse _isOptionJ OrElse _categoryChanged) Then
                _errorText.Append("Внесены изменения в связанное текущее требование:")
            End If
            'Дата
            If _isOptionJ Then
                'Проверка корректности изменения даты с дизайном, если ошибка, то отменяем форму дизайна
                If isRepayment Then
                    ' A repayment cannot be dated before the claim arose. For example, claim date
                    ' 10.03 and payment 05.03 is rejected.
                    If _firstCreditorClaimRow.claim_date > CType(mtbPaymentDate.Text, Date) Then
                        Alert.Info(Me, "Дата платежа не может быть раньше, чем дата возникновения текущего требования.")
                        Return False
                    End If
                ElseIf _findCreditorClaimHistoryRow Is Nothing Then
                    Dim _creditorClaimRepayDate As Nullable(Of Date) = ClaimHistoryHelper.GetEarliestPaymentDate(GetCreditorRegistryDS)
                    If _creditorClaimRepayDate.HasValue AndAlso _creditorClaimRepayDate < CType(mtbPaymentDate.Text, Date) Then
                        Alert.Info(Me, "Дата платежа и возникновения требования не может быть позже, чем дата погашения требования.")
                        Return False
                    End If
                End If
                _errorText.AppendLine()
                ' IIf picks "погашения" (repayment) or "возникновения" (origin) for the date line
                ' of the message.
                _errorText.AppendFormat("Дата {0} {1}", IIf(isRepayment, "погашения", "возникновения"), CDate(mtbPaymentDate.Text).ToShortDateString())
            End If
            'Назначение
            If _categoryChanged Then
                ' On a repayment transfer, a category change is not reported. Instead, updateClaim
                ' becomes True only if the date or amount also changed, and _categoryChanged is
                ' cleared so UpdateClaimHistory will not rewrite the commitment.
                If isRepayment AndAlso _accountingType = AccountingTypeEnum.Transfer Then
                    updateClaim = _isOptionJ OrElse _isOptionK
                    _categoryChanged = False
                Else
                    _errorText.AppendLine()
                    _errorText.AppendFormat("Назначение ""{0}""", cmbCategory.Text)
                End If
            End If
            'Сумма
            If _isOptionK Then
                _errorText.AppendLine()
                _errorText.AppendFormat("Сумма {0}требования {1} руб.", IIf(isRepayment, "погашения ", String.Empty), Util.FormatCurrency(_parsedAmount))
                If isRepayment Then
                    ' isRepayment guarantees a linked history row here. The remainder check swaps
                    ' that row's old payment for the new amount: with claim 1000, total paid 700
                    ' of which this row is 200, a new amount of 600 gives 1000 - (700 - 200 + 600)
                    ' = -100 and is rejected.
                    If _firstCreditorClaimRow.claim_sum < _parsedAmount Then
                        Alert.Info(Me, "Сумма погашения не может быть больше суммы текущего требования. Внесите изменения в требование, после этого измените сумму расхода.")
                        Return False
                    ElseIf _firstCreditorClaimRow.claim_sum - (_sumPaid - _findCreditorClaimHistoryRow.sum_paid + _parsedAmount) < 0 Then
                        Alert.Info(Me, "Сумма погашения требования не может превышать остаток к погашению.")
                        Return False
                    End If
                Else
                    ' The empty Then branch skips the check when the only active history row is
                    ' the claim's own originating outcome. Otherwise the claim sum may not drop
                    ' below what was already paid, so paid 500 with a new amount of 400 is
                    ' rejected.
                    If _countLinked = 1 AndAlso
                       _findCreditorClaimHistoryRow IsNot Nothing AndAlso
                       _firstCreditorClaimRow.transaction_id = _findCreditorClaimHistoryRow.outcome_id Then
                    Else
                        If _sumPaid > _parsedAmount Then
                            Alert.Info(Me, "Сумма требования не может быть меньше суммы погашений. Внесите изменения в погашения, после этого измените сумму расхода.")
                            Return False
                        End If
                    End If
                End If
            End If
            'Главная очередь
            If _claimStatusChanged Then
                ' Moving to a non-zero group marks the claim unpaid when a payment row exists. A
                ' repayment returns True at once, so the collected message is not shown in that
                ' case.
                If _hasNonZeroGroupFlag Then
                    markUnpaid = _findCreditorClaimHistoryRow IsNot Nothing
                    If isRepayment Then
                        Return True
                    End If
                ElseIf _groupZeroFlagA OrElse _groupZeroFlagB OrElse _groupZeroFlagC Then
                    ' Moving to group 0 marks the claim paid only when it has no active history
                    ' rows.
                    markPaid = _countLinked = 0
                End If
                If markUnpaid OrElse markPaid Then
                    If _errorText.Length > 0 Then _errorText.Append(vbNewLine).Append(vbNewLine)
                    _errorText.AppendFormat("У расхода есть связанное текущее требование, его статус изменится на ""{0}""", IIf(markUnpaid, "НЕ погашено", "ПОГАШЕНО"))
                End If
            End If
            ' The collected message is shown only when database saving is enabled and at least one
            ' change was recorded.
            If Not FormSettings.FormSettingFlags.HasFlag(AccountSettingFlags.DontSaveInDB) AndAlso _errorText.Length > 0 Then
                Alert.Info(Me, _errorText.ToString)
            End If
            Return True
        End Function

        ''' <summary>
        ''' Applies validated changes through _dbTransaction. A repayment edits its linked history
        ''' row; otherwise the claim itself is updated from the transaction, and the status change
        ''' either deletes or creates history as the flags direct.
        ''' </summary>
        Private Sub UpdateClaimHistory(ByVal row As AccountDS.AccountTransactionRow, ByVal isRepayment As Boolean, ByVal deleteHistory As Boolean, ByVal createHistory As Boolean)
            If isRepayment Then
                Dim _creditorClaimHistoryRow As CreditorRegistryDS.CreditorClaimHistoryRow = GetCreditorRegistryDS.CreditorClaimHistory.Where(AddressOf Global.CreditorClaims.AccountTransactionForm.CallbackCache.Instance.IsClaimActive).FirstOrDefault(AddressOf HasLinkedOutcome)
                If Not _creditorClaimHistoryRow Is Nothing Then
                    'Корректировка требования
                    'Корректировка даты платежа
                    If _creditorClaimHistoryRow.date_paid <> row.payment_date Then
                        ' Only differing values are assigned, so RowState becomes Modified only on
                        ' a real change and the Update below can be skipped.
                        _creditorClaimHistoryRow.date_paid = row.payment_date
                    End If
                    'Корректировка суммы платежа текущего требования
                    If _creditorClaimHistoryRow.sum_paid <> Math.Abs(row.amount) Then
                        ' sum_rest must be computed before sum_paid is overwritten, because it
                        ' subtracts the row's old payment. With total paid 700, old row 200 and
                        ' amount -300, it becomes 700 - 200 + 300 = 800.
                        _creditorClaimHistoryRow.sum_rest = ClaimHistoryHelper.SumPaidAmounts(GetCreditorRegistryDS) - _creditorClaimHistoryRow.sum_paid + Math.Abs(row.amount)
                        _creditorClaimHistoryRow.sum_paid = Math.Abs(row.amount)
                    End If
                    'Обновление только при наличии различий
                    If _creditorClaimHistoryRow.RowState = DataRowState.Modified Then
                        CreditorClaimHistoryBO.Update(GetCreditorRegistryDS, _dbTransaction)
                    End If
                    'Обновление назначение платежей 
                    If _categoryChanged Then
                        ' Only the category changed, so the log entry passes Date.MinValue and
                        ' zero for the date and amount.
                        LogClaimChanges(row.cur_claim_id, False, row.category, Date.MinValue, Decimal.Zero, "")
                        CreditorClaimBO.UpdateCurrentClaimCommitmentByTransaction(row.cur_claim_id, row.category, _dbTransaction)
                    End If
                End If
            Else
                'Обновление требования
                LogClaimChanges(row.cur_claim_id, False, row.category, row.payment_date, Math.Abs(row.amount), "")
                ' The claim takes its date, absolute amount, category and mortgaged flag from the
                ' transaction, so an outcome of -300 gives a claim sum of 300.
                CreditorClaimBO.UpdateCurrentClaimByTransaction(row.cur_claim_id, row.payment_date, Math.Abs(row.amount), row.category, cbMortgagedProperty.Checked, _dbTransaction)
                If _claimStatusChanged Then
                    ' A non-zero group moves the claim to unpaid, so its history is deleted when
                    ' requested; otherwise a payment history row is created so the claim reads as
                    ' paid.
                    If _hasNonZeroGroupFlag Then
                        'Удаляем запись в таблице истории по этому требованию, если оно переведено в статус ПОГАШЕНО
                        If deleteHistory Then CreditorClaimHistoryBO.DeleteByClaimID(row.cur_claim_id, _dbTransaction)
                    Else
                        'Создаем строку в таблице истории
                        If createHistory Then
                            ' The new row records the whole absolute amount as paid on the payment
                            ' date and links this transaction as its outcome. number_line is
                            ' requested for today's date, and the row is added to the table before
                            ' Create persists it.
                            Dim _creditorClaimHistoryRow As CreditorRegistryDS.CreditorClaimHistoryRow = CreditorClaimHistoryBO.NewCreditorClaimHistoryRow(GetCreditorRegistryDS)
                            _creditorClaimHistoryRow.hist_id = Guid.NewGuid()
                            _creditorClaimHistoryRow.claim_id = row.cur_claim_id
                            SetDbValue(_creditorClaimHistoryRow, "sum_paid", CStr(Math.Abs(row.amount)), DBTypeEnum.Currency)
                            SetDbValue(_creditorClaimHistoryRow, "date_paid", CStr(row.payment_date), DBTypeEnum.DateTime)
                            SetDbValue(_creditorClaimHistoryRow, "date_in", CStr(row.payment_date), DBTypeEnum.DateTime)
                            SetDbValue(_creditorClaimHistoryRow, "outcome_id", row.transaction_id.ToString(), DBTypeEnum.Guid)
                            _creditorClaimHistoryRow.number_line = CreditorClaimHistoryBO.GetNextNumberLineAndExclude(Date.Now.Date, row.cur_claim_id, _dbTransaction)
                            GetCreditorRegistryDS.CreditorClaimHistory.AddCreditorClaimHistoryRow(_creditorClaimHistoryRow)
                            CreditorClaimHistoryBO.Create(GetCreditorRegistryDS, _dbTransaction)
                        End If
                    End If
                    'Обновляем статус требования при переводе его в ПОГАШЕНО и не погашено
                    SyncLinkedClaimContact(row.cur_claim_id)
                Else
                    ' Without a status change, the linked history row is saved only if it already
                    ' has pending edits.
                    Dim _linkedCreditorClaimHistoryRow As CreditorRegistryDS.CreditorClaimHistoryRow = GetCreditorRegistryDS.CreditorClaimHistory.Where(AddressOf Global.CreditorClaims.AccountTransactionForm.CallbackCache.Instance.IsClaimActive).FirstOrDefault(AddressOf HasLinkedOutcome)
                    If Not _linkedCreditorClaimHistoryRow Is Nothing AndAlso _linkedCreditorClaimHistoryRow.RowState = DataRowState.Modified Then
                        CreditorClaimHistoryBO.Update(GetCreditorRegistryDS, _dbTransaction)
                    End If
                End If
            End If
        End Sub

    End Class
End Namespace
