' Keeps a current creditor claim in step with the account transaction edited on this form. A claim
' can be created from a payment: the creditor contact is resolved, a registry entry is found or
' created, the claim row is numbered and saved, and for most targets a paid history row is linked
' to the transaction through outcome_id. When the transaction changes, the claim, its linked
' history row and, after a status change, its counterparty are updated. Changes are logged, and
' the linked claim can be opened in a dialog. All steps share GetCreditorRegistryDS,
' _dbTransaction and _manProcId, and each WriteClaimLog call comes before its database update so
' the log compares stored values with the new ones.
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Common
Imports OBVEVO.UIBase
Imports OBVEVO.UIBase.Lookup
Imports OBVEVO.UIBase.Lookup.StandartLookup
Imports OBVEVO.DataUtils
Imports OBVEVO.Domain
Imports GARTARO.Data.CS.CurrentCreditorClaim.Models
Imports GARTARO.Data.CS.BankruptcyEstate.SelectionCollateralProperty
Imports Interop.Datamart

Namespace CreditorClaims
Partial Public Class AccountTransactionForm
    Inherits Form

#Region " Fields "

#End Region

#Region "Linked"
    ''' <summary>
    ''' Изменяет КО в связанном текущем требовании, если это требование изменилось
    ''' </summary>
    Private Sub UpdateClaimForTransaction(transaction As AccountDS.AccountTransactionRow, historyOnly As Boolean, deleteHistory As Boolean, createHistory As Boolean)
        ' In history-only mode the claim's own fields are left alone. Only the linked history row
        ' is adjusted, plus the commitment when the category changed. If no history row passes
        ' both callbacks, nothing happens, including the category update.
        If historyOnly Then
            Dim histRow = GetCreditorRegistryDS.CreditorClaimHistory _
                .Where(AddressOf CallbackCache.Instance.IsClaimRecordActive) _
                .FirstOrDefault(AddressOf MatchesLinkedOutcome)
            If histRow IsNot Nothing Then
                ' Each value is assigned only when it differs, so an unchanged row keeps its
                ' RowState and is not written back.
                If histRow.date_paid <> transaction.payment_date Then
                    histRow.date_paid = transaction.payment_date
                End If
                If histRow.sum_paid <> Math.Abs(transaction.amount) Then
                    ' This must run before sum_paid is overwritten because it subtracts the old
                    ' paid amount. Example: total paid 1000, old sum_paid 300, transaction amount
                    ' -450 gives sum_rest 1000 - 300 + 450 = 1150. The sign of the amount is
                    ' dropped.
                    histRow.sum_rest = ClaimHistoryHelper.GetTotalPaid(GetCreditorRegistryDS) - histRow.sum_paid + Math.Abs(transaction.amount)
                    histRow.sum_paid = Math.Abs(transaction.amount)
                End If
                ' The history row is saved only when it was actually modified; the update runs
                ' inside the form's database transaction.
                If histRow.RowState = DataRowState.Modified Then
                    CreditorClaimHistoryBO.Update(GetCreditorRegistryDS, _dbTransaction)
                End If
                If _categoryChanged Then
                    ' The log is written before the commitment update so it can report the old
                    ' category next to the new one.
                    WriteClaimLog(transaction.cur_claim_id, False, transaction.category)
                    CreditorClaimBO.UpdateCurrentClaimCommitmentByTransaction(transaction.cur_claim_id, transaction.category, _dbTransaction)
                    Exit Sub
                End If
            End If
        Else
            ' The log runs first while the database still holds the old date, sum and category.
            ' WriteClaimLog writes nothing if none of them differ.
            WriteClaimLog(transaction.cur_claim_id, False, transaction.category, transaction.payment_date, Math.Abs(transaction.amount))
            ' The absolute amount is passed as Double, together with the mortgaged-property
            ' checkbox state.
            CreditorClaimBO.UpdateCurrentClaimByTransaction(transaction.cur_claim_id, transaction.payment_date, CDbl(Math.Abs(transaction.amount)), transaction.category, cbMortgagedProperty.Checked, _dbTransaction)
            ' After a status change the history either gets cleared or gains a new row, the
            ' counterparty is refreshed and the method returns. The history save at the end is
            ' skipped in this case.
            If _claimStatusChanged Then
                If _isConfirmEdited Then
                    ' With a confirmed edit, every history row of the claim is deleted when
                    ' deleteHistory is set. createHistory is only considered when the edit is not
                    ' confirmed.
                    If deleteHistory Then
                        CreditorClaimHistoryBO.DeleteByClaimID(transaction.cur_claim_id, _dbTransaction)
                    End If
                ElseIf createHistory Then
                    ' The new history row records the payment as paid on and entered at the
                    ' payment date. outcome_id ties it back to this transaction, which
                    ' MatchesLinkedOutcome-based lookups rely on.
                    Dim hisrow = CreditorClaimHistoryBO.NewCreditorClaimHistoryRow(GetCreditorRegistryDS)
                    hisrow.hist_id = Guid.NewGuid
                    hisrow.claim_id = transaction.cur_claim_id
                    SetDbValue(hisrow, "sum_paid", CStr(Math.Abs(transaction.amount)), DBTypeEnum.Currency)
                    SetDbValue(hisrow, "date_paid", CStr(transaction.payment_date), DBTypeEnum.Date)
                    SetDbValue(hisrow, "date_in", CStr(transaction.payment_date), DBTypeEnum.Date)
                    SetDbValue(hisrow, "outcome_id", transaction.transaction_id.ToString(), DBTypeEnum.Guid)
                    ' The line number comes from GetNextNumberLineAndExclude, keyed by today's
                    ' date rather than the payment date.
                    hisrow.number_line = CreditorClaimHistoryBO.GetNextNumberLineAndExclude(DateTime.Now.Date, transaction.cur_claim_id, _dbTransaction)
                    GetCreditorRegistryDS.CreditorClaimHistory.AddCreditorClaimHistoryRow(hisrow)
                    CreditorClaimHistoryBO.Create(GetCreditorRegistryDS, _dbTransaction)
                End If
                ' A status change also moves the claim to the contact of the procedure's manager
                ' (see RefreshClaimCounterparty).
                RefreshClaimCounterparty(transaction.cur_claim_id)
                Exit Sub
            End If
            ' Without a status change, any pending edit to the first kept history row linked to
            ' this transaction is saved. Added or unchanged rows are not written here.
            Dim changedRow = GetCreditorRegistryDS.CreditorClaimHistory _
                .Where(AddressOf CallbackCache.Instance.IsClaimRowKept) _
                .FirstOrDefault(AddressOf MatchesLinkedOutcome)
            If changedRow IsNot Nothing AndAlso changedRow.RowState = DataRowState.Modified Then
                CreditorClaimHistoryBO.Update(GetCreditorRegistryDS, _dbTransaction)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Изменяет контрагента в связанном текущем требовании
    ''' </summary>
    Private Sub RefreshClaimCounterparty(claimId As Guid)
        ' Any failure, including the contact lookup, is rethrown wrapped with a message, and the
        ' original exception is kept as the inner one.
        Try
            Dim man = ManagerBO.GetById(GetManProcRow.manager_id, _dbTransaction).Manager(0)
            ' The contact is matched by INN and full name of the procedure's manager. Single
            ' quotes are doubled so names containing apostrophes do not break the filter
            ' expression.
            Dim conts = ContactBO.GetAll($"inn = '{Replace(man.inn, "'", "''")}' AND lastname = '{Replace(man.lastname, "'", "''")}' AND firstname = '{Replace(man.firstname, "'", "''")}' AND middlename='{Replace(man.middlename, "'", "''")}'", _dbTransaction).Contact
            Dim cont As ContactDS.ContactRow
            ' When no matching contact exists, one is created from the manager's data. This uses
            ' the form's transaction if there is one, otherwise a new ReadCommitted transaction on
            ' the shared connection.
            If conts.Rows.Count = 0 Then
                Dim tran As IDbTransaction
                If _dbTransaction Is Nothing Then
                    tran = DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted)
                Else
                    tran = _dbTransaction
                End If

                cont = ContactBO.GetById(ContactBO.CreateContactOnBasisManager(man, tran), tran).Contact(0)
                ContactController.AddLogsForRow(cont, "", _manProcId, _dbTransaction)
            Else
                cont = conts(0)
            End If
            ' The claim is loaded twice: registryDS stays as the original and registryDS2 is
            ' edited. Both go to CreditorClaimBO.Update so it can compare the state before and
            ' after.
            Dim registryDS, registryDS2 As New CreditorRegistryDS
            CreditorClaimBO.GetById(claimId, registryDS, _dbTransaction)
            CreditorClaimBO.GetById(claimId, registryDS2, _dbTransaction)
            Dim row = registryDS2.CreditorClaim(0)
            ' If the claim already points to this contact, the method returns with no registry
            ' change, no log and no update.
            If Not row.Is_contact_idNull AndAlso row._contact_id = cont.contact_id Then
                Exit Sub
            End If
            ' The claim is attached to the new contact's registry entry in the same queue and
            ' part, and its claim_ref_id is cleared.
            AssignCreditorRegistry(row, cont.contact_id, registryDS2)
            Dim cred As String
            ' For persons the name is the last name followed by the first name and middle name,
            ' each added with a space only when non-empty. Other contact types use the last name
            ' alone.
            If cont.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person) Then
                cred = cont.lastname + IIf(String.IsNullOrEmpty(cont.firstname), "", " " + cont.firstname) + IIf(String.IsNullOrEmpty(cont.middlename), "", " " + cont.middlename)
            Else
                cred = cont.lastname
            End If

            ' This is logged before the update, so the message shows the stored creditor name next
            ' to the new one.
            WriteClaimLog(claimId, False, , Nothing, Nothing, cred)

            ' The last argument is True only when the form has no ambient transaction.
            CreditorClaimBO.Update(row, registryDS.CreditorClaim(0), False, registryDS2, _dbTransaction, _dbTransaction Is Nothing)
        Catch ex As Exception
            Throw New Exception("Ошибка при изменении контрагента в связанном текущем требовании", ex)
        End Try
    End Sub

    Private Sub AssignCreditorRegistry(ByVal row As CreditorRegistryDS.CreditorClaimRow, ByVal ContactID As Guid, ByVal registryDS As CreditorRegistryDS)
        Try
            ' The claim's queue and part are kept, so a counterparty change never moves the claim
            ' to another queue.
            Dim queue As Byte = row._queue
            Dim part As Byte = row._part
            CreditorRegistryBO.GetByCreditor(_manProcId, queue, part, ContactID, registryDS, False, _dbTransaction)
            ' No registry entry for this creditor in this procedure, queue and part, so a new one
            ' is added. It takes the next line number and the claim date as its entry date.
            If registryDS.CreditorRegistry.Count = 0 Then
                Dim RegistryRow As CreditorRegistryDS.CreditorRegistryRow = CreditorRegistryBO.NewCreditorRegistryRow(registryDS)
                RegistryRow.number_line = CreditorRegistryBO.GetNextNumberLine(_manProcId, queue, part, Nothing, _dbTransaction)
                SetDbValue(RegistryRow, "date_in", CStr(row.claim_date), DBTypeEnum.Date)
                RegistryRow.contact_id = ContactID
                RegistryRow.queue = queue
                RegistryRow.part = part
                RegistryRow.manproc_id = _manProcId
                registryDS.CreditorRegistry.AddCreditorRegistryRow(RegistryRow)
                row.registry_id = RegistryRow.registry_id
            Else
                row.registry_id = registryDS.CreditorRegistry(0).registry_id
            End If
            ' The claim's queue is copied from the first registry row, which is the newly added
            ' one when none existed.
            row._queue = registryDS.CreditorRegistry(0).queue
            row.Setclaim_ref_idNull()
        Catch ex As Exception
            Throw New Exception("Ошибка при получении записи о кредиторе для связанного текущего требования", ex)
        End Try
    End Sub

    Private Sub CreateClaimFromPayment(queue As String, claimId As Guid, transactionId As Guid)
        ' If there is no registry dataset yet, a new one is assigned to _claimRegistry before any
        ' rows are added.
        If GetCreditorRegistryDS Is Nothing Then
            _claimRegistry = New CreditorRegistryDS
        End If
        Dim claimRow As CreditorRegistryDS.CreditorClaimRow = CreditorClaimBO.NewCreditorClaimRow(GetCreditorRegistryDS)
        claimRow.claim_id = claimId
        claimRow.transaction_id = transactionId
        Dim claimText = String.Empty
        ' With automatic basing, the unchanged template text counts as no basis and leaves the
        ' claim text empty. Without it, the text box is taken as typed.
        If cbAutoBasing.Checked Then
            If tbPaymentBasing.Text <> "Тип_документа № Номер_документа Вид_расхода/Источник_поступления (Примечание)" Then
                claimText = tbPaymentBasing.Text
            End If
        Else
            claimText = tbPaymentBasing.Text
        End If

        ' For payments from the manager's own funds, the creditor is the current manager's
        ' contact, found by name or created and logged. The claim text is marked accordingly.
        If CType(cmbAccountTarget.SelectedItem, NameIdComboItem).Name.Equals("Собственные средства АУ") Then
            ' Собственные средства АУ
            Dim managerName As String
            Dim tempmanID As Guid
            managerName = ManagerBO.GetManagerName(WorkspaceState.CurrentManagerId, False, Nothing, False, _dbTransaction)
            tempmanID = Guid.Empty
            Dim LookForContactsOnName As ContactDS = ContactBO.ExistsByName(managerName, tempmanID, _dbTransaction)

            If LookForContactsOnName.Contact.Count > 0 Then
                _contactId = LookForContactsOnName.Contact(0).contact_id
            Else
                Dim managerContact = ContactBO.GetById(ManagerBO.CreateContactForManager(ManagerBO.GetById(WorkspaceState.CurrentManagerId, _dbTransaction).Manager(0), _dbTransaction), _dbTransaction)
                _contactId = managerContact.Contact(0).contact_id
                ContactController.AddLogsForDataSet(managerContact, "", _manProcId, _dbTransaction)
            End If
            ' An empty basis becomes the fixed phrase alone; otherwise the phrase is appended
            ' after a comma.
            If String.IsNullOrEmpty(claimText) Then
                claimText = "Оплата за счет средств АУ"
            Else
                claimText = claimText & ", оплата за счет средств АУ"
            End If
            SetDbValue(claimRow, "claim", claimText, DBTypeEnum.String)
        Else
            ' Иное – в текущее
            SetDbValue(claimRow, "claim", claimText, DBTypeEnum.String)
        End If

        ' Fallback: the contact is looked up by the payer's name. If that also fails, _contactId
        ' stays Guid.Empty and is passed on as is.
        If _contactId.Equals(Guid.Empty) Then
            Dim ContactName As String = tbPayer.Text
            Dim tempmanID As Guid
            Dim LookForContactsOnName As ContactDS = ContactBO.ExistsByName(ContactName, tempmanID, Nothing)
            If LookForContactsOnName.Contact.Count > 0 Then
                _contactId = LookForContactsOnName.Contact(0).contact_id
            End If
        End If
        ' The queue string is converted with CInt, so a non-numeric queue throws here before
        ' anything is saved. The registry entry is always looked up in part 0.
        AssignRegistryEntry(claimRow, _contactId, CInt(queue))
        claimRow.include = True
        ' The claim's line number is taken within its queue and part 0.
        claimRow.number_line = CreditorClaimBO.GetNextNumberLine(_manProcId, CByte(queue), 0, Guid.Empty, _dbTransaction)
        SetDbValue(claimRow, "claim_date", mtbPaymentDate.Text, DBTypeEnum.Date)
        SetDbValue(claimRow, "claim_sum", tbAmount.Text, DBTypeEnum.Currency)
        ' The category combo wins; the debit list text is used only when the category is empty.
        If Not String.IsNullOrEmpty(cmbCategory.Text) Then
            SetDbValue(claimRow, "commitment", cmbCategory.Text, DBTypeEnum.String)
        Else
            SetDbValue(claimRow, "commitment", listDebit.ComboBox.Text, DBTypeEnum.String)
        End If
        claimRow.Setperc_rateNull()
        claimRow.Setperc_periodNull()
        ' The round trip through a string drops fractional seconds from the current time.
        claimRow.datetime_added = CDate(Date.Now.ToString())
        claimRow.Setexclude_dateNull()
        claimRow.Setexclude_reasonNull()
        claimRow.canvote = False
        ' Only queues 11, 13, 14 and 15 take the mortgaged-property checkbox. Queue 12 or any
        ' other queue always stores False.
        If CDbl(queue) >= 11 AndAlso CDbl(queue) <= 15 AndAlso CDbl(queue) <> 12 Then
            claimRow.is_mortgaged_property = cbMortgagedProperty.Checked
        Else
            claimRow.is_mortgaged_property = False
        End If
        GetCreditorRegistryDS.CreditorClaim.AddCreditorClaimRow(claimRow)
        ' The claim is created first so the collateral selection and the log below can refer to
        ' its id.
        CreditorClaimBO.CreateWithTransaction(GetCreditorRegistryDS, "", _dbTransaction)
        SelectionCollateralPropertyController.SaveDataInDB(claimRow.claim_id, claimRow.is_mortgaged_property, GetSelectionList, _dbTransaction)
        If Settings.Instance.ASaveLog AndAlso Launcher.Host.MaxDebtors = 0 Then
            WriteClaimLog(claimRow.claim_id, True)
        End If

        ' Payments from the manager's own funds get no history row. Any other payment is recorded
        ' as already paid by this transaction, with the form's amount and date.
        If Not CType(cmbAccountTarget.SelectedItem, NameIdComboItem).Name.Equals("Собственные средства АУ") Then
            Dim hisrow = CreditorClaimHistoryBO.NewCreditorClaimHistoryRow(GetCreditorRegistryDS)
            hisrow.hist_id = Guid.NewGuid
            hisrow.claim_id = claimRow.claim_id
            SetDbValue(hisrow, "sum_paid", tbAmount.Text, DBTypeEnum.Currency)
            SetDbValue(hisrow, "date_paid", mtbPaymentDate.Text, DBTypeEnum.Date)
            SetDbValue(hisrow, "date_in", mtbPaymentDate.Text, DBTypeEnum.Date)
            SetDbValue(hisrow, "outcome_id", claimRow.transaction_id.ToString, DBTypeEnum.Guid)
            hisrow.number_line = CreditorClaimHistoryBO.GetNextNumberLineAndExclude(DateTime.Now.Date, claimRow.claim_id, _dbTransaction)
            GetCreditorRegistryDS.CreditorClaimHistory.AddCreditorClaimHistoryRow(hisrow)
            CreditorClaimHistoryBO.Create(GetCreditorRegistryDS, _dbTransaction)
        End If
    End Sub

    Private Sub WriteClaimLog(ByVal claimId As Guid, isNew As Boolean, Optional category As String = "", Optional claimDate As Date = Nothing, Optional claimSum As Decimal = 0, Optional creditor As String = "")
        ' The claim is re-read inside the form's transaction, so the message reflects what is
        ' stored at the moment of the call.
        Dim CurrentCreditorRegistryDS = New CreditorRegistryDS
        CreditorClaimBO.GetById(claimId, CurrentCreditorRegistryDS, _dbTransaction)
        Dim curClaim = CurrentCreditorRegistryDS.CreditorClaim(0)

        Dim msg = "Требование кредитора " + curClaim._name + ", дата возникновения: " + curClaim.claim_date.ToShortDateString + ", размер: " + curClaim.claim_sum.ToString

        ' Commitment and basis are added only when they are non-null and non-empty.
        If Not curClaim.IscommitmentNull AndAlso Not String.IsNullOrEmpty(curClaim.commitment) Then
            msg &= ", назначение: " + curClaim.commitment
        End If

        If Not curClaim.IsclaimNull AndAlso Not String.IsNullOrEmpty(curClaim.claim) Then
            msg &= ", основание возникновения: " + curClaim.claim
        End If

        Dim eventText As String
        If isNew Then
            eventText = "Создана запись "
        Else
            ' An empty category, a Nothing date (Date.MinValue) or a zero sum means "not supplied"
            ' and never counts as a change. As a result, a change to a sum of exactly 0 is not
            ' logged.
            Dim chCategory As Boolean = Not String.IsNullOrEmpty(category) AndAlso curClaim.commitment <> category
            Dim chDate As Boolean = claimDate <> Nothing AndAlso curClaim.claim_date <> claimDate
            Dim chSum As Boolean = claimSum <> 0 AndAlso curClaim.claim_sum <> claimSum
            Dim chCreditor As Boolean = creditor <> "" AndAlso curClaim._name <> creditor
            ' An update call with no real difference writes no log entry at all.
            If Not chCategory AndAlso Not chDate AndAlso Not chSum AndAlso Not chCreditor Then
                Exit Sub
            End If
            eventText = "Изменена запись "
            If chCategory Then
                msg &= ", изменили назначение " + curClaim.commitment + " на " + category
            End If
            If chDate Then
                msg &= ", изменили дату возникновения " + curClaim.claim_date.ToShortDateString + " на " + claimDate.ToShortDateString
            End If
            If chSum Then
                msg &= ", изменили сумму требования " + Util.FormatCurrency(curClaim.claim_sum) + " на " + Util.FormatCurrency(claimSum)
            End If
            If chCreditor Then
                msg &= ", изменили кредитора " + curClaim._name + " на " + creditor
            End If
        End If
        ' The event text names the claim's queue and part in the genitive case.
        eventText &= "Требование " + StringUtils.CreditorQueueName2(curClaim._queue, curClaim._part, False, OBVEVO.Domain.Declension.Padezh.Genitive)

        Dim logsCntrl = New LogsController
        ' The entry is attached to the claim row and saved in the form's database transaction.
        logsCntrl.AddLogsToRow(curClaim, eventText, msg, WorkspaceState.CurrentUser.Id, _manProcId, True, False)
        logsCntrl.SaveLogsToDB(_dbTransaction)
    End Sub
#End Region

#Region " Linked Credit Registry"

    Private Sub AssignRegistryEntry(ByVal row As CreditorRegistryDS.CreditorClaimRow, ByVal ContactID As Guid, ByVal queue As Integer)

        ' The lookup fills the form's shared registry dataset, always for part 0 of the given
        ' queue.
        CreditorRegistryBO.GetByCreditor(_manProcId, CByte(queue), 0, ContactID, GetCreditorRegistryDS, False, _dbTransaction)
        If GetCreditorRegistryDS.CreditorRegistry.Any() Then
            row.registry_id = GetCreditorRegistryDS.CreditorRegistry(0).registry_id
            Dim registryRow As CreditorRegistryDS.CreditorRegistryRow = GetCreditorRegistryDS.CreditorRegistry(0)
            ' The earliest date wins: the entry date is set when it is empty or later than the
            ' payment. Example: stored 10.03, payment 01.03 gives 01.03; payment 15.03 leaves
            ' 10.03.
            If registryRow.Isdate_inNull Then
                SetDbValue(registryRow, "date_in", mtbPaymentDate.Text, DBTypeEnum.Date)
            Else
                If Util.ParseDate(mtbPaymentDate.Text, Util.DateFormat.Invariant) < registryRow.date_in Then
                    SetDbValue(registryRow, "date_in", mtbPaymentDate.Text, DBTypeEnum.Date)
                End If
            End If
            ' Missing creditor number and line number are filled in on an existing entry; stored
            ' ones are kept.
            If registryRow.Iscreditor_noNull OrElse String.IsNullOrEmpty(CStr(registryRow.creditor_no)) Then
                registryRow.creditor_no = CreditorRegistryBO.GetNextCreditorNumber(_manProcId, ContactID, _dbTransaction)
            End If
            If registryRow.Isnumber_lineNull OrElse String.IsNullOrEmpty(CStr(registryRow.number_line)) Then
                registryRow.number_line = CreditorRegistryBO.GetNextNumberLine(_manProcId, CByte(queue), 0, New Guid, _dbTransaction)
            End If
        Else
            ' A new registry entry gets the next line number in the queue, the payment date, part
            ' 0 and a new creditor number.
            Dim RegistryRow As CreditorRegistryDS.CreditorRegistryRow = CreditorRegistryBO.NewCreditorRegistryRow(GetCreditorRegistryDS)
            RegistryRow.number_line = CreditorRegistryBO.GetNextNumberLine(_manProcId, CByte(queue), 0, New Guid, _dbTransaction)
            SetDbValue(RegistryRow, "date_in", mtbPaymentDate.Text, DBTypeEnum.Date)
            RegistryRow.contact_id = ContactID
            RegistryRow.queue = CByte(queue)
            RegistryRow.part = 0
            RegistryRow.creditor_no = CreditorRegistryBO.GetNextCreditorNumber(_manProcId, _dbTransaction)
            RegistryRow.manproc_id = _manProcId

            GetCreditorRegistryDS.CreditorRegistry.AddCreditorRegistryRow(RegistryRow)
            row.registry_id = RegistryRow.registry_id
        End If
        ' The claim takes its queue from the first registry row and loses any claim reference.
        row._queue = GetCreditorRegistryDS.CreditorRegistry(0).queue
        row.Setclaim_ref_idNull()

    End Sub
#End Region

#Region " Journal "
    ''' <summary>
    ''' Логирование.
    ''' </summary>
    Private Sub WriteTransactionLog(ByVal transaction As AccountDS.AccountTransactionRow)
        ' A log entry is written only when the form recorded changes, using the prepared message
        ' and detail prefixes.
        If _hasChanges Then
            Dim controller = New LogsController
            controller.AddLogsToRow(transaction, _logMessagePrefix, _logDetailPrefix, WorkspaceState.CurrentUser.Id, _manProcId)
            controller.SaveLogsToDB(_dbTransaction)
        End If
    End Sub
#End Region

#Region " Lookups "

    Private Sub SelectPayer(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkPayer.LinkClicked

        ' The lookup shows contacts together with their child entries.
        Dim lf As New FormLookup(New LookupSettings("Выбор контрагента", New LookupFilter() {LSuiteFilters.ContactsAndChildren}, TypeLookup.Lookup))
        ' Cancelling or confirming without a selection leaves the payer, contact and debtor name
        ' unchanged.
        If Not lf.ShowDialog = Windows.Forms.DialogResult.OK OrElse lf.MyState.SelectItem Is Nothing Then
            Exit Sub
        End If
        Dim contact = CType(lf.MyState.SelectItem, ContactDS.ContactRow)
        ' The selected contact becomes the creditor used by CreateClaimFromPayment, which skips
        ' its name-based lookup when _contactId is set.
        tbPayer.Text = contact.ContactFullName
        _contactId = contact.contact_id
        _debtorName = contact.shortname
    End Sub

    ''' <summary>
    ''' Вызов окна связанного текущего требования
    ''' </summary>
    Private Sub OpenLinkedClaim(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkOpenClaim.LinkClicked

        ' A second window for the same claim is refused while one is open.
        If Me._currentClaimId <> Guid.Empty AndAlso Me._openedClaimId <> Guid.Empty AndAlso
                Me._currentClaimId = Me._openedClaimId Then
            Alert.Info(Me, "Окно со связанным требованием уже открыто!")
            Exit Sub
        End If

        ' For an active status the full claim form opens modally on its history tab, and the edit
        ' is reported to the datamart statistics afterwards.
        If CreditorClaimService2.IsActiveStatus(CByte(Me._claimQueue)) Then
            Dim LimitationDialog = New CreditorClaimForm(Me._currentClaimId, _manProcId, False, False, False, GetTransactionIdForLinkedClaim)
            LimitationDialog.SelectTabOnLoadForm = LimitationDialog.GetHistTabName
            LimitationDialog.ShowDialog(Me)
            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.CreditorsAccountsLinkedEdit, Nothing)
        Else

            ' Other claims are edited on a copy of the dataset with DontSaveInDB. A cancelled
            ' dialog therefore leaves the form's data untouched.
            Dim curRegistryDS = New CreditorRegistryDS
            curRegistryDS.Merge(GetCreditorRegistryDS)
            Dim options = New ClaimEditForm.FormSettingsHolder()
            options.AddFlag(ClaimEditForm.SaveFlags.DontSaveInDB)

            Dim TransID As Guid = Me.GetTransactionIdForLinkedClaim

            ' If a history row is linked to this transaction, its outcome_id is passed to the
            ' dialog instead of the default transaction id.
            Dim Histrow = GetCreditorRegistryDS.CreditorClaimHistory.Where(AddressOf CallbackCache.Instance.IsClaimRowLive).FirstOrDefault(AddressOf MatchesLinkedOutcome)
            If Histrow IsNot Nothing Then
                TransID = Histrow.outcome_id
            End If

            Dim model As CurrentCreditorClaimModel = CreditorClaimService.ShowClaimDialog(_manProcId, curRegistryDS, Me._currentClaimId, Nothing, TransID, options, Me)
            ' Nothing is merged if the dialog was cancelled or its registry could not be saved.
            If model Is Nothing OrElse Not CreditorClaimService.SaveRegistryInTransaction(model.RegistryDS, model.AccDS, model.SelectionList) Then
                Return
            End If
            ' The result is merged into both the working and the temporary dataset. The collateral
            ' selection and its link text are refreshed before the linked changes are synced.
            GetCreditorRegistryDS.Merge(model.RegistryDS)
            _claimRegistryTemp.Merge(GetCreditorRegistryDS)
            _selectionList = model.SelectionList
            _collateralSelections = _selectionList.ToList()
            Me.linkMortgagedProperty.Text = SelectionCollateralPropertyController.GetLinkTextBySelected(GetSelectionList)
            SyncLinkedClaimChanges()
        End If
    End Sub

#End Region

End Class
End Namespace
