' Edits on this account-transaction form are kept in step with the linked creditor claim rows, and
' Save persists the transaction and its side records. OnFieldChanged is the shared change handler:
' it refreshes report state, pushes the payment date or amount into the linked claim and history
' rows through SyncClaimRows, revalidates the form and refills dependent account combos.
' OnClaimQueueChanged adjusts the claim-queue note and the mortgaged-property controls.
' OnSaveClicked checks permission, then does all database work inside one _dbTransaction when
' saving to the database is enabled. That work covers debtor-debt links, statistics, files, the
' transaction rows, a new creditor claim and claim history. The transaction is committed at the
' end, and the Catch and Finally blocks roll back whatever is still open.
Imports log4net
Imports GARTARO.UserPermission
Imports GARTARO.Common.CS
Imports GARTARO.Domain
Imports GARTARO.Data.CS.AttachedFile
Imports GARTARO.Data.CS.BankruptcyEstate.SelectionCollateralProperty
Imports Interop.Datamart
Imports DMStatisticSections = Interop.Datamart.DMStatisticSections
Imports GARTARO.Data.CS.DebitorDebt.Forms
Imports GARTARO.Data.CS.ItemListCreditorClaim.Controllers
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.UIBase
Imports OBVEVO.Analytics

Namespace ManagerProcedureForms

    Partial Public Class AccountTransactionForm
        Inherits Form

        ''' <summary>
        ''' Returns without work unless there is a current transaction row with a non-empty
        ''' cur_claim_id and the creditor registry dataset is loaded. fillKind All applies all four
        ''' Apply methods, and any other kind applies just the matching one. For example,
        ''' OnFieldChanged passes TransactionAmount when tbAmount changes, so only ApplyAmount runs.
        ''' </summary>
        Private Overloads Sub SyncClaimRows(Optional ByVal fillKind As PropertyKind = PropertyKind.All)

            ' Iscur_claim_idNull is tested before cur_claim_id is read, because reading a null
            ' column of a typed DataSet row throws.
            If (TransactionRow Is Nothing OrElse TransactionRow.Iscur_claim_idNull()) OrElse
               (TransactionRow.cur_claim_id = Guid.Empty) OrElse (GetCreditorRegistryDS Is Nothing) Then
                Return
            End If

            ' Takes the first non-deleted claim accepted by IsLinkedClaim; it is Nothing when none
            ' matches, and each Apply method then skips it.
            Dim claimRow = GetCreditorRegistryDS.CreditorClaim.Where(AddressOf Global.CreditorClaims.AccountTransactionForm.CallbackCache.Instance.IsClaimNotDeleted).FirstOrDefault(AddressOf IsLinkedClaim)
            ' Takes the first active history row accepted by HasLinkedOutcome; a Nothing result is
            ' tolerated the same way as for the claim row.
            Dim historyRow = GetCreditorRegistryDS.CreditorClaimHistory.Where(AddressOf Global.CreditorClaims.AccountTransactionForm.CallbackCache.Instance.IsClaimActive).FirstOrDefault(AddressOf HasLinkedOutcome)
            Select Case fillKind
                Case PropertyKind.All
                    ApplyPaymentDate(claimRow, historyRow)
                    ApplyAmount(claimRow, historyRow)
                    ApplyCategory(claimRow)
                    ApplyMortgagedProperty(claimRow)
                Case PropertyKind.TransactionPaymentDate
                    ApplyPaymentDate(claimRow, historyRow)
                Case PropertyKind.TransactionAmount
                    ApplyAmount(claimRow, historyRow)
                Case PropertyKind.TransactionCategory
                    ApplyCategory(claimRow)
                Case PropertyKind.MortgagedProperty
                    ApplyMortgagedProperty(claimRow)
            End Select

        End Sub

        ''' <summary>
        ''' Acts only for Income transactions. show_in_report becomes True only when the selected
        ''' target account has inreport set and cbReportShown is unchecked.
        ''' </summary>
        Private Sub UpdateReportFlag()

            If ((TransactionRow IsNot Nothing) And (_accountingType = DBCommon.AccountingTypeEnum.Income)) Then
                ' Reads the target account id from the selected combo item, so a target account
                ' must be selected when this runs.
                Dim accountID As Guid = DirectCast(cmbAccountTarget.SelectedItem, OBVEVO.DataUtils.NameIdComboItem).ID

                ' Loads the account by id and reads inreport from its first row.
                TransactionRow.show_in_report = AccountBO.GetById(accountID).Account(0).inreport AndAlso Not cbReportShown.Checked
            End If

        End Sub

        ''' <summary>
        ''' The date is written only when mtbPaymentDate passes DateIsValid, and each row is
        ''' assigned only when its stored date differs from the parsed text.
        ''' </summary>
        Private Sub ApplyPaymentDate(ByVal claimRow As CreditorRegistryDS.CreditorClaimRow, ByVal historyRow As CreditorRegistryDS.CreditorClaimHistoryRow)

            ' The same validity result gates both the claim row and the history row, so an invalid
            ' date leaves both untouched.
            Dim is_valid As Boolean = Validation.ValidationContext.DateIsValid(mtbPaymentDate, False)
            If Not claimRow Is Nothing Then
                If (is_valid AndAlso (claimRow.claim_date <> CDate(mtbPaymentDate.Text))) Then claimRow.claim_date = CDate(mtbPaymentDate.Text)
            End If
            If Not historyRow Is Nothing Then
                If (is_valid AndAlso (historyRow.date_paid <> CDate(mtbPaymentDate.Text))) Then historyRow.date_paid = CDate(mtbPaymentDate.Text)
            End If

        End Sub

        ''' <summary>
        ''' The amount is copied only when the text is a valid currency and is not zero. A zero
        ''' amount therefore never overwrites claim_sum or sum_paid. The comparison is done in
        ''' Double and the write in Decimal. Example: text "1500.50" with claim_sum 1200 gives
        ''' claim_sum 1500.50, while text "0" leaves the rows as they were.
        ''' </summary>
        Private Sub ApplyAmount(ByVal claimRow As CreditorRegistryDS.CreditorClaimRow, ByVal historyRow As CreditorRegistryDS.CreditorClaimHistoryRow)

            Dim is_valid As Boolean = Validation.ValidationContext.CurrencyIsValid(tbAmount)
            If Not claimRow Is Nothing Then
                ' tbAmount.Text <> 0 compares a string with a number, which relies on VB
                ' converting the text to a number at run time.
                If (is_valid AndAlso tbAmount.Text <> 0 AndAlso (Convert.ToDouble(claimRow.claim_sum) <> CDbl(tbAmount.Text))) Then claimRow.claim_sum = CDec(tbAmount.Text)
            End If
            If Not historyRow Is Nothing Then
                If (is_valid AndAlso tbAmount.Text <> 0 AndAlso (Convert.ToDouble(historyRow.sum_paid) <> CDbl(tbAmount.Text))) Then historyRow.sum_paid = CType(tbAmount.Text, Decimal)
            End If

        End Sub

        ''' <summary>
        ''' Copies the category combo text into the claim's commitment column only when it differs.
        ''' </summary>
        Private Sub ApplyCategory(ByVal claimRow As CreditorRegistryDS.CreditorClaimRow)

            If Not claimRow Is Nothing Then
                If claimRow.commitment <> cmbCategory.Text Then claimRow.commitment = cmbCategory.Text
            End If

        End Sub

        ''' <summary>
        ''' The checkbox state is copied only for a claim that the helper reports as linked to the
        ''' current transaction. Claims in queue 12, the number the save path assigns to the
        ''' second-queue labels, are excluded, matching OnClaimQueueChanged, which always hides the
        ''' mortgaged-property control for those labels.
        ''' </summary>
        Private Sub ApplyMortgagedProperty(ByVal claimRow As CreditorRegistryDS.CreditorClaimRow)
            If Not claimRow Is Nothing Then
                Dim isTheTransactionRelated = AccountTransactionHelper.IsClaimLinkedToTransaction(TransactionRow, claimRow)
                If isTheTransactionRelated AndAlso claimRow._queue <> 12 AndAlso Not claimRow.is_mortgaged_property = cbMortgagedProperty.Checked Then
                    claimRow.is_mortgaged_property = cbMortgagedProperty.Checked
                End If
            End If
        End Sub

        ''' <summary>
        ''' UpdateReportShownState runs first and btnOk is recomputed after the claim sync, so
        ''' validation sees the synced values.
        ''' </summary>
        Private Sub OnFieldChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tbPayer.TextChanged, cmbAccountSource.SelectedIndexChanged, cmbAccountTarget.SelectedIndexChanged, cmbCurClaimsQueue.SelectedValueChanged, mtbPaymentDate.TextChanged, mtbTransactionDate.TextChanged, tbAmount.TextChanged, linkCalCulationOfAmount.LinkClicked

            Me.UpdateReportShownState()

            If sender Is mtbPaymentDate Then SyncClaimRows(PropertyKind.TransactionPaymentDate)
            If sender Is tbAmount Then SyncClaimRows(PropertyKind.TransactionAmount)

            btnOk.Enabled = ValidateForm()

            ' For a new or copied transaction, editing the transaction date also sets the payment
            ' date unless that box is read-only. Setting mtbPaymentDate.Text raises its
            ' TextChanged event, which re-enters this handler with mtbPaymentDate as sender and so
            ' syncs the claim date too.
            If TransactionId.Equals(Guid.Empty) OrElse IsCopy Then
                If sender Is mtbTransactionDate Then
                    If Not mtbPaymentDate.ReadOnly Then
                        mtbPaymentDate.Text = mtbTransactionDate.Text
                    End If

                End If
            End If

            ' For Income and Outcome, the debtor target combo is refilled only when the user has
            ' focus on cmbAccountTarget and a row is selected, so selection changes made from code
            ' do not trigger a refill. UpdateReportFlag then acts only for Income.
            Select Case _accountingType
                Case DBCommon.AccountingTypeEnum.Income, DBCommon.AccountingTypeEnum.Outcome
                    If sender Is cmbAccountTarget Then
                        If cmbAccountTarget.Focused AndAlso cmbAccountTarget.SelectedIndex <> -1 Then
                            FillAccountComboBox(cmbDebtorAccountTarget, GetAccountType(cmbDebtorAccountTarget), True)
                        End If
                    End If
                    UpdateReportFlag()
                ' For Transfer, each side's debtor account combo is refilled whenever its own
                ' account combo changes, with no focus check.
                Case DBCommon.AccountingTypeEnum.Transfer
                    If sender Is cmbAccountTarget Then
                        FillAccountComboBox(cmbDebtorAccountTarget, GetAccountType(cmbDebtorAccountTarget), True)
                    End If
                    If sender Is cmbAccountSource Then
                        FillAccountComboBox(cmbDebtorAccountSource, GetAccountType(cmbDebtorAccountSource), True)
                    End If
            End Select

            ' On editable forms that allow several entries, the "more" button follows the same
            ' enabled state as OK.
            If Not Me.FormSettings.FormSettingFlags.HasFlag(AccountSettingFlags.ReadOnlyForm) Then
                If Me.AllowMultipleEntries Then btnMoreAccountTransaction.Enabled = btnOk.Enabled
            End If

        End Sub


        ''' <summary>
        ''' ClearClaimSelection is posted with BeginInvoke, so it runs after this handler returns.
        ''' The item text is read from cmbCurClaimsQueue using the sender's SelectedIndex, which
        ''' must therefore be a valid index into that list.
        ''' </summary>
        Private Sub OnClaimQueueChanged(beginInvokeObject As ComboBox, beginInvokeMethod As EventArgs)
            Me.BeginInvoke(New System.Action(AddressOf ClearClaimSelection))

            Dim itemSelect As String = Me.cmbCurClaimsQueue.Items(beginInvokeObject.SelectedIndex).ToString

            ' The "не добавлять" and "выбрать очередь" items both disable the create-claim
            ' checkbox and hide the note label and the mortgaged-property controls.
            If itemSelect = "не добавлять" Then
                Me.cbOpenFormDialogCreateClaimCur.Enabled = False
                Me.lblFullNameClaimQuque.Visible = False
                HideMortgagedProperty()
            ElseIf itemSelect = "выбрать очередь" Then
                Me.cbOpenFormDialogCreateClaimCur.Enabled = False
                Me.lblFullNameClaimQuque.Visible = False
                HideMortgagedProperty()
            ElseIf itemSelect = FirstQueueLongLabel OrElse itemSelect = FirstQueueAlimonyLabel Then
                Me.cbOpenFormDialogCreateClaimCur.Enabled = True
                If _isExtendedLabels Then
                    Me.lblFullNameClaimQuque.Text = FirstQueueAlimonyNoteText
                Else
                    Me.lblFullNameClaimQuque.Text = FirstQueueNoteText
                End If

                Me.lblFullNameClaimQuque.Visible = True
                ' Mortgaged-property controls appear for queues one, three, four and five only
                ' when a manager-procedure row exists and the controller accepts its procedure_id.
                If Not Me.GetManProcRow Is Nothing AndAlso ItemListCreditorClaimController.CheckAvailableForThisProcedure(Me.GetManProcRow.procedure_id) Then 'Только при определённых процедурах
                    Me.ShowMortgagedProperty()
                End If
            ElseIf itemSelect = SecondQueueLabel OrElse itemSelect = SecondQueueWageLabel Then

                Me.cbOpenFormDialogCreateClaimCur.Enabled = True
                If _isExtendedLabels Then
                    Me.lblFullNameClaimQuque.Text = SecondQueueWageNoteText
                Else
                    Me.lblFullNameClaimQuque.Text = SecondQueueNoteText
                End If

                Me.lblFullNameClaimQuque.Visible = True
                ' The second queue always hides the mortgaged-property controls, whatever the
                ' procedure.
                HideMortgagedProperty()
            ElseIf itemSelect = ThirdQueueLabel OrElse itemSelect = ThirdQueueHousingLabel Then
                Me.cbOpenFormDialogCreateClaimCur.Enabled = True
                If _isExtendedLabels Then
                    Me.lblFullNameClaimQuque.Text = ThirdQueueHousingNoteText
                Else
                    Me.lblFullNameClaimQuque.Text = ThirdQueueNoteText
                End If

                Me.lblFullNameClaimQuque.Visible = True
                If Not Me.GetManProcRow Is Nothing AndAlso ItemListCreditorClaimController.CheckAvailableForThisProcedure(Me.GetManProcRow.procedure_id) Then 'Только при определённых процедурах
                    Me.ShowMortgagedProperty()
                End If

            ElseIf itemSelect = FourthQueueLabel OrElse itemSelect = FourthQueueOtherLabel Then

                Me.cbOpenFormDialogCreateClaimCur.Enabled = True
                If _isExtendedLabels Then
                    Me.lblFullNameClaimQuque.Text = FourthQueueOtherNoteText
                Else
                    Me.lblFullNameClaimQuque.Text = FourthQueueNoteText
                End If

                Me.lblFullNameClaimQuque.Visible = True
                If Not Me.GetManProcRow Is Nothing AndAlso ItemListCreditorClaimController.CheckAvailableForThisProcedure(Me.GetManProcRow.procedure_id) Then 'Только при определённых процедурах
                    Me.ShowMortgagedProperty()
                End If

            ElseIf itemSelect = FifthQueueLabel Then
                Me.cbOpenFormDialogCreateClaimCur.Enabled = True
                Me.lblFullNameClaimQuque.Text = FifthQueueNoteText
                Me.lblFullNameClaimQuque.Visible = True
                If Not Me.GetManProcRow Is Nothing AndAlso ItemListCreditorClaimController.CheckAvailableForThisProcedure(Me.GetManProcRow.procedure_id) Then 'Только при определённых процедурах
                    Me.ShowMortgagedProperty()
                End If
            End If

        End Sub


        ''' <summary>
        ''' Permission is checked only when g_IsProPlus is set. A refusal shows a warning and
        ''' cancels the dialog. An exception during the check is logged, and DialogResult None keeps
        ''' the form open without saving.
        ''' </summary>
        Private Sub OnSaveClicked(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click

            Try
                If Common.g_IsProPlus AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                    Me.DialogResult = DialogResult.Cancel
                    Return
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Alert.ShowErrorBox(ex, Nothing)
                Me.DialogResult = DialogResult.None
                Return
            End Try

            ' The wait cursor is reset to the default in the Finally block on every exit path.
            Me.Cursor = Cursors.WaitCursor
            Try
                ' A database transaction is started only when the form saves to the database;
                ' every later business-object call receives _dbTransaction.
                If Not Me.FormSettings.FormSettingFlags.HasFlag(AccountSettingFlags.DontSaveInDB) Then
                    _dbTransaction = DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted)
                End If
                '------------------------------------------------------------------------------------------
                Dim newTransaction As AccountDS.AccountTransactionRow = Nothing
                Dim secondTransaction As AccountDS.AccountTransactionRow = Nothing
                ' In copy mode, CreateAccountTransactions receives both variables to fill. When
                ' editing, the first row of _accountData is used and there is no second row.
                If IsCopy Then

                    CreateAccountTransactions(newTransaction, secondTransaction)
                Else
                    newTransaction = _accountData.AccountTransaction(0)
                    secondTransaction = Nothing
                End If
                ' With change logging on, a linked account that is not tied to a procedure gets a
                ' summary stored in _accountTargetText. Otherwise a change description is built.
                If (Settings.Instance.ASaveLog) Then
                    If Not _accountId.Equals(Guid.Empty) AndAlso Not IsLinkedToProcedure Then
                        _accountTargetText = BuildChangeSummary(newTransaction)
                    Else
                        BuildChangeDescription()
                    End If
                End If

                Dim controller As MainController = DirectCast(AMABaseController.Instance, MainController)
                If IsDocumentTypeRequired Then
                    ' Income without a bank card sends the moving-funds statistic and then checks
                    ' whether the payer has debts that can be closed.
                    If (Not HasBankCard) AndAlso _accountingType = DBCommon.AccountingTypeEnum.Income Then
                        controller.DoSendStatisticToDatamart(DMStatisticSections.Statistic_ProcessDataOfMovingFunds, _dbTransaction)
                        ' проверяем плательщика средств в случае прихода на то, чтобы он являлся дебитором.
                        Dim deptorDebtDS As DeptorsDebtDS
                        Dim availableForClosingDebtorDebts As List(Of DeptorsDebtDS.DeptorsDebtRow) = Nothing
                        ' Debts are looked up only when a payer name is entered; they are loaded
                        ' for the procedure and filtered by MatchesDebitorFilter.
                        If Not tbPayer.Text = String.Empty Then
                            deptorDebtDS = DeptorDebtsBO.GetByManProcId(_manProcId, _dbTransaction, Nothing)

                            availableForClosingDebtorDebts = deptorDebtDS.DeptorsDebt.Where(AddressOf MatchesDebitorFilter).ToList()
                            If availableForClosingDebtorDebts.Count > 0 AndAlso Alert.YesNo(Me, "Плательщик является дебитором. Создать запись о погашении дебиторской задолженности?") Then
                                ' With exactly one matching debt, the transaction is linked to it
                                ' and the amount is added to sum_repaid_debtor, or starts it when
                                ' null. Example: 3000 already repaid plus amount "2000" gives
                                ' 5000.
                                If availableForClosingDebtorDebts.Count = 1 Then
                                    ' Если одна дебиторская задолженность на плательщика - то всё просто, делаем ссылку от транзакции до долга.
                                    newTransaction.debtor_debt_id = availableForClosingDebtorDebts(0).ID
                                    ' Также увеличиваем погашение по долгу, если запись о частичном его погашении одним приходом уже была сделана ранее внутри данной процедуры.
                                    If Not availableForClosingDebtorDebts(0).Issum_repaid_debtorNull Then
                                        availableForClosingDebtorDebts(0).sum_repaid_debtor += tbAmount.Text
                                    Else
                                        availableForClosingDebtorDebts(0).sum_repaid_debtor = tbAmount.Text
                                    End If
                                    ' Чтобы пенёк в конце функции, сохраняющий данные из строки расхода не перезаписывал это.
                                    _isDebtorDebtUpdated = True
                                    ' The debt is saved at once inside the same transaction.
                                    ' _isDebtorDebtUpdated stops the later debtor-debt update near
                                    ' the end of this method from overwriting it.
                                    DeptorDebtsBO.Update(deptorDebtDS, _dbTransaction)
                                Else
                                    ' Если на дебитора несколько долгов,
                                    ' то вызываем окно выбора и только потом сохраняем долг в изменяемую строку расхода/прих.
                                    ' дальше будто всё точно так же как при единственном долге.
                                    Dim _debtorsForm As New FormListDebtorsDebtForIncome(_manProcId, tbPayer.Text, availableForClosingDebtorDebts)
                                    ' With several matching debts, the user picks one; nothing is
                                    ' linked unless the dialog returns OK with a selection.
                                    _debtorsForm.ShowDialog()
                                    If _debtorsForm.DialogResult = DialogResult.OK Then
                                        If Not _debtorsForm.SelectedId Is String.Empty Then
                                            newTransaction.debtor_debt_id = New Guid(_debtorsForm.SelectedId)
                                            ' The chosen debt row receives the same repaid-sum
                                            ' increase as in the single-debt case.
                                            Dim debtsRow = deptorDebtDS.DeptorsDebt.Where(Function(x) x.ID.Equals(_debtorsForm.SelectedId)).ToList()(0)
                                            ' Увеличиваем погашение по долгу.
                                            If Not debtsRow.Issum_repaid_debtorNull Then
                                                debtsRow.sum_repaid_debtor += tbAmount.Text
                                            Else
                                                debtsRow.sum_repaid_debtor = tbAmount.Text
                                            End If
                                            ' Чтобы пенёк в конце функции, сохраняющий данные из строки расхода не перезаписывал это.
                                            _isDebtorDebtUpdated = True
                                            DeptorDebtsBO.Update(deptorDebtDS, _dbTransaction)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    ElseIf _accountingType = DBCommon.AccountingTypeEnum.Outcome Then
                        ' For Outcome, exactly one statistic section is sent, chosen by the first
                        ' flag that is true in the order hidden claim, required claim, cancel
                        ' mode, prefilled basis. The hidden-claim case sends only for
                        ' property-realization procedures, and the final Else covers the case
                        ' where no flag is set.
                        If _isClaimHidden Then
                            If Not GetManProcRow Is Nothing AndAlso DBCommon.GetProcedureType(GetManProcRow.procedure_id, _dbTransaction) = DBCommon.ManagerProcedureType.PropertyRealization Then
                                controller.DoSendStatisticToDatamart(DMStatisticSections.Statistic_CostsByTypeOfSubsidiaryResources, _dbTransaction)
                            End If
                        ElseIf _isClaimRequired Then
                            controller.DoSendStatisticToDatamart(DMStatisticSections.Statistic_AdministrativeExpenses, _dbTransaction)
                        ElseIf _isClaimCancelMode Then
                            controller.DoSendStatisticToDatamart(DMStatisticSections.Statistic_LocalMeansByApprovedEmployees, _dbTransaction)
                        ElseIf _isBasingPrefilled Then
                            controller.DoSendStatisticToDatamart(DMStatisticSections.Statistic_MaintenanceCostsOfManager, _dbTransaction)
                        Else
                            controller.DoSendStatisticToDatamart(DMStatisticSections.Statistic_CostsForThePurchaseOfOtherProperty, _dbTransaction)
                        End If
                    End If
                End If

                IsDocumentTypeRequired -= (TransactionId = Guid.Empty OrElse IsCopy)
                ' One group id is shared by the transaction rows and any new creditor claim saved
                ' below.
                Dim group = Guid.NewGuid()
                ' The sign is dropped, so an amount of -500 is passed to HasClaimChanges as 500.
                Dim amount As Double = Convert.ToDouble(Math.Abs(newTransaction.amount)) 'сохраняем абсолютное значение для дальнейших манипуляций

                ' The source combo wins when it is visible with a selection; otherwise the target
                ' combo is used. If neither applies, the four flags keep their previous values.
                ' Each flag is set by an exact match on the account name.
                If cmbAccountSource.Visible AndAlso cmbAccountSource.SelectedIndex > -1 Then
                    _hasNonZeroGroupFlag = DirectCast(cmbAccountSource.SelectedItem, OBVEVO.DataUtils.NameIdComboItem).Name.Equals("Собственные средства АУ")
                    _groupZeroFlagA = DirectCast(cmbAccountSource.SelectedItem, OBVEVO.DataUtils.NameIdComboItem).Name.Equals("Основной")
                    _groupZeroFlagB = DirectCast(cmbAccountSource.SelectedItem, OBVEVO.DataUtils.NameIdComboItem).Name.Equals("Залоговый")
                    _groupZeroFlagC = DirectCast(cmbAccountSource.SelectedItem, OBVEVO.DataUtils.NameIdComboItem).Name.Equals("Задатки")
                ElseIf cmbAccountTarget.Visible AndAlso cmbAccountTarget.SelectedIndex > -1 Then
                    _hasNonZeroGroupFlag = DirectCast(cmbAccountTarget.SelectedItem, OBVEVO.DataUtils.NameIdComboItem).Name.Equals("Собственные средства АУ")
                    _groupZeroFlagA = DirectCast(cmbAccountTarget.SelectedItem, OBVEVO.DataUtils.NameIdComboItem).Name.Equals("Основной")
                    _groupZeroFlagB = DirectCast(cmbAccountTarget.SelectedItem, OBVEVO.DataUtils.NameIdComboItem).Name.Equals("Залоговый")
                    _groupZeroFlagC = DirectCast(cmbAccountTarget.SelectedItem, OBVEVO.DataUtils.NameIdComboItem).Name.Equals("Задатки")
                End If

                Dim hasChanges As Boolean = HasClaimChanges(newTransaction, amount)
                Dim firstFlag As Boolean = False
                Dim secondFlag As Boolean = False
                Dim thirdFlag As Boolean = False

                ' When the claim changes fail validation, the form stays open. Exit Sub still runs
                ' Finally, which rolls back the open transaction.
                If hasChanges AndAlso Not ValidateClaimChanges(hasChanges, firstFlag, secondFlag, thirdFlag) Then
                    Me.DialogResult = DialogResult.None
                    Exit Sub
                End If
                ' The form values are written into the transaction rows with the shared group id.
                FillTransactionRows(newTransaction, secondTransaction, group)

#Region " Сохраняем прилинкованные к транзакции файлы ! "

                ' Pending file changes are applied, and the names of files that could not be
                ' deleted are listed. Each name is put on a new line, indented by a non-breaking
                ' space.
                If _attachedFile.HaveChanges Then
                    Dim fileNames As List(Of String) = _attachedFile.ApplyChanges()
                    If fileNames.Count > 0 Then
                        Dim builder = New Text.StringBuilder
                        For Each fileName In fileNames
                            builder.AppendFormat("{0}-{1}{2}", vbNewLine, ChrW(&HA0), fileName)
                        Next
                        Alert.Info(Me, String.Format("Не удалось удалить файл с именем: {1}{0}Возможно файл открыт или используется в другом приложении.", vbNewLine, builder.ToString()))
                    End If

                End If

                ' A new transaction's files are moved from temporary storage to the saved row. For
                ' type 3, the row is the first one if its amount is negative, otherwise the second
                ' one.
                If TransactionId = Guid.Empty Then 'значит сохраняем файлы из той папки, что они хранили (которая временная) при новой транзакции
                    If newTransaction.transaction_type = 3 Then
                        _attachedFile.CopyFilesToNewItem(If(newTransaction.amount < 0, newTransaction.transaction_id, secondTransaction.transaction_id))
                    Else
                        _attachedFile.CopyFilesToNewItem(newTransaction.transaction_id)
                    End If
                End If

                ' has_pinned_file is set on every row from whether the attachment list is
                ' non-empty.
                For Each row As AccountDS.AccountTransactionRow In Me._accountData.AccountTransaction
                    row.has_pinned_file = (lbAttachedFiles.Items.Count > 0)
                Next

#End Region

                Me.BankCardAccounts = Me._accountData
                ' For Outcome, the user's create-claim checkbox preference is stored. A payer
                ' without a contact id is matched by name, and the first match is used.
                If _accountingType = DBCommon.AccountingTypeEnum.Outcome Then
                    UserBO.SetOpenCreateFormClaimCur(WorkspaceState.CurrentUser.Id, cbOpenFormDialogCreateClaimCur.Checked, _dbTransaction)
                    'здесь будем проверять наличие контакта (по Имени и Фамилии)
                    If _contactId = Guid.Empty Then
                        Dim currentDsContact = ContactBO.ExistsByName(tbPayer.Text, Nothing, _dbTransaction)
                        If currentDsContact.Contact.Count > 0 Then
                            _contactId = currentDsContact.Contact(0).contact_id
                        Else
                            ' With no matching contact, saving stops unless the target account is
                            ' the manager's own funds or the queue is "не добавлять". Finally then
                            ' rolls back.
                            If Not DirectCast(cmbAccountTarget.SelectedItem, OBVEVO.DataUtils.NameIdComboItem).Name.Equals("Собственные средства АУ") AndAlso
                               Not cmbCurClaimsQueue.SelectedItem.Equals("не добавлять") Then
                                Alert.Info(Me, "Для сохранения расхода с отражением его в текущих требованиях, необходимо выбрать получателя из списков контрагентов")
                                Me.DialogResult = DialogResult.Ignore
                                Exit Sub
                            End If
                        End If
                    End If

                End If
                ' Logging runs only when change logging is on and MaxDebtors is zero.
                If Settings.Instance.ASaveLog AndAlso Launcher.Host.MaxDebtors = 0 Then LogTransactionChange(newTransaction)

                If Not FormSettings.FormSettingFlags.HasFlag(AccountSettingFlags.DontSaveInDB) Then AccountTransactionBO.Update(Me._accountData, _dbTransaction)

                ' Queue labels map to numbers 11 to 15. For example, SecondQueueWageLabel gives
                ' "12". Text matching no case leaves queueNumber at 0, so "0" is passed.
                If _accountingType = DBCommon.AccountingTypeEnum.Outcome AndAlso cmbCurClaimsQueue.Text.Equals("не добавлять") = False Then
                    Dim queueNumber As Integer
                    Select Case cmbCurClaimsQueue.Text
                        Case FirstQueueLongLabel, FirstQueueAlimonyLabel
                            queueNumber = 11
                        Case SecondQueueLabel, SecondQueueWageLabel
                            queueNumber = 12
                        Case ThirdQueueLabel, ThirdQueueHousingLabel
                            queueNumber = 13
                        Case FourthQueueLabel, FourthQueueOtherLabel
                            queueNumber = 14
                        Case FifthQueueLabel, FifthQueueNoteText
                            queueNumber = 15
                    End Select

                    SaveNewCreditorClaim(CStr(queueNumber), group, newTransaction.transaction_id)
                End If

                ' Claim history is updated only when HasClaimChanges reported changes. The
                ' collateral selection is saved only for a linked claim outside queue 12.
                If Not FormSettings.FormSettingFlags.HasFlag(AccountSettingFlags.DontSaveInDB) Then
                    If hasChanges Then

                        UpdateClaimHistory(newTransaction, firstFlag, secondFlag, thirdFlag)

                        If AccountTransactionHelper.IsClaimLinkedToTransaction(TransactionRow, GetClaimRow) AndAlso GetClaimRow._queue <> 12 Then

                            SelectionCollateralPropertyController.SaveDataInDB(GetClaimRow.claim_id, GetClaimRow.is_mortgaged_property, GetSelectionList, _dbTransaction)

                        End If

                    End If
                End If

                ' An analytics event is sent when the category text is the subsistence-minimum
                ' payment.
                If Me.cmbCategory.Text = "Выплата прожиточного минимума" Then
                    GoogleAnalytics.Instance() _
                        .SendAction("Прожиточный минимум", "Расход по выплате прожиточного минимума", "Расход по выплате прожиточного минимума")

                End If

                ' This debtor-debt update runs only for Income when the dialog above has not
                ' already updated the debt. The transaction must not be a copy, the flipped
                ' document-type flag must be False, and a debtor_debt_id must be set.
                If Not _isDebtorDebtUpdated Then
                    If _accountingType = DBCommon.AccountingTypeEnum.Income Then
                        'Обновляем данные по оплате наших долгов дебитору по данной трансакции в Аккаунт трансакциях.
                        If Not IsCopy AndAlso Not IsDocumentTypeRequired AndAlso Not newTransaction.Isdebtor_debt_idNull Then
                            DeptorDebtsBO.UpdateDebtorDebtByAccountTransactionRow(newTransaction, _claimAmount, _dbTransaction)
                        End If
                    End If
                End If


                ' Для счётчика статистики залога
                If Not _isFileAttached AndAlso cbMortgagedProperty.Checked Then
                    ' The mortgaged-property statistic is sent when the box is checked and
                    ' _isFileAttached is False.
                    DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, Me._manProcId, DMStatisticSections.FormAccountTransactionPropsMortgagedPropertyChecked, _dbTransaction)
                End If

                ' Storing the saved id makes later logic treat this transaction as existing rather
                ' than new.
                TransactionId = newTransaction.transaction_id

                ' After commit, the field is cleared so that Finally does not roll back a
                ' committed transaction.
                If Not Me.FormSettings.FormSettingFlags.HasFlag(AccountSettingFlags.DontSaveInDB) Then
                    _dbTransaction.Commit()
                    _dbTransaction = Nothing
                End If

            Catch ex As Exception
                ' On any error, the open transaction is rolled back and the error is shown.
                ' DialogResult None keeps the form open for another try.
                If Not _dbTransaction Is Nothing Then _dbTransaction.Rollback()
                _dbTransaction = Nothing
                Alert.ShowErrorBox(ex, Nothing)
                Me.DialogResult = DialogResult.None
            Finally
                ' This covers the early Exit Sub paths, which leave _dbTransaction open; the wait
                ' cursor is also restored here.
                If Not _dbTransaction Is Nothing Then _dbTransaction.Rollback()
                _dbTransaction = Nothing
                Me.Cursor = Cursors.Default
            End Try

        End Sub

    End Class

End Namespace
