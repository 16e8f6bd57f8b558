' Prepares the account transaction edit form and validates its input for three kinds of accounting
' operation: transfers between account groups, income, and outcome. LoadTransactionDetails reads
' TransactionRow and the rows in _accountData.AccountTransaction, looks up related debtor
' accounts, debtors, users and creditor claims, and then sets up the combo boxes, labels,
' visibility and checkbox state for the active _accountingType. It also writes shared fields such
' as _currentClaimId, _claimQueue, _claimNumberLine and _isPhysicalDebtor, which other members of
' the partial class read. ValidateTransaction checks the controls this setup made visible and
' returns one combined result from a single ValidationContext.
Imports OBVEVO.ActionLog
Imports OBVEVO.UIBase.ActionLog
Imports OBVEVO.Data
Imports OBVEVO.UIBase
Imports OBVEVO.Common.Validation

Imports OBVEVO.Data.BO.ClosingTransactionsBO
Imports OBVEVO.DataUtils

Namespace CreditorClaims
Partial Public Class AccountTransactionForm
    Inherits Form

#Region "Create Account Transaction"

    ''' <summary>
    ''' Sets up the transaction edit form
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadTransactionDetails()

        ' Each branch sets up a different subset of controls, so every control the branch relies
        ' on has its visibility and label set explicitly here rather than relying on designer
        ' defaults.
        Select Case _accountingType
            Case DBCommon.AccountingTypeEnum.Transfer
                ' A transfer is stored as two transaction rows, and the sign of
                ' TransactionRow.amount decides which one is the source. IIf evaluates both of its
                ' arguments, so AccountTransaction(1) must exist even when it is not the value
                ' chosen. For example, amount = -500 makes TransactionRow's account the source and
                ' row 1's account the target; amount = 500 or 0 reverses them.
                Dim sourceAccountId =
                        CType(IIf(
                            TransactionRow.amount < 0, TransactionRow.account_id, _accountData.AccountTransaction(1).account_id),
                         Guid)

                ' This mirrors the source expression with the branches swapped, so source and
                ' target always come from different rows.
                Dim targetAccountId =
                    CType(IIf(
                        TransactionRow.amount < 0, _accountData.AccountTransaction(1).account_id, TransactionRow.account_id),
                         Guid)

                ' Selecting the group combos first matters, because the debtor account combos
                ' below are bound according to the account type found for these accounts.
                SelectNameGuidComboItem(cmbAccountSource, sourceAccountId)
                SelectNameGuidComboItem(cmbAccountTarget, targetAccountId)

                ' Debtor account bindings are restored only for a saved transfer. A new transfer
                ' leaves both debtor combos to be filled once the user picks the groups.
                If _transactionId <> Guid.Empty Then
                    ' Assigning Nothing to a Guid gives Guid.Empty, so a null debtor account on
                    ' either row leaves that side at Guid.Empty.
                    Dim sourceAccountDebtorId As Guid = Nothing
                    Dim targetAccountDebtorId As Guid = Nothing
                    ' The same sign rule used for the groups decides which row's debtor account
                    ' belongs to the source and which to the target.
                    If TransactionRow.amount < 0 Then
                        If Not TransactionRow.Isdeptor_account_idNull Then sourceAccountDebtorId = TransactionRow.deptor_account_id
                        If Not _accountData.AccountTransaction(1).Isdeptor_account_idNull Then targetAccountDebtorId = _accountData.AccountTransaction(1).deptor_account_id
                    Else
                        If Not TransactionRow.Isdeptor_account_idNull Then targetAccountDebtorId = TransactionRow.deptor_account_id
                        If Not _accountData.AccountTransaction(1).Isdeptor_account_idNull Then sourceAccountDebtorId = _accountData.AccountTransaction(1).deptor_account_id
                    End If

                    ' FirstOrDefault yields Nothing when no debtor account row comes back, and the
                    ' check below skips binding in that case, so the combo keeps its current
                    ' items.
                    Dim deptorSourceAccount = BO.DeptorAccountBO.GetById(sourceAccountDebtorId).DeptorAccount.FirstOrDefault
                    If deptorSourceAccount IsNot Nothing AndAlso Not deptorSourceAccount.Isaccount_typeNull Then
                        BindAccountComboBox(cmbDebtorAccountSource, CType(deptorSourceAccount.account_type, DBCommon.AccountTypeEnum), True)
                    End If

                    Dim deptorTargetAccount = BO.DeptorAccountBO.GetById(targetAccountDebtorId).DeptorAccount.FirstOrDefault
                    If deptorTargetAccount IsNot Nothing AndAlso Not deptorTargetAccount.Isaccount_typeNull Then
                        BindAccountComboBox(cmbDebtorAccountTarget, CType(deptorTargetAccount.account_type, DBCommon.AccountTypeEnum), True)
                    End If

                    ' Selection happens after binding because SelectAccountById searches the items
                    ' that BindAccountComboBox has just loaded.
                    SelectAccountById(cmbDebtorAccountSource, sourceAccountDebtorId)
                    SelectAccountById(cmbDebtorAccountTarget, targetAccountDebtorId)
                End If

                lblCategory.Text = "Вид перевода:"

                ' Transfer kinds come from the "E" category set and use the plain name column,
                ' sorted alphabetically. Outcome uses the same set but shows name_outcome instead.
                Dim accountCategories = BO.AccountCategoryBO.GetByType("E")
                cmbCategory.DataSource = accountCategories.AccountCategory.Select(Function(i) i.name).OrderBy(Function(i) i)

                gbBasing.Text = "Обоснование переноса"

                lblAccountSource.Text = "Из учётной группы:"
                lblAccountTarget.Text = "В учётную группу:"

                lblSubcategory.Text = "Цель перевода:"
                lblSubcategory.Visible = True
                listDebit.Visible = True
                ' The debit list is initialised with empty filter values. The Outcome branch calls
                ' the same Init with identical arguments.
                listDebit.Init(Lookup.LFilters.CategoriesDebits, False, String.Empty, New String() {}, False, -1)

                lblDebtorAccountTarget.Visible = True
                cmbDebtorAccountTarget.Visible = True
                lblAccountSource.Visible = True
                pvAccountSource.Visible = True
                cmbAccountSource.Visible = True
                lblAccountSourceText.Visible = True

                lblDebtorAccountSource.Visible = True
                cmbDebtorAccountSource.Visible = True

                ' Payer, queue and claim controls apply only to outcome and income, so they are
                ' hidden for a transfer.
                lblPayer.Visible = False
                tbPayer.Visible = False
                linkPayer.Visible = False

                lblCurClaimsQueue.Visible = False
                cmbCurClaimsQueue.Visible = False
                pvCurClaim.Visible = False
                cbOutcomeOnProcedure.Visible = False
                cbOpenFormDialogCreateClaimCur.Visible = False

                lblFullNameClaimQuque.Visible = False
                lblHelpOutcomeOnProcedure.Visible = False

                cbIsConfirmed.Text = "Перенос подтвержден платежным документом"
                ' A null confirmation flag counts as confirmed, so new transfers start with the
                ' document-confirmation box checked.
                If TransactionRow.Isoutcome_is_confirmedNull Then
                    cbIsConfirmed.Checked = True
                Else
                    cbIsConfirmed.Checked = TransactionRow.outcome_is_confirmed
                End If

                ' The document number and type fields follow the checkbox only at load time here.
                ' Later toggling must be handled wherever the checkbox change is processed.
                tbDocNum.Enabled = cbIsConfirmed.Checked
                tbDocType.Enabled = cbIsConfirmed.Checked

                'вывод связанного текущего требования
                If Not _isCopy AndAlso Not TransactionRow.Iscur_claim_idNull Then
                    Dim resultClaimCurOutcomeIn = BO.CreditorClaimBO.GetById(TransactionRow.cur_claim_id)
                    If Not resultClaimCurOutcomeIn Is Nothing Then

                        ' These fields are shared state that other members of the form read when
                        ' opening or updating the linked claim.
                        _currentClaimId = TransactionRow.cur_claim_id
                        _claimQueue = resultClaimCurOutcomeIn._queue

                        If Not resultClaimCurOutcomeIn.Isnumber_lineNull Then
                            _claimNumberLine = resultClaimCurOutcomeIn.number_line
                        End If

                        ' The queue number, narrowed to a byte, decides the link caption: an
                        ' active status shows the РТК repayment caption, anything else the
                        ' current-claim caption.
                        If CreditorClaimService2.IsActiveStatus(CByte(_claimQueue)) Then
                            linkOpenClaim.Text = "Связанное погашение требования РТК"
                        Else
                            linkOpenClaim.Text = "Связанное текущее требование"
                        End If

                        linkOpenClaim.Visible = True
                    End If
                End If
            ' Income and Outcome share this case. Each gets its own If block, and both then fall
            ' through to the common debtor account binding at the end.
            Case DBCommon.AccountingTypeEnum.Income, DBCommon.AccountingTypeEnum.Outcome
                If _accountingType = DBCommon.AccountingTypeEnum.Income Then

                    Dim accountCategories As AccountDS
                    lblCategory.Text = "Источник поступления:"
                    lblPayer.Text = "Плательщик:"
                    lblSubcategory.Text = "Подкатегория:"
                    ' A new income transaction preselects the target group named "Основной" and
                    ' binds main-type debtor accounts. The loop scans every item, so if several
                    ' items carry that name, the last one stays selected.
                    If _transactionId = Guid.Empty Then
                        For i = 0 To cmbAccountTarget.Items.Count - 1
                            Dim item = CType(cmbAccountTarget.Items(i), NameIdComboItem)
                            If item.Name.Equals("Основной") Then
                                cmbAccountTarget.SelectedIndex = i
                                BindAccountComboBox(cmbDebtorAccountTarget, DBCommon.AccountTypeEnum.Main, True)
                            End If
                        Next
                    Else
                        SelectNameGuidComboItem(cmbAccountTarget,
                            TransactionRow.account_id)

                    End If
                    ' Income sources come from the "I" category set, shown through name_income and
                    ' sorted.
                    accountCategories = BO.AccountCategoryBO.GetByType("I")
                    cmbCategory.DataSource =
                        accountCategories.AccountCategory.Select(Function(i) i.name_income).OrderBy(Function(i) i)
                    lblCurClaimsQueue.Visible = False
                    cmbCurClaimsQueue.Visible = False
                    pvCurClaim.Visible = False
                    cbOutcomeOnProcedure.Visible = False
                    cbOpenFormDialogCreateClaimCur.Visible = False

                    lblFullNameClaimQuque.Visible = False
                    lblHelpOutcomeOnProcedure.Visible = False

                    tbSubcategory.Visible = True

                    ' As with transfers, a null income confirmation flag starts the checkbox
                    ' checked.
                    If TransactionRow.Isincome_is_confirmedNull Then
                        cbIsConfirmed.Checked = True
                    Else
                        cbIsConfirmed.Checked = TransactionRow.income_is_confirmed
                    End If

                End If

                If _accountingType = DBCommon.AccountingTypeEnum.Outcome Then

                    lblCategory.Text = "Вид расходов:"
                    lblSubcategory.Text = "Цель расходов:"
                    lblPayer.Text = "Получатель:"

                    ' The target group caption copies the source caption's current text.
                    lblAccountTargetText.Text = lblAccountSourceText.Text

                    listDebit.Visible = True

                    tbPayer.ReadOnly = True

                    ' This default from _isAutoBasing applies to saved transactions. For a new
                    ' transaction it is overwritten further down, depending on
                    ' _hasOriginalTransaction.
                    cbOutcomeOnProcedure.Checked = _isAutoBasing

                    ' Deptor(0) requires the procedure's debtor to return at least one row, and
                    ' the physical/non-physical result drives both the queue list contents and the
                    ' index choices below.
                    Dim deptor As DeptorDS.DeptorRow = BO.DeptorBO.GetById(GetManProcRow.deptor_id).Deptor(0)

                    _isPhysicalDebtor = BO.DeptorBO.IsPhysical(deptor)

                    'Заполнение коллекции очередей ФЛ и ЮЛ
                    If _isPhysicalDebtor Then
                        cmbCurClaimsQueue.Items.AddRange(New Object() {_firstQueueAlimonyLabel,
                                                        _physicalQueueNameB,
                                                        _physicalQueueNameC,
                                                        _fourthQueueOtherLabel,
                                                       "выбрать очередь", "не добавлять"})
                    Else
                        cmbCurClaimsQueue.Items.AddRange(New Object() {_firstQueueLabel,
                                                   _defaultQueueLabel,
                                                   _nonPhysicalQueueNameC,
                                                    _fourthQueueLabel,
                                                   _fifthQueueLabel,
                                                   "выбрать очередь", "не добавлять"})
                    End If

                    ' The initial state of the open-claim-dialog checkbox comes from the current
                    ' user's stored preference, looked up by WorkspaceState.CurrentUser.Id;
                    ' User(0) requires that row to exist.
                    cbOpenFormDialogCreateClaimCur.Checked _
                            = BO.UserBO.GetById(WorkspaceState.CurrentUser.Id).User(0).
                                open_create_form_claim_cur

                    ' With or without an original transaction the index rule is the same: the hint
                    ' or either debit flag picks _bankFeeQueueIndex, otherwise the debtor-specific
                    ' default. The only difference is that an original transaction then locks the
                    ' queue controls.
                    If _hasOriginalTransaction Then
                        If _isPhysicalDebtor Then
                            If _basingHintShown OrElse _hasDebitFlagC OrElse _hasDebitFlagD Then

                                cmbCurClaimsQueue.SelectedIndex = _bankFeeQueueIndex
                            Else

                                cmbCurClaimsQueue.SelectedIndex = _defaultQueueIndexPhysical
                            End If
                        Else


                            If _basingHintShown OrElse _hasDebitFlagC OrElse _hasDebitFlagD Then

                                cmbCurClaimsQueue.SelectedIndex = _bankFeeQueueIndex
                            Else

                                cmbCurClaimsQueue.SelectedIndex = _defaultQueueIndexNonPhysical
                            End If
                        End If

                        cmbCurClaimsQueue.Enabled = False
                        lblCurClaimsQueue.Enabled = False
                        pvCurClaim.Visible = False

                        cbOpenFormDialogCreateClaimCur.Enabled = False
                    Else
                        If _isPhysicalDebtor Then
                            If _basingHintShown OrElse _hasDebitFlagC OrElse _hasDebitFlagD Then
                                cmbCurClaimsQueue.SelectedIndex = _bankFeeQueueIndex
                            Else
                                cmbCurClaimsQueue.SelectedIndex = _defaultQueueIndexPhysical
                            End If
                        Else
                            If _basingHintShown OrElse _hasDebitFlagC OrElse _hasDebitFlagD Then
                                cmbCurClaimsQueue.SelectedIndex = _bankFeeQueueIndex
                            Else
                                cmbCurClaimsQueue.SelectedIndex = _defaultQueueIndexNonPhysical
                            End If
                        End If
                    End If

                    ' For a new outcome, _accountId decides the target group. With no preset
                    ' account, or one not found in the list, the item named "Собственные средства
                    ' АУ" is selected with own-funds debtor accounts, but only if nothing is
                    ' selected yet.
                    If _transactionId = Guid.Empty Then
                        If _accountId = Guid.Empty Then
                            If cmbAccountTarget.SelectedIndex = -1 Then
                                For i = 0 To cmbAccountTarget.Items.Count - 1
                                    Dim item = CType(cmbAccountTarget.Items(i), NameIdComboItem)
                                    If item.Name.Equals("Собственные средства АУ") Then
                                        cmbAccountTarget.SelectedIndex = i
                                        BindAccountComboBox(cmbDebtorAccountTarget, DBCommon.AccountTypeEnum.OwnFunds, True)
                                    End If
                                Next
                            End If
                        Else
                            ' This matches on the combo item ID rather than the name, so a preset
                            ' account is found even when group names repeat.
                            Dim itemn = (From NameIdComboItem As NameIdComboItem In cmbAccountTarget.Items Where NameIdComboItem.ID = _accountId).FirstOrDefault
                            If itemn Is Nothing Then
                                If cmbAccountTarget.SelectedIndex = -1 Then
                                    For i = 0 To cmbAccountTarget.Items.Count - 1
                                        Dim item = CType(cmbAccountTarget.Items(i), NameIdComboItem)
                                        If item.Name.Equals("Собственные средства АУ") Then
                                            cmbAccountTarget.SelectedIndex = i
                                            BindAccountComboBox(cmbDebtorAccountTarget, DBCommon.AccountTypeEnum.OwnFunds, True)
                                        End If
                                    Next

                                End If
                            Else
                                cmbAccountTarget.SelectedItem = itemn
                                ' The account type is taken from cmbDebtorAccountTarget itself
                                ' through GetAccountType, and the combo is then rebound with that
                                ' type.
                                BindAccountComboBox(cmbDebtorAccountTarget, GetAccountType(cmbDebtorAccountTarget), True)

                                ' This takes the first row of _accountData.AccountTransaction,
                                ' with no filter, to preselect its debtor account when that row
                                ' holds a non-empty one.
                                Dim deptorTransactionTarget = (From disp As AccountDS.AccountTransactionRow In _accountData.AccountTransaction).FirstOrDefault

                                If deptorTransactionTarget IsNot Nothing AndAlso
                                   Not deptorTransactionTarget.Isdeptor_account_idNull AndAlso
                                   Not deptorTransactionTarget.deptor_account_id = Guid.Empty Then

                                    ' Debtor combo items are matched on Item2 against the stored
                                    ' deptor_account_id. If nothing matches, the current selection
                                    ' is left as it is.
                                    Dim itemdeptorTarget = (From debtorItem As AccountItem2 In cmbDebtorAccountTarget.Items Where debtorItem.Item2 = deptorTransactionTarget.deptor_account_id).FirstOrDefault

                                    If itemdeptorTarget IsNot Nothing Then
                                        cmbDebtorAccountTarget.SelectedItem = itemdeptorTarget
                                    End If

                                End If

                            End If
                        End If

                        ' A new outcome that is not based on an original transaction is marked as
                        ' an outcome on the procedure. One created from an original transaction is
                        ' not.
                        If _hasOriginalTransaction Then
                            cbOutcomeOnProcedure.Checked = False
                        Else
                            cbOutcomeOnProcedure.Checked = True
                        End If

                        'Вывод созданного (не по процедуре) текущего требования в выбора очереди
                        If _hasOriginalTransaction AndAlso Not TransactionRow.Iscur_claim_idNull Then
                            Dim resultClaimCurOutcome = BO.CreditorClaimBO.GetById(TransactionRow.cur_claim_id)
                            If Not resultClaimCurOutcome Is Nothing Then


                                _currentClaimId = TransactionRow.cur_claim_id
                                _claimQueue = resultClaimCurOutcome._queue

                                cmbCurClaimsQueue.Visible = False
                                lblCurClaimsQueue.Visible = False

                                lblFullNameClaimQuque.Visible = False
                                cbOpenFormDialogCreateClaimCur.Visible = False

                                If Not resultClaimCurOutcome.Isnumber_lineNull Then
                                    _claimNumberLine = resultClaimCurOutcome.number_line
                                End If
                                If _isPhysicalDebtor Then
                                    cmbCurClaimsQueue.SelectedIndex = _claimsQueueIndex
                                Else
                                    cmbCurClaimsQueue.SelectedIndex = _nonPhysicalQueueIndexAccountTarget
                                End If

                            End If

                            cbOpenFormDialogCreateClaimCur.Enabled = False
                            linkOpenClaim.Visible = True

                            pvCurClaim.Visible = False
                        End If
                    Else
                        ' A copy carries no claim link, but its queue is restored from the source
                        ' claim. Queue numbers 11 to 15 map to their own index fields and note
                        ' captions (11 uses _bankFeeQueueIndex); any other queue number leaves the
                        ' earlier selection unchanged.
                        If _isCopy Then
                            If Not TransactionRow.Iscur_claim_idNull Then
                                Dim resultClaimCur = BO.CreditorClaimBO.GetById(TransactionRow.cur_claim_id)
                                If Not resultClaimCur Is Nothing Then

                                    Select Case resultClaimCur._queue
                                        Case 11
                                            If _isPhysicalDebtor Then
                                                lblFullNameClaimQuque.Text = _firstQueueNoteAlimony
                                            Else
                                                lblFullNameClaimQuque.Text = _firstQueueNote
                                            End If

                                            cmbCurClaimsQueue.SelectedIndex = _bankFeeQueueIndex
                                        Case 12
                                            If _isPhysicalDebtor Then
                                                lblFullNameClaimQuque.Text = _fullQueueNamePhysical13
                                            Else
                                                lblFullNameClaimQuque.Text = _fullQueueNameNonPhysical13
                                            End If

                                            cmbCurClaimsQueue.SelectedIndex = _queueIndex12
                                        Case 13
                                            If _isPhysicalDebtor Then
                                                lblFullNameClaimQuque.Text = _fullQueueNamePhysical14
                                            Else
                                                lblFullNameClaimQuque.Text = _fullQueueNameNonPhysical14
                                            End If

                                            cmbCurClaimsQueue.SelectedIndex = _queueIndex13
                                        Case 14
                                            If _isPhysicalDebtor Then
                                                lblFullNameClaimQuque.Text = _fourthQueueNoteOther
                                            Else
                                                lblFullNameClaimQuque.Text = _fourthQueueNote
                                            End If

                                            cmbCurClaimsQueue.SelectedIndex = _queueIndex14
                                        Case 15
                                            lblFullNameClaimQuque.Text = _fifthQueueNote

                                            cmbCurClaimsQueue.SelectedIndex = _queueIndex15
                                    End Select
                                End If
                            Else
                                ' A copy with no claim falls back to the debtor-specific default
                                ' queue.
                                If _isPhysicalDebtor Then
                                    cmbCurClaimsQueue.SelectedIndex = _defaultQueueIndexPhysical
                                Else
                                    cmbCurClaimsQueue.SelectedIndex = _defaultQueueIndexNonPhysical
                                End If


                            End If
                        Else
                            'выбор очереди если ТЗ создается по нажатию на вывод

                            If _isPhysicalDebtor Then
                                ' For a saved, non-copy outcome the claims or account-target index
                                ' is selected first. The linked-claim block below may then hide
                                ' the picker.
                                cmbCurClaimsQueue.SelectedIndex = _claimsQueueIndex
                            Else
                                cmbCurClaimsQueue.SelectedIndex = _nonPhysicalQueueIndexAccountTarget
                            End If

                        End If


                        ' A stored procedure flag overrides the _isAutoBasing default set earlier.
                        ' A null flag keeps that default.
                        If Not TransactionRow.Isis_outcome_on_procedureNull Then
                            cbOutcomeOnProcedure.Checked = TransactionRow.is_outcome_on_procedure
                        End If

                        If Not TransactionRow.Isaccount_idNull Then
                            SelectNameGuidComboItem(cmbAccountTarget,
                                TransactionRow.account_id)
                        End If

                        'вывод связанного текущего требования
                        If Not _isCopy AndAlso Not TransactionRow.Iscur_claim_idNull Then
                            Dim resultClaimCurOutcomeIn = BO.CreditorClaimBO.GetById(TransactionRow.cur_claim_id)
                            If Not resultClaimCurOutcomeIn Is Nothing Then

                                _currentClaimId = TransactionRow.cur_claim_id
                                _claimQueue = resultClaimCurOutcomeIn._queue

                                cmbCurClaimsQueue.Visible = False
                                lblCurClaimsQueue.Visible = False

                                lblFullNameClaimQuque.Visible = False
                                cbOpenFormDialogCreateClaimCur.Visible = False

                                If Not resultClaimCurOutcomeIn.Isnumber_lineNull Then
                                    _claimNumberLine = resultClaimCurOutcomeIn.number_line
                                End If

                                If CreditorClaimService2.IsActiveStatus(CByte(_claimQueue)) Then
                                    linkOpenClaim.Text = "Связанное погашение требования РТК"

                                Else
                                    linkOpenClaim.Text = "Связанное текущее требование"
                                End If
                            Else
                                If _isPhysicalDebtor Then
                                    cmbCurClaimsQueue.SelectedIndex = _claimsQueueIndex
                                Else
                                    cmbCurClaimsQueue.SelectedIndex = _nonPhysicalQueueIndexAccountTarget
                                End If
                            End If

                            cbOpenFormDialogCreateClaimCur.Enabled = False
                            linkOpenClaim.Visible = True

                            pvCurClaim.Visible = False
                        End If
                    End If
                    ' Outcome kinds come from the same "E" set as transfers but are shown through
                    ' name_outcome.
                    Dim accountCategories2 = BO.AccountCategoryBO.GetByType("E")
                    cmbCategory.DataSource =
                        accountCategories2.AccountCategory.Select(Function(i) i.name_outcome).OrderBy(Function(i) i)

                    listDebit.Init(Lookup.LFilters.CategoriesDebits, False, String.Empty, New String() {}, False, -1)
                    If TransactionRow.Isoutcome_is_confirmedNull Then
                        cbIsConfirmed.Checked = True
                    Else
                        cbIsConfirmed.Checked = TransactionRow.outcome_is_confirmed
                    End If
                End If

                ' For saved income and outcome transactions, the debtor account combo is bound by
                ' type. The stored debtor account gives that type when present; otherwise the type
                ' is derived from the account's group.
                If _transactionId <> Guid.Empty Then
                    If TransactionRow.Isdeptor_account_idNull Then
                        If Not TransactionRow.Isaccount_idNull Then
                            ' The group number maps directly to a type: 1 gives Main, 3 gives
                            ' Pledge, 4 gives Earnest, and anything else gives OwnFunds, so group
                            ' 2 binds own-funds accounts. No debtor account is selected on this
                            ' path.
                            Dim account = BO.AccountBO.GetByIdWithoutOpenTransaction(TransactionRow.account_id).Account(0)
                            Dim accountTypeN As DBCommon.AccountTypeEnum
                            Select Case account.account_group
                                Case 1
                                    accountTypeN = DBCommon.AccountTypeEnum.Main
                                Case 4
                                    accountTypeN = DBCommon.AccountTypeEnum.Earnest
                                Case 3
                                    accountTypeN = DBCommon.AccountTypeEnum.Pledge
                                Case Else
                                    accountTypeN = DBCommon.AccountTypeEnum.OwnFunds
                            End Select
                            BindAccountComboBox(cmbDebtorAccountTarget, accountTypeN, True)
                        End If
                    Else
                        Dim debtorAccount = BO.DeptorAccountBO.GetById(TransactionRow.deptor_account_id).DeptorAccount.FirstOrDefault


                        ' A debtor account with a null type is bound as OwnFunds, and its own id
                        ' is then selected from the rebound list.
                        If debtorAccount.Isaccount_typeNull Then
                            BindAccountComboBox(cmbDebtorAccountTarget, DBCommon.AccountTypeEnum.OwnFunds, True)
                        Else
                            BindAccountComboBox(cmbDebtorAccountTarget, CType(debtorAccount.account_type, DBCommon.AccountTypeEnum), True)
                        End If

                        SelectAccountById(cmbDebtorAccountTarget, debtorAccount.deptor_account_id)
                    End If
                End If
        End Select


    End Sub


#End Region


#Region "Validation"


    ''' <summary>
    ''' Validates only the controls relevant to the current accounting type, then the shared dates
    ''' and amount, and returns the combined result.
    ''' </summary>
    Private Function ValidateTransaction() As Boolean

        ' Every check is recorded in this one context, and Validated at the end reflects all of
        ' them, tooltips included, through ttValidation.
        Dim _validationContext As New ValidationContext(ttValidation)


        Select Case _accountingType
            Case DBCommon.AccountingTypeEnum.Income
                ' Income needs a target group and a valid debtor account. Outcome adds a queue
                ' choice and, in some cases, a payer.
                pvAccountTarget.ControlValidate(_validationContext.ValidateRequired(Me.cmbAccountTarget))
                ValidateAccountCombo(_validationContext, cmbDebtorAccountTarget)
            Case DBCommon.AccountingTypeEnum.Outcome
                pvAccountTarget.ControlValidate(_validationContext.ValidateRequired(Me.cmbAccountTarget))
                ValidateAccountCombo(_validationContext, cmbDebtorAccountTarget)
                pvCurClaim.ControlValidate(_validationContext.ValidateRequiredCmbCurQueue(Me.cmbCurClaimsQueue))

                ' A recipient is required only when a target group other than "Собственные
                ' средства АУ" is selected and the queue is not "не добавлять". In every other
                ' case the payer field is explicitly marked valid so that an earlier error is
                ' cleared.
                If cmbAccountTarget.Items.Count > 0 _
                    AndAlso cmbAccountTarget.SelectedItem IsNot Nothing _
                    AndAlso Not CType(cmbAccountTarget.SelectedItem, NameIdComboItem).Name.Equals("Собственные средства АУ") _
                    AndAlso Not cmbCurClaimsQueue.SelectedItem.Equals("не добавлять") Then

                    _validationContext.ValidateRequired(Me.tbPayer)
                Else
                    _validationContext.MarkValid(Me.tbPayer)
                End If

            ' A transfer needs both groups and both debtor accounts, and the two groups must
            ' differ.
            Case DBCommon.AccountingTypeEnum.Transfer
                pvAccountTarget.ControlValidate(_validationContext.ValidateRequired(Me.cmbAccountTarget))
                pvAccountSource.ControlValidate(_validationContext.ValidateRequired(Me.cmbAccountSource))
                ValidateAccountCombo(_validationContext, cmbDebtorAccountTarget)
                ValidateAccountCombo(_validationContext, cmbDebtorAccountSource)
                ' Sameness is judged by display name, not ID, and stays False unless both combos
                ' have a selection. For example, source "Основной" and target "Основной" gives
                ' True.
                Dim sameAccount As Boolean
                If cmbAccountTarget.SelectedIndex <> -1 AndAlso cmbAccountSource.SelectedIndex <> -1 Then
                    Dim targetName = CType(cmbAccountTarget.SelectedItem, NameIdComboItem).Name
                    Dim sourceName = CType(cmbAccountSource.SelectedItem, NameIdComboItem).Name
                    sameAccount = targetName = sourceName
                End If

                ' The target validator is first reset to valid, given the same-group message only
                ' when needed, and then re-evaluated, so a stale message does not remain once the
                ' groups differ.
                If _validationContext.ValidateRequired(Me.cmbAccountTarget) Then
                    pvAccountTarget.ControlValidate(True)
                    If sameAccount Then pvAccountTarget.ValidMessage _
                        = "Перенос средств в рамках одной учетной группы невозможен"
                    pvAccountTarget.ControlValidate(Not sameAccount)
                Else
                    pvAccountTarget.ControlValidate(False)
                End If

                ' The same-group result is also passed to the shared context, so the returned
                ' Validated value takes the rule into account, not just the on-screen validator.
                _validationContext.ValidateIf(Me.cmbAccountTarget, sameAccount, "Перенос средств в рамках одной учетной группы невозможен")

        End Select

        ' Both dates are checked for presence and then for date format, for every accounting type.
        _validationContext.ValidateRequired(Me.mtbTransactionDate)
        _validationContext.ValidateDate(Me.mtbTransactionDate)
        _validationContext.ValidateRequired(Me.mtbPaymentDate)
        _validationContext.ValidateDate(Me.mtbPaymentDate)

        _validationContext.ValidateRequired(Me.tbAmount)
        ' The amount must parse as currency of at least 0.01, so zero and negative entries fail;
        ' the sign of a transfer comes from the row layout, not from this field.
        _validationContext.ValidateCurrency(Me.tbAmount, 0.01, Double.MaxValue)

        ' The result covers every check recorded above, including those whose outcome was not
        ' passed to a panel validator.
        Return _validationContext.Validated

    End Function

#End Region


End Class

End Namespace
