' Copies the transaction form's control values into typed account-transaction rows and decides
' whether an edited transaction must be propagated to its linked current creditor claim.
' FillTransactionRow writes one row for income or outcome, or a mirrored pair of rows with
' opposite signs for a transfer. HasClaimChanges compares the stored row with the controls and
' records what changed in form fields such as _amountChanged, _isSourceEdited, _categoryChanged
' and _claimStatusChanged. ValidateTransactionChanges reads those fields, so it relies on
' HasClaimChanges having run first. It rejects inconsistent dates or sums with an alert; otherwise
' it builds a summary message and sets ByRef confirmation flags for the caller.
Imports System.Xml.XPath
Imports System.Globalization

Imports OBVEVO.Common.DataTypes
Imports GARTARO.Data.CS.BankruptcyEstate.SelectionCollateralProperty
Imports OBVEVO.Common
Imports OBVEVO.Common.Validation
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.DataUtils
Imports System.Data
Imports OBVEVO.Data.DAO
Imports AMA.Interop.Elrolor
Imports System.Text
Imports GARTARO.Data.BO.Efrsb
Imports GARTARO.Common.CS.DataUtils.Extensions
Imports Interop.Mimelio
Imports GARTARO.Common
Imports GARTARO.Common.CS

Namespace CreditorClaims
Partial Public Class AccountTransactionForm
    Inherits Form

#Region "For RSBU, NBCH, NPOIU"
    'Выбранное имущество должника, сохраняемое на время
    'Выбранное имущество залогодержателя, сохраняемое на время

    'Текущая транзакция  
#End Region

    ''' <summary>
    ''' Заполняет поля формы данными
    ''' </summary>
    ''' <param name="newClaimId">для передачи сюда ID нового требования</param>
    Private Sub FillTransactionRow(ByRef transRow As AccountDS.AccountTransactionRow, ByRef transactionRow2nd As AccountDS.AccountTransactionRow, ByRef newClaimId As Guid)
        Dim acc As AccountDS.AccountTransactionDataTable

        acc = _accountData.AccountTransaction

        ' The accounting type picks which controls feed the row. Amounts are parsed from tbAmount
        ' with NumberStyles.Currency under the current culture. They are stored as text with a
        ' leading minus for money leaving an account, so an outcome typed as "1500" becomes -1500
        ' while an income stays 1500.
        Select Case _accountingType
            Case AccountingTypeEnum.Income
                SetDbValue(transRow, "account_id", Util.FormatGuid(CType(cmbAccountTarget.SelectedItem, NameIdComboItem).ID), DBTypeEnum.Guid)
                SetDbValue(transRow, "amount", Double.Parse(tbAmount.Text, NumberStyles.Currency).ToString, DBTypeEnum.Double)
                SetDbValue(transRow, "subcategory", tbSubcategory.Text, DBTypeEnum.String)

                SetDbValue(transRow, "is_outcome_on_procedure", cbOutcomeOnProcedure.Checked, DBTypeEnum.Boolean)
                SetDbValue(transRow, "income_is_confirmed", cbIsConfirmed.Checked, DBTypeEnum.Boolean)
                ' show_in_report is stored as the inverse of cbReportShown.
                SetDbValue(transRow, "show_in_report", Not cbReportShown.Checked, DBTypeEnum.Boolean)

            Case AccountingTypeEnum.Outcome
                SetDbValue(transRow, "account_id", Util.FormatGuid(CType(cmbAccountTarget.SelectedItem, NameIdComboItem).ID), DBTypeEnum.Guid)
                SetDbValue(transRow, "amount", "-" + Double.Parse(tbAmount.Text.Trim, NumberStyles.Currency).ToString, DBTypeEnum.Double)
                SetDbValue(transRow, "subcategory", listDebit.ComboBox.Text, DBTypeEnum.String)

                SetDbValue(transRow, "outcome_is_confirmed", cbIsConfirmed.Checked, DBTypeEnum.Boolean)

                ' A new claim id is generated only for a fresh outcome. The queue combo must be
                ' enabled with a queue other than "не добавлять", the form must not be editing an
                ' existing transaction, and no claim may be linked yet. The id goes into
                ' cur_claim_id and back to the caller through ByRef newClaimId.
                If cmbCurClaimsQueue.Enabled AndAlso Not cmbCurClaimsQueue.SelectedItem.Equals("не добавлять") AndAlso
                    Not _hasOriginalTransaction AndAlso _currentClaimId.Equals(Guid.Empty) Then
                    newClaimId = Guid.NewGuid()
                    SetDbValue(transRow, "cur_claim_id", newClaimId.ToString, DBTypeEnum.Guid)
                End If

                SetDbValue(transRow, "is_outcome_on_procedure", cbOutcomeOnProcedure.Checked, DBTypeEnum.Boolean)
            Case AccountingTypeEnum.Transfer
                ' A transfer uses the table's second row as its counterpart, so the table must
                ' already hold two rows; the row is handed back through the ByRef parameter.
                transactionRow2nd = _accountData.AccountTransaction(1)

                Dim DebtorAccSource As AccountItem2
                Dim DebtorAccTarget As AccountItem2

                DebtorAccSource = CType(cmbDebtorAccountSource.SelectedItem, AccountItem2)
                DebtorAccTarget = CType(cmbDebtorAccountTarget.SelectedItem, AccountItem2)
                ' The sign of the amount already in transRow, read before it is overwritten,
                ' decides the direction. If negative, transRow stays the debit on the source
                ' account and the second row the credit on the target; otherwise the roles swap.
                ' Example: a stored -200 with 300 typed gives transRow -300 on the source and the
                ' second row 300 on the target.
                If transRow.amount < 0 Then
                    ' Перемещение в минус, а не в плюс
                    SetDbValue(transRow, "account_id", Util.FormatGuid(CType(cmbAccountSource.SelectedItem, NameIdComboItem).ID), DBTypeEnum.Guid)
                    SetDbValue(transRow, "amount", "-" + Double.Parse(tbAmount.Text.Trim, NumberStyles.Currency).ToString, DBTypeEnum.Double)
                    SetDbValue(transactionRow2nd, "account_id", Util.FormatGuid(CType(cmbAccountTarget.SelectedItem, NameIdComboItem).ID), DBTypeEnum.Guid)
                    SetDbValue(transactionRow2nd, "amount", Double.Parse(tbAmount.Text.Trim, NumberStyles.Currency).ToString, DBTypeEnum.Double)

                    SetDbValue(transRow, "outcome_is_confirmed", cbIsConfirmed.Checked, DBTypeEnum.Boolean)
                    SetDbValue(transactionRow2nd, "outcome_is_confirmed", cbIsConfirmed.Checked, DBTypeEnum.Boolean)
                    SetDbValue(transRow, "subcategory", listDebit.ComboBox.Text, DBTypeEnum.String)

                    SetDbValue(transRow, "is_outcome_on_procedure", cbOutcomeOnProcedure.Checked, DBTypeEnum.Boolean)
                    SetDbValue(transactionRow2nd, "is_outcome_on_procedure", cbOutcomeOnProcedure.Checked, DBTypeEnum.Boolean)

                    ' Each row takes the debtor account from the combo matching its own account
                    ' side. A combo item without a DebtorAccount sets the column to DBNull rather
                    ' than leaving an old id.
                    If DebtorAccSource.DebtorAccount Is Nothing Then

                        transRow.Setdeptor_account_idNull()
                    Else
                        SetDbValue(transRow, "deptor_account_id", Util.FormatGuid(DebtorAccSource.DebtorAccount.deptor_account_id), DBTypeEnum.Guid)
                    End If
                    If DebtorAccTarget.DebtorAccount Is Nothing Then
                        transactionRow2nd.Setdeptor_account_idNull()
                    Else
                        SetDbValue(transactionRow2nd, "deptor_account_id", Util.FormatGuid(DebtorAccTarget.DebtorAccount.deptor_account_id), DBTypeEnum.Guid)
                    End If
                Else
                    SetDbValue(transRow, "account_id", Util.FormatGuid(CType(cmbAccountTarget.SelectedItem, NameIdComboItem).ID), DBTypeEnum.Guid)
                    SetDbValue(transRow, "amount", Double.Parse(tbAmount.Text, NumberStyles.Currency).ToString, DBTypeEnum.Double)
                    SetDbValue(transactionRow2nd, "account_id", Util.FormatGuid(CType(cmbAccountSource.SelectedItem, NameIdComboItem).ID), DBTypeEnum.Guid)
                    SetDbValue(transactionRow2nd, "amount", "-" + Double.Parse(tbAmount.Text.Trim, NumberStyles.Currency).ToString, DBTypeEnum.Double)
                    SetDbValue(transRow, "outcome_is_confirmed", cbIsConfirmed.Checked, DBTypeEnum.Boolean)
                    SetDbValue(transactionRow2nd, "outcome_is_confirmed", cbIsConfirmed.Checked, DBTypeEnum.Boolean)
                    SetDbValue(transRow, "subcategory", listDebit.ComboBox.Text, DBTypeEnum.String)

                    SetDbValue(transRow, "is_outcome_on_procedure", cbOutcomeOnProcedure.Checked, DBTypeEnum.Boolean)
                    SetDbValue(transactionRow2nd, "is_outcome_on_procedure", cbOutcomeOnProcedure.Checked, DBTypeEnum.Boolean)
                    ' Mirrors the branch above: here the second row is the source side, so it
                    ' takes the source debtor account and transRow takes the target one.
                    If DebtorAccSource.DebtorAccount Is Nothing Then
                        transactionRow2nd.Setdeptor_account_idNull()
                    Else
                        SetDbValue(transactionRow2nd, "deptor_account_id", Util.FormatGuid(DebtorAccSource.DebtorAccount.deptor_account_id), DBTypeEnum.Guid)
                    End If
                    If DebtorAccTarget.DebtorAccount Is Nothing Then
                        transRow.Setdeptor_account_idNull()
                    Else
                        SetDbValue(transRow, "deptor_account_id", Util.FormatGuid(DebtorAccTarget.DebtorAccount.deptor_account_id), DBTypeEnum.Guid)
                    End If
                End If

                ' Payment basing is written to the second row here; transRow gets the same rule
                ' after the Select, so both halves agree.
                If cbAutoBasing.Checked Then
                    transactionRow2nd.Setpayment_basingNull()
                Else
                    transactionRow2nd.payment_basing = tbPaymentBasing.Text
                End If
        End Select
        SetDbValue(transRow, "docnum", tbDocNum.Text, DBTypeEnum.String)
        SetDbValue(transRow, "doctype", tbDocType.Text, DBTypeEnum.String)

        ' An invalid transaction date is replaced by today's short date in the textbox itself
        ' before it is stored. The user therefore sees the substituted value, and the DateTime
        ' conversion receives a parseable string.
        If Not ValidationContext.DateIsValid(mtbTransactionDate, False) Then
            mtbTransactionDate.Text = Date.Now.ToShortDateString
        End If

        SetDbValue(transRow, "transaction_date", mtbTransactionDate.Text, DBTypeEnum.DateTime)
        SetDbValue(transRow, "category", cmbCategory.Text, DBTypeEnum.String)
        SetDbValue(transRow, "notes", tbNotes.Text, DBTypeEnum.String)
        SetDbValue(transRow, "payment_date", mtbPaymentDate.Text, DBTypeEnum.DateTime)
        SetDbValue(transRow, "payer", tbPayer.Text, DBTypeEnum.String)

        ' A checked auto-basing box stores DBNull instead of the typed text.
        If cbAutoBasing.Checked Then
            transRow.Setpayment_basingNull()
        Else
            transRow.payment_basing = tbPaymentBasing.Text
        End If

        ' Common fields are copied from the finished first row to the transfer counterpart, so
        ' both halves carry the same dates, category, notes and document data. Nullable columns
        ' are copied only when set, so a null on transRow leaves the counterpart's existing value
        ' in place.
        If transactionRow2nd IsNot Nothing Then
            transactionRow2nd.transaction_date = transRow.transaction_date
            transactionRow2nd.payment_date = transRow.payment_date
            transactionRow2nd.category = transRow.category
            transactionRow2nd.subcategory = transRow.subcategory
            transactionRow2nd.notes = transRow.notes
            If Not transRow.IsdocnumNull Then
                transactionRow2nd.docnum = transRow.docnum
            End If
            If Not transRow.IsdoctypeNull Then
                transactionRow2nd.doctype = transRow.doctype
            End If
            If Not transRow.Issale_item_idNull() Then
                transactionRow2nd.sale_item_id = transRow.sale_item_id
            End If
            If Not transRow.Issale_debtor_debt_idNull Then
                transactionRow2nd.sale_debtor_debt_id = transRow.sale_debtor_debt_id
            End If
        End If

        ' Income and outcome use only the target debtor account combo; transfers set their debtor
        ' accounts inside the Select above.
        If _accountingType = AccountingTypeEnum.Income OrElse _accountingType = AccountingTypeEnum.Outcome Then
            Dim DebtorAccTarget As AccountItem2

            DebtorAccTarget = CType(cmbDebtorAccountTarget.SelectedItem, AccountItem2)
            If DebtorAccTarget.DebtorAccount Is Nothing Then
                transRow.Setdeptor_account_idNull()
            Else
                SetDbValue(transRow, "deptor_account_id", Util.FormatGuid(DebtorAccTarget.DebtorAccount.deptor_account_id), DBTypeEnum.Guid)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns True when the edit affects a linked current claim in a way that requires updating
    ''' it, and records which aspect changed in form fields read by ValidateTransactionChanges.
    ''' Those fields stay set even when the final queue check forces the result to False.
    ''' </summary>
    Private Function HasClaimChanges(ByVal transRow As AccountDS.AccountTransactionRow, ByVal sum As Double) As Boolean
        Dim needToUpdateClaim As Boolean = False

        ' Without a loaded creditor registry dataset there is no claim to update, so the result is
        ' False and no flags are touched.
        If GetCreditorRegistryDS Is Nothing Then Return needToUpdateClaim

        '_dialogSuppressed - признак того, что удаляется расход по погашения, погашение может находиться в очереди 12 (первичка)
        'а очередь - этого изменять не надо.
        If Not _dialogSuppressed AndAlso Not transRow.Iscur_claim_idNull AndAlso transRow.cur_claim_id <> Guid.Empty Then
            ' Payment date, amount and category are each compared with the stored row or with sum,
            ' the original amount supplied by the caller. For example, sum 1000 against 1200 typed
            ' in tbAmount marks the amount as changed.
            If Not transRow.Ispayment_dateNull AndAlso Not transRow.payment_date.Equals(CDate(mtbPaymentDate.Text)) Then
                needToUpdateClaim = True
                _isSourceEdited = True
            End If
            If sum <> CDbl(tbAmount.Text) Then
                needToUpdateClaim = True
                _amountChanged = True
            End If
            If Not transRow.category.Equals(cmbCategory.Text) Then
                needToUpdateClaim = True
                _categoryChanged = True
            End If

            ' Collateral changes count only for queue-claim transactions whose claim is outside
            ' queue 12. They count when the mortgaged-property flag differs between the current
            ' and old claim rows, or when the selected collateral differs from
            ' _collateralSelections.
            If TransactionHelper.IsQueueClaimTransaction(TransactionRow, GetClaimRow) Then
                If GetClaimRow._queue <> 12 Then
                    'Изменение в статусе предмета залога
                    If (GetClaimRow IsNot Nothing) AndAlso (GetOldClaimRow IsNot Nothing) AndAlso
                    (GetClaimRow.is_mortgaged_property <> GetOldClaimRow.is_mortgaged_property) Then
                        needToUpdateClaim = True
                    ElseIf SelectionCollateralPropertyController.CheckChangesBySelected(_selectionList, _collateralSelections) Then
                        needToUpdateClaim = True
                    End If
                End If
            End If

            ' Status-type edits count only for certain account groups of the transaction's
            ' account, loaded through AccountBO. Confirmation changes count for groups 1, 3 and 4;
            ' attachment, collateral-source and cancellation changes count for group 0.
            If _isConfirmEdited OrElse _isAttachEdited OrElse
                _isCollateralSource OrElse _cancelledStatusChanged Then
                Dim accountRow As AccountDS.AccountRow = AccountBO.GetByIdWithoutOpenTransaction(transRow.account_id, _dbTransaction).Account(0)
                If (_isConfirmEdited AndAlso accountRow.account_group = 1) _
                    OrElse (_isConfirmEdited AndAlso accountRow.account_group = 3) _
                    OrElse (_isConfirmEdited AndAlso accountRow.account_group = 4) _
                    OrElse (_isAttachEdited AndAlso accountRow.account_group = 0) _
                    OrElse (_isCollateralSource AndAlso accountRow.account_group = 0) _
                    OrElse (_cancelledStatusChanged AndAlso accountRow.account_group = 0) Then
                    needToUpdateClaim = True
                    _claimStatusChanged = True
                End If

            End If

            ' This final gate overrides everything above. Unless the registry's first claim has a
            ' queue from 11 to 15 inclusive, no claim update is reported: queue 12 passes, while
            ' queue 16 or a missing claim yields False.
            Dim tmpcreditorClaimRow = GetCreditorRegistryDS.CreditorClaim.FirstOrDefault
            If tmpcreditorClaimRow Is Nothing _
            OrElse (tmpcreditorClaimRow._queue < 11 OrElse tmpcreditorClaimRow._queue > 15) Then needToUpdateClaim = False

            ' cbOpenFormDialogCreateClaimCur is ticked only when the dialog is not suppressed, and
            ' it is touched only when the row is linked to a claim.
            cbOpenFormDialogCreateClaimCur.Checked = Not _dialogSuppressed

        End If
        Return needToUpdateClaim
    End Function


    ''' <summary>
    ''' Проверяет на наложение связанных изменений в реестрах
    ''' </summary>
    Private Function ValidateTransactionChanges(ByRef confirmedEditClaimMsg As Boolean,
                                              ByRef confirmedClosingDebt As Boolean,
                                              ByRef confirmedSetNotSatisfiedStatusToClaim As Boolean,
                                              ByRef confirmedSetSatisfiedStatusToClaim As Boolean
    ) As Boolean

        'забираем изменения в погашения
        Dim sb As New StringBuilder
        ' Takes the registry's first claim, so the dataset must hold at least one CreditorClaim
        ' row or First throws. The history row is the first non-deleted one accepted by
        ' MatchesLinkedOutcome and may be Nothing.
        Dim claimRow = GetCreditorRegistryDS.CreditorClaim.First()
        Dim claimHistoryRow = GetCreditorRegistryDS.CreditorClaimHistory.Where(Function(ch) ch.RowState <> DataRowState.Deleted).FirstOrDefault(AddressOf MatchesLinkedOutcome)


        Dim newSum As Decimal = Decimal.Parse(tbAmount.Text.Trim, NumberStyles.Currency)
        Dim currentSumPaid = ClaimHistoryHelper.GetTotalPaid(GetCreditorRegistryDS)
        ' Rows marked deleted are not counted, like in the lookup above.
        Dim currentSumPaidCount = GetCreditorRegistryDS.CreditorClaimHistory.Where(Function(ch) ch.RowState <> DataRowState.Deleted).Count()

        ' confirmedClosingDebt is True when the claim is not tied to this transaction (no
        ' transaction_id, or a different one) and a matching history row exists. The messages then
        ' speak of repayment ("погашения") rather than origin ("возникновения"). After the next
        ' check, True also guarantees claimHistoryRow is not Nothing, which the remainder formula
        ' for sums relies on.
        confirmedClosingDebt = claimRow.Istransaction_idNull OrElse claimRow.transaction_id <> GetTransactionIdForLinkedClaim
        If confirmedClosingDebt AndAlso claimHistoryRow Is Nothing Then
            confirmedClosingDebt = False
        End If

        If _amountChanged OrElse _isSourceEdited OrElse _categoryChanged Then
            sb.Append("Внесены изменения в связанное текущее требование:")
        End If

        ' A changed payment date is checked against the claim. As a repayment it may not precede
        ' claim_date. As the origin, when no linked history row exists, it may not come after the
        ' earliest repayment date from ClaimHistoryHelper. Either failure shows an alert and
        ' returns False.
        If _isSourceEdited Then
            If confirmedClosingDebt Then
                'Дата проведения расхода не может быть меньше 
                If claimRow.claim_date > CDate(mtbPaymentDate.Text) Then
                    Alert.Info(Me, "Дата платежа не может быть раньше, чем дата возникновения текущего требования.")
                    Return False
                End If

            Else
                If claimHistoryRow Is Nothing Then
                    Dim toDate = ClaimHistoryHelper.GetEarliestPaymentDate(GetCreditorRegistryDS)
                    If toDate.HasValue Then
                        If toDate < CDate(mtbPaymentDate.Text) Then
                            Alert.Info(Me, "Дата платежа и возникновения требования не может быть позже, чем дата погашения требования.")
                            Return False
                        End If
                    End If
                End If
            End If
            sb.AppendLine()
            sb.AppendFormat("Дата {0} {1}", IIf(confirmedClosingDebt, "погашения", "возникновения"), CDate(mtbPaymentDate.Text).ToShortDateString)
        End If
        If _categoryChanged Then
            ' For a transfer that repays the claim, a category change is not reported. Instead the
            ' edit-claim confirmation follows whether the date or amount changed, and
            ' _categoryChanged is cleared so later code sees no category change.
            If confirmedClosingDebt AndAlso (_accountingType = AccountingTypeEnum.Transfer) Then
                confirmedEditClaimMsg = _isSourceEdited OrElse _amountChanged
                _categoryChanged = False
            Else
                sb.AppendLine()
                sb.AppendFormat("Назначение ""{0}""", cmbCategory.Text)
            End If
        End If
        ' при изменении суммы
        If _amountChanged Then
            sb.AppendLine()
            sb.AppendFormat("Сумма {0}требования {1} руб.", IIf(confirmedClosingDebt, "погашения ", String.Empty),
                            Util.FormatCurrency(newSum))

            ' For a repayment, the new amount may neither exceed claim_sum nor push total
            ' repayments past it. Example: claim_sum 1000 and total paid 700, of which this row is
            ' 200, with a new amount of 600 gives 1000 − (700 − 200 + 600) = −100, so it is
            ' rejected.
            If confirmedClosingDebt Then
                If claimRow.claim_sum < newSum Then
                    Alert.Info(Me, "Сумма погашения не может быть больше суммы текущего требования. Внесите изменения в требование, после этого измените сумму расхода.")
                    Return False
                ElseIf (claimRow.claim_sum - (currentSumPaid - claimHistoryRow.sum_paid + newSum)) < 0 Then
                    Alert.Info(Me, "Сумма погашения требования не может превышать остаток к погашению.")
                    Return False
                End If
            Else
                ' When the only live history row is the claim's own linked outcome, the sum check
                ' is skipped. Otherwise the claim amount may not drop below what has been repaid;
                ' for example, 800 paid with a new amount of 500 is rejected.
                If (currentSumPaidCount = 1) AndAlso (claimHistoryRow IsNot Nothing) AndAlso (claimRow.transaction_id = claimHistoryRow.outcome_id) Then

                Else
                    If currentSumPaid > newSum Then
                        Alert.Info(Me, "Сумма требования не может быть меньше суммы погашений. Внесите изменения в погашения, после этого измените сумму расхода.")
                        Return False
                    End If
                End If
            End If
        End If

        ' Status changes set at most one confirmation flag. A confirmation edit marks the claim
        ' "НЕ погашено" when a linked history row exists and, for a repayment, returns True at
        ' once before the summary alert. The other edits mark it "ПОГАШЕНО" only when no live
        ' history rows remain.
        If _claimStatusChanged Then
            If _isConfirmEdited Then
                confirmedSetNotSatisfiedStatusToClaim = claimHistoryRow IsNot Nothing
                If confirmedClosingDebt Then Return True
            ElseIf _isAttachEdited OrElse _isCollateralSource OrElse _cancelledStatusChanged Then
                confirmedSetSatisfiedStatusToClaim = (currentSumPaidCount = 0)
            End If
            If confirmedSetNotSatisfiedStatusToClaim OrElse confirmedSetSatisfiedStatusToClaim Then
                If sb.Length > 0 Then
                    sb.Append(ControlChars.NewLine).Append(ControlChars.NewLine)
                End If
                sb.AppendFormat("У расхода есть связанное текущее требование, его статус изменится на ""{0}""",
                                IIf(confirmedSetNotSatisfiedStatusToClaim, "НЕ погашено", "ПОГАШЕНО"))
            End If
        End If

        ' The collected summary is shown only when something was appended and the form settings do
        ' not carry DontSaveInDB; a True result means the caller may proceed.
        If Not FormSettings.FormSettingFlags.HasFlag(FieldOptions.DontSaveInDB) AndAlso sb.Length > 0 Then
            Alert.Info(Me, sb.ToString)
        End If

        Return True
    End Function
End Class
End Namespace
