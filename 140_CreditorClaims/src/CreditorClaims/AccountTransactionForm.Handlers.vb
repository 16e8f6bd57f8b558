' Event handlers and helpers for the account transaction form. They keep its editing controls in
' step with the creditor claim registry and the debtor account data, and they rebuild derived
' text: the automatic payment basing, the change description and the log detail string. Data comes
' from typed datasets (GetCreditorRegistryDS, _debtorAccountData, GetAllAccounts) into the
' controls. The fields _autoPaymentBasing, _logDetailPrefix, _hasChanges and _isAmountFocused
' carry state between calls. Saving validates the entry, checks access, then clicks the OK button
' before opening a fresh instance of the form for the next entry.
Imports OBVEVO.Analytics
Imports OBVEVO.Common
Imports OBVEVO.Common.Validation
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.DataUtils
Imports OBVEVO.UIBase

Namespace CreditorClaims
Partial Public Class AccountTransactionForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies the linked claim's values back into the form, after first telling the user which
    ''' values differ. Row 0 of CreditorClaim must exist, or indexing throws. The first branch takes
    ''' its values from a history row when the claim is not tied to the linked transaction. The
    ''' second branch takes them from the claim itself, and it also syncs the category and the
    ''' mortgaged property flag.
    ''' </summary>
    Private Sub SyncLinkedClaimChanges()

        ' The message collects one fragment per mismatching field. The fragments are joined with
        ' ", " only when something is already present, so a single difference produces no leading
        ' comma.
        Dim currentClaim = GetCreditorRegistryDS.CreditorClaim(0)
        Dim warningMessage As New Text.StringBuilder

        ' A null id, an empty id or a different id all mean the claim is not tied to this
        ' transaction, so the values come from the claim history entry whose outcome_id matches
        ' the linked transaction.
        If currentClaim.Istransaction_idNull OrElse _
            currentClaim.transaction_id = Guid.Empty OrElse _
            currentClaim.transaction_id <> GetTransactionIdForLinkedClaim Then

            Dim ht = GetCreditorRegistryDS.CreditorClaimHistory
            ' Rows with a null outcome_id are filtered out first, because reading that
            ' typed column on a null row throws.
            Dim linkedCurrentTransactionDataRow = ht.Where(Function(x) Not x.Isoutcome_idNull).FirstOrDefault(Function(x) x.outcome_id = GetTransactionIdForLinkedClaim)

            ' When no history row matches, nothing is reported or changed.
            If Not linkedCurrentTransactionDataRow Is Nothing Then

                ' OrElse short-circuits, so CDbl only runs on text that passed validation. Invalid
                ' text counts as a mismatch. For example, if the field holds 1500 and sum_paid is
                ' 1200, the amount fragment formatted #,0.00 is added, and later the field becomes
                ' 1200.
                If Not ValidationContext.CurrencyIsValid(Me.tbAmount) OrElse
                    CDbl(Me.tbAmount.Text) <> Convert.ToDouble(linkedCurrentTransactionDataRow.sum_paid) Then
                    warningMessage.AppendFormat("сумма {0:#,0.00} руб.", linkedCurrentTransactionDataRow.sum_paid)

                End If
                If Not ValidationContext.DateIsValid(Me.mtbPaymentDate, False) OrElse
                    CDate(Me.mtbPaymentDate.Text) <> linkedCurrentTransactionDataRow.date_paid Then
                    If warningMessage.Length > 0 Then warningMessage.Append(", ")
                    warningMessage.AppendFormat("дата платежа {0}", linkedCurrentTransactionDataRow.date_paid.ToShortDateString())

                End If

                ' The alert is shown before any field is overwritten. The same comparisons are
                ' then repeated, because the fields still hold the user's values at that point.
                If (warningMessage.Length > 0) Then
                    Alert.Info(Me, String.Format("Внесены изменения в связанный расход:{0}{1}", vbCrLf, warningMessage.ToString))
                End If

                ' Each field is overwritten only if it still differs from the linked value, so
                ' matching fields are left untouched.
                If Not ValidationContext.CurrencyIsValid(Me.tbAmount) OrElse
                CDbl(Me.tbAmount.Text) <> Convert.ToDouble(linkedCurrentTransactionDataRow.sum_paid) Then
                    Me.tbAmount.Text = linkedCurrentTransactionDataRow.sum_paid

                End If
                If Not ValidationContext.DateIsValid(Me.mtbPaymentDate, False) OrElse
                    CDate(Me.mtbPaymentDate.Text) <> linkedCurrentTransactionDataRow.date_paid Then
                    Me.mtbPaymentDate.Text = linkedCurrentTransactionDataRow.date_paid

                End If

            End If

        Else
            ' Same comparison as above, but against the claim's own claim_sum and claim_date
            ' instead of a history row.
            If Not ValidationContext.CurrencyIsValid(Me.tbAmount) OrElse
                CDbl(Me.tbAmount.Text) <> Convert.ToDouble(currentClaim.claim_sum) Then
                warningMessage.AppendFormat("сумма {0:#,0.00} руб.", currentClaim.claim_sum)

            End If
            If Not ValidationContext.DateIsValid(Me.mtbPaymentDate, False) OrElse
                CDate(Me.mtbPaymentDate.Text) <> currentClaim.claim_date Then
                If warningMessage.Length > 0 Then warningMessage.Append(", ")
                warningMessage.AppendFormat("дата платежа {0}", currentClaim.claim_date.ToShortDateString())

            End If

            ' Category is compared by its displayed text. A mismatch adds the expense-kind
            ' fragment, quoted with the claim's commitment value.
            If (Me.cmbCategory.Text <> currentClaim.commitment) Then
                If (warningMessage.Length > 0) Then warningMessage.Append(", ")
                warningMessage.AppendFormat("вид расхода «{0}»", currentClaim.commitment)

            End If

            If (warningMessage.Length > 0) Then
                Alert.Info(Me, String.Format("Внесены изменения в связанный расход:{0}{1}", vbCrLf, warningMessage.ToString))
            End If

            If Not ValidationContext.CurrencyIsValid(Me.tbAmount) OrElse
                CDbl(Me.tbAmount.Text) <> Convert.ToDouble(currentClaim.claim_sum) Then
                Me.tbAmount.Text = currentClaim.claim_sum
            End If
            If Not ValidationContext.DateIsValid(Me.mtbPaymentDate, False) OrElse
                CDate(Me.mtbPaymentDate.Text) <> currentClaim.claim_date Then
                Me.mtbPaymentDate.Text = currentClaim.claim_date
            End If

            ' SetTextAndResetFilter is used rather than setting Text directly, so that the combo's
            ' filter is cleared along with the value being applied.
            If Me.cmbCategory.Text <> currentClaim.commitment Then
                Me.cmbCategory.SetTextAndResetFilter(currentClaim.commitment)

            End If

            ' The mortgaged flag is only synced for claims that TransactionHelper treats as queue
            ' claims, and never for queue 12. Otherwise the checkbox keeps whatever the user set.
            If TransactionHelper.IsQueueClaimTransaction(TransactionRow, currentClaim) AndAlso currentClaim._queue <> 12 AndAlso Me.cbMortgagedProperty.Checked <> currentClaim.is_mortgaged_property Then
                Me.cbMortgagedProperty.Checked = currentClaim.is_mortgaged_property

            End If

        End If

    End Sub

    ''' <summary>
    ''' The document number and type fields are editable only while the confirmed box is ticked;
    ''' unticking disables them but keeps their text.
    ''' </summary>
    Private Sub UpdateDocumentFieldsEnabled(sender As Object, e As EventArgs) Handles cbIsConfirmed.CheckedChanged
        tbDocNum.Enabled = cbIsConfirmed.Checked
        tbDocType.Enabled = cbIsConfirmed.Checked
    End Sub

    ''' <summary>
    ''' The selected row is cast to an AccountCategoryRow, so the list must be bound to rows of that
    ''' type. Its category_name becomes the list's value.
    ''' </summary>
    Private Sub SetDebitCategoryFromRow(data As System.Data.DataRow) Handles listDebit.Selected
        Dim category = CType(data, AccountDS.AccountCategoryRow)

        listDebit.SetValue(category.category_name)

    End Sub

    ''' <summary>
    ''' Rebinds a combo to a freshly built account list and stores that list in _claimItemsA when
    ''' the combo is cmbDebtorAccountTarget, and in _claimItemsB for any other combo. Clearing
    ''' DataSource first forces the combo to drop its old items before the new list is bound.
    ''' </summary>
    Private Sub BindAccountComboBox(cmb As ComboBox,
    Optional filterByAmount As DBCommon.AccountTypeEnum = Nothing,
    Optional filterByTargetAccount As Boolean = True)

        cmb.DataSource = Nothing
        Dim comboSource = LoadDebtorAccounts(filterByAmount, filterByTargetAccount)
        cmb.DataSource = comboSource
        ' The list always has two placeholder items, at the start and at the end, so a count above
        ' 2 means at least one real account exists. When a type filter was given, index 1 selects
        ' the first real account. For example, with two matching accounts the list has 4 items and
        ' index 1 is selected.
        If (filterByAmount <> Nothing AndAlso comboSource.Count > 2) Then
            cmb.SelectedIndex = 1
        End If

        If cmb Is cmbDebtorAccountTarget Then
            _claimItemsA = comboSource
        Else
            _claimItemsB = comboSource
        End If

    End Sub

    ''' <summary>
    ''' The report checkbox is only ever shown for income. For income it follows the selected target
    ''' account's inreport flag. If no account matches the selected id, the checkbox is left exactly
    ''' as it was.
    ''' </summary>
    Private Sub UpdateReportShownState()

        Dim rowAccount As AccountDS.AccountRow = Nothing

        If _accountingType <> DBCommon.AccountingTypeEnum.Income Then
            cbReportShown.Visible = False
        Else
            ' SelectedItem is cast to NameIdComboItem, so the target combo must hold items of that
            ' type, with one selected.
            Dim targetAccountID = CType(cmbAccountTarget.SelectedItem, NameIdComboItem).ID

            Dim rowsAcount As IEnumerable(Of AccountDS.AccountRow) = GetAllAccounts

            If Not rowsAcount Is Nothing Then
                rowAccount = rowsAcount.FirstOrDefault(Function(acc) acc.account_id = targetAccountID)
            End If

            If Not rowAccount Is Nothing Then
                cbReportShown.Visible = rowAccount.inreport

                ' The checkbox is the inverse of show_in_report, so ticked means hidden from the
                ' report. A missing row, or one with an empty account_id, leaves it unticked.
                If Not TransactionRow Is Nothing AndAlso TransactionRow.account_id <> Guid.Empty Then
                    cbReportShown.Checked = (Not TransactionRow.show_in_report)
                Else
                    cbReportShown.Checked = False
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Builds the combo list: a leading placeholder created with True, the matching debtor
    ''' accounts, then a trailing placeholder created with False. The type All switches the filter
    ''' from account_type to the OwnerFund category.
    ''' </summary>
    Private Function LoadDebtorAccounts(ByVal filterByType As DBCommon.AccountTypeEnum,
    ByVal filterByTargetAccount As Boolean) As List(Of AccountItem2)

        Dim items As List(Of AccountItem2) = New List(Of AccountItem2) From {
                New AccountItem2(Nothing, True)}

        Dim query As EnumerableRowCollection
        If filterByTargetAccount Then
            If filterByType = DBCommon.AccountTypeEnum.All Then
                ' The key main_account = False is False for main accounts, and False sorts before
                ' True, so main accounts come first. The order among the other rows is kept, since
                ' OrderBy is stable.
                query = _debtorAccountData.DeptorAccount.Where(Function(e) e.category = DBCommon.AccountCategory.OwnerFund) _
                .OrderBy(Function(x) x.main_account = False)
            Else
                query = _debtorAccountData.DeptorAccount.Where(Function(e) e.account_type = filterByType) _
                .OrderBy(Function(x) x.main_account = False)
            End If
        Else
            If filterByType = DBCommon.AccountTypeEnum.All Then
                query = _debtorAccountData.DeptorAccount.Where(Function(e) e.category = DBCommon.AccountCategory.OwnerFund)
            Else
                query = _debtorAccountData.DeptorAccount.Where(Function(e) e.account_type = filterByType)
            End If
        End If

        For Each rowDeptorAccount As DeptorAccountDS.DeptorAccountRow In query
            items.Add(New AccountItem2(rowDeptorAccount, False))
        Next

        items.Add(New AccountItem2(Nothing, False))

        Return items
    End Function

    ''' <summary>
    ''' Any change to a field that feeds the automatic basing text triggers a rebuild, including the
    ''' transaction date.
    ''' </summary>
    Private Sub OnBasingSourceChanged(sender As Object, e As EventArgs) Handles tbNotes.TextChanged, tbSubcategory.TextChanged, tbDocNum.TextChanged, tbDocType.TextChanged, listDebit.TextChanged, mtbTransactionDate.TextChanged
        UpdateAutoBasingInfo()
    End Sub

    ''' <summary>
    ''' Rebuilds the basing text and also pushes the category change into the claim rows through
    ''' UpdateClaimRows.
    ''' </summary>
    Private Sub OnTransferTypeChanged(sender As Object, e As EventArgs)
        UpdateAutoBasingInfo()
        ' The transfer type is the category box, so its change syncs the claim's category.
        UpdateClaimRows(AccountKind.TransactionCategory)
    End Sub

    ''' <summary>
    ''' _autoPaymentBasing is recomputed on every call, whether or not auto basing is on. The
    ''' visible field is replaced only while cbAutoBasing is ticked, so manual edits survive while
    ''' it is off.
    ''' </summary>
    Private Sub UpdateAutoBasingInfo()

        ' Despite its name, docnum holds the transaction date text, and an empty string when the
        ' masked date is not valid.
        Dim docnum As String = If(ValidationContext.DateIsValid(mtbTransactionDate, False), mtbTransactionDate.Text, String.Empty)

        ' The debit list text takes priority over the category when it is not empty; the category
        ' is used only as a fallback.
        If listDebit.Text.Equals(String.Empty) Then
            _autoPaymentBasing = AccountTransactionBO.GetAutoBasingInfo(tbDocNum.Text, tbDocType.Text, cmbCategory.Text, tbNotes.Text, docnum, False)
        Else
            _autoPaymentBasing = AccountTransactionBO.GetAutoBasingInfo(tbDocNum.Text, tbDocType.Text, listDebit.Text, tbNotes.Text, docnum, False)
        End If


        If cbAutoBasing.Checked = True Then
            tbPaymentBasing.Text = _autoPaymentBasing
        End If
    End Sub

    ''' <summary>
    ''' Opens the category input dialog with a title that matches the accounting type. A name not
    ''' yet in the combo is created through AccountCategoryBO and added. In every case that is not
    ''' aborted, the entered name ends up selected.
    ''' </summary>
    Private Sub AddNewCategory()

        Using frmCategory As New CategoryInputForm()
            With frmCategory
                Select Case _accountingType
                    Case DBCommon.AccountingTypeEnum.Outcome
                        .Text = "Новый вид расхода"
                    Case DBCommon.AccountingTypeEnum.Income
                        .Text = "Новый источник поступления"
                    Case DBCommon.AccountingTypeEnum.Transfer
                        .Text = "Новый вид перевода"
                End Select

                If .ShowDialog(Me) = DialogResult.OK Then
                    ' The current combo items are read as strings, and the lookup is exact and
                    ' case-sensitive, so names differing only in case count as new.
                    Dim category As List(Of String) = (From data In cmbCategory.DataSource Select CStr(data)).ToList()
                    If category.IndexOf(.Category) = (-1) Then
                        ' The type code is "I" for income and "E" for both outcome and transfer.
                        ' For any other accounting type it stays empty.
                        Dim varTypeCategory = String.Empty
                        Select Case _accountingType
                            Case DBCommon.AccountingTypeEnum.Income
                                varTypeCategory = "I"
                            Case DBCommon.AccountingTypeEnum.Outcome, DBCommon.AccountingTypeEnum.Transfer
                                varTypeCategory = "E"
                        End Select
                        Try
                            AccountCategoryBO.Create(.Category, varTypeCategory)
                            category.Add(.Category)
                            ' The list is re-sorted alphabetically after the new name is appended,
                            ' so it never stays at the end.
                            cmbCategory.DataSource = category.OrderBy(Function(str) str)
                            cmbCategory.SetTextAndResetFilter(.Category)

                        Catch exc As BOException

                            ' A BOException is logged and shown, and the name is not put in the
                            ' combo. Other exception types propagate.
                            _log.Error("Произошла ошибка при создании нового вида денежной операции", exc)
                            Alert.Warning(Me, "Произошла ошибка при создании нового вида денежной операции")
                            ' Exiting here skips the final selection below, so a failed creation
                            ' leaves the combo unchanged.
                            Exit Sub

                        End Try
                    End If
                    ' Runs for existing and newly created names, so the typed name is put in the
                    ' combo.
                    cmbCategory.SetTextAndResetFilter(.Category)

                End If

            End With
        End Using

    End Sub

    ''' <summary>
    ''' Marks the form as changed, then appends a comma-separated description of the current field
    ''' values to whatever _logDetailPrefix already holds. Empty fields and invalid dates are
    ''' skipped. For example, account "Main", amount 100 and notes "x" produce "Main, сумма: 100,
    ''' x".
    ''' </summary>
    Public Sub BuildPaymentDescription()

        _hasChanges = True

        If String.IsNullOrEmpty(cmbAccountTarget.Text) Then
            _logDetailPrefix &= " Основной"
        Else
            _logDetailPrefix &= cmbAccountTarget.Text
        End If

        If Not String.IsNullOrEmpty(tbAmount.Text) Then
            _logDetailPrefix &= ", сумма: " & tbAmount.Text
        End If


        If Not String.IsNullOrEmpty(tbDocNum.Text) Then
            _logDetailPrefix &= ", номер документа: " & tbDocNum.Text

        End If


        If Not String.IsNullOrEmpty(tbDocType.Text) Then
            _logDetailPrefix &= ", тип документа: " & tbDocType.Text
        End If


        If Not String.IsNullOrEmpty(cmbCategory.Text) Then
            _logDetailPrefix &= ", категория: " & cmbCategory.Text
        End If


        If ValidationContext.DateIsValid(mtbPaymentDate, False) Then
            _logDetailPrefix &= ", дата оплаты: " & mtbPaymentDate.Text
        End If


        ' The label for tbPayer depends on the accounting type: recipient for outcome, payer for
        ' income and transfer.
        If Not String.IsNullOrEmpty(tbPayer.Text) Then

            If _accountingType = DBCommon.AccountingTypeEnum.Outcome Then

                _logDetailPrefix &= ", получатель: " & tbPayer.Text
            Else

                _logDetailPrefix &= ", плательщик: " & tbPayer.Text
            End If

        End If

        If Not String.IsNullOrEmpty(tbNotes.Text) Then
            _logDetailPrefix &= ", " & tbNotes.Text
        End If

    End Sub

    ''' <summary>
    ''' Compares a stored transaction row with the form and returns a text listing each difference.
    ''' _hasChanges is set whenever a difference is found. The amount and date text must parse,
    ''' since CDbl and CDate throw otherwise.
    ''' </summary>
    Public Function DescribeChanges(ByVal accTransRow As AccountDS.AccountTransactionRow) As String

        Dim info As String = String.Empty

        ' The first fragment either names the account or reports that the account changed. Only
        ' the changed case counts as a change.
        Select Case _accountingType
            Case DBCommon.AccountingTypeEnum.Transfer

                If accTransRow.account_id.Equals(DirectCast(cmbAccountTarget.SelectedItem, NameIdComboItem).ID) Then
                    info &= "Доход со счета " & cmbAccountTarget.Text
                Else
                    info &= "Изменили счет на " & cmbAccountTarget.Text
                    _hasChanges = True
                End If

            Case DBCommon.AccountingTypeEnum.Outcome

                If accTransRow.account_id.Equals(DirectCast(cmbAccountTarget.SelectedItem, NameIdComboItem).ID) Then
                    info &= "Расход со счета " & cmbAccountTarget.Text
                Else
                    info &= "Изменили счет на " & cmbAccountTarget.Text
                    _hasChanges = True
                End If

            Case DBCommon.AccountingTypeEnum.Income

                If accTransRow.account_id.Equals(DirectCast(cmbAccountTarget.SelectedItem, NameIdComboItem).ID) Then
                    info &= "Доход со счета " & cmbAccountTarget.Text
                Else
                    info &= "Изменили счет на " & cmbAccountTarget.Text
                    _hasChanges = True
                End If

        End Select

        ' The stored amount is compared by magnitude. For example, stored -500 against a typed 500
        ' is not a change, while stored -500 against 600 is reported using the signed stored
        ' value.
        If Not Math.Abs(accTransRow.amount) = CDbl(tbAmount.Text) Then
            info &= ", изменили сумму " & accTransRow.amount & " на " & tbAmount.Text
            _hasChanges = True
        End If

        ' Nullable columns are only compared when the stored value is present. A field newly
        ' filled on a row where it was null is therefore not reported.
        If Not accTransRow.IsdocdateNull Then
            If Not accTransRow.docdate.Equals(CDate(mtbTransactionDate.Text)) Then
                info &= ", изменили дату документа " & accTransRow.docdate.ToShortDateString() & " на " & mtbTransactionDate.Text
                _hasChanges = True
            End If
        End If

        If Not accTransRow.IsdocnumNull Then
            If Not accTransRow.docnum.Equals(tbDocNum.Text) Then
                info &= ", изменили номер документа " & accTransRow.docnum & " на " & tbDocNum.Text
                _hasChanges = True
            End If
        End If

        If Not accTransRow.IsdoctypeNull Then
            If Not accTransRow.doctype.Equals(tbDocType.Text) Then
                info &= ", изменили тип документа " & accTransRow.doctype & " на " & tbDocType.Text
                _hasChanges = True
            End If
        End If

        ' Category, subcategory and notes have no null check. The stored values are compared with
        ' Equals, which is ordinal and case-sensitive.
        If Not accTransRow.category.Equals(cmbCategory.Text) Then
            info &= ", изменили категорию " & accTransRow.category & " на " & cmbCategory.Text
            _hasChanges = True
        End If

        If Not accTransRow.subcategory.Equals(tbSubcategory.Text) Then
            info &= ", изменили подкатегорию " & accTransRow.subcategory & " на " & tbSubcategory.Text
            _hasChanges = True
        End If

        If Not accTransRow.Ispayment_dateNull() Then
            If Not accTransRow.payment_date.Equals(CDate(mtbPaymentDate.Text)) Then
                info &= ", изменили дату платежа " & accTransRow.payment_date.ToShortDateString() & " на " & mtbPaymentDate.Text
                _hasChanges = True
            End If
        End If

        If Not accTransRow.IspayerNull Then
            If Not accTransRow.payer.Equals(tbPayer.Text) Then
                If _accountingType = DBCommon.AccountingTypeEnum.Outcome Then

                    info &= ", изменили получателя " & accTransRow.payer & " на " & tbPayer.Text
                    _hasChanges = True
                Else

                    info &= ", изменили плательщика " & accTransRow.payer & " на " & tbPayer.Text
                    _hasChanges = True
                End If

            End If
        End If

        If Not accTransRow.Ispayment_basingNull Then
            If Not accTransRow.payment_basing.Equals(tbPaymentBasing.Text) Then
                info &= ", изменили источник поступления " & accTransRow.payment_basing & " на " & tbPaymentBasing.Text
                _hasChanges = True
            End If
        End If

        If Not accTransRow.notes.Equals(tbNotes.Text) Then
            info &= ", изменили примечание " & accTransRow.notes & " на " & tbNotes.Text
            _hasChanges = True
        End If

        Return info
    End Function

    ''' <summary>
    ''' Validation comes first, then the enterprise access check. Any exception thrown by the access
    ''' check is logged and aborts the save, rather than letting it through.
    ''' </summary>
    Private Sub OnSaveClick(sender As Object, e As EventArgs) Handles btnMoreAccountTransaction.Click

        If Not ValidateTransaction() Then
            Return
        End If

        Try
            'Проверка уровня доступа добавление расхода
            If OBVEVO.Common.Common.g_IsEnterprise = True AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                Exit Sub
            End If


        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Alert.Warning(Me, "Не удалось проверить уровень доступа")
            Exit Sub
        End Try


        ' Continuing is allowed only for income, when the checkbox is ticked, or when the queue
        ' combo's selection is the item that means no claim is added. Otherwise the user is told
        ' why and nothing is saved.
        If _accountingType = DBCommon.AccountingTypeEnum.Income OrElse cbOpenFormDialogCreateClaimCur.Checked OrElse cmbCurClaimsQueue.SelectedItem.Equals("не добавлять") Then

            ' The OK button is clicked first so the current entry is saved. This form is then
            ' closed, and its claim registries are replaced with empty datasets.
            btnOk.PerformClick()
            Me.Hide()
            Me.Close()

            _claimRegistry = New CreditorRegistryDS()
            _claimRegistryTemp = New CreditorRegistryDS()

            Dim shd As Boolean = False
            ' If none of the four flags is set, the next form is opened through the longer
            ' constructor. Otherwise the shorter one is used, which carries those flags forward.
            If _basingHintShown = False AndAlso _hasDebitFlagD = False AndAlso _hasDebitFlagC = False AndAlso _isAmountEdited = False Then

                ' DialogResult is set to Retry while the follow-up form is open and to OK after it
                ' closes, so the caller sees OK at the end of this path.
                DialogResult = DialogResult.Retry

                Dim frmDebtorTransaction = New AccountTransactionForm(_manProcId, _transactionId, AccountingViewState.AccountingAccount, _accountingType, True, False, True, False, GetCreditorRegistryDS, _contactId, True, Nothing, Nothing, Guid.Empty, False)

                frmDebtorTransaction.ShowDialog(CType(AMABaseController.Instance, MainController).AMAState.MainForm)

                ' The follow-up form's checkbox is read before Dispose. An unticked box means the
                ' claim editor may still be offered.
                shd = Not frmDebtorTransaction.cbOpenFormDialogCreateClaimCur.Checked
                frmDebtorTransaction.Dispose()
            Else
                DialogResult = DialogResult.Retry

                Dim frmDebtorTransaction = New AccountTransactionForm(_manProcId, _transactionId, _accountingType, _basingHintShown, True, _hasDebitFlagC, _hasDebitFlagD, _isAmountEdited, GetCreditorRegistryDS, _contactId, True, False, Guid.Empty)

                frmDebtorTransaction.ShowDialog(CType(AMABaseController.Instance, MainController).AMAState.MainForm)

                shd = Not frmDebtorTransaction.cbOpenFormDialogCreateClaimCur.Checked
                frmDebtorTransaction.Dispose()
            End If

            If shd = True Then
                If GetCreditorRegistryDS.CreditorClaim.Count > 0 Then
                    ' The claim editor is opened only for the first claim, and only when the
                    ' current user's open_create_form_claim_cur setting is not true.
                    If Not UserBO.GetById(WorkspaceState.CurrentUser.Id).User(0).open_create_form_claim_cur = True Then
                        Dim frmCreditorClaim = New ClaimEditForm(GetCreditorRegistryDS.CreditorClaim(0), _manProcId, False)
                        frmCreditorClaim.ShowDialog()
                        frmCreditorClaim.Dispose()
                    End If
                End If
            End If

            DialogResult = DialogResult.OK
        Else
            Alert.Info(Me, "Добавление еще одного расхода возможно при наличии галочки без открытия окна создания текущего требования")
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Owner-draws the queue combo items. The focused item gets the inactive caption background and
    ''' the others the window background. An index of -1, meaning no item, draws nothing.
    ''' </summary>
    Private Sub DrawClaimQueueItem(sender As Object, e As System.Windows.Forms.DrawItemEventArgs) Handles cmbCurClaimsQueue.DrawItem
        ' Make sure that a valid item was selected.
        If e.Index > -1 Then
            Dim itemText As String = cmbCurClaimsQueue.Items(e.Index).ToString()

            If (e.State And DrawItemState.Focus) = DrawItemState.Focus Then
                e.Graphics.FillRectangle(SystemBrushes.InactiveCaption, e.Bounds)
            Else
                e.Graphics.FillRectangle(SystemBrushes.Window, e.Bounds)
            End If

            'Draw the ComboBox items
            Using itemFont As New Font(cmbCurClaimsQueue.Font, FontStyle.Regular)
                ' Texts longer than 150 characters get a rectangle two items high, so DrawString
                ' can wrap them onto a second line. For example, a 200-character item is drawn in
                ' 2 × ItemHeight.
                If itemText.Length <= 150 Then
                    e.Graphics.DrawString(itemText, itemFont, Brushes.Black, New Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, cmbCurClaimsQueue.ItemHeight))
                Else
                    e.Graphics.DrawString(itemText, itemFont, Brushes.Black, New Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, cmbCurClaimsQueue.ItemHeight * 2))
                End If
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Only the first click after the field gains focus selects all its text. Later clicks place
    ''' the caret normally until LostFocus resets the flag.
    ''' </summary>
    Private Sub OnAmountEnter(sender As Object, e As EventArgs) Handles tbAmount.Click
        If Not _isAmountFocused Then
            tbAmount.SelectAll()
        End If
        _isAmountFocused = True
    End Sub

    Private Sub OnAmountLeave(sender As Object, e As EventArgs) Handles tbAmount.LostFocus
        _isAmountFocused = False
    End Sub

    ''' <summary>
    ''' Opens the living wage calculation for the debtor of the current procedure. On OK, the amount
    ''' field gets the result formatted with "n" (grouped, with the culture's decimals).
    ''' </summary>
    Private Sub OnLivingWageLinkClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkCalCulationOfAmount.LinkClicked

        'Рассчитаем прожиточный минимум для должника
        Dim deptorInfo As DeptorDS = DeptorBO.GetById(GetManProcRow.deptor_id)
        'Информация по должнику
        Dim deptor As DeptorDS.DeptorRow = DeptorBO.GetById(GetManProcRow.deptor_id).Deptor(0)

        Dim frmLivingWageMiniumForm As GARTARO.Data.CS.LivingWage.Forms.FormCalculationLivingWageMinimum = New GARTARO.Data.CS.LivingWage.Forms.FormCalculationLivingWageMinimum(_manProcId, deptorInfo, _amountCalculator)
        frmLivingWageMiniumForm.ShowDialog()
        If frmLivingWageMiniumForm.DialogResult = DialogResult.OK Then
            tbAmount.Text = (frmLivingWageMiniumForm.sumLivingWage.ToString("n"))
        End If

        ' The analytics action is sent whether the dialog was confirmed or cancelled.
        GoogleAnalytics.Instance.SendAction("Прожиточный минимум", "Расчет суммы прожиточного минимума", "Расчет суммы прожиточного минимума")

    End Sub

    ''' <summary>
    ''' Hovering swaps in the "2" variant of the icon and greys the text; leaving the label restores
    ''' the icon and black text.
    ''' </summary>
    Private Sub OnAddLabelEnter(sender As Object, e As EventArgs) Handles lblAdd.MouseEnter
        DirectCast(sender, Label).Image = IconList.GetImage("TAddElement2.png")
        DirectCast(sender, Label).ForeColor = Color.DarkGray
    End Sub

    Private Sub OnAddLabelLeave(sender As Object, e As EventArgs) Handles lblAdd.MouseLeave
        DirectCast(sender, Label).Image = IconList.GetImage("TAddElement.png")
        DirectCast(sender, Label).ForeColor = Color.Black
    End Sub

    ''' <summary>
    ''' The print label's hover behaviour mirrors the add label's: the "2" icon and grey text on
    ''' enter, restored on leave.
    ''' </summary>
    Private Sub OnPrintLabelEnter(sender As Object, e As EventArgs) Handles lblPrintFile.MouseEnter
        DirectCast(sender, Label).Image = IconList.GetImage("TPrint2.png")
        DirectCast(sender, Label).ForeColor = Color.DarkGray
    End Sub

    Private Sub OnPrintLabelLeave(sender As Object, e As EventArgs) Handles lblPrintFile.MouseLeave
        DirectCast(sender, Label).Image = IconList.GetImage("TPrint.png")
        DirectCast(sender, Label).ForeColor = Color.Black
    End Sub

End Class
End Namespace
