' Creates, re-links and logs the current creditor claim tied to an account transaction, and pulls
' edits made in the linked claim editor back into the form. SaveNewCreditorClaim builds a claim
' row in the dataset from GetCreditorRegistryDS, lets LinkCreditorRegistry find or create its
' creditor registry row, saves it, then adds a payment history row for most account targets.
' SyncLinkedClaimContact moves an existing claim to the manager's contact through
' EnsureCreditorRegistryEntry and LogClaimChanges before updating it. Every database call shares
' _dbTransaction. OnLinkedClaimLinkClicked opens the claim editor, merges the saved result, and
' ValidateLinkedClaimChanges copies the linked amount, date and category back into the form
' fields.
Imports GARTARO.Data.CS.BankruptcyEstate.SelectionCollateralProperty
Imports Interop.Datamart
Imports OBVEVO.Common
Imports OBVEVO.Common.Validation
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.DataUtils
Imports OBVEVO.UIBase
Imports OBVEVO.UIBase.Lookup
Imports OBVEVO.UIBase.Lookup.StandartLookup

Namespace ManagerProcedureForms
Partial Public Class AccountTransactionForm
  Inherits Form

#Region " Fields "
#End Region

#Region " Methods "

  ''' <summary>
  ''' Makes the claim's creditor the contact that matches the procedure's manager. The contact is
  ''' created if none matches, and the change is logged and saved only when the contact actually
  ''' differs.
  ''' </summary>
  Private Sub SyncLinkedClaimContact(ByVal claimId As Guid)
    Try

      ' Index 0 requires the manager of the procedure row to exist; an empty table throws, and the
      ' Catch below wraps the error.
      Dim manager As ManagerDS.ManagerRow = ManagerBO.GetById(Me.GetManProcRow.manager_id, Me._dbTransaction).Manager(0)

      ' Single quotes are doubled in every field so that a quote inside a name stays in the filter
      ' literal, e.g. O'Neil becomes O''Neil. All four fields must match exactly.
      Dim tmpContactTable As ContactDS.ContactDataTable =
        ContactBO.GetAll(
          String.Format("inn = '{0}' AND lastname = '{1}' AND firstname = '{2}' AND middlename='{3}'",
                        Replace(manager.inn, "'", "''"),
                        Replace(manager.lastname, "'", "''"), Replace(manager.firstname, "'", "''"), Replace(manager.middlename, "'", "''")), Me._dbTransaction).Contact

      Dim tmpRowContact As ContactDS.ContactRow

      If tmpContactTable.Rows.Count = 0 Then
        Dim tmpTransaction As IDbTransaction
        ' With no form transaction, the new contact is created in a fresh ReadCommitted
        ' transaction on the global connection.
        If Me._dbTransaction Is Nothing Then
          tmpTransaction = DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted)
        Else
          tmpTransaction = Me._dbTransaction
        End If

        tmpRowContact =
          ContactBO.GetById(ContactBO.CreateContactOnBasisManager(manager, tmpTransaction), tmpTransaction).Contact(0)

        ContactController.AddLogsForDataSet(CType(tmpRowContact.Table.DataSet, ContactDS), "", Me._manProcId, Me._dbTransaction)
      Else
        tmpRowContact = tmpContactTable(0)
      End If

      ' The same claim is loaded twice. claimRegistryDs is edited, and originalRegistryDs keeps
      ' the stored values that are passed to Update as the original row.
      Dim originalRegistryDs As New CreditorRegistryDS()
      Dim claimRegistryDs As New CreditorRegistryDS()

      CreditorClaimBO.GetById(claimId, originalRegistryDs, Me._dbTransaction)
      CreditorClaimBO.GetById(claimId, claimRegistryDs, Me._dbTransaction)


      Dim claimRow As CreditorRegistryDS.CreditorClaimRow = claimRegistryDs.CreditorClaim(0)

      ' If the claim already points to this contact, the method returns before anything is logged
      ' or saved.
      If Not claimRow.Is_contact_idNull AndAlso claimRow._contact_id = tmpRowContact.contact_id Then
        Return
      End If

      ' Points the claim at the registry row for this contact in the claim's own queue and part,
      ' and clears claim_ref_id.
      Me.EnsureCreditorRegistryEntry(claimRow, tmpRowContact.contact_id, claimRegistryDs)

      Dim contactName As String
      ' Person contacts are named "lastname firstname middlename" with empty parts skipped, e.g.
      ' Ivanov, Petr and an empty middle name give "Ivanov Petr". Other contact types use lastname
      ' alone.
      If tmpRowContact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person) Then
        contactName = tmpRowContact.lastname + IIf(String.IsNullOrEmpty(tmpRowContact.firstname), "", " " + tmpRowContact.firstname) +
                         IIf(String.IsNullOrEmpty(tmpRowContact.middlename), "", " " + tmpRowContact.middlename)
      Else
        contactName = tmpRowContact.lastname
      End If

      ' Runs before Update, while the database still holds the old creditor name, so the log
      ' records the old name next to the new one.
      Me.LogClaimChanges(claimId, False, "", Nothing, 0, contactName)

      ' The last argument is True only when the form has no open transaction.
      CreditorClaimBO.Update(claimRow, originalRegistryDs.CreditorClaim(0), False, claimRegistryDs, Me._dbTransaction, Me._dbTransaction Is Nothing)

    Catch ex As Exception
      ' Any failure is rethrown with a context message, and the original error is kept as the
      ' inner exception.
      Throw New Exception("Ошибка при изменении контрагента в связанном текущем требовании", ex)
    End Try
  End Sub

  ''' <summary>
  ''' Finds the registry row for contactId in the claim's queue and part, or adds a new one to
  ''' registryDs. The claim is then linked to that row.
  ''' </summary>
  Private Sub EnsureCreditorRegistryEntry(ByVal claimRow As CreditorRegistryDS.CreditorClaimRow,
                                          ByVal contactId As Guid, ByVal registryDs As CreditorRegistryDS)

    Try
      Dim queue = claimRow._queue
      Dim part As Byte = claimRow._part

      ' Fills registryDs.CreditorRegistry, which the Count check below depends on.
      CreditorRegistryBO.GetByCreditor(_manProcId, queue, part, contactId, registryDs, False, _dbTransaction)

      If registryDs.CreditorRegistry.Count = 0 Then
        Dim newRegRow As CreditorRegistryDS.CreditorRegistryRow = CreditorRegistryBO.NewCreditorRegistryRow(registryDs)
        ' The new row gets the next line number within this procedure, queue and part, and its
        ' entry date is the claim date.
        newRegRow.number_line = CreditorRegistryBO.GetNextNumberLine(_manProcId, queue, part, Nothing, _dbTransaction)
        DBCommon.SetDbValue(newRegRow, "date_in", claimRow.claim_date, DBCommon.DBTypeEnum.DateTime)
        newRegRow.contact_id = contactId
        newRegRow.queue = queue
        newRegRow.part = part
        newRegRow.manproc_id = _manProcId

        registryDs.CreditorRegistry.AddCreditorRegistryRow(newRegRow)
        ' The claim takes the id of the newly added row.
        claimRow.registry_id = newRegRow.registry_id

      Else
        claimRow.registry_id = registryDs.CreditorRegistry(0).registry_id
      End If

      ' Row 0 is the row that was just linked: either the only row found, or the new row added to
      ' an empty table.
      claimRow._queue = registryDs.CreditorRegistry(0).queue
      claimRow.Setclaim_ref_idNull()
    Catch ex As Exception
      Throw New Exception("Ошибка при получении записи о кредиторе для связанного текущего требования", ex)
    End Try
  End Sub


  ''' <summary>
  ''' Creates a claim for the transaction from the form's fields, links it to a registry row, saves
  ''' it with its collateral selection, and logs it. For targets other than the manager's own funds,
  ''' it also records the payment in the claim history.
  ''' </summary>
  Private Sub SaveNewCreditorClaim(ByVal queue As String, ByVal claimId As Guid, ByVal transactionId As Guid)
    ' Creates the dataset on first use. The rest of the method reads it back through
    ' GetCreditorRegistryDS.
    If Me.GetCreditorRegistryDS Is Nothing Then
      Me._creditorRegistry = New CreditorRegistryDS
    End If
    Dim newCreditorClaimRow As CreditorRegistryDS.CreditorClaimRow = CreditorClaimBO.NewCreditorClaimRow(Me.GetCreditorRegistryDS)


    newCreditorClaimRow.claim_id = claimId
    newCreditorClaimRow.transaction_id = transactionId


    Dim strPaymentBasis As String = String.Empty

    ' With auto-basing checked, text equal to the fixed literal is stored as an empty basis.
    ' Otherwise the text box is used as typed.
    If cbAutoBasing.Checked Then
      If tbPaymentBasing.Text <> "Тип_документа № Номер_документа Вид_расхода/Источник_поступления (Примечание)" Then
        strPaymentBasis = tbPaymentBasing.Text
      End If
    Else
      strPaymentBasis = tbPaymentBasing.Text
    End If

    ' The manager's own-funds target is recognised by its display name. The creditor becomes the
    ' manager's contact, found by name or created and logged, and a fixed phrase is added to the
    ' basis: used alone when the basis is empty, otherwise appended after ", ".
    If (CType(cmbAccountTarget.SelectedItem, NameIdComboItem)).Name.Equals("Собственные средства АУ") Then
      Dim nameManager As String = ManagerBO.GetManagerName(WorkspaceState.CurrentManagerId, False, Nothing, False, Me._dbTransaction)
      Dim idContact As Guid
      Dim managerContactDs As ContactDS = ContactBO.ExistsByName(nameManager, idContact, Me._dbTransaction)

      If managerContactDs.Contact.Count > 0 Then
        _contactId = managerContactDs.Contact(0).contact_id
      Else
        managerContactDs = ContactBO.GetById(ManagerBO.CreateContactForManager(ManagerBO.GetById(WorkspaceState.CurrentManagerId, Me._dbTransaction).Manager(0), Me._dbTransaction), Me._dbTransaction, Nothing)

        _contactId = managerContactDs.Contact(0).contact_id
        ContactController.AddLogsForDataSet(managerContactDs, "", Me._manProcId, Me._dbTransaction)
      End If

      If String.IsNullOrEmpty(strPaymentBasis) Then
        strPaymentBasis = "Оплата за счет средств АУ"
      Else
        strPaymentBasis = strPaymentBasis + ", оплата за счет средств АУ"
      End If

      DBCommon.SetDbValue(newCreditorClaimRow, "claim", strPaymentBasis, DBCommon.DBTypeEnum.String)
    Else
      DBCommon.SetDbValue(newCreditorClaimRow, "claim", strPaymentBasis, DBCommon.DBTypeEnum.String)
    End If

    ' When no contact has been chosen yet, the payer name is looked up. If nothing matches,
    ' _contactId stays Guid.Empty and is linked as it is.
    If _contactId.Equals(Guid.Empty) Then
      Dim contactName As String = tbPayer.Text
      Dim idContact As Guid
      Dim payerContactDs As ContactDS = ContactBO.ExistsByName(contactName, idContact, Nothing)

      If payerContactDs.Contact.Count > 0 Then
        _contactId = payerContactDs.Contact(0).contact_id
      End If
    End If

    ' CInt throws if queue is not numeric text.
    Me.LinkCreditorRegistry(newCreditorClaimRow, _contactId, CInt(queue))

    newCreditorClaimRow.include = True

    ' Line numbers are counted per procedure and queue with part 0, the same part
    ' LinkCreditorRegistry uses.
    newCreditorClaimRow.number_line = CreditorClaimBO.GetNextNumberLine(_manProcId, queue, 0, Guid.Empty, _dbTransaction)

    ' Date and sum are converted from the raw text box values by SetDbValue with the given types.
    DBCommon.SetDbValue(newCreditorClaimRow, "claim_date", mtbPaymentDate.Text, DBCommon.DBTypeEnum.DateTime)
    DBCommon.SetDbValue(newCreditorClaimRow, "claim_sum", tbAmount.Text, DBCommon.DBTypeEnum.Currency)
    ' The commitment comes from the category combo, or from the debit list text when the combo is
    ' empty.
    If Not String.IsNullOrEmpty(cmbCategory.Text) Then
      DBCommon.SetDbValue(newCreditorClaimRow, "commitment", cmbCategory.Text, DBCommon.DBTypeEnum.String)
    Else
      DBCommon.SetDbValue(newCreditorClaimRow, "commitment", listDebit.ComboBox.Text, DBCommon.DBTypeEnum.String)
    End If

    newCreditorClaimRow.Setperc_rateNull()
    newCreditorClaimRow.Setperc_periodNull()
    newCreditorClaimRow.datetime_added = Date.Now.ToString
    newCreditorClaimRow.Setexclude_dateNull()
    newCreditorClaimRow.Setexclude_reasonNull()
    newCreditorClaimRow.canvote = False
    ' The mortgaged flag follows the checkbox only for queues 11, 13, 14 and 15. For example,
    ' queue "12" stores False, while "14" stores the checkbox value.
    If queue >= 11 _
      AndAlso queue <= 15 AndAlso queue <> 12 Then
      newCreditorClaimRow.is_mortgaged_property = cbMortgagedProperty.Checked
    Else
      newCreditorClaimRow.is_mortgaged_property = False
    End If
    Me.GetCreditorRegistryDS.CreditorClaim.AddCreditorClaimRow(newCreditorClaimRow)

    ' The claim row must be added before this call, which saves the dataset. The collateral
    ' selection is saved afterwards under the new claim's id.
    CreditorClaimBO.CreateWithTransaction(Me.GetCreditorRegistryDS, "", _dbTransaction)

    SelectionCollateralPropertyController.SaveDataInDB(newCreditorClaimRow.claim_id,
                                                       newCreditorClaimRow.is_mortgaged_property, Me.GetSelectionList,
                                                       _dbTransaction)

    ' Logging runs after the create call because LogClaimChanges reloads the claim from the
    ' database.
    If Settings.Instance.ASaveLog AndAlso Launcher.Host.MaxDebtors = 0 _
      Then
      Me.LogClaimChanges(newCreditorClaimRow.claim_id, True)
    End If

    ' The history row records the payment against the claim. Its outcome_id is the transaction id,
    ' and the amount, payment date and entry date all come from the form.
    If CType(cmbAccountTarget.SelectedItem, NameIdComboItem).Name.Equals("Собственные средства АУ") = False Then

      ' Добавляем операцию расхода или дохода из текущего требования
      Dim rowCreditorClaimHistory As CreditorRegistryDS.CreditorClaimHistoryRow = CreditorClaimHistoryBO.NewCreditorClaimHistoryRow(Me.GetCreditorRegistryDS)
      rowCreditorClaimHistory.hist_id = Guid.NewGuid()
      rowCreditorClaimHistory.claim_id = newCreditorClaimRow.claim_id
      DBCommon.SetDbValue(rowCreditorClaimHistory, "sum_paid", tbAmount.Text, DBCommon.DBTypeEnum.Currency)
      DBCommon.SetDbValue(rowCreditorClaimHistory, "date_paid", mtbPaymentDate.Text, DBCommon.DBTypeEnum.DateTime)
      DBCommon.SetDbValue(rowCreditorClaimHistory, "date_in", mtbPaymentDate.Text, DBCommon.DBTypeEnum.DateTime)
      DBCommon.SetDbValue(rowCreditorClaimHistory, "outcome_id", newCreditorClaimRow.transaction_id.ToString(), DBCommon.DBTypeEnum.Guid)
      ' The history line number is taken for today's date and this claim.
      rowCreditorClaimHistory.number_line = OBVEVO.Data.BO.CreditorClaimHistoryBO.GetNextNumberLineAndExclude(Date.Now.Date, newCreditorClaimRow.claim_id, _dbTransaction)
      Me.GetCreditorRegistryDS.CreditorClaimHistory.AddCreditorClaimHistoryRow(rowCreditorClaimHistory)
      CreditorClaimHistoryBO.Create(Me.GetCreditorRegistryDS, Me._dbTransaction)

    End If
  End Sub


  ''' <summary>
  ''' Reloads the claim and writes one log entry. For an insert the entry is always written; for an
  ''' update it is written only when at least one supplied value differs from the stored one.
  ''' Defaults mean "not supplied": Nothing is Date.MinValue for dates and 0 for decimals, so a new
  ''' sum of 0 never counts as a change.
  ''' </summary>
  Private Sub LogClaimChanges(ByVal claimId As Guid, ByVal isInserting As Boolean, Optional newCommitment As String = "", Optional newClaimDate As Date = Nothing, Optional newClaimSum As Decimal = Nothing,
              Optional newCreditorName As String = "")

    Dim saveCreditorRegistryDS As New CreditorRegistryDS
    CreditorClaimBO.GetById(claimId, saveCreditorRegistryDS, _dbTransaction)

    Dim tmpRowClaim As CreditorRegistryDS.CreditorClaimRow = saveCreditorRegistryDS.CreditorClaim(0)
    Dim message As String = "Требование кредитора " & tmpRowClaim._name &
                            ", дата возникновения: " & tmpRowClaim.claim_date.ToShortDateString() &
                            ", размер: " & tmpRowClaim.claim_sum.ToString()


    ' Commitment and basis are appended only when they are non-null and non-empty.
    If Not tmpRowClaim.IscommitmentNull AndAlso
       Not String.IsNullOrEmpty(tmpRowClaim.commitment) Then _
      message &=
      ", назначение: " & tmpRowClaim.commitment


    If Not tmpRowClaim.IsclaimNull AndAlso
       Not String.IsNullOrEmpty(tmpRowClaim.claim) Then _
      message &=
      ", основание возникновения: " & tmpRowClaim.claim


    Dim messageTitle As String = Nothing

    If isInserting Then
      messageTitle = "Создана запись "
    Else
      ' Each flag needs a supplied value that differs from the stored one. For example,
      ' newClaimSum 500 against a stored 400 sets editSumCreditorClaim, and each set flag adds an
      ' "old to new" fragment below.
      Dim editCommitment As Boolean =
        Not String.IsNullOrEmpty(newCommitment) AndAlso
        tmpRowClaim.commitment <> newCommitment
      Dim editDateCreditorClaim As Boolean =
        newClaimDate <> Nothing AndAlso tmpRowClaim.claim_date <> newClaimDate
      Dim editSumCreditorClaim As Boolean = newClaimSum <> Nothing AndAlso tmpRowClaim.claim_sum <> newClaimSum
      Dim editCreditorClaimName As Boolean =
        newCreditorName <> "" AndAlso
        tmpRowClaim._name <> newCreditorName

      ' When nothing changed, no log is written.
      If Not (editCommitment OrElse
          editDateCreditorClaim OrElse
          editSumCreditorClaim OrElse
          editCreditorClaimName) Then
        Exit Sub
      End If

      messageTitle = "Изменена запись "
      If editCommitment Then
        message &=
          ", изменили назначение " & tmpRowClaim.commitment & " на " & newCommitment
      End If
      If editDateCreditorClaim Then
        message &=
          ", изменили дату возникновения " & tmpRowClaim.claim_date.ToShortDateString() & " на " &
          newClaimDate.ToShortDateString()
      End If
      If editSumCreditorClaim Then message &= ", изменили сумму требования " & Util.FormatCurrency(tmpRowClaim.claim_sum) & " на " & Util.FormatCurrency(newClaimSum)
      If editCreditorClaimName Then message &= ", изменили кредитора " & tmpRowClaim._name & " на " & newCreditorName

    End If

    ' Both titles end with the queue name built from the claim's queue and part.
    messageTitle &= "Требование " + StringUtils.CreditorQueueName2(tmpRowClaim._queue, tmpRowClaim._part)

    ' The log is attached to the claim row and saved in the form's transaction.
    Dim claimLogs As New LogsController()
    claimLogs.AddLogsToRow(tmpRowClaim, messageTitle, message, WorkspaceState.CurrentUser.Id, _manProcId)
    claimLogs.SaveLogsToDB(_dbTransaction)
  End Sub

  ''' <summary>
  ''' Links a new claim to the registry row for contactId in the given queue with part 0, creating
  ''' the row if needed. Missing registry fields are filled from the payment date field.
  ''' </summary>
  Private Sub LinkCreditorRegistry(ByVal claimRow As CreditorRegistryDS.CreditorClaimRow,
                                   ByVal contactId As Guid, ByVal queue As Integer)


    ' Fills the form's shared dataset, so row 0 below is the row found for this creditor.
    CreditorRegistryBO.GetByCreditor(_manProcId, CByte(queue), 0, contactId, Me.GetCreditorRegistryDS, False, _dbTransaction)
    If Me.GetCreditorRegistryDS.CreditorRegistry.Any Then
      Dim newRegRow As CreditorRegistryDS.CreditorRegistryRow = Me.GetCreditorRegistryDS.CreditorRegistry(0)

      claimRow.registry_id = newRegRow.registry_id

      ' The entry date is set when empty, or moved earlier when the payment date is earlier. For
      ' example, stored 10.03 and payment 05.03 give 05.03, while a payment on 20.03 leaves 10.03.
      If newRegRow.Isdate_inNull Then
        DBCommon.SetDbValue(newRegRow, "date_in", mtbPaymentDate.Text, DBCommon.DBTypeEnum.DateTime)
      Else
        If Util.ParseDate(mtbPaymentDate.Text) < newRegRow.date_in Then
          DBCommon.SetDbValue(newRegRow, "date_in", mtbPaymentDate.Text, DBCommon.DBTypeEnum.DateTime) ' меняем дату поступления кредитора в реестр если дата изменения платежного поручения раньше
        End If
      End If

      ' A missing creditor number is taken from the overload that is given the contact.
      If newRegRow.Iscreditor_noNull OrElse String.IsNullOrEmpty(newRegRow.creditor_no) Then
        newRegRow.creditor_no = CreditorRegistryBO.GetNextCreditorNumber(_manProcId, contactId, _dbTransaction)
      End If

      If newRegRow.Isnumber_lineNull OrElse String.IsNullOrEmpty(newRegRow.number_line) Then
        'если у строки в реестре не было номера то он присваеватеся таким образом
        newRegRow.number_line = _
          CreditorRegistryBO.GetNextNumberLine(_manProcId, CByte(queue), 0, Guid.Empty,
                                               _dbTransaction)
      End If
    Else
      ' For a new row, the creditor number comes from the overload without a contact, and the line
      ' number is the next one in this queue with part 0.
      Dim newRegRow As CreditorRegistryDS.CreditorRegistryRow =
         CreditorRegistryBO.NewCreditorRegistryRow(Me.GetCreditorRegistryDS)

      newRegRow.number_line = CreditorRegistryBO.GetNextNumberLine(_manProcId, CByte(queue), 0,
                                                                   Nothing, _dbTransaction)

      DBCommon.SetDbValue(newRegRow, "date_in", mtbPaymentDate.Text, DBCommon.DBTypeEnum.DateTime)

      newRegRow.contact_id = contactId
      newRegRow.queue = queue
      newRegRow.part = 0
      newRegRow.creditor_no = CreditorRegistryBO.GetNextCreditorNumber(_manProcId, Me._dbTransaction)
      newRegRow.manproc_id = _manProcId
      Me.GetCreditorRegistryDS.CreditorRegistry.AddCreditorRegistryRow(newRegRow)
      claimRow.registry_id = newRegRow.registry_id
    End If

    ' Row 0 is the row linked above in both branches.
    claimRow._queue = Me.GetCreditorRegistryDS.CreditorRegistry(0).queue
    claimRow.Setclaim_ref_idNull()
  End Sub

  ''' <summary>
  ''' Writes a log only when _hasChanges is set, passing the stored source and target account texts.
  ''' </summary>
  Private Sub LogTransactionChange(ByVal rowAccount As AccountDS.AccountTransactionRow)
    If Me._hasChanges Then
      Dim transactionLogs As New LogsController()

      transactionLogs.AddLogsToRow(rowAccount, Me._accountSourceText, Me._accountTargetText, WorkspaceState.CurrentUser.Id, _manProcId)
      transactionLogs.SaveLogsToDB(_dbTransaction)

    End If
  End Sub


  ''' <summary>
  ''' Opens a lookup of contacts. Only a ContactRow selection sets the contact id and debtor short
  ''' name and fills the payer fields; any other selection is ignored.
  ''' </summary>
  Private Sub OnSelectContactLinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles linkPayer.LinkClicked
    Dim dialog As New FormLookup(New LookupSettings("Выбор контрагента", New LookupFilter() {LSuiteFilters.ContactsAndChildren}))

    If dialog.ShowDialog() = DialogResult.OK Then
      If dialog Is Nothing OrElse dialog.MyState Is Nothing OrElse dialog.MyState.SelectItem Is Nothing Then
        Exit Sub
      End If
      Dim tmpRowContact As ContactDS.ContactRow = TryCast(dialog.MyState.SelectItem, ContactDS.ContactRow)
      If tmpRowContact IsNot Nothing Then
        Me._contactId = tmpRowContact.contact_id
        Me._debitorName = tmpRowContact.shortname
        Me.FillPayerFromContact(tmpRowContact)
      End If
    End If
  End Sub

  Private Sub OnLinkedClaimLinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkOpenClaim.LinkClicked
    ' Stops when both ids are non-empty and equal, meaning this form was opened from the linked
    ' claim itself.
    If Not (Me._curClaimId = Guid.Empty OrElse Me.SourceDocumentId = Guid.Empty OrElse Me._curClaimId <> Me.SourceDocumentId) Then
      Alert.Info(Me, "Окно со связанным требованием уже открыто!")
      Exit Sub
    End If

    ' Special-procedure queues open the claim form on its history tab and then send statistics.
    ' Other queues edit a merged copy with DontSaveInDB set, so the form's dataset changes only
    ' after SaveClaimChanges succeeds.
    If ClaimWorkflow.IsSpecialProcedureType(CByte(Me._claimQueue)) Then
      Dim frm As New CreditorClaimForm(Me._curClaimId, Me._manProcId, False, False, False, Me.GetTransactionIdForLinkedClaim)
      frm.SelectTabOnLoadForm = frm.GetHistTabName
      frm.ShowDialog(Me)

      CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.CreditorsAccountsLinkedEdit, Nothing)
    Else
      Dim dmRegistry As New CreditorRegistryDS()
      dmRegistry.Merge(Me.GetCreditorRegistryDS)

      Dim infoProvider As New ClaimEditForm.FormSettingsHolder()
      infoProvider.AddFlag(ClaimEditForm.SaveFlags.DontSaveInDB)

      Dim transactionIdForLinkedClaim As Guid = Me.GetTransactionIdForLinkedClaim
      ' The first non-deleted history row that passes HasLinkedOutcome overrides the transaction
      ' id passed to the editor.
      Dim rowTransaction = GetCreditorRegistryDS.CreditorClaimHistory.Where(Function(row) row.RowState <> DataRowState.Deleted).FirstOrDefault(AddressOf Me.HasLinkedOutcome)
      If rowTransaction IsNot Nothing Then
        transactionIdForLinkedClaim = rowTransaction.outcome_id
      End If

      Dim viewmodel = CreditorClaimEditor.EditCurrentClaim(_manProcId, dmRegistry, Me._curClaimId, Nothing, transactionIdForLinkedClaim, infoProvider, Me)
      ' Nothing means the editor was cancelled. A failed save also exits before anything is
      ' merged.
      If viewmodel Is Nothing Then
        Exit Sub
      End If

      ' здесь производится сохранение в БД внесенных изменений
      If CreditorClaimEditor.SaveClaimChanges(viewmodel.RegistryDS, viewmodel.AccDS, viewmodel.SelectionList) = False Then
        Exit Sub
      End If

      'накатываем внесенные изменения в DS
      Me.GetCreditorRegistryDS.Merge(viewmodel.RegistryDS)
      ' The copy is refreshed from the updated dataset, and the selection snapshot is reset to the
      ' new list.
      Me._creditorRegistryCopy.Merge(Me.GetCreditorRegistryDS)

      _selectionList = viewmodel.SelectionList
      _selectionSnapshot = _selectionList.ToList()

      linkMortgagedProperty.Text = SelectionCollateralPropertyController.GetLinkTextBySelected(GetSelectionList)

      Me.ValidateLinkedClaimChanges()
    End If
  End Sub

  ''' <summary>
  ''' Compares the amount and date fields, plus the category and mortgaged flag in the claim branch,
  ''' with the linked record and overwrites any that differ, listing them in one message. The claim
  ''' row is the source when its transaction_id equals GetTransactionIdForLinkedClaim; otherwise the
  ''' history row with a linked outcome is used.
  ''' </summary>
  Private Sub ValidateLinkedClaimChanges()
    Dim CreditorClaimRow = Me.GetCreditorRegistryDS.CreditorClaim(0)
    Dim builder As New System.Text.StringBuilder()
    If (CreditorClaimRow.Istransaction_idNull() OrElse CreditorClaimRow.transaction_id = Guid.Empty OrElse CreditorClaimRow.transaction_id <> Me.GetTransactionIdForLinkedClaim) Then
      Dim rowTransaction = GetCreditorRegistryDS.CreditorClaimHistory.Where(Function(row) row.RowState <> DataRowState.Deleted).FirstOrDefault(AddressOf Me.HasLinkedOutcome)
      If rowTransaction IsNot Nothing Then
        ' OrElse skips the Double conversion when the text is not valid currency, and invalid text
        ' counts as a difference. The format groups thousands with two decimals, e.g. 1500 becomes
        ' 1,500.00 with culture-dependent separators.
        If (Not ValidationContext.CurrencyIsValid(tbAmount) OrElse CType(tbAmount.Text, Double) <> Convert.ToDouble(rowTransaction.sum_paid)) Then
          builder.AppendFormat("сумма {0:#,0.00} руб.", rowTransaction.sum_paid)
        End If
        If (Not ValidationContext.DateIsValid(mtbPaymentDate, False) OrElse Me.mtbPaymentDate.Text <> rowTransaction.date_paid) Then
          ' Differences are joined with ", ", so a changed sum and date give one line containing
          ' both.
          If builder.Length > 0 Then
            builder.Append(", ")
          End If
          builder.AppendFormat("дата платежа {0}", rowTransaction.date_paid.ToShortDateString())
        End If
        ' The message is shown before the fields are changed, so the conditions are checked again
        ' below to do the overwrite.
        If builder.Length > 0 Then
          Alert.Info(Me, $"Внесены изменения в связанный расход:{vbNewLine}{builder.ToString()}")
        End If

        If (Not ValidationContext.CurrencyIsValid(tbAmount) OrElse CType(tbAmount.Text, Double) <> Convert.ToDouble(rowTransaction.sum_paid)) Then
          tbAmount.Text = rowTransaction.sum_paid
        End If
        If (Not ValidationContext.DateIsValid(mtbPaymentDate, False) OrElse Me.mtbPaymentDate.Text <> rowTransaction.date_paid) Then
          mtbPaymentDate.Text = rowTransaction.date_paid
        End If
      End If
    Else ' Доход/расход ссылается на связанное текущее требование
      If (Not ValidationContext.CurrencyIsValid(tbAmount) OrElse CType(tbAmount.Text, Double) <> Convert.ToDouble(CreditorClaimRow.claim_sum)) Then
        builder.AppendFormat("сумма {0:#,0.00} руб.", CreditorClaimRow.claim_sum)
      End If
      If (Not ValidationContext.DateIsValid(mtbPaymentDate, False) OrElse Me.mtbPaymentDate.Text <> CreditorClaimRow.claim_date) Then
        If builder.Length > 0 Then
          builder.Append(", ")
        End If
        builder.AppendFormat("дата платежа {0}", CreditorClaimRow.claim_date.ToShortDateString())
      End If
      If cmbCategory.Text <> CreditorClaimRow.commitment Then
        If builder.Length > 0 Then
          builder.Append(", ")
        End If
        builder.AppendFormat("вид расхода «{0}»", CreditorClaimRow.commitment)
      End If
      If builder.Length > 0 Then
        Alert.Info(Me, $"Внесены изменения в связанный расход:{vbNewLine}{builder.ToString()}")
      End If

      If (Not ValidationContext.CurrencyIsValid(tbAmount) OrElse CType(tbAmount.Text, Double) <> Convert.ToDouble(CreditorClaimRow.claim_sum)) Then
        tbAmount.Text = CreditorClaimRow.claim_sum
      End If
      If (Not ValidationContext.DateIsValid(mtbPaymentDate, False) OrElse Me.mtbPaymentDate.Text <> CreditorClaimRow.claim_date) Then
        mtbPaymentDate.Text = CreditorClaimRow.claim_date
      End If
      If cmbCategory.Text <> CreditorClaimRow.commitment Then
        cmbCategory.SetTextAndResetFilter(CreditorClaimRow.commitment)
      End If

      ' The mortgaged checkbox is synced only when the claim is linked to this transaction and its
      ' queue is not 12.
      If AccountTransactionHelper.IsClaimLinkedToTransaction(Me.TransactionRow, CreditorClaimRow) AndAlso CreditorClaimRow._queue <> 12 AndAlso cbMortgagedProperty.Checked <> CreditorClaimRow.is_mortgaged_property Then
        cbMortgagedProperty.Checked = CreditorClaimRow.is_mortgaged_property
      End If
    End If
  End Sub

  ''' <summary>
  ''' Document number and type can be edited only while the transaction is confirmed.
  ''' </summary>
  Private Sub OnConfirmedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbIsConfirmed.CheckedChanged
    tbDocNum.Enabled = cbIsConfirmed.Checked
    tbDocType.Enabled = cbIsConfirmed.Checked
  End Sub

#End Region

  ''' <summary>
  ''' The cast expects the selected row to be an AccountCategoryRow, and its name is shown in the
  ''' debit list.
  ''' </summary>
  Private Sub LoadDebitCategory(ByVal dr As DataRow) Handles listDebit.Selected
    Dim accountCategoryRow As AccountDS.AccountCategoryRow = CType(dr, AccountDS.AccountCategoryRow)
    listDebit.SetValue(accountCategoryRow.category_name)
  End Sub

End Class
End Namespace
