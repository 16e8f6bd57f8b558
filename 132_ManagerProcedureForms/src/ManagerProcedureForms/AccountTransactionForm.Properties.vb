' Sets up a dialog for creating, copying, confirming or editing account transactions of a manager
' procedure. Each constructor overload chains to the parameterless constructor and stores ids,
' accounting type, mode flags and any prebuilt AccountDS or creditor registry into fields. The
' Load handler reads those fields to load or create the transaction rows, fill and filter the
' account combos, load the linked creditor claim, build the caption and apply the preset fills of
' the special modes. Read-only properties give callers and the rest of the class the transaction
' data, the creditor registry and its snapshot, the selections and the linked transaction id. A
' constructor must have set _manProcId, TransactionId, _accountingType and the flags before Load
' runs.
Imports GARTARO.Data.CS.BankruptcyEstate.SelectionCollateralProperty
Imports GARTARO.Data.CS.UserPermission
Imports GARTARO.Domain
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.DataUtils
Imports OBVEVO.UIBase

Namespace ManagerProcedureForms
Partial Public Class AccountTransactionForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' First transaction row, or Nothing when the table is empty. A transfer can hold two rows, and
    ''' this returns only the first; if _accountData is Nothing, reading it throws.
    ''' </summary>
    Private ReadOnly Property TransactionRow As AccountDS.AccountTransactionRow
        Get
            Return _accountData.AccountTransaction.FirstOrDefault()
        End Get
    End Property

    Private ReadOnly Property GetManProcRow As ManagerProcedureDS.ManagerProcedureRow
        Get
            ' Fetched once through _dbTransaction, then cached, so later calls reuse the first
            ' procedure row even if the database changes meanwhile.
            If _managerProcedureRow Is Nothing Then _managerProcedureRow = ManagerProcedureBO.GetByManProcId(_manProcId, _dbTransaction).ManagerProcedure(0)
            Return _managerProcedureRow
        End Get
    End Property

    Public ReadOnly Property GetOldClaimRow As CreditorRegistryDS.CreditorClaimRow
        Get
            ' The copy is filled during Load by merging the registry in, so this row shows the
            ' claim as it was loaded, before any edits.
            If _creditorRegistryCopy Is Nothing Then Return Nothing
            Return _creditorRegistryCopy.CreditorClaim.FirstOrDefault
        End Get
    End Property

    ''' <summary>
    ''' The claim's history row written for this transaction.
    ''' </summary>
    Private Function HasLinkedOutcome(row As CreditorRegistryDS.CreditorClaimHistoryRow) As Boolean
        ' The null check must come first because reading a null typed column throws. The row
        ' counts as linked only when its outcome_id equals the id that
        ' GetTransactionIdForLinkedClaim picks.
        Return Not row.Isoutcome_idNull AndAlso row.outcome_id = GetTransactionIdForLinkedClaim
    End Function

    Private Function IsLinkedClaim(row As CreditorRegistryDS.CreditorClaimRow) As Boolean
        ' Needs a transaction row; compares against the claim id stored on the first transaction
        ' row.
        Return row.claim_id = TransactionRow.cur_claim_id
    End Function

    ''' <summary>
    ''' A debt whose debitor is the payer, matched by name as the 1C bank import matches it.
    ''' </summary>
    Private Function MatchesDebitorFilter(row As DeptorsDebtDS.DeptorsDebtRow) As Boolean
        ' Exact, case-sensitive comparison with the payer text box, so extra spaces or a different
        ' case give no match.
        Return row.DebitorName = tbPayer.Text
    End Function

    Private Function MatchesSelectedGroup(item As NameIdComboItem) As Boolean
        ' An item matches when its id is the account id stored from the constructor or from the
        ' loaded transaction.
        Return item.ID = _accountId
    End Function

    Private Sub MarkSelectedIfInDb(selection As SelectionInfo)
        ' Drops unsaved ticks and restores each selection to its stored database state.
        selection.IsSelected = selection.InDB
    End Sub

    Private Sub ClearClaimSelection()
        ' Only removes the highlight from the combo's text; the selected item stays.
        cmbCurClaimsQueue.SelectionLength = 0
    End Sub

    Public ReadOnly Property GetSelectionList As List(Of SelectionInfo)
        Get
            Return _selectionList
        End Get
    End Property

    Public ReadOnly Property GetCreditorRegistryDS As CreditorRegistryDS
        Get
            Return _creditorRegistry
        End Get
    End Property

    Public ReadOnly Property GetClaimRow As CreditorRegistryDS.CreditorClaimRow
        Get
            ' Returns Nothing when no registry was passed in or loaded; unlike GetOldClaimRow,
            ' this row reflects the current edits.
            Return _creditorRegistry?.CreditorClaim.FirstOrDefault()
        End Get
    End Property

    Public ReadOnly Property GetAccountDS As AccountDS
        Get
            Return _accountData
        End Get
    End Property

    Private ReadOnly Property GetAllAccounts As IEnumerable(Of AccountDS.AccountRow)
        Get
            Return _accountRows
        End Get
    End Property

    Private ReadOnly Property GetTransactionIdForLinkedClaim As Guid
        Get
            ' With no rows, falls back to TransactionId.
            If GetAccountDS.AccountTransaction.Any() Then
                Dim row As AccountDS.AccountTransactionRow = TransactionRow
                ' For a transfer with two rows, the row that is not positive is chosen. For
                ' example, row 0 at +500 and row 1 at -500 give row 1's id, and row 0 at -500
                ' gives row 0's id. For other types, or a single row, the first row is used.
                If _accountingType = AccountingTypeEnum.Transfer AndAlso GetAccountDS.AccountTransaction.Count > 1 Then
                    row = GetAccountDS.AccountTransaction(0)
                    If row.amount > 0 Then
                        row = GetAccountDS.AccountTransaction(1)
                    End If
                End If
                If row IsNot Nothing Then Return row.transaction_id
            End If
            Return TransactionId
        End Get
    End Property

    Private ReadOnly Property GetTransactionIdForLinkedClaim2 As Guid
        Get
            If GetAccountDS.AccountTransaction.Any() Then
                Dim row As AccountDS.AccountTransactionRow = TransactionRow
                ' Mirror of GetTransactionIdForLinkedClaim that picks the row that is not
                ' negative. For example, row 0 at -500 gives row 1's id. When row 0's amount is 0,
                ' neither test switches rows, so both properties return row 0's id.
                If _accountingType = AccountingTypeEnum.Transfer AndAlso GetAccountDS.AccountTransaction.Count > 1 Then
                    row = GetAccountDS.AccountTransaction(0)
                    If row.amount < 0 Then
                        row = GetAccountDS.AccountTransaction(1)
                    End If
                End If
                If row IsNot Nothing Then Return row.transaction_id
            End If
            Return TransactionId
        End Get
    End Property

    ''' <summary>
    ''' General entry point. cashDeskId becomes the preselected account and no rows are built here,
    ''' so Load fetches them by TransactionId or creates them when the id is empty.
    ''' </summary>
    Public Sub New(ByVal managerProcId As Guid, ByVal transactionGuid As Guid, ByVal cashDeskId As Guid, ByVal accountingType As AccountingTypeEnum, Optional ByVal copyMode As Boolean = False, Optional ByVal newRecordMode As Boolean = False, Optional ByVal multipleEntries As Boolean = False, Optional ByVal linkedToProcedure As Boolean = False, Optional ByVal creditorRegistry As CreditorRegistryDS = Nothing, Optional ByVal contactId As Guid = Nothing, Optional ByVal isAutoEnabled As Boolean = True, Optional ByRef bankCards As AccountDS = Nothing, Optional categoryName As String = Nothing, Optional ByVal sourceDocument As Guid = Nothing, Optional ByVal bankCard As Boolean = False)
        Me.New()
        Me._manProcId = managerProcId
        Me.TransactionId = transactionGuid
        Me._accountId = cashDeskId
        Me._accountingType = accountingType
        Me._accountCategoryCash = New BO.AccountCategoryCash()
        Me.IsCopy = copyMode
        Me.IsNewRecord = newRecordMode

        Me.AllowMultipleEntries = multipleEntries
        Me.IsLinkedToProcedure = linkedToProcedure
        Me._creditorRegistry = creditorRegistry
        Me._contactId = contactId
        Me._isAutoEnabled = isAutoEnabled
        Me.BankCardAccounts = bankCards
        Me._categoryName = categoryName
        Me.HasBankCard = bankCard
        Me.SourceDocumentId = sourceDocument
        ' Repeated in every overload: in ProPlus mode the project group of the procedure is loaded
        ' up front.
        If (Common.g_IsProPlus) Then
            _projectGroup = ProjectGroupController.Instance.GetByManProcId(Me._manProcId, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' открытие формы в  режиме создания записи в журнале регистрации операций
    ''' </summary>
    Public Sub New(ByVal managerProcId As Guid, ByVal transactionGuid As Guid, ByVal accountingType As AccountingTypeEnum, ByVal basingPrefilled As Boolean, Optional ByVal multipleEntries As Boolean = True, Optional ByVal claimRequired As Boolean = False, Optional ByVal claimCancelMode As Boolean = False, Optional ByVal claimHidden As Boolean = False, Optional ByVal creditorRegistry As CreditorRegistryDS = Nothing, Optional ByVal contactId As Guid = Nothing, Optional ByVal copyMode As Boolean = False, Optional ByVal bankCard As Boolean = False, Optional ByVal sourceDocument As Guid = Nothing)
        Me.New()
        Me._manProcId = managerProcId
        Me.TransactionId = transactionGuid
        Me._accountId = Guid.Empty
        Me._accountingType = accountingType
        Me._accountCategoryCash = New BO.AccountCategoryCash()
        Me.IsCopy = copyMode
        Me.IsNewRecord = False
        Me._isBasingPrefilled = basingPrefilled
        Me._isClaimRequired = claimRequired
        Me._isClaimCancelMode = claimCancelMode
        Me._isClaimHidden = claimHidden
        Me.AllowMultipleEntries = multipleEntries
        Me._creditorRegistry = creditorRegistry
        Me._contactId = contactId
        Me.HasBankCard = bankCard
        Me.SourceDocumentId = sourceDocument
        If (Common.g_IsProPlus) Then
            _projectGroup = ProjectGroupController.Instance.GetByManProcId(Me._manProcId, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' открытие формы в режиме подтверждения операции как дохода
    ''' </summary>
    Public Sub New(ByVal managerProcId As Guid, ByVal sourceTransaction As AccountDS.AccountTransactionRow, ByVal accountingType As AccountingTypeEnum, Optional ByVal copyMode As Boolean = False, Optional ByVal newRecordMode As Boolean = False, Optional ByVal linkedToProcedure As Boolean = False, Optional ByVal isAutoEnabled As Boolean = True, Optional ByVal sourceDocument As Guid = Nothing)
        Me.New()
        Me._manProcId = managerProcId
        Me._accountingType = accountingType
        Me._accountCategoryCash = New BO.AccountCategoryCash()
        Me.IsCopy = copyMode
        Me.IsNewRecord = newRecordMode

        'Добавление новой транзакции
        Me._accountData = New AccountDS
        Me.IsLinkedToProcedure = linkedToProcedure
        Me._isAutoEnabled = isAutoEnabled
        Me.SourceDocumentId = sourceDocument
        Dim newTransactionRow As AccountDS.AccountTransactionRow = BO.AccountTransactionBO.NewAccountTransactionRow(_accountData)
        newTransactionRow.transaction_type = CType(_accountingType, Integer)
        ' Date.Now.Date drops the time part, so both dates are today at midnight.
        newTransactionRow.transaction_date = Date.Now.Date
        newTransactionRow.payment_date = Date.Now.Date

        newTransactionRow.category = sourceTransaction.category
        ' Optional columns are copied only when set, because reading a null typed column throws.
        If Not sourceTransaction.Isaccount_idNull Then
            newTransactionRow.account_id = sourceTransaction.account_id
        End If

        Me.TransactionId = sourceTransaction.transaction_id
        ' Confirmation state is carried over only for income; other types keep the new row's
        ' default.
        If accountingType = AccountingTypeEnum.Income Then
            newTransactionRow.income_is_confirmed = sourceTransaction.income_is_confirmed
        End If


        newTransactionRow.payer = sourceTransaction.payer
        newTransactionRow.amount = sourceTransaction.amount

        newTransactionRow.notes = sourceTransaction.notes
        If Not sourceTransaction.Issale_item_idNull Then
            newTransactionRow.sale_item_id = sourceTransaction.sale_item_id
        End If
        If Not sourceTransaction.Issale_debtor_debt_idNull Then
            newTransactionRow.sale_debtor_debt_id = sourceTransaction.sale_debtor_debt_id
        End If
        ' The row is added only after all fields are set, so the table never holds a half-filled
        ' row.
        _accountData.AccountTransaction.AddAccountTransactionRow(newTransactionRow)

        If (Common.g_IsProPlus) Then
            _projectGroup = ProjectGroupController.Instance.GetByManProcId(Me._manProcId, Nothing)
        End If
    End Sub

    Public Sub New(ByVal managerProcId As Guid, ByVal accountTransaction As AccountDS, ByVal accountingType As AccountingTypeEnum, Optional ByVal copyMode As Boolean = False, Optional ByVal newRecordMode As Boolean = False, Optional ByVal linkedToProcedure As Boolean = False, Optional isAutoEnabled As Boolean = True, Optional ByVal sourceDocument As Guid = Nothing)
        Me.New()
        Me._manProcId = managerProcId
        Me._accountingType = accountingType
        Me._accountCategoryCash = New BO.AccountCategoryCash()
        Me.IsCopy = copyMode
        Me.IsNewRecord = newRecordMode
        ' The caller's dataset object itself is kept, so edits made by the form show up in the
        ' caller's AccountDS.
        _accountData = accountTransaction
        Me.IsLinkedToProcedure = linkedToProcedure
        Me._isAutoEnabled = isAutoEnabled
        Me.SourceDocumentId = sourceDocument
        If (Common.g_IsProPlus) Then
            _projectGroup = ProjectGroupController.Instance.GetByManProcId(Me._manProcId, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' открытие формы в режиме редактирования записи в журнале регистрации операций
    ''' </summary>
    Public Sub New(ByVal managerProcId As Guid, ByVal accountTransaction As AccountDS, Optional ByVal claimId As Guid = Nothing, Optional ByVal sourceDocument As Guid = Nothing, Optional ByVal multipleEntries As Boolean = False, Optional ByVal linkedToProcedure As Boolean = False, Optional ByVal creditorRegistry As CreditorRegistryDS = Nothing, Optional ByVal selectionList As List(Of SelectionInfo) = Nothing, Optional ByVal basingPrefilled As Boolean = False)
        Me.New()
        Dim firstRow As AccountDS.AccountTransactionRow = accountTransaction.AccountTransaction.First
        _accountData = accountTransaction
        _creditorRegistry = creditorRegistry
        Me._manProcId = managerProcId
        ' The claimId argument is stored as TransactionId: a non-empty value sends Load to the
        ' existing-record branch, and the default empty value sends it to creation.
        Me.TransactionId = claimId
        Me._accountId = If(firstRow.Isaccount_idNull, Guid.Empty, firstRow.account_id)
        Me._accountingType = CType(firstRow.transaction_type, AccountingTypeEnum)
        Me._accountCategoryCash = New BO.AccountCategoryCash()
        Me.AllowMultipleEntries = multipleEntries
        Me.IsLinkedToProcedure = linkedToProcedure
        ' True only when the column is set and true; a null value counts as False.
        Me._isAutoEnabled = Not firstRow.Isis_outcome_on_procedureNull AndAlso firstRow.is_outcome_on_procedure
        Me._categoryName = If(firstRow.IscategoryNull, String.Empty, firstRow.category)
        Me.SourceDocumentId = sourceDocument
        _isBasingPrefilled = basingPrefilled
        _selectionList = selectionList

        If Common.g_IsProPlus Then
            _projectGroup = ProjectGroupController.Instance.GetByManProcId(Me._manProcId, Nothing)
        End If
    End Sub

    Private Sub ScaleForDpi()
        Dim itemHeight As Integer
        Using g As Graphics = Me.CreateGraphics()
            ' The scale factor is the horizontal DPI over 96. For example, 144 DPI gives 1.5, so a
            ' 100x24 tab item becomes 150x36 and the form grows by the 12 pixel difference.
            Dim fontSizeK As Double = g.DpiX / 96.0F
            'Каждый юзер с экрана имеет свой scale. Здесь мы получаем его
            If fontSizeK = 0 Then Return
            Dim hOld As Integer = Me.tcProps.ItemSize.Height

            Me.tcProps.ItemSize = New Size(CInt(Me.tcProps.ItemSize.Width * fontSizeK), CInt(hOld * fontSizeK))

            Dim heightDelta As Double = (Me.tcProps.ItemSize.Height - hOld)
            Me.Height = CInt(Me.Height + heightDelta)
        End Using

        ' The target combo's height is read before DrawMode changes, so both combos keep that same
        ' item height once they are owner-drawn.
        itemHeight = cmbDebtorAccountTarget.ItemHeight
        cmbDebtorAccountSource.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        cmbDebtorAccountTarget.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        cmbDebtorAccountSource.ItemHeight = itemHeight
        cmbDebtorAccountTarget.ItemHeight = itemHeight
    End Sub

    Private Sub OnFormLoad(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Order matters: scaling and read-only settings come before any data is loaded, and the
        ' debtor accounts are fetched before the combos are filled.
        ScaleForDpi()
        ApplyReadOnlySettings()
        LoadAccounts()
        _debtorAccountDataSet = DeptorAccountBO.GetByManprocId(_manProcId)

        Dim windowsVersion As Integer = WinVersion.GetWindowsVersion()
        ' The account validators are shown only on Windows 10 or 11; the source validator is shown
        ' only for transfers.
        Dim isModernWindows As Boolean = (windowsVersion = 11 Or windowsVersion = 10)
        pvAccountTarget.Visible = isModernWindows
        If _accountingType = AccountingTypeEnum.Transfer Then pvAccountSource.Visible = isModernWindows

        ' Provisional; the final visibility of this button is decided further down by accounting
        ' type and AllowMultipleEntries.
        btnMoreAccountTransaction.Visible = AllowMultipleEntries

        FillAccountCombo(cmbAccountSource, _manProcId)
        FillAccountCombo(cmbAccountTarget, _manProcId)
        'заполнение данных формы при создании
        If Me.TransactionId = Guid.Empty Then
            ' Rows prebuilt by a constructor are kept, and new ones are created only when none
            ' exist.
            If _accountData Is Nothing OrElse Not _accountData.AccountTransaction.Any() Then
                CreateAccountTransactions(Nothing, Nothing)
            End If
            FillAccountComboBox(cmbDebtorAccountTarget, AccountTypeEnum.Undefined, True)
            FillAccountComboBox(cmbDebtorAccountSource, AccountTypeEnum.Undefined, True)
            If Settings.Instance.ASaveLog Then _accountSourceText = "Создана запись "
            ExcludeAccountComboItemsByDeptorAccountGroups(cmbAccountSource, _manProcId, AccountingGroupsEnum.NotDefined)
            ExcludeAccountComboItemsByDeptorAccountGroups(cmbAccountTarget, _manProcId, AccountingGroupsEnum.NotDefined)
        Else 'заполнение данных при редактировании или создании нового но на основе существующего 
            If _accountData Is Nothing OrElse Not _accountData.AccountTransaction.Any() Then

                ' No rows were passed in, so they are read from the database by TransactionId.
                _accountData = BO.AccountTransactionBO.GetById(Me.TransactionId, Nothing)
            End If
            If _accountData.AccountTransaction.Count > 0 Then
                ' The stored first row overrides the account and type given to the constructor.
                Me._accountId = If(_accountData.AccountTransaction(0).Isaccount_idNull, Guid.Empty, _accountData.AccountTransaction(0).account_id)
                Me._accountingType = CType(_accountData.AccountTransaction(0).transaction_type, AccountingTypeEnum)
            End If
            If Settings.Instance.ASaveLog Then _accountSourceText = "Изменена запись "
            If _accountData.AccountTransaction.Count > 0 AndAlso Not _accountData.AccountTransaction(0).Isaccount_idNull Then
                ' The group of the first row's account filters the target combo, and in a two-row
                ' transfer the second row's group filters the source combo. A null group becomes
                ' -1 before the cast to the enum.
                Dim accountDSAccount As AccountDS = BO.AccountBO.GetByIdWithoutOpenTransaction(_accountData.AccountTransaction(0).account_id, Nothing)
                Dim groupId As Integer
                If accountDSAccount.Account(0).Isaccount_groupNull Then
                    groupId = -1
                Else
                    groupId = accountDSAccount.Account(0).account_group
                End If
                ExcludeAccountComboItemsByDeptorAccountGroups(cmbAccountTarget, _manProcId, CType(groupId, AccountingGroupsEnum))
                If _accountData.AccountTransaction.Count > 1 Then
                    Dim accountDSAccount2 As AccountDS = BO.AccountBO.GetByIdWithoutOpenTransaction(_accountData.AccountTransaction(1).account_id, Nothing)
                    Dim groupId2 As Integer
                    If accountDSAccount2.Account(0).Isaccount_groupNull Then
                        groupId2 = -1
                    Else
                        groupId2 = accountDSAccount2.Account(0).account_group
                    End If
                    ExcludeAccountComboItemsByDeptorAccountGroups(cmbAccountSource, _manProcId, CType(groupId2, AccountingGroupsEnum))
                End If
            End If

            If _accountData?.AccountTransaction.Any() Then
                Dim accountTransactionRow = _accountData.AccountTransaction.First()
                ' The claim is loaded only when the row links a non-empty claim and no registry
                ' was supplied. Its whole history, up to Date.MaxValue, goes into the new
                ' registry.
                If Not accountTransactionRow.Iscur_claim_idNull AndAlso accountTransactionRow.cur_claim_id <> Guid.Empty AndAlso GetCreditorRegistryDS Is Nothing Then
                    _creditorRegistry = New CreditorRegistryDS
                    BO.CreditorClaimBO.GetById(accountTransactionRow.cur_claim_id, GetCreditorRegistryDS, Nothing, Nothing)
                    BO.CreditorClaimHistoryBO.GetListByClaimID(accountTransactionRow.cur_claim_id, Date.MaxValue, GetCreditorRegistryDS, Nothing)
                End If

            End If

        End If

        ' Merged into the copy before any edit, so GetOldClaimRow can compare against the loaded
        ' claim state.
        If _creditorRegistry IsNot Nothing Then _creditorRegistryCopy.Merge(_creditorRegistry)

        ' Appends a character and a space to the designer caption. The existing-record captions
        ' below keep this text; the new and copy captions replace it.
        Me.Text += Chr(151) & " "

        Select Case Me._accountingType
            Case AccountingTypeEnum.Income
                ' Existing records (non-empty id and not marked new) get the type name appended;
                ' otherwise a "new" caption is used. Copy mode then overrides both.
                Me.Text = IIf(Me.TransactionId <> Guid.Empty AndAlso Not IsNewRecord, Me.Text & "Доход", "Новый доход")
                If IsCopy Then
                    Me.Text = "Копирование дохода"
                End If
                If Settings.Instance.ASaveLog Then _accountTargetText = "Доход на счет: "
            Case AccountingTypeEnum.Outcome
                Me.Text = IIf(Me.TransactionId <> Guid.Empty AndAlso Not IsNewRecord, Me.Text & "Расход", "Новый расход")
                If IsCopy Then
                    Me.Text = "Копирование расхода"
                End If
                If Settings.Instance.ASaveLog Then _accountTargetText = "Расход со счета: "
            Case AccountingTypeEnum.Transfer
                Me.Text = IIf(Me.TransactionId <> Guid.Empty AndAlso Not IsNewRecord, Me.Text & "Перенос денежных средств", "Новый перенос денежных средств")
                If IsCopy Then
                    Me.Text = "Копирование переноса денежных средств"
                End If
                If Settings.Instance.ASaveLog Then _accountTargetText = "Перенос денежных средств: "
        End Select
        ' Loads the transaction into the controls before the presets below overwrite particular
        ' fields.
        LoadTransactionData()
        If _isBasingPrefilled OrElse _isClaimRequired OrElse _isClaimCancelMode OrElse _isClaimHidden Then
            ' Selects the last item whose name matches exactly; with no match, the selection is
            ' left as it was.
            For i As Integer = 0 To cmbAccountTarget.Items.Count - 1
                If DirectCast(cmbAccountTarget.Items(i), NameIdComboItem).Name.Equals("Собственные средства АУ") Then
                    cmbAccountTarget.SelectedIndex = i
                End If
            Next
            SetTabOrder()
            If _isBasingPrefilled Then
                tbDocType.Text = "чек Почты России"
                cmbCategory.SetTextAndResetFilter("Почтовые услуги")
                listDebit.SetValue("Отправка корреспонденции")
                tbSubcategory.Text = "Отправка корреспонденции"
                Me.Text = "Регистрация почтового чека"

                ' The contact is created first so the payer set next has a contact to refer to.
                If Not HasPostOfficeContact() Then
                    CreatePostContact()
                End If

                Dim payerName As String = "АКЦИОНЕРНОЕ ОБЩЕСТВО ""ПОЧТА РОССИИ"""
                SetPayer(payerName, "7724490000")

                If Not String.IsNullOrEmpty(_notesText) Then tbNotes.Text = _notesText
                ' A zero amount leaves the amount box as loaded.
                If Not _amountValue = 0 Then tbAmount.Text = Util.FormatCurrency(_amountValue)
            End If

            If _isClaimRequired Then
                tbDocType.Text = "Акт сдачи - приемки"
                cmbCategory.SetTextAndResetFilter("Расходы на опубликование сообщений в ЕФРСБ")
                listDebit.SetValue("Опубликование сведений")
                tbSubcategory.Text = "Опубликование сведений"
                Me.Text = "Регистрация расхода с ЕФРСБ"
                Dim deptor As DeptorDS.DeptorRow = DeptorBO.GetById(ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0).deptor_id).Deptor(0)
                ' The cost table is read at today's date, or at MaxSupportDate if that is earlier.
                ' For example, if support ended last month, last month's cost is used.
                Dim costDate As Date = If(WorkspaceState.MaxSupportDate < Date.Now, WorkspaceState.MaxSupportDate, Date.Now)
                Dim cost As GARTARO.Settings.Model.ElrolorPairCost = GARTARO.Settings.CommonSettings.AMASettings.ElrolorOutcomesCost.Item(costDate)
                ' Physical-person debtors get the person cost; all others get the company cost.
                ' With no cost entry for that date, the amount stays as loaded.
                If cost IsNot Nothing Then tbAmount.Text = If(DeptorBO.IsPhysical(deptor), cost.PersonCost, cost.CompanyCost)
                ' Passing False here and True in cancel mode picks which contact
                ' FindOrCreateContact looks up or creates.
                Dim contact = FindOrCreateContact(False)
                If contact IsNot Nothing Then _contactId = contact.contact_id
                FillPayerFromContact(contact)
            End If
            If _isClaimCancelMode Then
                cmbCategory.SetTextAndResetFilter("Расходы на опубликование сообщений в газетах")
                listDebit.SetValue("Опубликование сведений")
                tbSubcategory.Text = "Опубликование сведений"
                Me.Text = "Регистрация расхода с Коммерсанта"
                Dim contact = FindOrCreateContact(True)
                If contact IsNot Nothing Then _contactId = contact.contact_id
                FillPayerFromContact(contact)
            End If
            If _isClaimHidden Then
                For i As Integer = 0 To cmbAccountTarget.Items.Count - 1
                    If DirectCast(cmbAccountTarget.Items(i), NameIdComboItem).Name.Equals("Основной") Then
                        cmbAccountTarget.SelectedIndex = i
                    End If
                Next
                ' Fills the debtor-account combo with claims-repayment accounts and makes the
                ' debtor's own contact the payer.
                FillAccountComboBox(cmbDebtorAccountTarget, AccountTypeEnum.ClaimsRepayments, True)
                Dim contactRow = GetOrCreateDeptorContact()
                If contactRow IsNot Nothing Then _contactId = contactRow.contact_id
                FillPayerFromContact(contactRow)
                cbOutcomeOnProcedure.Checked = False
                cmbCurClaimsQueue.SelectedIndex = _claimsQueueIndex
                linkCalCulationOfAmount.Visible = True
                cmbCategory.SetTextAndResetFilter("Выплата прожиточного минимума")
                listDebit.SetValue("Выплата прожиточного минимума")
                tbSubcategory.Text = "Выплата прожиточного минимума"
                Dim procedureRow As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)
                BO.DeptorBO.GetById(procedureRow.deptor_id)
                Dim deptor As DeptorDS.DeptorRow = DeptorBO.GetById(procedureRow.deptor_id).Deptor(0)
                ' When both the support date and the trial date have passed, the amount is set to
                ' zero and a warning is shown. Otherwise the calculated living wage is used,
                ' unless the calculator returns an empty string.
                If (WorkspaceState.MaxSupportDate < Date.Now And WorkspaceState.MaxTrialDate < Date.Now) Then
                    lblWarningAboutActualData.Visible = True
                    tbAmount.Text = Util.FormatCurrency(0)
                Else
                    Dim livingWage As String = _amountCalculator.CalculateLivingWage(deptor)
                    If Not livingWage.Equals(String.Empty) Then
                        tbAmount.Text = livingWage
                    End If
                End If

            End If
            ' Focus goes to the transaction date after the presets.
            mtbTransactionDate.Select()
        End If

        If FormSettings.FormTransactionType = PaymentKind.IsBankFee Then
            SetTabOrder()
            For i As Integer = 0 To cmbAccountTarget.Items.Count - 1
                If DirectCast(cmbAccountTarget.Items(i), NameIdComboItem).Name.Equals("Основной") Then
                    cmbAccountTarget.SelectedIndex = i
                End If
            Next
            ' The bank contact of the debtor's main account becomes the payer. Any debtor account
            ' whose text contains that contact's last name is selected, and the last such match
            ' wins.
            Dim deptorAccounts As DeptorAccountDS = DeptorAccountBO.GetByManprocId(_manProcId)
            If deptorAccounts IsNot Nothing Then
                Dim mainAccount As DeptorAccountDS.DeptorAccountRow = deptorAccounts.DeptorAccount.Where(Function(accountRow) accountRow.account_type = AccountTypeEnum.Main).FirstOrDefault()
                If mainAccount IsNot Nothing AndAlso Not mainAccount.Isaccount_contact_idNull Then
                    Dim bankContact = BO.ContactBO.GetById(mainAccount.account_contact_id, Nothing, Nothing).Contact.FirstOrDefault()
                    If bankContact IsNot Nothing Then
                        FillPayerFromContact(bankContact)
                        For i As Integer = 0 To cmbDebtorAccountTarget.Items.Count - 1
                            If cmbDebtorAccountTarget.Items(i).ToString.Contains(bankContact.lastname) Then
                                cmbDebtorAccountTarget.SelectedIndex = i
                            End If
                        Next
                    End If
                End If
            End If
            cmbCategory.SetTextAndResetFilter("Услуги банка")
            listDebit.SetValue("Комиссия за операцию")
            tbSubcategory.Text = "Комиссия за операцию"
            ' The claims queue index is preset only for bank fees, just as the claim-hidden mode
            ' presets its own index.
            cmbCurClaimsQueue.SelectedIndex = _bankFeeQueueIndex
        End If

        ' Net effect: the button shows only for income, outcome or prefilled basing, and only when
        ' AllowMultipleEntries is set.
        btnMoreAccountTransaction.Visible = False
        If _accountingType = AccountingTypeEnum.Income Then
            btnMoreAccountTransaction.Visible = True
            btnMoreAccountTransaction.Text = "Сохранить и добавить ещё доход"
            cbIsConfirmed.Visible = True
            cbIsConfirmed.Text = "Доход подтвержден"
        End If

        If _accountingType = AccountingTypeEnum.Outcome Then
            btnMoreAccountTransaction.Visible = True
            btnMoreAccountTransaction.Text = "Сохранить и добавить ещё расход"
            cbIsConfirmed.Visible = True

        End If

        ' The document number and type boxes follow the confirmed checkbox as it stands after
        ' loading.
        tbDocNum.Enabled = cbIsConfirmed.Checked
        tbDocType.Enabled = cbIsConfirmed.Checked
        If _isBasingPrefilled Then
            btnMoreAccountTransaction.Visible = True
            btnMoreAccountTransaction.Text = "Сохранить и добавить ещё расход"

        End If
        If Not AllowMultipleEntries Then btnMoreAccountTransaction.Visible = False

        pvAccountTarget.ValidMessage = "Поле не может быть пустым"
        pvAccountSource.ValidMessage = "Поле не может быть пустым"
        ' OK starts enabled only when the loaded and preset values pass validation.
        btnOk.Enabled = ValidateForm()

        ''режим только просмотр 
        If Not FormSettings.FormSettingFlags.HasFlag(AccountSettingFlags.ReadOnlyForm) AndAlso AllowMultipleEntries Then btnMoreAccountTransaction.Enabled = btnOk.Enabled
        ' Applied after the presets, so a category given to the constructor wins over the preset
        ' category.
        If Not String.IsNullOrEmpty(_categoryName) Then cmbCategory.SetTextAndResetFilter(_categoryName)

        lblAdd.Image = IconList.GetImage("TAddElement.png")
        lblDelete.Image = IconList.GetImage("TDelete.png")
        lblPrintFile.Image = IconList.GetImage("TPrint.png")
        lblOpenAttachFolder.Image = IconList.GetImage("TOpenFolder.png")

        ' Cleared only after everything is loaded from the source, so saving a copy creates a new
        ' record.
        If IsCopy Then TransactionId = Guid.Empty ' при копировании новая запись
        ' Remembers the original amount of an edited record; copies and document-type-required
        ' forms keep _claimAmount unchanged.
        If Not IsCopy AndAlso Not IsDocumentTypeRequired AndAlso Not _accountData Is Nothing AndAlso _accountData.AccountTransaction.Any() Then _claimAmount = _accountData.AccountTransaction(0).amount

        If IsDocumentTypeRequired AndAlso Not _isBasingPrefilled Then
            ' Template used to build the basing text when a document type is required and no
            ' basing preset applies.
            _autoBasingInfo = "Тип_документа № Номер_документа Вид_расхода/Источник_поступления (Примечание)"
        End If
        SetConfirmedHelpTooltip()
        ' These run last because they read the transaction and claim state settled above.
        UpdateMortgagedPropertyPanel()
        LoadAttachedFiles()
    End Sub

End Class
End Namespace
