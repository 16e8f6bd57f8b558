' Prepares the account transaction form: it sets tab order and tooltips, loads the procedure's
' accounts, the attached files and the fields of an existing or newly created transaction row, and
' applies the read-only flags from FormSettings. After the form is shown, it may offer to open a
' debtor's dependents and may show a notice about read-only outcomes. The collateral-property
' panel is shown or hidden from IsDocumentTypeRequired, IsCopy, the chosen claims queue or a
' linked claim. The selection list is cached in _selectionList, with a copy in _selectionSnapshot.
' LoadTransactionData sets IsDocumentTypeRequired, so UpdateMortgagedPropertyPanel reflects that
' flag only when it runs afterwards. Contact helpers look up a counterparty by name and INN or by
' INN and OGRN, and create and log one when none exists.
Imports GARTARO.Data.CS.AttachedFile
Imports GARTARO.Data.CS.BankruptcyEstate.SelectionCollateralProperty
Imports GARTARO.Data.CS.CustomMessageBox
Imports GARTARO.Data.CS.ItemListCreditorClaim.Controllers
Imports GARTARO.Data.CS.LivingWage.DependentNotification
Imports GARTARO.Debtor.Main.DebtorFamily.Data
Imports Interop.Datamart
Imports log4net
Imports OBVEVO.Analytics.API
Imports OBVEVO.Analytics.Serialization
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.DebtorFamily
Imports OBVEVO.UIBase

Namespace ManagerProcedureForms
Partial Public Class AccountTransactionForm
    Inherits Form

#Region "Поля"

#End Region

    ''' <summary>
    ''' Fixes keyboard order across fields from different panels, then forces the confirmed checkbox
    ''' on so that the document number and type fields start editable.
    ''' </summary>
    Private Sub SetTabOrder()
        tbDocNum.TabIndex = 1
        tbAmount.TabIndex = 2
        cmbDebtorAccountTarget.TabIndex = 3
        tbNotes.TabIndex = 4
        mtbTransactionDate.TabIndex = 5
        tbDocType.TabIndex = 6
        tbPayer.TabIndex = 7
        linkPayer.TabIndex = 8
        mtbPaymentDate.TabIndex = 9
        cmbAccountTarget.TabIndex = 10
        elCategory.TabIndex = 11
        listDebit.TabIndex = 12
        tbSubcategory.TabIndex = 12
        cbAutoBasing.TabIndex = 13
        tbPaymentBasing.TabIndex = 14
        ' Setting Checked here puts the form in its confirmed state before any transaction values
        ' are loaded; the two lines below mirror that state onto the document fields.
        cbIsConfirmed.Checked = True
        tbDocNum.Enabled = cbIsConfirmed.Checked
        tbDocType.Enabled = cbIsConfirmed.Checked
    End Sub

    Private Sub LoadAccounts()
        ' Caches every account of the current procedure in _accountRows; the two Nothing arguments
        ' are passed through unchanged.
        _accountRows = AccountBO.GetAll(_manProcId, Nothing, Nothing).Account.ToArray()
    End Sub

    ''' <summary>
    ''' Picks the help text for the confirmed checkbox. Only income transactions of the three listed
    ''' procedure kinds mention both reports; other income mentions one report; outcome, or no
    ''' procedure row, uses the expense wording.
    ''' </summary>
    Private Sub SetConfirmedHelpTooltip()

        ' A failure to load the icon is swallowed so that the tooltip below is still assigned.
        Try
            pbConfirmedHelp.Image = IconList.GetImage("help_icon.png")
        Catch ex As Exception
        End Try

        If GetManProcRow IsNot Nothing Then

            If _accountingType = DBCommon.AccountingTypeEnum.Income Then

                Dim ParentId As Guid
                ' The parent procedure id, not procedure_id itself, is what gets compared with the
                ' three procedure-type GUIDs.
                ParentId = ManagerProcedureBO.DefineParentId(GetManProcRow.procedure_id)
                If ParentId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew) OrElse ParentId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization) OrElse ParentId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring) Then

                    ttHelp.SetToolTip(pbConfirmedHelp, "Неподтвержденные записи доходов не учитываются " + vbCrLf + "в отчете АУ и в отчете об использовании денежных средств")

                Else

                    ttHelp.SetToolTip(pbConfirmedHelp, "Неподтвержденные записи доходов не учитываются " + vbCrLf + "в отчете об использовании денежных средств")

                End If
            Else
                ttHelp.SetToolTip(pbConfirmedHelp, "Неподтвержденные записи расходов не учитываются " + vbCrLf + "в отчете об использовании денежных средств")
            End If
        Else
            ttHelp.SetToolTip(pbConfirmedHelp, "Неподтвержденные записи расходов не учитываются " + vbCrLf + "в отчете об использовании денежных средств")
        End If

    End Sub

    ''' <summary>
    ''' Handles Shown rather than Load, so both dialogs open over a form that is already visible and
    ''' can own them.
    ''' </summary>
    Private Sub OnFormLoaded(sender As Object, e As EventArgs) Handles Me.Shown
        If _isClaimHidden Then
            ShowDependentNotification()
        End If

        ShowOutcomeInfoMessage()
    End Sub

    ''' <summary>
    ''' When the debtor has dependents and the builder returns text, asks whether to open dependents
    ''' data. On Button1 it records a statistic, opens DebtorForm on the tab named by the second
    ''' argument, and on OK recalculates the living-wage amount into tbAmount.
    ''' </summary>
    Private Sub ShowDependentNotification()
        Dim dependents As IList(Of DebtorFamilyModel) = New DebtorFamilyDAO(DB.g_Connection).GetDependentsByDebtorId(_managerProcedureRow.deptor_id, Nothing)
        ' With no dependents, or an empty notify text, nothing is shown and tbAmount is left as
        ' loaded.
        If dependents.Count > 0 Then
            Dim notifyText As String = String.Empty
            notifyText = New DependentNotifyTextBuilder().GetText(dependents)
            If Not String.IsNullOrEmpty(notifyText) Then
                Dim infoIcon As Icon = WinAPIWrapper.GetSystemIcon(MessageBoxIcon.Asterisk)
                Dim messageForm As New FormMessageCustomButtons(notifyText, Application.ProductName, "Открыть данные об иждивенцах", "Пропустить", "", infoIcon, 450, False)
                Dim buttonResult As CustomButtonResult
                Using messageForm
                    messageForm.ShowDialog(Me)
                    ' The chosen button is read inside the Using block, while the dialog object is
                    ' still alive.
                    buttonResult = messageForm.CustomButtonResult
                End Using
                If buttonResult = CustomButtonResult.Button1 Then
                    DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, _manProcId, DMStatisticSections.OpenDependentsFromTransaction, Nothing)
                    Dim debtorForm As New DebtorForm(_manProcId, "DebtorPhysicalProps")
                    Dim dialogRes As DialogResult
                    Using debtorForm
                        dialogRes = debtorForm.ShowDialog(Me)
                    End Using
                    If dialogRes = DialogResult.OK Then
                        Dim amount As String = _amountCalculator.CalculateLivingWage(debtorForm.DebtorRow)
                        ' An empty result from the calculator leaves the amount the user already
                        ' had.
                        If Not amount.Equals(String.Empty) Then
                            tbAmount.Text = amount
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Three cases. A new or copied transaction shows the panel only for a real queue choice. A
    ''' transaction already linked to a claim shows it and restores the claim's selections. Anything
    ''' else hides it. Each case loads _selectionList at most once.
    ''' </summary>
    Private Sub UpdateMortgagedPropertyPanel()
        If IsDocumentTypeRequired OrElse IsCopy Then
            If _selectionList Is Nothing Then
                _selectionList = SelectionCollateralPropertyController.GetSelectionList(_manProcId)
            End If
            ' Every condition must hold: the queue combo is enabled, visible and has a selection,
            ' and the procedure supports creditor-claim item lists. Otherwise the panel is hidden.
            If cmbCurClaimsQueue.Enabled AndAlso cmbCurClaimsQueue.Visible AndAlso cmbCurClaimsQueue.SelectedIndex <> -1 AndAlso GetManProcRow IsNot Nothing AndAlso ItemListCreditorClaimController.CheckAvailableForThisProcedure(GetManProcRow.procedure_id) Then
                Dim queue As String = CStr(cmbCurClaimsQueue.SelectedItem)
                ' The placeholder labels and both second-queue labels count as no collateral
                ' queue. For example, picking SecondQueueLabel hides the panel even though a value
                ' is selected.
                If Not String.IsNullOrEmpty(queue) AndAlso queue <> "выбрать очередь" AndAlso queue <> "не добавлять" AndAlso queue <> SecondQueueLabel AndAlso queue <> SecondQueueWageLabel Then
                    ShowMortgagedProperty()
                Else
                    HideMortgagedProperty()
                End If
            Else
                HideMortgagedProperty()
            End If
        ElseIf AccountTransactionHelper.IsClaimLinkedToTransaction(TransactionRow, GetClaimRow) AndAlso GetClaimRow._queue <> 12 AndAlso GetManProcRow IsNot Nothing AndAlso ItemListCreditorClaimController.CheckAvailableForThisProcedure(GetManProcRow.procedure_id) Then
            ShowMortgagedProperty()
            If _selectionList Is Nothing Then
                _selectionList = SelectionCollateralPropertyController.GetSelectionList(_manProcId)
                ' Selections already stored for this claim are checked and marked only on first
                ' load, so selections changed later by the user are not overwritten on a repeated
                ' call.
                SelectionCollateralPropertyController.CheckAndSetSelectionInDBByClaimId(_selectionList, GetClaimRow.claim_id)
                _selectionList.ForEach(AddressOf MarkSelectedIfInDb)
            End If
            cbMortgagedProperty.Checked = GetClaimRow.is_mortgaged_property
            ' The attached-file flag follows the claim's mortgaged-property checkbox.
            _isFileAttached = cbMortgagedProperty.Checked
            linkMortgagedProperty.Text = SelectionCollateralPropertyController.GetLinkTextBySelected(GetSelectionList)
        Else
            If _selectionList Is Nothing Then
                _selectionList = SelectionCollateralPropertyController.GetSelectionList(_manProcId)
            End If
            HideMortgagedProperty()
        End If
        If _selectionList IsNot Nothing Then
            ' ToList makes a new list holding the same items, so adding or removing items in
            ' _selectionList later does not change the snapshot.
            _selectionSnapshot = _selectionList.ToList()
        End If
        Try
            pbMortgagedProperty.Image = IconList.GetImage("help_icon.png")
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The link is enabled only when the mortgaged-property checkbox is ticked; every other element
    ''' of the panel is simply turned on.
    ''' </summary>
    Public Sub ShowMortgagedProperty()
        tlpMortgagedProperty.Visible = True
        tlpMortgagedProperty.Enabled = True
        cbMortgagedProperty.Visible = True
        cbMortgagedProperty.Enabled = True
        pbMortgagedProperty.Visible = True
        pbMortgagedProperty.Enabled = True
        lblMortgagedPropertyText.Visible = True
        lblMortgagedPropertyText.Enabled = True
        linkMortgagedProperty.Visible = True
        linkMortgagedProperty.Enabled = cbMortgagedProperty.Checked
    End Sub

    Private Sub HideMortgagedProperty()
        tlpMortgagedProperty.Visible = False
        tlpMortgagedProperty.Enabled = False
        cbMortgagedProperty.Visible = False
        cbMortgagedProperty.Enabled = False
        pbMortgagedProperty.Visible = False
        pbMortgagedProperty.Enabled = False
        lblMortgagedPropertyText.Visible = False
        lblMortgagedPropertyText.Enabled = False
        linkMortgagedProperty.Visible = False
        linkMortgagedProperty.Enabled = False
    End Sub

    ''' <summary>
    ''' The path defaults to this transaction's id. For an existing transfer with at least two rows
    ''' it switches to one side of the pair: row 0 when its amount is negative, otherwise row 1. For
    ''' example, amounts of -500 and 500 select row 0, and amounts of 500 and -500 select row 1.
    ''' </summary>
    Private Sub LoadAttachedFiles()
        Dim filesPath As String = AttachedFileHelper.GetCurrentFilesPath(_manProcId, TransactionId, _accountingType)
        If _accountingType = DBCommon.AccountingTypeEnum.Transfer AndAlso TransactionId <> Guid.Empty AndAlso _accountData.AccountTransaction.Count > 1 Then
            If _accountData.AccountTransaction(0).amount < 0 Then
                filesPath = AttachedFileHelper.GetCurrentFilesPath(_manProcId, _accountData.AccountTransaction(0).transaction_id, _accountingType)
            Else
                filesPath = AttachedFileHelper.GetCurrentFilesPath(_manProcId, _accountData.AccountTransaction(1).transaction_id, _accountingType)
            End If
        End If
        ' The second argument is True only for a transaction not yet saved, that is, when
        ' TransactionId is Guid.Empty.
        _attachedFile = New AttachedFile(filesPath, TransactionId = Guid.Empty)
        ' DisplayMember is set before the DataSource is bound in BindAttachedFiles, so the list
        ' shows each file's Name.
        lbAttachedFiles.DisplayMember = "Name"
        BindAttachedFiles()
    End Sub

    ''' <summary>
    ''' The amount and payment-date flags apply on their own. ReadOnlyForm combined with
    ''' DontDisableConfirmedCheckBox disables panels one by one and leaves the confirmed checkbox
    ''' and the document number and type fields usable. ReadOnlyForm alone disables the whole
    ''' properties tab control.
    ''' </summary>
    Private Sub ApplyReadOnlySettings()
        ' Layout is suspended so that the many Enabled changes are laid out once, at ResumeLayout.
        Me.SuspendLayout()
        tbAmount.ReadOnly = FormSettings.FormSettingFlags.HasFlag(AccountSettingFlags.ReadOnlyAmount)
        mtbPaymentDate.ReadOnly = FormSettings.FormSettingFlags.HasFlag(AccountSettingFlags.ReadOnlyPaymentDate)
        dpPaymentDate.Enabled = Not FormSettings.FormSettingFlags.HasFlag(AccountSettingFlags.ReadOnlyPaymentDate)
        If FormSettings.FormSettingFlags.HasFlag(AccountSettingFlags.ReadOnlyForm) AndAlso FormSettings.FormSettingFlags.HasFlag(AccountSettingFlags.DontDisableConfirmedCheckBox) Then
            mtbTransactionDate.Enabled = False
            tbPayer.Enabled = False
            linkPayer.Enabled = False
            mtbPaymentDate.Enabled = False
            tlpAccountInfo.Enabled = False
            tlpTransactionSource.Enabled = False
            gbBasing.Enabled = False
            tlpNotes.Enabled = False
            tlpClaimInfo.Enabled = False
            tabAttacedFiles.Enabled = False
            btnMoreAccountTransaction.Enabled = False
        ElseIf FormSettings.FormSettingFlags.HasFlag(AccountSettingFlags.ReadOnlyForm) Then
            tabPropsGeneral.Enabled = False
            tcProps.Enabled = False
            btnMoreAccountTransaction.Enabled = False
        End If
        Me.ResumeLayout()
    End Sub

    Private Sub ShowOutcomeInfoMessage()
        ' The notice appears only in the partial read-only mode and only while the user setting
        ' allows it; ticking "don't show again" turns the setting off for later openings.
        If FormSettings.FormSettingFlags.HasFlag(AccountSettingFlags.ReadOnlyForm) AndAlso FormSettings.FormSettingFlags.HasFlag(AccountSettingFlags.DontDisableConfirmedCheckBox) AndAlso Settings.Instance.ShowInfoAboutOpenOutcomeFromCreditorClaimProps Then
            Dim message As String
            ' The wording follows the checkbox: when confirmed, the document number and type
            ' fields are named as editable too, matching the state set in SetTabOrder.
            If cbIsConfirmed.Checked Then
                message = String.Format("Данные расхода недоступны для редактирования,{0}кроме чекбокса ""Расход подтвержден платежным{0}документом"" и полей ""Номер документа"" и ""Тип{0}документа"".", vbCrLf)
            Else
                message = String.Format("Данные расхода недоступны для редактирования,{0}кроме чекбокса ""Расход подтвержден платежным{0}документом"".", vbCrLf)
            End If
            Using messageForm As New FormMessageWithCheckBox(message, Nothing, MessageBoxIcon.Asterisk, MessageBoxButtons.OK, 450)
                messageForm.ShowDialog(Me)
                If messageForm.DontShowAgain Then
                    Settings.Instance.ShowInfoAboutOpenOutcomeFromCreditorClaimProps = False
                End If
            End Using
        End If
    End Sub

    Private Sub BindAttachedFiles()
        lbAttachedFiles.DataSource = _attachedFile.ViewFileName
    End Sub

    ''' <summary>
    ''' Looks up one fixed organisation by name and INN. When found, stores the first match's id in
    ''' _contactId as a side effect, so callers can use the id right after a True result.
    ''' </summary>
    Private Function HasPostOfficeContact() As Boolean
        Dim contacts As ContactDS = ContactBO.ExistsByNameINN("АКЦИОНЕРНОЕ ОБЩЕСТВО ""ПОЧТА РОССИИ""", "7724490000", Guid.Empty)
        If contacts.Contact.Count > 0 Then
            _contactId = contacts.Contact(0).contact_id
        End If
        Return contacts.Contact.Count > 0
    End Function

    ''' <summary>
    ''' Finds the debtor's contact by full name and INN. When none exists, creates it from the
    ''' debtor row, logs the creation and links the contact to the debtor. The procedure and debtor
    ''' are both expected to exist, since row 0 is read without a check.
    ''' </summary>
    Private Function GetOrCreateDeptorContact() As ContactDS.ContactRow
        Dim result As ContactDS.ContactRow
        Dim procRow As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)
        Dim deptorRow As DeptorDS.DeptorRow = DeptorBO.GetById(procRow.deptor_id).Deptor(0)
        Dim contacts As ContactDS = New ContactDS()
        contacts = ContactBO.ExistsByNameINN(deptorRow.fullname, deptorRow.inn, Guid.Empty)
        If contacts.Contact.Count = 0 Then
            Dim contactId As Guid = ContactBO.CreateContactOnDeptor(deptorRow, Nothing)
            Dim newRow As ContactDS.ContactRow = ContactBO.GetById(contactId, Nothing, Nothing).Contact(0)
            ContactController.AddLogsForDataSet(ContactBO.GetById(contactId, Nothing, Nothing), "Создана запись ", _manProcId, Nothing)
            DeptorContactsBO.Insert(procRow.deptor_id, contactId, Nothing)
            result = newRow
        Else
            result = contacts.Contact(0)
        End If
        Return result
    End Function

    Private Function FindOrCreateContact(isSecond As Boolean) As ContactDS.ContactRow
        Dim result As ContactDS.ContactRow
        Dim inn As String = String.Empty
        Dim ogrn As String = String.Empty
        ' Selects one of two fixed identifier sets; the second has no OGRN, so the search below
        ' falls back to the INN.
        If Not isSecond Then
            inn = "7710137066"
            ogrn = "1037739169335"
        Else
            inn = "7707120552"
        End If
        ' The local database is checked first; the external search runs only when no contact
        ' matches.
        Dim contacts As ContactDS = ContactBO.ExistsByINNOGRN(inn, ogrn)
        If contacts.Contact.Count > 0 Then
            result = contacts.Contact(0)
        Else
            ' Only the first search result is used: the loop body returns the created row, or
            ' Nothing when saving fails. An empty result set falls through to Nothing.
            For Each found As ContactLite In ContactAPI.Instance.SearchContragents(If(String.IsNullOrEmpty(ogrn), inn, ogrn), New SearchOptions())
                Dim row As ContactDS.ContactRow = ContactBO.NewContactRow(contacts)
                row.inn = found.inn
                row.ogrn = found.ogrn
                row.director = found.fio
                row.lastname = found.title
                row.shortname = found.stitle
                row.region1 = found.region
                row.region2 = found.region
                row.a_address = found.address
                row.a_address2 = found.addressf
                row.region2 = found.region
                row.type_id = DBCommon.GetGuid(DBCommon.ContactType.Company)
                contacts.Contact.AddContactRow(row)
                Try
                    ' A failed save is logged with the counterparty's INN, OGRN and title, and the
                    ' method returns Nothing instead of throwing.
                    ContactBO.Create(contacts, Nothing)
                    ContactController.AddLogsForDataSet(contacts, "Создана запись ", _manProcId, Nothing)
                    Return row
                Catch ex As Exception
                    _log.Error(String.Format("Произошла ошибка при сохранении контрагента в базу данных с формы свойств денежной операции. (ИНН контрагента '{0}', ОГРН контрагента '{1}', Наименование контрагента '{2}').", found?.inn, found?.ogrn, found?.title), ex)
                    Return Nothing
                End Try
            Next
            result = Nothing
        End If
        Return result
    End Function

    ''' <summary>
    ''' Creates a company contact from the first record returned by ContactAPI. Returns False when
    ''' there are no records or when saving fails, and True once the contact is saved and logged.
    ''' </summary>
    Private Function CreatePostContact() As Boolean
        Dim result As Boolean
        Dim postContacts As IList(Of Object) = ContactAPI.Instance.GetPostContact()
        If postContacts Is Nothing OrElse Not postContacts.Any() Then
            result = False
        Else
            Dim contacts As New ContactDS()
            Dim row As ContactDS.ContactRow = ContactBO.NewContactRow(contacts)
            ' The first list item is converted implicitly to ContactMimelioSeparated; an item of
            ' another type would throw at this assignment.
            Dim postContact As ContactMimelioSeparated = postContacts(0)
            row.inn = postContact.inn
            row.ogrn = postContact.ogrn
            row.director = postContact.fio
            row.kpp = postContact.kpp
            row.lastname = postContact.title
            row.shortname = postContact.stitle
            row.region1 = postContact.region
            row.region2 = postContact.region
            row.a_address = postContact.address
            row.a_address2 = postContact.addressf
            row.city = postContact.city
            row.city2 = postContact.city
            row.type_id = DBCommon.GetGuid(DBCommon.ContactType.Company)
            contacts.Contact.AddContactRow(row)
            Try
                ContactBO.Create(contacts, Nothing)
                ContactController.AddLogsForDataSet(contacts, "Создана запись ", _manProcId, Nothing)
            Catch ex As Exception
                Return False
            End Try
            result = True
        End If
        Return result
    End Function

    ''' <summary>
    ''' Replaces _accountData with a fresh dataset that holds one row dated today with a zero
    ''' amount. For a transfer it adds a second row with the same values and a shared new merge_id,
    ''' which is what links the two halves. pairedRow stays unassigned for other accounting types.
    ''' </summary>
    Private Sub CreateAccountTransactions(ByRef transactionRow As AccountDS.AccountTransactionRow, ByRef pairedRow As AccountDS.AccountTransactionRow)
        _accountData = New AccountDS()
        transactionRow = AccountTransactionBO.NewAccountTransactionRow(_accountData)
        transactionRow.account_id = _accountId
        transactionRow.transaction_type = CInt(_accountingType)
        transactionRow.transaction_date = DateTime.Now.Date
        transactionRow.payment_date = DateTime.Now.Date
        transactionRow.amount = Decimal.Zero
        _accountData.AccountTransaction.AddAccountTransactionRow(transactionRow)
        If _accountingType = DBCommon.AccountingTypeEnum.Transfer Then
            transactionRow.merge_id = Guid.NewGuid()
            pairedRow = AccountTransactionBO.NewAccountTransactionRow(_accountData)
            pairedRow.account_id = transactionRow.account_id
            pairedRow.transaction_type = transactionRow.transaction_type
            pairedRow.transaction_date = transactionRow.transaction_date
            pairedRow.payment_date = transactionRow.payment_date
            pairedRow.amount = transactionRow.amount
            pairedRow.merge_id = transactionRow.merge_id
            _accountData.AccountTransaction.AddAccountTransactionRow(pairedRow)
        End If
    End Sub

    ''' <summary>
    ''' Fills the form from row 0 of _accountData, so a transfer shows only its first row here.
    ''' </summary>
    Private Sub LoadTransactionData()
        FillTransactionFields()
        Dim row As AccountDS.AccountTransactionRow = _accountData.AccountTransaction(0)
        mtbTransactionDate.Text = Util.GetDate(row.transaction_date, Util.DateFormat.ShortDate)
        If Not row.Ispayment_dateNull() Then
            mtbPaymentDate.Text = Util.GetDate(row.payment_date, Util.DateFormat.ShortDate)
        End If
        ' Automatic basing is on exactly when no basing text is stored.
        cbAutoBasing.Checked = row.Ispayment_basingNull()
        ' The toggle handler is called directly so that the basing field state matches the
        ' checkbox even if setting Checked raised no change event.
        ToggleBasingText(cbAutoBasing, EventArgs.Empty)
        If Not row.Ispayment_basingNull() Then
            tbPaymentBasing.Text = row.payment_basing
        End If
        Dim payer As String = String.Empty
        Dim payerInn As String = String.Empty
        If Not row.IspayerNull() Then
            payer = row.payer
        End If
        If Not row.Ispayer_innNull() Then
            payerInn = row.payer_inn
        End If
        SetPayer(payer, payerInn)
        ' A copied income or transfer starts at zero, while a copied outcome keeps its amount.
        ' Otherwise the absolute value is shown: a stored -1500 is displayed as the formatted
        ' value of 1500.
        If IsCopy AndAlso _accountingType <> DBCommon.AccountingTypeEnum.Outcome Then
            tbAmount.Text = Util.FormatCurrency(Decimal.Zero)
        Else
            tbAmount.Text = Util.FormatCurrency(Math.Abs(row.amount))
        End If
        cmbCategory.SetTextAndResetFilter(row.category)
        ' The living-wage calculation link appears only for this one category text; nothing here
        ' hides it again for other categories.
        If cmbCategory.Text = "Выплата прожиточного минимума" Then
            linkCalCulationOfAmount.Visible = True
        End If
        listDebit.SetValue(row.subcategory)
        tbSubcategory.Text = row.subcategory
        tbNotes.Text = row.notes
        If Not row.IsdocnumNull() Then
            tbDocNum.Text = row.docnum
        End If
        If Not row.IsdoctypeNull() Then
            tbDocType.Text = row.doctype
        End If
        ' A transaction with no account id is treated as requiring a document type;
        ' UpdateMortgagedPropertyPanel reads this flag.
        IsDocumentTypeRequired = _accountId = Guid.Empty
        ' The template text is placed only when the basing was not prefilled, so a basing passed
        ' in from elsewhere is not overwritten.
        If IsDocumentTypeRequired AndAlso Not _isBasingPrefilled Then
            tbPaymentBasing.Text = "Тип_документа № Номер_документа Вид_расхода/Источник_поступления (Примечание)"
        End If
    End Sub

End Class
End Namespace
