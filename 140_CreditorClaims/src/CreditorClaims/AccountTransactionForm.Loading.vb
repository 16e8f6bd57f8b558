' Fills and arranges the account transaction form when it is loaded. It sets the tab order and
' read-only state from the form setting flags, copies the first transaction row of _accountData
' into the input fields, and shows or hides the mortgaged property panel depending on the claim
' queue. For a new outcome, CreateAccountTransactionRows builds a pair of rows that share one
' merge_id, and LoadAttachedFiles picks the files path from one row of that pair. Once the form is
' shown, it may offer to open the dependents data to recompute the amount, and it may explain
' which fields stay editable. The contact helpers find a company or the debtor by INN, OGRN or
' name, and create and log the contact when none is found.
Imports GARTARO.Data.CS
Imports GARTARO.Data.CS.BankruptcyEstate.SelectionCollateralProperty
Imports GARTARO.Data.CS.ItemListCreditorClaim.Controllers

Imports Interop.Datamart

Imports OBVEVO.Analytics.API
Imports OBVEVO.Analytics.Serialization
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.UIBase

Namespace CreditorClaims
Partial Public Class AccountTransactionForm
   Inherits Form


   ''' <summary>
   ''' Besides the tab order, this starts every entry as confirmed and enables the document number
   ''' and type fields to match, since those two fields follow the confirmed check box.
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
      DirectCast(listDebit, Control).TabIndex = 12
      tbSubcategory.TabIndex = 12
      cbAutoBasing.TabIndex = 13
      tbPaymentBasing.TabIndex = 14
      cbIsConfirmed.Checked = True
      tbDocNum.Enabled = cbIsConfirmed.Checked
      tbDocType.Enabled = cbIsConfirmed.Checked
   End Sub

   Private Sub LoadAccounts()
      ' ToArray takes a snapshot of the procedure's accounts, so accounts added after this call
      ' are not in _accountRows.
      _accountRows = AccountBO.GetAll(_manProcId, Nothing).Account.ToArray
   End Sub

   Private Sub UpdateConfirmedHelpTooltip()
      ' The icon is only decoration, so a failure to load it is swallowed and the tooltip text is
      ' still set below.
      Try
         pbConfirmedHelp.Image = IconList.GetImage("quest_black.png")
      Catch ex As Exception

      End Try

      ' Without a procedure row the procedure group can't be resolved, so the generic outcome
      ' wording is used.
      If GetManProcRow Is Nothing Then
         ttHelp.SetToolTip(pbConfirmedHelp, "Неподтвержденные записи расходов не учитываются " & vbCrLf & "в отчете об использовании денежных средств")
         Return
      End If

      ' Only income entries get procedure-dependent wording: for the three listed parent procedure
      ' groups, the tooltip also names a second report that leaves out unconfirmed income.
      If _accountingType = DBCommon.AccountingTypeEnum.Income Then
         Dim procGroup = ManagerProcedureBO.DefineParentId(GetManProcRow.procedure_id)

         If (procGroup = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)) OrElse (procGroup = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)) OrElse
            (procGroup = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)) Then
            ttHelp.SetToolTip(pbConfirmedHelp, "Неподтвержденные записи доходов не учитываются " & vbCrLf & "в отчете АУ и в отчете об использовании денежных средств")
         Else
            ttHelp.SetToolTip(pbConfirmedHelp, "Неподтвержденные записи доходов не учитываются " & vbCrLf & "в отчете об использовании денежных средств")
         End If
      Else
         ttHelp.SetToolTip(pbConfirmedHelp, "Неподтвержденные записи расходов не учитываются " & vbCrLf & "в отчете об использовании денежных средств")
      End If
   End Sub

   ''' <summary>
   ''' Runs when the form is first shown, so both dialogs appear over a visible form. The dependents
   ''' prompt appears only when _isAmountEdited is set, while the confirmed info message is checked
   ''' every time.
   ''' </summary>
   Private Sub OnDependentsChanged(sender As Object, e As EventArgs) Handles Me.Shown
      If _isAmountEdited Then
         ShowDependentNotification()
      End If
      Call ShowConfirmedInfoMessage()
   End Sub

   ''' <summary>
   ''' Offers to open the debtor's dependents data. If the user edits it and closes with OK, the
   ''' amount is replaced with a living wage figure that _amountCalculator computes from the edited
   ''' debtor row.
   ''' </summary>
   Private Sub ShowDependentNotification()
      Dim dsDeptor = DeptorBO.GetById(_managerProcedureRow.deptor_id)
      ' A procedure whose debtor row is missing gets no prompt.
      If Not dsDeptor.Deptor.Any() Then
         Return
      End If


      Dim dependentsText As String = String.Empty


      Dim dependentNotifyTextBuilder As New LivingWage.DependentNotification.DependentNotifyTextBuilder

      Dim deptorRow As DeptorDS.DeptorRow = dsDeptor.Deptor(0)

      ' The builder turns the dependents list into message text. An empty text means there is
      ' nothing to report, so no dialog is shown.
      dependentsText = dependentNotifyTextBuilder.GetText(New GARTARO.Debtor.Main.DebtorFamily.Data.DebtorFamilyDAO(DB.g_Connection).GetDependentsByDebtorId(deptorRow.deptor_id, Nothing))

      If String.IsNullOrEmpty(dependentsText) Then
         Return
      End If

      Dim sistMsgIcon As Drawing.Icon = WinAPIWrapper.GetSystemIcon(System.Windows.Forms.MessageBoxIcon.Information)
      Dim dialogBtns As CustomMessageBox.CustomButtonResult

      ' The first custom button opens the dependents data and the second skips it. The third
      ' button label is empty.
      Using f = New CustomMessageBox.FormMessageCustomButtons(dependentsText, System.Windows.Forms.Application.ProductName,
                     "Открыть данные об иждивенцах",
                     "Пропустить", "", sistMsgIcon, 450, False)

         DirectCast(f, Form).ShowDialog(Me)
         ' The result is read inside the Using block, before the dialog is disposed.
         dialogBtns = f.CustomButtonResult

      End Using


      If dialogBtns = CustomMessageBox.CustomButtonResult.Button1 Then
         ' A usage statistic for opening the debtor tab from this warning is sent before the tab
         ' opens.
         DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, _manProcId,
                                                      DMStatisticSections.OpenDebtorPhysicalTabFromDependentWarning, Nothing)

         Dim dependentsResult As DialogResult

         Dim frDependents As New DebtorForm(_manProcId, "DebtorPhysicalProps")
         Using frDependents
            dependentsResult = frDependents.ShowDialog(Me)
         End Using

         If dependentsResult = Windows.Forms.DialogResult.OK Then
            ' An empty string from the calculator leaves the current amount untouched.
            Dim strTextAmount = _amountCalculator.CalculateLivingWage(frDependents.DebtorRow)
            If Not strTextAmount.Equals(String.Empty) Then
               tbAmount.Text = strTextAmount
            End If
         End If
      End If
   End Sub


   ''' <summary>
   ''' Decides whether the mortgaged property panel is shown and makes sure _selectionList is
   ''' loaded. New or copied entries (_dialogSuppressed or _isCopy) decide by the queue picked in
   ''' cmbCurClaimsQueue, and saved entries decide by the stored claim row. In every branch the list
   ''' is fetched only while it is still Nothing, and at the end it is copied to
   ''' _collateralSelections.
   ''' </summary>
   Private Sub UpdateMortgagedPropertySection()
      If _dialogSuppressed OrElse _isCopy Then
         If _selectionList Is Nothing Then
            _selectionList = SelectionCollateralPropertyController.GetSelectionList(_manProcId)
         End If

         ' The panel needs a visible, enabled queue box with an item chosen, and a procedure for
         ' which creditor claim item lists are available.
         If cmbCurClaimsQueue.Enabled AndAlso cmbCurClaimsQueue.Visible AndAlso cmbCurClaimsQueue.SelectedIndex <> -1 Then

            If GetManProcRow IsNot Nothing AndAlso ItemListCreditorClaimController.CheckAvailableForThisProcedure(GetManProcRow.procedure_id) Then
               Dim queue As String = cmbCurClaimsQueue.SelectedItem
               ' Placeholder items hide the panel: the choose-queue and do-not-add labels,
               ' _defaultQueueLabel and _physicalQueueNameB. Any other non-empty queue shows it;
               ' for example, picking "не добавлять" hides it.
               If Not String.IsNullOrEmpty(queue) AndAlso Not queue = "выбрать очередь" AndAlso Not queue = "не добавлять" AndAlso Not queue = _defaultQueueLabel AndAlso Not queue = _physicalQueueNameB Then
                  ShowMortgagedPropertyPanel()
               Else
                  HideMortgagedPropertyPanel()
               End If
            Else
               HideMortgagedPropertyPanel()
            End If
         Else
            HideMortgagedPropertyPanel()
         End If
      Else
         ' For a saved entry, the panel shows only when the transaction is a queue claim
         ' transaction, the claim's queue is not 12, and the procedure allows item lists.
         If (TransactionHelper.IsQueueClaimTransaction(TransactionRow, GetClaimRow)) AndAlso (GetClaimRow._queue <> 12) AndAlso
            (GetManProcRow IsNot Nothing AndAlso ItemListCreditorClaimController.CheckAvailableForThisProcedure(GetManProcRow.procedure_id)) Then

            ShowMortgagedPropertyPanel()

            If _selectionList Is Nothing Then
               _selectionList = SelectionCollateralPropertyController.GetSelectionList(_manProcId)
               ' On first load, each selection is marked from the database for this claim, and
               ' IsSelected is then copied from InDB, so the panel starts with what is already
               ' stored.
               SelectionCollateralPropertyController.CheckAndSetSelectionInDBByClaimId(_selectionList, GetClaimRow.claim_id)
               _selectionList.ForEach(Sub(selInfo) selInfo.IsSelected = selInfo.InDB)
            End If

            cbMortgagedProperty.Checked = GetClaimRow.is_mortgaged_property
            _isFileLoaded = cbMortgagedProperty.Checked

            ' The link text summarises the current selection returned by GetSelectionList.
            linkMortgagedProperty.Text = SelectionCollateralPropertyController.GetLinkTextBySelected(GetSelectionList)

         Else
            ' The list is loaded even while the panel is hidden, so _collateralSelections below is
            ' filled in this case too.
            If _selectionList Is Nothing Then
               _selectionList = SelectionCollateralPropertyController.GetSelectionList(_manProcId)
            End If
            HideMortgagedPropertyPanel()
         End If
      End If

      If _selectionList IsNot Nothing Then
         ' ToList gives _collateralSelections its own list object, so adding or removing items
         ' there leaves _selectionList's membership unchanged.
         _collateralSelections = _selectionList.ToList
      End If

      Try
         ' As with the help icon, a failure to load the image is ignored.
         pbMortgagedProperty.Image = IconList.GetImage("quest_black.png")
      Catch ex As Exception

      End Try
   End Sub

   ''' <summary>
   ''' The link stays disabled until the mortgaged property check box is ticked, even while the
   ''' panel is visible.
   ''' </summary>
   Public Sub ShowMortgagedPropertyPanel()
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

   ''' <summary>
   ''' Each control is disabled as well as hidden, so none of them can take focus or input.
   ''' </summary>
   Private Sub HideMortgagedPropertyPanel()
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
   ''' The second argument of AttachedFile is True only for a new entry, where _transactionId is
   ''' empty.
   ''' </summary>
   Private Sub LoadAttachedFiles()
      Dim filesPath As String = AttachedFile.AttachedFileHelper.GetCurrentFilesPath(_manProcId, _transactionId, _accountingType)
      'Делаем так, только в случае расхода
      'Файлы прикрапляются к двум записям и один из пустых файлов надо взять путь от него
      If _accountingType = DBCommon.AccountingTypeEnum.Outcome AndAlso _transactionId <> Guid.Empty AndAlso _accountData.AccountTransaction.Count > 1 Then
         ' For an outcome pair, row 0 is used when its amount is negative, otherwise row 1. For
         ' example, amounts 500 and -500 give row 1's transaction id.
         If (_accountData.AccountTransaction(0).amount < 0) Then
            filesPath = AttachedFile.AttachedFileHelper.GetCurrentFilesPath(_manProcId, _accountData.AccountTransaction(0).transaction_id, _accountingType)
         Else
            filesPath = AttachedFile.AttachedFileHelper.GetCurrentFilesPath(_manProcId, _accountData.AccountTransaction(1).transaction_id, _accountingType)
         End If
      End If
      _attachedFiles = New AttachedFile.AttachedFile(filesPath, _transactionId = Guid.Empty)
      ' DisplayMember is set before binding, so each list item shows its Name.
      lbAttachedFiles.DisplayMember = "Name"
      BindAttachedFiles()
   End Sub

   ''' <summary>
   ''' Applies the read-only flags from FormSettings. The amount and payment date follow their own
   ''' flags. ReadOnlyForm with DontDisableConfirmedCheckBox disables groups one by one and leaves
   ''' cbIsConfirmed, tbDocNum and tbDocType out of that list, while ReadOnlyForm alone disables the
   ''' whole general tab and tab control.
   ''' </summary>
   Private Sub ApplyFormSettingFlags()
      ' Layout is suspended while many controls change state, so the form lays out once at
      ' ResumeLayout.
      Me.SuspendLayout()
      'Только для чтения

      tbAmount.ReadOnly = FormSettings.FormSettingFlags.HasFlag(FieldOptions.ReadOnlyAmount)
      mtbPaymentDate.ReadOnly = FormSettings.FormSettingFlags.HasFlag(FieldOptions.ReadOnlyPaymentDate)
      ' The date picker is a separate control, so the same flag disables it and the date can't be
      ' set through it.
      DirectCast(dpPaymentDate, Control).Enabled = Not FormSettings.FormSettingFlags.HasFlag(FieldOptions.ReadOnlyPaymentDate)

      If FormSettings.FormSettingFlags.HasFlag(FieldOptions.ReadOnlyForm) AndAlso FormSettings.FormSettingFlags.HasFlag(FieldOptions.DontDisableConfirmedCheckBox) Then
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
      ElseIf FormSettings.FormSettingFlags.HasFlag(FieldOptions.ReadOnlyForm) Then
         tabPropsGeneral.Enabled = False
         tcProps.Enabled = False
         btnMoreAccountTransaction.Enabled = False
      End If
      Me.ResumeLayout()

   End Sub

   ''' <summary>
   ''' Информирует пользователя о том, что данные расхода недоступны для полного редактирования.
   ''' </summary>
   Private Sub ShowConfirmedInfoMessage()
      ' Shown only for the same flag pair that ApplyFormSettingFlags handles, and only while the
      ' user setting allows it. Ticking the dialog's check box turns the setting off for later
      ' openings.
      If FormSettings.FormSettingFlags.HasFlag(FieldOptions.ReadOnlyForm) AndAlso FormSettings.FormSettingFlags.HasFlag(FieldOptions.DontDisableConfirmedCheckBox) Then
         If Settings.Instance.ShowInfoAboutOpenOutcomeFromCreditorClaimProps Then
            Dim messageForUser As String

            ' The wording follows cbIsConfirmed: the document number and type fields are mentioned
            ' only while confirmed, because their Enabled state follows the check box.
            If cbIsConfirmed.Checked Then
               messageForUser = $"Данные расхода недоступны для редактирования,{vbCrLf}кроме чекбокса ""Расход подтвержден платежным{vbCrLf}документом"" и полей ""Номер документа"" и ""Тип{vbCrLf}документа""."
            Else
               messageForUser = $"Данные расхода недоступны для редактирования,{vbCrLf}кроме чекбокса ""Расход подтвержден платежным{vbCrLf}документом""."
            End If

            Using f = New CustomMessageBox.FormMessageWithCheckBox(messageForUser, Nothing, MessageBoxIcon.Information, MessageBoxButtons.OK, 450)
               DirectCast(f, Form).ShowDialog(Me)
               If f.DontShowAgain Then
                  Settings.Instance.ShowInfoAboutOpenOutcomeFromCreditorClaimProps = False
               End If
            End Using
         End If
      End If
   End Sub

   Private Sub BindAttachedFiles()
      ' Rebinds the list to the current ViewFileName of _attachedFiles, so it runs again whenever
      ' _attachedFiles changes.
      lbAttachedFiles.DataSource = _attachedFiles.ViewFileName
   End Sub

   ''' <summary>
   ''' Looks up a fixed company contact by name and INN. If it is found, its id is stored in
   ''' _contactId and True is returned; otherwise _contactId is left unchanged and False is
   ''' returned.
   ''' </summary>
   Private Function CheckPostOfficeContact() As Boolean
      Dim ds = ContactBO.ExistsByNameINN("АКЦИОНЕРНОЕ ОБЩЕСТВО ""ПОЧТА РОССИИ""", "7724490000", Nothing)

      If ds.Contact.Count > 0 Then
         _contactId = ds.Contact(0).contact_id
      End If

      Return ds.Contact.Count > 0
   End Function

   ''' <summary>
   ''' Returns the debtor's contact name. When no contact matches the debtor's full name and INN,
   ''' one is created from the debtor row, logged and linked to the debtor. The procedure and debtor
   ''' rows must exist, because indexing row 0 of an empty table throws.
   ''' </summary>
   Private Function GetOrCreateDeptorContactName(deficationId As Boolean) As String

      Dim deptorRef = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)
      Dim debtorDs = DeptorBO.GetById(deptorRef.deptor_id)
      Dim debtor = debtorDs.Deptor(0)

      Dim ds As New ContactDS

      ' The empty ContactDS created above is replaced by the lookup result.
      ds = ContactBO.ExistsByNameINN(debtor.fullname, debtor.inn, Nothing)
      Dim contactName As String = String.Empty

      If ds.Contact.Count = 0 Then
         'Создадим нового
         Dim contactId = ContactBO.CreateContactOnDeptor(debtor, Nothing)
         ContactController.AddLogsForDataSet(ContactBO.GetById(contactId, Nothing), "Создана запись ", _manProcId, Nothing)
         ' The new contact is also linked to the debtor through DeptorContactsBO.
         DeptorContactsBO.Insert(deptorRef.deptor_id, contactId, Nothing)

         contactName = ContactBO.GetContactName(contactId, True, True)
      Else
         contactName = ContactBO.GetContactName(ds.Contact(0).contact_id, True, True)
      End If

      Return contactName
   End Function

#Region "BEST"

   ''' <summary>
   ''' Finds a company contact by a fixed INN and OGRN chosen by deficationId: False uses an INN
   ''' with an OGRN, True an INN alone. If the contact exists, its id goes to _contactId. Otherwise
   ''' it searches the contragent service by OGRN, or by INN when OGRN is empty, then creates, logs
   ''' and titles a contact from the result.
   ''' </summary>
   Private Function ResolveContragentName(deficationId As Boolean) As String

      Dim inn As String = String.Empty
      Dim orgn As String = String.Empty


      If deficationId = False Then
         inn = "7710137066"
         orgn = "1037739169335"
      Else
         inn = "7707120552"
      End If


      Dim bestDs = ContactBO.ExistsByINNOGRN(inn, orgn)

      If bestDs.Contact.Count > 0 Then
         _contactId = bestDs.Contact(0).contact_id
         Return bestDs.Contact(0).ContactFullName
      Else
         'Вставляем этот контакт!
         For Each postRussia As ContactLite In ContactAPI.Instance.SearchContragents(If(String.IsNullOrEmpty(orgn), inn, orgn), New SearchOptions())
            Dim row = ContactBO.NewContactRow(bestDs)

            row.inn = postRussia.inn
            row.ogrn = postRussia.ogrn
            row.director = postRussia.fio
            row.lastname = postRussia.title
            row.shortname = postRussia.stitle
            row.region1 = postRussia.region
            row.region2 = postRussia.region
            row.a_address = postRussia.address
            row.a_address2 = postRussia.addressf
            row.region2 = postRussia.region

            ' Contacts built from the search are always typed as companies.
            row.type_id = DBCommon.GetGuid(DBCommon.ContactType.Company)

            bestDs.Contact.AddContactRow(row)
            ' _contactId is set before saving, so it holds the new row's id even when Create
            ' throws and an empty string is returned.
            _contactId = row.contact_id

            Try
               ContactBO.Create(bestDs, Nothing)
               ContactController.AddLogsForDataSet(bestDs, "Создана запись ", _manProcId, Nothing)

               Return postRussia.title
            Catch ex As Exception
               Return String.Empty
            End Try

         Next
         Return String.Empty
      End If
   End Function

   ''' <summary>
   ''' Creates a contact from the first entry returned by GetPostContact. It returns False when the
   ''' service gives nothing or saving fails. Unlike ResolveContragentName, it also fills the kpp
   ''' and city fields and doesn't set _contactId.
   ''' </summary>
   Private Function CreatePostContactFromAnalytics() As Boolean
      Dim postContactList = ContactAPI.Instance.GetPostContact()
      If postContactList Is Nothing OrElse postContactList.Any = False Then
         Return False
      End If

      Dim bases = New ContactDS

      Dim postContact = ContactBO.NewContactRow(bases)

      ' CType throws if the first entry can't be converted to ContactMimelioSeparated.
      Dim postRussia = CType(postContactList(0), ContactMimelioSeparated)

      postContact.inn = postRussia.inn
      postContact.ogrn = postRussia.ogrn
      postContact.director = postRussia.fio
      postContact.kpp = postRussia.kpp
      postContact.lastname = postRussia.title
      postContact.shortname = postRussia.stitle
      postContact.region1 = postRussia.region
      postContact.region2 = postRussia.region
      postContact.a_address = postRussia.address
      postContact.a_address2 = postRussia.addressf
      postContact.city = postRussia.city
      postContact.city2 = postRussia.city

      postContact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Company)

      bases.Contact.AddContactRow(postContact)


      Try
         ContactBO.Create(bases, Nothing)
         ContactController.AddLogsForDataSet(bases, "Создана запись ", _manProcId, Nothing)
      Catch ex As Exception
         Return False
      End Try
      Return True
   End Function

#End Region
   ''' <summary>
   ''' Starts a fresh _accountData holding a new transaction on _accountId, dated today with a zero
   ''' amount, returned through mainRow. An outcome gets a second row, returned in tmpRow, that
   ''' copies the main row and shares a new merge_id; for other types tmpRow is left as passed in.
   ''' </summary>
   Private Sub CreateAccountTransactionRows(ByRef mainRow As AccountDS.AccountTransactionRow, ByRef tmpRow As AccountDS.AccountTransactionRow)

      _accountData = New AccountDS
      mainRow = AccountTransactionBO.NewAccountTransactionRow(_accountData)
      mainRow.account_id = _accountId
      mainRow.transaction_type = _accountingType
      ' Date.Now.Date drops the time of day, so both dates hold only the calendar day.
      mainRow.transaction_date = Date.Now.Date
      mainRow.payment_date = Date.Now.Date
      mainRow.amount = 0
      _accountData.AccountTransaction.AddAccountTransactionRow(mainRow)

      If _accountingType = DBCommon.AccountingTypeEnum.Outcome Then
         mainRow.merge_id = Guid.NewGuid
         tmpRow = AccountTransactionBO.NewAccountTransactionRow(_accountData)
         tmpRow.account_id = mainRow.account_id
         tmpRow.transaction_type = mainRow.transaction_type
         tmpRow.transaction_date = mainRow.transaction_date
         tmpRow.payment_date = mainRow.payment_date
         tmpRow.amount = mainRow.amount
         tmpRow.merge_id = mainRow.merge_id

         _accountData.AccountTransaction.AddAccountTransactionRow(tmpRow)
      End If
   End Sub

   ''' <summary>
   ''' Copies the first row of _accountData into the controls after LoadTransactionDetails runs.
   ''' Null columns leave their controls as they were.
   ''' </summary>
   Private Sub LoadTransactionFields()
      LoadTransactionDetails()

      Dim row As AccountDS.AccountTransactionRow = _accountData.AccountTransaction(0)

      mtbTransactionDate.Text = Util.GetDate(row.transaction_date, Util.DateFormat.ShortDate)
      If Not row.Ispayment_dateNull() Then
         mtbPaymentDate.Text = Util.GetDate(row.payment_date, Util.DateFormat.ShortDate)
      End If

      ' Auto basing is on exactly when no basing text is stored. The handler is called directly so
      ' that dependent controls update even if Checked did not change.
      cbAutoBasing.Checked = row.Ispayment_basingNull()
      OnAutoBasingChanged(cbAutoBasing, EventArgs.Empty)
      If Not row.Ispayment_basingNull() Then
         tbPaymentBasing.Text = row.payment_basing
      End If

      If Not row.IspayerNull() Then
         tbPayer.Text = row.payer
      End If

      ' A copy starts with a zero amount, except for transfers. Otherwise the absolute value is
      ' shown, so a stored -1500 displays as 1500.
      If _isCopy AndAlso _accountingType <> DBCommon.AccountingTypeEnum.Transfer Then
         tbAmount.Text = Util.FormatCurrency(0D)
      Else
         tbAmount.Text = Util.FormatCurrency(Math.Abs(row.amount))
      End If

      cmbCategory.SetTextAndResetFilter(row.category)
      ' The calculation link is only made visible here, for the living wage category; it is not
      ' hidden for other categories.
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

      ' _dialogSuppressed is True for an entry with no account. The basing box then gets a
      ' template text, unless the basing hint has already been shown.
      _dialogSuppressed = _accountId = Guid.Empty
      If _dialogSuppressed AndAlso Not _basingHintShown Then
         tbPaymentBasing.Text = "Тип_документа № Номер_документа Вид_расхода/Источник_поступления (Примечание)"
      End If
   End Sub

End Class
End Namespace
