' Keeps a cash-movement form's edits in step with the linked creditor claim rows, and saves the
' transaction in one database transaction. Field-change events feed OnTransactionFieldChanged,
' which pushes payment date and amount into the in-memory claim and claim-history rows through
' UpdateClaimRows and the Sync methods, re-validates, and rebinds the debtor account lists.
' RefreshClaimQueue adapts the queue-related controls to the chosen queue label. SaveTransaction
' checks permissions, opens a ReadCommitted transaction unless saving to the database is switched
' off, fills and stores the rows, handles debtor debts, statistics, attached files and claim
' creation, then commits. Any early exit or exception leaves the open transaction to be rolled
' back.
Imports System.Data.SqlClient
Imports System.Text
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports log4net
Imports GARTARO.UserPermission
Imports OBVEVO.Analytics
Imports GARTARO.Data.CS.ItemListCreditorClaim.Controllers
Imports OBVEVO.Common.Validation
Imports GARTARO.Data.CS.DebitorDebt.Forms
Imports GARTARO.Data.CS.BankruptcyEstate.SelectionCollateralProperty
Imports OBVEVO.UIBase
Imports DataUtils = OBVEVO.DataUtils

Namespace CreditorClaims
''' <summary>
''' форма движения средств
''' </summary>
Partial Public Class AccountTransactionForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies form values into the claim rows linked to TransactionRow; fieldKind All syncs all
    ''' four fields, and any other kind syncs only its one field, so each keystroke touches only
    ''' what changed.
    ''' </summary>
    Private Sub UpdateClaimRows(Optional ByVal fieldKind As AccountKind =
                                        AccountKind.All)
        ' Acts only when the transaction points at a real current claim (column not null and not
        ' Guid.Empty) and the registry dataset is loaded; otherwise nothing is changed.
        If Not TransactionRow Is Nothing AndAlso Not TransactionRow.Iscur_claim_idNull() _
                AndAlso TransactionRow.cur_claim_id <> Guid.Empty AndAlso
            Not GetCreditorRegistryDS Is Nothing Then
            ' The claim is the first non-deleted CreditorClaim row accepted by MatchesLinkedClaim;
            ' it is Nothing when none match, and each Sync method then skips it.
            Dim claim As CreditorRegistryDS.CreditorClaimRow = GetCreditorRegistryDS.CreditorClaim.Where(
                AddressOf CallbackCache.Instance.IsClaimNotDeleted).FirstOrDefault(AddressOf MatchesLinkedClaim)

            Dim claimHistory As CreditorRegistryDS.CreditorClaimHistoryRow
            ' The history row is looked up separately among active history rows, so a claim can be
            ' found without a history row and the reverse.
            claimHistory = GetCreditorRegistryDS.CreditorClaimHistory.Where(
                AddressOf CallbackCache.Instance.IsClaimActive).FirstOrDefault(AddressOf MatchesLinkedOutcome)

            Select Case fieldKind
                Case AccountKind.All
                    SyncPaymentDate(claim, claimHistory)
                    SyncAmount(claim, claimHistory)
                    SyncCategory(claim)
                    SyncMortgagedFlag(claim)
                Case AccountKind.TransactionPaymentDate
                    SyncPaymentDate(claim, claimHistory)
                Case AccountKind.TransactionAmount
                    SyncAmount(claim, claimHistory)
                Case AccountKind.TransactionCategory
                    SyncCategory(claim)
                Case AccountKind.MortgagedProperty
                    SyncMortgagedFlag(claim)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' For income only, recomputes show_in_report from the selected target account. It needs an
    ''' item selected in cmbAccountTarget, because the cast result's ID is read directly.
    ''' </summary>
    Private Sub UpdateShowInReport()
        If Not TransactionRow Is Nothing And _accountingType = DBCommon.AccountingTypeEnum.Income Then
            Dim accountId As Guid = DirectCast(cmbAccountTarget.SelectedItem,
                                         DataUtils.NameIdComboItem).ID
            ' The account is reloaded by id, and its first row supplies the inreport flag.
            Dim accountResult = AccountBO.GetById(accountId)
            Dim account As AccountDS.AccountRow = accountResult.Account(0)
            ' Result is True only when the account is in the report and cbReportShown is
            ' unchecked; for example, inreport True with the box checked gives False.
            TransactionRow.show_in_report = account.inreport AndAlso Not cbReportShown.Checked
        End If
    End Sub

    ''' <summary>
    ''' сохранение даты в поле тр и кредиторской задолжности
    ''' </summary>
    Private Sub SyncPaymentDate(ByVal claim As CreditorRegistryDS.CreditorClaimRow,
                                   ByVal claimHistory As CreditorRegistryDS.CreditorClaimHistoryRow)

        ' The date is validated once and reused for both rows, so an incomplete masked date never
        ' reaches either row.
        Dim isDateValid = ValidationContext.DateIsValid(mtbPaymentDate, False)

        If claim IsNot Nothing Then
            ' Assigns only when the parsed date differs, so an unchanged date is not written back.
            If isDateValid AndAlso claim.claim_date <> CDate(mtbPaymentDate.Text) Then
                claim.claim_date = CDate(mtbPaymentDate.Text)
            End If
        End If
        If claimHistory IsNot Nothing Then
            ' The same entered date also becomes the history row's paid date, keeping claim date
            ' and payment date equal.
            If isDateValid AndAlso claimHistory.date_paid <> CDate(mtbPaymentDate.Text) Then
                claimHistory.date_paid = CDate(mtbPaymentDate.Text)
            End If

        End If
    End Sub

    ''' <summary>
    ''' сохранение суммы поступления из поля в кредиторской задолжности
    ''' </summary>
    Private Sub SyncAmount(ByVal claim As CreditorRegistryDS.CreditorClaimRow, ByVal claimHistory As CreditorRegistryDS.CreditorClaimHistoryRow)

        ' Both rows are skipped unless the amount text passes currency validation.
        Dim isAmountValid = ValidationContext.CurrencyIsValid(tbAmount)

        If claim IsNot Nothing Then
            ' A zero amount is never copied. For example, "0" leaves claim_sum as it was, while
            ' "1500" replaces a stored 1200. The comparison is done in Double, but the value is
            ' stored as Decimal.
            If isAmountValid AndAlso CDbl(tbAmount.Text) <> 0 AndAlso
                Convert.ToDouble(claim.claim_sum) <> CDbl(tbAmount.Text) Then
                claim.claim_sum = CDec(tbAmount.Text)
            End If
        End If

        If claimHistory IsNot Nothing Then
            ' Mirrors the claim-sum rule for the history row's paid sum, with the same zero and
            ' validity guards.
            If isAmountValid AndAlso CDbl(tbAmount.Text) <> 0 AndAlso
                Convert.ToDouble(claimHistory.sum_paid) <> CDbl(tbAmount.Text) Then
                claimHistory.sum_paid = CDec(tbAmount.Text)
            End If

        End If
    End Sub

    ''' <summary>
    ''' сохранение категории в кредиторской задолжности
    ''' </summary>
    Private Sub SyncCategory(ByVal claim As CreditorRegistryDS.CreditorClaimRow)
        ' The category combo text is stored as the claim's commitment, with a write only on a
        ' difference.
        If claim IsNot Nothing AndAlso claim.commitment <> cmbCategory.Text Then
            claim.commitment = cmbCategory.Text
        End If
    End Sub

    ''' <summary>
    '''сохранение отметки залогового имущества в кредиторской задолжности
    ''' </summary>
    Private Sub SyncMortgagedFlag(ByVal claim As CreditorRegistryDS.CreditorClaimRow)
        ' The mortgaged flag is mirrored only for queue-claim transactions whose claim queue is
        ' not 12. The same condition guards the collateral save in SaveTransaction, so both steps
        ' agree on which claims carry collateral data.
        If claim IsNot Nothing AndAlso TransactionHelper.IsQueueClaimTransaction(TransactionRow, claim) AndAlso Not claim._queue = 12 AndAlso claim.is_mortgaged_property <> cbMortgagedProperty.Checked Then
            claim.is_mortgaged_property = cbMortgagedProperty.Checked
        End If
    End Sub

    ''' <summary>
    ''' One handler serves every field that affects validity. Setting mtbPaymentDate.Text below
    ''' raises TextChanged again, so this handler re-enters with the payment date as sender.
    ''' </summary>
    Private Sub OnTransactionFieldChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbAmount.TextChanged, cmbAccountTarget.SelectedIndexChanged, cmbAccountSource.SelectedIndexChanged, tbPayer.TextChanged, cmbCurClaimsQueue.SelectedValueChanged, linkCalCulationOfAmount.LinkClicked, mtbPaymentDate.TextChanged, mtbTransactionDate.TextChanged
        ' The report-shown state is refreshed first, before the claim sync and validation that
        ' follow.
        UpdateReportShownState()

        ' Only date and amount edits reach the claim rows here; category and mortgaged flag are
        ' synced through other AccountKind values.
        If sender Is mtbPaymentDate Then
            UpdateClaimRows(AccountKind.TransactionPaymentDate)
        End If
        If sender Is tbAmount Then
            UpdateClaimRows(AccountKind.TransactionAmount)
        End If

        ' OK is enabled only while ValidateTransaction passes; the "more" button copies this state
        ' at the end.
        btnOk.Enabled = ValidateTransaction()
        ' For a new or copied transaction, a typed transaction date is mirrored into the payment
        ' date unless that field is read-only. Editing an existing transaction leaves the payment
        ' date alone.
        If _transactionId.Equals(Guid.Empty) OrElse _isCopy Then
            If sender Is mtbTransactionDate Then If Not mtbPaymentDate.ReadOnly Then mtbPaymentDate.Text = mtbTransactionDate.Text
        End If

        Select Case _accountingType
            Case DBCommon.AccountingTypeEnum.Income, DBCommon.AccountingTypeEnum.Outcome
                ' The debtor target list is rebound only when the user changed the focused combo
                ' to a real item, so programmatic selection changes do not rebind it.
                If sender Is cmbAccountTarget AndAlso cmbAccountTarget.Focused AndAlso cmbAccountTarget.SelectedIndex <> -1 Then
                    BindAccountComboBox(cmbDebtorAccountTarget, GetAccountType(cmbDebtorAccountTarget), True)
                End If
                UpdateShowInReport()
        End Select
        Select Case _accountingType
            Case DBCommon.AccountingTypeEnum.Transfer
                ' For transfers, each side's debtor account list follows its own account combo,
                ' without the focus check.
                If sender Is cmbAccountTarget Then BindAccountComboBox(cmbDebtorAccountTarget, GetAccountType(cmbDebtorAccountTarget), True)
                If sender Is cmbAccountSource Then BindAccountComboBox(cmbDebtorAccountSource, GetAccountType(cmbDebtorAccountSource), True)
        End Select
        ' The add-more button mirrors OK only on editable forms that allow adding more.
        If Not FormSettings.FormSettingFlags.HasFlag(FieldOptions.ReadOnlyForm) AndAlso _canAddMore Then btnMoreAccountTransaction.Enabled = btnOk.Enabled
    End Sub

    ''' <summary>
    ''' Sets up the queue controls from the selected label, and resets the claims selection through
    ''' BeginInvoke so that the reset runs after the current event finishes. The label is read from
    ''' cmbCurClaimsQueue's items at the index of the combo passed in.
    ''' </summary>
    Private Sub RefreshClaimQueue(ByVal comboBox As ComboBox, ByVal e As System.EventArgs)
        BeginInvoke(New System.Action(AddressOf ResetClaimsSelection))
        Dim queueName As String = cmbCurClaimsQueue.Items(comboBox.SelectedIndex).ToString

        ' Both "не добавлять" and "выбрать очередь" mean no queue: the dialog checkbox is disabled
        ' and the description and mortgaged panel are hidden.
        If queueName = "не добавлять" Then
            cbOpenFormDialogCreateClaimCur.Enabled = False
            lblFullNameClaimQuque.Visible = False
            HideMortgagedPropertyPanel()
        ElseIf queueName = "выбрать очередь" Then
            cbOpenFormDialogCreateClaimCur.Enabled = False
            lblFullNameClaimQuque.Visible = False
            HideMortgagedPropertyPanel()
        ElseIf queueName = _firstQueueLabel OrElse queueName = _firstQueueAlimonyLabel Then
            cbOpenFormDialogCreateClaimCur.Enabled = True
            If _isPhysicalDebtor Then
                lblFullNameClaimQuque.Text = _firstQueueNoteAlimony
            Else
                lblFullNameClaimQuque.Text = _firstQueueNote
            End If
            Me.lblFullNameClaimQuque.Visible = True
            ' The mortgaged-property panel appears only when a procedure row exists and the
            ' controller allows it for that procedure.
            If GetManProcRow IsNot Nothing AndAlso ItemListCreditorClaimController.CheckAvailableForThisProcedure(GetManProcRow.procedure_id) Then
                ShowMortgagedPropertyPanel()
            End If
        ElseIf queueName = _defaultQueueLabel OrElse queueName = _physicalQueueNameB Then
            cbOpenFormDialogCreateClaimCur.Enabled = True
            If _isPhysicalDebtor Then
                lblFullNameClaimQuque.Text = _fullQueueNamePhysical13
            Else
                lblFullNameClaimQuque.Text = _fullQueueNameNonPhysical13
            End If
            Me.lblFullNameClaimQuque.Visible = True
            ' This queue always hides the mortgaged-property panel, whatever the procedure allows.
            HideMortgagedPropertyPanel()
        ElseIf queueName = _nonPhysicalQueueNameC OrElse queueName = _physicalQueueNameC Then
            cbOpenFormDialogCreateClaimCur.Enabled = True
            If _isPhysicalDebtor Then
                lblFullNameClaimQuque.Text = _fullQueueNamePhysical14
            Else
                lblFullNameClaimQuque.Text = _fullQueueNameNonPhysical14
            End If
            Me.lblFullNameClaimQuque.Visible = True
            If GetManProcRow IsNot Nothing AndAlso ItemListCreditorClaimController.CheckAvailableForThisProcedure(GetManProcRow.procedure_id) Then
                ShowMortgagedPropertyPanel()
            End If
        ElseIf queueName = _fourthQueueLabel OrElse queueName = _fourthQueueOtherLabel Then
            cbOpenFormDialogCreateClaimCur.Enabled = True
            If _isPhysicalDebtor Then
                lblFullNameClaimQuque.Text = _fourthQueueNoteOther
            Else
                lblFullNameClaimQuque.Text = _fourthQueueNote
            End If
            Me.lblFullNameClaimQuque.Visible = True
            If GetManProcRow IsNot Nothing AndAlso ItemListCreditorClaimController.CheckAvailableForThisProcedure(GetManProcRow.procedure_id) Then
                ShowMortgagedPropertyPanel()
            End If
        ElseIf queueName = _fifthQueueLabel Then
            cbOpenFormDialogCreateClaimCur.Enabled = True
            lblFullNameClaimQuque.Text = _fifthQueueNote
            Me.lblFullNameClaimQuque.Visible = True
            If GetManProcRow IsNot Nothing AndAlso ItemListCreditorClaimController.CheckAvailableForThisProcedure(GetManProcRow.procedure_id) Then
                ShowMortgagedPropertyPanel()
            End If
        End If


    End Sub

    ''' <summary>
    ''' нажатие на кнопку Ок для сохранения данных
    ''' </summary>
    Private Sub SaveTransaction(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click, linkMortgagedProperty.LinkClicked
        ' In enterprise mode the user needs the create permission of the project group. Refusal or
        ' a failed check cancels the dialog before any database work begins.
        Try
            If Common.g_IsEnterprise Then
                If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, DirectCast(_projectGroup, GARTARO.Domain.ProjectGroup), GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
                    Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Alert.ShowErrorBox(ex)
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Exit Sub
        End Try

        Me.Cursor = Cursors.WaitCursor
        Try
            ' When DontSaveInDB is set, no transaction is opened and _dbTransaction stays Nothing;
            ' the calls below then receive Nothing.
            If Not FormSettings.FormSettingFlags.HasFlag(FieldOptions.DontSaveInDB) Then
                _dbTransaction = DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted)
            End If

            Dim mainRow As AccountDS.AccountTransactionRow = Nothing
            Dim pairedRow As AccountDS.AccountTransactionRow = Nothing

            ' A copy gets fresh rows, possibly a paired one, from CreateAccountTransactionRows;
            ' otherwise the first loaded row is edited and no paired row is used.
            If _isCopy Then
                CreateAccountTransactionRows(mainRow, pairedRow)
            Else
                mainRow = _accountData.AccountTransaction(0)
                pairedRow = Nothing
            End If

            If Settings.Instance.ASaveLog Then
                ' The log text is a change description for an edited transaction of a known
                ' account with no original transaction, and a payment description in the other
                ' cases.
                If _accountId <> Guid.Empty AndAlso Not _hasOriginalTransaction Then
                    _logDetailPrefix = DescribeChanges(mainRow)
                Else
                    BuildPaymentDescription()
                End If
            End If

            Dim controller As MainController = DirectCast(AMABaseController.Instance, MainController)
            If _dialogSuppressed Then
                ' With the dialog suppressed, an income that is not being closed sends its
                ' statistic, then offers to link the payment to the payer's debtor debts.
                If Not _isClosing AndAlso _accountingType = DBCommon.AccountingTypeEnum.Income Then
                    controller.DoSendStatisticToDatamart(Interop.Datamart.
                                                        DMStatisticSections.Statistic_ProcessDataOfMovingFunds, _dbTransaction)
                    If tbPayer.Text <> String.Empty Then
                        Dim debtsData As DeptorsDebtDS = DeptorDebtsBO.GetByManProcId(_manProcId, _dbTransaction)
                        ' The debts come from the same managed procedure and are filtered by
                        ' MatchesDebtor; the question is asked only if at least one matches.
                        Dim payerDebts As List(Of DeptorsDebtDS.DeptorsDebtRow) = debtsData.DeptorsDebt.Where(AddressOf MatchesDebtor).ToList()
                        If payerDebts.Count > 0 AndAlso
                        Alert.YesNo(Me, "Плательщик является дебитором. Создать запись о погашении дебиторской задолженности?") Then
                            ' A single match is linked without asking which one. Its repaid sum
                            ' grows by the amount, for example 1000 plus "250" gives 1250, or
                            ' starts at the amount when it was null.
                            If payerDebts.Count = 1 Then
                                mainRow.debtor_debt_id = payerDebts(0).ID
                                If Not payerDebts(0).Issum_repaid_debtorNull() Then
                                    payerDebts(0).sum_repaid_debtor += CDbl(tbAmount.Text)
                                Else
                                    payerDebts(0).sum_repaid_debtor = CDbl(tbAmount.Text)
                                End If
                                ' _debtorDebtUpdated stops the later generic debtor-debt update
                                ' from counting this payment a second time.
                                _debtorDebtUpdated = True

                                DeptorDebtsBO.Update(debtsData, _dbTransaction)
                            Else
                                ' With several matches the user picks one in a list form;
                                ' cancelling leaves the transaction unlinked.
                                Dim debtListForm As New FormListDebtorsDebtForIncome(_manProcId, tbPayer.Text, payerDebts)
                                debtListForm.ShowDialog()
                                If debtListForm.DialogResult = System.Windows.Forms.DialogResult.OK AndAlso debtListForm.SelectedId IsNot String.Empty Then
                                    mainRow.debtor_debt_id = New Guid(debtListForm.SelectedId)
                                    Dim selectedDebt As DeptorsDebtDS.DeptorsDebtRow = debtsData.DeptorsDebt.Where(Function(c) c.ID = New Guid(debtListForm.SelectedId)).ToList()(0)
                                    selectedDebt.sum_repaid_debtor += CDbl(tbAmount.Text)
                                    _debtorDebtUpdated = True
                                    DeptorDebtsBO.Update(debtsData, _dbTransaction)
                                End If
                            End If
                        End If
                    End If

                ElseIf _accountingType = DBCommon.AccountingTypeEnum.Outcome Then
                    ' For an outcome, exactly one statistics section is sent, chosen by the first
                    ' true flag in this order, with the purchase-of-property section as the
                    ' fallback.
                    If _isAmountEdited Then
                        If GetManProcRow IsNot Nothing AndAlso DBCommon.GetProcedureType(GetManProcRow.procedure_id, _dbTransaction) =
                            DBCommon.ManagerProcedureType.PropertyRealization Then
                            controller.DoSendStatisticToDatamart(Interop.Datamart.
                                                             DMStatisticSections.Statistic_CostsByTypeOfSubsidiaryResources, _dbTransaction)
                        End If
                    ElseIf _hasDebitFlagC Then
                        controller.DoSendStatisticToDatamart(Interop.Datamart.
                                                         DMStatisticSections.Statistic_AdministrativeExpenses, _dbTransaction)
                    ElseIf _hasDebitFlagD Then
                        controller.DoSendStatisticToDatamart(Interop.Datamart.
                                                         DMStatisticSections.Statistic_LocalMeansByApprovedEmployees, _dbTransaction)
                    ElseIf _basingHintShown Then
                        controller.DoSendStatisticToDatamart(Interop.Datamart.
                                                         DMStatisticSections.Statistic_MaintenanceCostsOfManager, _dbTransaction)
                    Else
                        controller.DoSendStatisticToDatamart(Interop.Datamart.
                                                         DMStatisticSections.Statistic_CostsForThePurchaseOfOtherProperty, _dbTransaction)
                    End If
                End If
            End If


            _dialogSuppressed -= (_transactionId = Guid.Empty OrElse _isCopy)

            Dim newClaimId = System.Guid.NewGuid
            ' The absolute amount is used for claim comparison, so the sign of the stored amount
            ' does not count.
            Dim absAmount As Double = Convert.ToDouble(Math.Abs(mainRow.amount))

            ' Account-kind flags come from the source account when its combo is visible and
            ' selected, otherwise from the target account. If neither applies, the flags keep
            ' their earlier values.
            If cmbAccountSource.Visible AndAlso cmbAccountSource.SelectedIndex > -1 Then
                _isConfirmEdited = DirectCast(cmbAccountSource.SelectedItem, DataUtils.NameIdComboItem).Name.Equals("Собственные средства АУ")
                _isAttachEdited = DirectCast(cmbAccountSource.SelectedItem, DataUtils.NameIdComboItem).Name.Equals("Основной")
                _isCollateralSource = DirectCast(cmbAccountSource.SelectedItem, DataUtils.NameIdComboItem).Name.Equals("Залоговый")
                _cancelledStatusChanged = DirectCast(cmbAccountSource.SelectedItem, DataUtils.NameIdComboItem).Name.Equals("Задатки")
            ElseIf cmbAccountTarget.Visible AndAlso cmbAccountTarget.SelectedIndex > -1 Then
                _isConfirmEdited = DirectCast(cmbAccountTarget.SelectedItem, DataUtils.NameIdComboItem).Name.Equals("Собственные средства АУ")
                _isAttachEdited = DirectCast(cmbAccountTarget.SelectedItem, DataUtils.NameIdComboItem).Name.Equals("Основной")
                _isCollateralSource = DirectCast(cmbAccountTarget.SelectedItem, DataUtils.NameIdComboItem).Name.Equals("Залоговый")
                _cancelledStatusChanged = DirectCast(cmbAccountTarget.SelectedItem, DataUtils.NameIdComboItem).Name.Equals("Задатки")
            End If
            ' Claim change detection and validation run before the rows are filled, so a refusal
            ' leaves the dataset untouched.
            Dim claimChanged = HasClaimChanges(mainRow, absAmount)
            Dim checkStatus = False
            Dim needToConvert = False
            Dim needToReopen = False

            If claimChanged Then
                If Not ValidateTransactionChanges(claimChanged, checkStatus, needToConvert, needToReopen) Then
                    ' DialogResult None keeps the form open. The transaction opened above is
                    ' rolled back in Finally.
                    Me.DialogResult = System.Windows.Forms.DialogResult.None
                    Exit Sub
                End If
            End If

            ' newClaimId is shared with CreateClaimFromPayment further down, so both calls use one
            ' id.
            FillTransactionRow(mainRow, pairedRow, newClaimId)

            If _attachedFiles.HaveChanges Then
                ' Pending attachment changes are applied now. Files that could not be removed are
                ' only reported, and the save goes on.
                Dim failedFiles = _attachedFiles.ApplyChanges()
                If failedFiles.Count > 0 Then
                    Dim fileList = New StringBuilder()
                    For Each item In failedFiles
                        ' Each failed file goes on its own line, prefixed by a dash and a
                        ' non-breaking space.
                        fileList.AppendFormat("{0}-{1}{2}", vbNewLine, ChrW(160), item)
                    Next

                    ' Placeholder {1} receives the file list and {0} the line break.
                    Alert.Info(Me, String.Format("Не удалось удалить файл с именем: {1}{0}Возможно файл открыт или используется в другом приложении.", vbNewLine, fileList.ToString()))
                End If
            End If

            ' For a new transaction the attachments are copied to the new row. With type 3 they go
            ' to whichever of the main and paired rows has the negative amount.
            If _transactionId = Guid.Empty Then
                If mainRow.transaction_type = 3 Then
                    _attachedFiles.CopyFilesToNewItem(If(mainRow.amount < 0, mainRow.transaction_id, pairedRow.transaction_id))
                Else
                    _attachedFiles.CopyFilesToNewItem(mainRow.transaction_id)
                End If
            End If

            ' Every row in the set, the paired row included, gets the same pinned-file flag.
            For Each row In _accountData.AccountTransaction
                row.has_pinned_file = lbAttachedFiles.Items.Count > 0
            Next

            Me.AccountSet = _accountData

            If _accountingType = DBCommon.AccountingTypeEnum.Outcome Then
                ' Remembers the user's choice of the create-claim checkbox for the next outcome
                ' form.
                UserBO.SetOpenCreateFormClaimCur(WorkspaceState.CurrentUser.Id, cbOpenFormDialogCreateClaimCur.Checked, _dbTransaction)

                ' A missing contact is looked up by the payer's name, and the first match is used.
                If _contactId = Guid.Empty Then
                    Dim contacts = ContactBO.ExistsByName(tbPayer.Text, Nothing, _dbTransaction)
                    If contacts.Contact.Count > 0 Then
                        _contactId = contacts.Contact(0).contact_id
                    Else
                        ' An empty Then branch means carry on. Without a contact, saving continues
                        ' only for the own-funds account or when no claim is to be added;
                        ' otherwise the user is told and the save aborts with Ignore.
                        If DirectCast(cmbAccountTarget.SelectedItem, DataUtils.NameIdComboItem).Name.Equals("Собственные средства АУ") OrElse cmbCurClaimsQueue.SelectedItem.Equals("не добавлять") Then
                        Else
                            Alert.Info(Me, "Для сохранения расхода с отражением его в текущих требованиях, необходимо выбрать получателя из списков контрагентов")
                            Me.DialogResult = System.Windows.Forms.DialogResult.Ignore
                            Exit Sub
                        End If
                    End If
                End If

            End If

            ' The transaction log is written only when logging is on and MaxDebtors is 0.
            If Settings.Instance.ASaveLog AndAlso Launcher.Host.MaxDebtors = 0 Then
                WriteTransactionLog(mainRow)
            End If

            If Not FormSettings.FormSettingFlags.HasFlag(FieldOptions.DontSaveInDB) Then
                AccountTransactionBO.Update(_accountData, _dbTransaction)
            End If

            ' After the rows are stored, an outcome with a queue selected creates a current claim.
            ' The label is mapped to codes 11 to 15, and any other text leaves queueIndex at its
            ' default 0.
            If _accountingType = DBCommon.AccountingTypeEnum.Outcome Then

                If Not cmbCurClaimsQueue.Text.Equals("не добавлять") Then
                    Dim queueIndex As Integer
                    Select Case cmbCurClaimsQueue.Text
                        Case _firstQueueLabel, _firstQueueAlimonyLabel
                            queueIndex = 11
                        Case _defaultQueueLabel, _physicalQueueNameB
                            queueIndex = 12
                        Case _nonPhysicalQueueNameC, _physicalQueueNameC
                            queueIndex = 13
                        Case _fourthQueueLabel, _fourthQueueOtherLabel
                            queueIndex = 14
                        Case _fifthQueueLabel, _fifthQueueNote
                            queueIndex = 15
                    End Select
                    CreateClaimFromPayment(CStr(queueIndex), newClaimId, mainRow.transaction_id)
                End If
            End If

            If Not FormSettings.FormSettingFlags.HasFlag(FieldOptions.DontSaveInDB) Then
                If claimChanged Then
                    ' The linked claim is updated with the flags worked out by
                    ' ValidateTransactionChanges. Collateral selections are saved only under the
                    ' same queue condition as SyncMortgagedFlag.
                    UpdateClaimForTransaction(mainRow, checkStatus, needToConvert, needToReopen)

                    If TransactionHelper.IsQueueClaimTransaction(TransactionRow, GetClaimRow) AndAlso Not GetClaimRow._queue = 12 Then
                        SelectionCollateralPropertyController.SaveDataInDB(GetClaimRow.claim_id, GetClaimRow.is_mortgaged_property, GetSelectionList, _dbTransaction)
                    End If
                End If
            End If


            If cmbCategory.Text = "Выплата прожиточного минимума" Then
                GoogleAnalytics.Instance.SendAction("Прожиточный минимум", "Расход по выплате прожиточного минимума", "Расход по выплате прожиточного минимума")
            End If

            ' The generic debtor-debt update runs only for an income not already handled in the
            ' suppressed-dialog branch, not a copy, and already linked to a debt.
            If Not _debtorDebtUpdated Then
                If _accountingType = DBCommon.AccountingTypeEnum.Income Then
                    If Not _isCopy AndAlso Not _dialogSuppressed Then
                        If Not mainRow.Isdebtor_debt_idNull() Then
                            DeptorDebtsBO.UpdateDebtorDebtByAccountTransactionRow(mainRow, Me._calculatedAmount, _dbTransaction)
                        End If
                    End If
                End If
            End If

            ' The mortgaged-property statistic is sent only when the box is checked and no file
            ' was loaded.
            If Not _isFileLoaded AndAlso cbMortgagedProperty.Checked Then
                Interop.Datamart.DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, _manProcId, Interop.Datamart.DMStatisticSections.FormAccountTransactionPropsMortgagedPropertyChecked, _dbTransaction)
            End If

            ' The saved id is kept, so the form now treats the transaction as existing.
            _transactionId = mainRow.transaction_id

            If Not FormSettings.FormSettingFlags.HasFlag(FieldOptions.DontSaveInDB) Then
                ' Setting the field to Nothing after commit stops Finally from rolling it back. An
                ' early Exit Sub skips this step, and Finally then rolls back.
                _dbTransaction.Commit()
                _dbTransaction = Nothing
            End If

        Catch ex As Exception
            ' On error, the pending work is rolled back, the error is shown, and DialogResult None
            ' keeps the form open for another try.
            _dbTransaction?.Rollback()
            _dbTransaction = Nothing

            Alert.ShowErrorBox(ex)
            Me.DialogResult = System.Windows.Forms.DialogResult.None
        Finally
            ' This catches every early Exit Sub that left a transaction open, and the cursor is
            ' restored on every path.
            _dbTransaction?.Rollback()
            _dbTransaction = Nothing
            Me.Cursor = Cursors.Default
        End Try
    End Sub

End Class
End Namespace
