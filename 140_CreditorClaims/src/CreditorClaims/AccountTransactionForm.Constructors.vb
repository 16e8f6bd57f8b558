' Builds the dialog for entering or editing one cash transaction of a procedure: income, outcome
' or transfer. Five constructor overloads only store the procedure id, accounting type,
' transaction id or a prepared AccountDS, and mode flags in fields. The Load handler turns that
' state into a filled form. It scales for DPI and fills the account lists. It then either creates
' fresh rows (empty transaction id) or reads the stored transaction and its linked creditor claim,
' keeps a copy of the claim registry, sets the caption and loads the fields. Preset flags and the
' bank-fee form setting then overwrite category, payer, account and amount, and read-only
' properties expose the data and the transfer leg linked to a claim's history.
Imports OBVEVO.Common
Imports Common = OBVEVO.Common
Imports OBVEVO.UIBase
Imports OBVEVO.Data
Imports AMA.BankruptcyEstate
Imports GARTARO.Data.CS
Imports GARTARO.Data.CS.BankruptcyEstate.SelectionCollateralProperty
Imports GARTARO.Data.CS.Extensions
Imports GARTARO.Domain
Imports GARTARO.Data.BO.CS.SocialProtection
Imports DataUtils = OBVEVO.DataUtils

Namespace CreditorClaims

Partial Public Class AccountTransactionForm
    Inherits Form

    ' флаг означающий что нужно создать копию операции ДС, а не модифицировать существующую

    ' флаг, определяющий возможность создания записей о расходах АУ на почтовые отправления
    ' флаг, определяющий возможность создания записей о расходах АУ с ЕФРСБ
    ' флаг, определяющий возможность создания записей о расходах АУ на опубликование сведений в Коммерсанте
    ' флаг, определяющий возможность создания записей о выплате прожиточного минимума

    ' строка с текстом внесенных изменений в транзакцию

    Private ReadOnly Property TransactionRow As AccountDS.AccountTransactionRow
        Get
            ' Only the first transaction row is returned; a transfer's second row is reached by
            ' index, as in GetTransactionIdForLinkedClaim. Returns Nothing while
            ' AccountTransaction is empty.
            Return _accountData.AccountTransaction.FirstOrDefault()
        End Get
    End Property

    Private ReadOnly Property GetManProcRow As ManagerProcedureDS.ManagerProcedureRow
        Get
            ' Loaded on first use within the current _dbTransaction and cached afterwards, so
            ' later changes to the procedure are not seen here. Row 0 is taken, so the procedure
            ' is expected to exist.
            If (_managerProcedureRow Is Nothing) Then
                _managerProcedureRow = BO.ManagerProcedureBO.GetByManProcId(_manProcId, _dbTransaction).ManagerProcedure(0)
            End If
            Return _managerProcedureRow
        End Get
    End Property

    Public ReadOnly Property GetOldClaimRow As CreditorRegistryDS.CreditorClaimRow
        Get
            ' Reads the copy merged from _claimRegistry during Load, so it gives the claim as it
            ' was when the form opened, not as edited. Returns Nothing when that copy is absent or
            ' holds no claim rows.
            If (_claimRegistryTemp Is Nothing) Then Return Nothing
            Return _claimRegistryTemp.CreditorClaim.FirstOrDefault()
        End Get
    End Property

    ''' <summary>
    ''' The claim's history row written for this transaction.
    ''' </summary>
    Private Function MatchesLinkedOutcome(row As CreditorRegistryDS.CreditorClaimHistoryRow) As Boolean
        ' A null outcome_id never matches. Otherwise it is compared with the leg picked by
        ' GetTransactionIdForLinkedClaim, so for a transfer only the non-positive leg's id counts.
        Return Not row.Isoutcome_idNull AndAlso row.outcome_id = GetTransactionIdForLinkedClaim
    End Function

    Private Function MatchesLinkedClaim(row As CreditorRegistryDS.CreditorClaimRow) As Boolean
        ' Compares against the first transaction row only. That row must exist and its
        ' cur_claim_id must be set, because both are read without a check.
        Return row.claim_id = TransactionRow.cur_claim_id
    End Function

    ''' <summary>
    ''' A debt whose debitor is the payer, matched by name as the 1C bank import matches it.
    ''' </summary>
    Private Function MatchesDebtor(row As DeptorsDebtDS.DeptorsDebtRow) As Boolean
        ' Compares with tbPayer's text at the moment of the call, so it follows whatever the user
        ' has typed rather than the value loaded into the form.
        Return row.DebitorName = tbPayer.Text
    End Function

    Private Sub ResetClaimsSelection()
        ' Clears only the highlighted text in the combo box; the selected item and index stay as
        ' they are.
        cmbCurClaimsQueue.SelectionLength = 0
    End Sub

    Public ReadOnly Property GetSelectionList As List(Of SelectionInfo)
        Get
            ' The list instance passed to the last constructor overload; Nothing when the form was
            ' built by any other overload.
            Return _selectionList
        End Get
    End Property

    Public ReadOnly Property GetCreditorRegistryDS As CreditorRegistryDS
        Get
            ' Either the registry passed by the caller or the one Load creates and fills for a
            ' stored transaction with a linked claim. Edits land in this object, not in the copy
            ' behind GetOldClaimRow.
            Return _claimRegistry
        End Get
    End Property

    Public ReadOnly Property GetClaimRow As CreditorRegistryDS.CreditorClaimRow
        Get
            If (_claimRegistry Is Nothing) Then Return Nothing
            ' First claim row of the live registry, or Nothing when there is no registry or no
            ' row.
            Return _claimRegistry.CreditorClaim.FirstOrDefault()
        End Get
    End Property

    Public ReadOnly Property GetAccountDS As AccountDS
        Get
            ' The caller's AccountDS when a constructor supplied one; otherwise the set that Load
            ' reads or creates.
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
            ' For a transfer with at least two rows, row 0 is kept unless its amount is positive,
            ' in which case row 1 is used. For example, rows of +500 and −500 give row 1's id, and
            ' −500 and +500 give row 0's. Other types, or a single row, use the first row. With no
            ' rows at all, the constructor's _transactionId is returned.
            If GetAccountDS.AccountTransaction.Any Then
                Dim accTransRow As AccountDS.AccountTransactionRow = TransactionRow
                If _accountingType = DBCommon.AccountingTypeEnum.Transfer Then
                    If GetAccountDS.AccountTransaction.Count > 1 Then
                        accTransRow = GetAccountDS.AccountTransaction(0)
                        If accTransRow.amount > 0 Then accTransRow = GetAccountDS.AccountTransaction(1) 'перенос денег
                    End If
                End If
                If accTransRow IsNot Nothing Then Return accTransRow.transaction_id
            End If
            Return _transactionId
        End Get
    End Property

    Private ReadOnly Property GetTransactionIdForLinkedClaim2 As Guid
        Get
            ' Mirror of the property above: row 0 is kept unless its amount is negative. The same
            ' +500/−500 pair yields row 0's id here and row 1's there. The fallbacks are
            ' identical.
            If GetAccountDS.AccountTransaction.Any Then
                Dim accTransRow As AccountDS.AccountTransactionRow = TransactionRow
                If _accountingType = DBCommon.AccountingTypeEnum.Transfer Then
                    If GetAccountDS.AccountTransaction.Count > 1 Then
                        accTransRow = GetAccountDS.AccountTransaction(0)
                        If accTransRow.amount < 0 Then accTransRow = GetAccountDS.AccountTransaction(1) 'перенос денег
                    End If
                End If
                If accTransRow IsNot Nothing Then Return accTransRow.transaction_id
            End If
            Return _transactionId
        End Get
    End Property


    ''' <summary>
    ''' Вызов формы для создания новой и модифицирования существующей записи
    ''' </summary>
    Public Sub New(ByVal manProcId As Guid, ByVal transactionId As Guid, ByVal accountId As Guid, ByVal accountingType As DBCommon.AccountingTypeEnum, _
                  Optional ByVal isCopy As Boolean = False, Optional ByVal isNewRecord As Boolean = False, _
                  Optional ByVal canAddMore As Boolean = False, Optional ByVal hasOriginalTransaction As Boolean = False, Optional ByVal claimRegistry As CreditorRegistryDS = Nothing, Optional ByVal contactId As Guid = Nothing, Optional ByVal isAutoBasing As Boolean = True, _
                  Optional ByRef sourceAccountSet As AccountDS = Nothing, Optional ByVal categoryName As String = Nothing, Optional ByVal openedClaimId As Guid = Nothing, Optional ByVal isClosing As Boolean = False)
        ' Fields set here are only stored; nothing is read from the database until the Load
        ' handler, which takes all its decisions from them.
        Me.New()
        _manProcId = manProcId
        _transactionId = transactionId
        _accountId = accountId
        _accountingType = accountingType
        _accountCategoryCash = New BO.AccountCategoryCash()
        _isCopy = isCopy
        _isNewRecord = isNewRecord
        Me._canAddMore = canAddMore
        Me._hasOriginalTransaction = hasOriginalTransaction
        _claimRegistry = claimRegistry
        _contactId = contactId
        Me._isAutoBasing = isAutoBasing
        AccountSet = sourceAccountSet
        _categoryName = categoryName
        _isClosing = isClosing
        _openedClaimId = openedClaimId

        ' In the enterprise build the procedure's project group is looked up once at construction;
        ' every overload repeats this step.
        If Common.g_IsEnterprise Then
            Me._projectGroup = UserPermission.ProjectGroupController.Instance.GetByManProcId(_manProcId)
        End If
    End Sub

    Public Sub New(ByVal manProcId As Guid, ByVal transactionId As Guid, ByVal accountingType As DBCommon.AccountingTypeEnum, ByVal is_post_receipt As Boolean, _
                    Optional ByVal canAddMore As Boolean = True, Optional ByVal is_efrsb_receipt As Boolean = False, Optional ByVal is_commersant_receipt As Boolean = False, _
                    Optional ByVal is_living_wage_payment As Boolean = False, Optional ByVal claimRegistry As CreditorRegistryDS = Nothing, Optional ByVal contactId As Guid = Nothing, _
                    Optional ByVal isCopy As Boolean = False, Optional ByVal isClosing As Boolean = False, Optional ByVal openedClaimId As Guid = Nothing)
        Me.New()
        _manProcId = manProcId
        _transactionId = transactionId
        ' Nothing assigns Guid.Empty. Unlike the first overload, canAddMore defaults to True here
        ' and _isNewRecord is always False.
        _accountId = Nothing
        _accountingType = accountingType
        _accountCategoryCash = New BO.AccountCategoryCash()
        _isCopy = isCopy
        _isNewRecord = False
        ' The preset arguments are stored in these fields. Load reads _basingHintShown for the
        ' is_post_receipt preset, _hasDebitFlagC for is_efrsb_receipt, _hasDebitFlagD for
        ' is_commersant_receipt and _isAmountEdited for the living-wage preset.
        _basingHintShown = is_post_receipt
        _hasDebitFlagC = is_efrsb_receipt
        _hasDebitFlagD = is_commersant_receipt
        _isAmountEdited = is_living_wage_payment
        _canAddMore = canAddMore
        _claimRegistry = claimRegistry
        _contactId = contactId
        _isClosing = isClosing
        _openedClaimId = openedClaimId

        If Common.g_IsEnterprise Then
            Me._projectGroup = UserPermission.ProjectGroupController.Instance.GetByManProcId(_manProcId)
        End If
    End Sub

    Public Sub New(ByVal manProcId As Guid, ByVal transactRow As AccountDS.AccountTransactionRow, ByVal accountingType As DBCommon.AccountingTypeEnum, _
                  Optional ByVal isCopy As Boolean = False, Optional ByVal isNewRecord As Boolean = False, Optional ByVal hasOriginalTransaction As Boolean = False, Optional ByVal isAutoBasing As Boolean = True, Optional ByVal openedClaimId As Guid = Nothing)
        Me.New()

        _manProcId = manProcId
        _accountingType = accountingType
        _accountCategoryCash = New BO.AccountCategoryCash()
        _isCopy = isCopy
        _isNewRecord = isNewRecord
        ' A new AccountDS is built, so the caller's row and its table are not changed; only the
        ' fields below are carried over.
        _accountData = New AccountDS

        Me._hasOriginalTransaction = hasOriginalTransaction
        Me._isAutoBasing = isAutoBasing
        _openedClaimId = openedClaimId

        ' добавляем запись о транзакции
        Dim tranRow As AccountDS.AccountTransactionRow = BO.AccountTransactionBO.NewAccountTransactionRow(_accountData)
        tranRow.transaction_type = _accountingType
        ' Both dates are set to today, not copied from the source; .Date drops the time part.
        tranRow.transaction_date = System.DateTime.Now.Date
        tranRow.payment_date = System.DateTime.Now.Date
        tranRow.category = transactRow.category
        ' Nullable columns are copied only when set, because reading a null typed column throws.
        ' Unset columns keep whatever NewAccountTransactionRow gave them.
        If Not transactRow.Isaccount_idNull Then tranRow.account_id = transactRow.account_id
        ' The source row's id becomes _transactionId. Load therefore takes the stored-transaction
        ' branch, but does not reload from the database because _accountData already holds a row.
        _transactionId = transactRow.transaction_id
        ' The confirmation flag is carried over only for income; other types keep the new row's
        ' default.
        If accountingType = DBCommon.AccountingTypeEnum.Income Then tranRow.income_is_confirmed = transactRow.income_is_confirmed
        tranRow.payer = transactRow.payer
        tranRow.amount = transactRow.amount
        tranRow.notes = transactRow.notes
        If Not transactRow.Issale_item_idNull Then tranRow.sale_item_id = transactRow.sale_item_id
        If Not transactRow.Issale_debtor_debt_idNull Then tranRow.sale_debtor_debt_id = transactRow.sale_debtor_debt_id
        _accountData.AccountTransaction.AddAccountTransactionRow(tranRow)
        If Common.g_IsEnterprise Then
            Me._projectGroup = UserPermission.ProjectGroupController.Instance.GetByManProcId(_manProcId)
        End If
    End Sub

    Public Sub New(ByVal manProcId As Guid, ByVal accountData As AccountDS, ByVal accountingType As DBCommon.AccountingTypeEnum, _
                  Optional ByVal isCopy As Boolean = False, Optional ByVal isNewRecord As Boolean = False, Optional ByVal hasOriginalTransaction As Boolean = False, Optional ByVal isAutoBasing As Boolean = True, Optional ByVal openedClaimId As Guid = Nothing)
        Me.New()
        _manProcId = manProcId
        _accountingType = accountingType
        _accountCategoryCash = New BO.AccountCategoryCash()
        _isCopy = isCopy
        _isNewRecord = isNewRecord
        ' The caller's set is used as passed. _transactionId stays Guid.Empty, so Load treats the
        ' form as new, but because rows exist it does not call CreateAccountTransactionRows.
        _accountData = accountData
        Me._hasOriginalTransaction = hasOriginalTransaction
        Me._isAutoBasing = isAutoBasing
        _openedClaimId = openedClaimId
        If Common.g_IsEnterprise Then
            Me._projectGroup = UserPermission.ProjectGroupController.Instance.GetByManProcId(_manProcId)
        End If
    End Sub

    Public Sub New(ByVal manProcId As Guid, ByVal _acc_ds As AccountDS, Optional ByVal transactionId As Guid = Nothing, Optional ByVal openedClaimId As Guid = Nothing, _
                   Optional ByVal canAddMore As Boolean = False, Optional ByVal hasOriginalTransaction As Boolean = False, _
                   Optional ByVal claimRegistry As CreditorRegistryDS = Nothing, Optional ByVal _selectionData As List(Of SelectionInfo) = Nothing, _
                   Optional ByVal flagIsConfirmed As Boolean = False)
        Me.New()

        ' First throws when the set holds no transaction rows, so callers must pass at least one.
        Dim _transaction_row As AccountDS.AccountTransactionRow = _acc_ds.AccountTransaction.First()

        _accountData = _acc_ds

        _claimRegistry = claimRegistry
        _manProcId = manProcId
        ' The id comes from the argument, not the row, and defaults to Guid.Empty, which sends
        ' Load down the new-transaction branch.
        _transactionId = transactionId
        _accountId = If(_transaction_row.Isaccount_idNull, Guid.Empty, _transaction_row.account_id)
        ' The accounting type is taken from the row rather than from an argument.
        _accountingType = _transaction_row.transaction_type
        _accountCategoryCash = New BO.AccountCategoryCash()

        _canAddMore = canAddMore
        _hasOriginalTransaction = hasOriginalTransaction
        ' Auto-basing is on only when is_outcome_on_procedure is set and True; a null column
        ' counts as False.
        _isAutoBasing = (Not _transaction_row.Isis_outcome_on_procedureNull AndAlso _transaction_row.is_outcome_on_procedure)
        _categoryName = If(_transaction_row.IscategoryNull(), String.Empty, _transaction_row.category)
        _openedClaimId = openedClaimId
        ' In this overload the confirmation argument is stored in _basingHintShown, the field that
        ' Load treats as the post-receipt preset flag.
        _basingHintShown = flagIsConfirmed
        _selectionList = _selectionData

        If Common.g_IsEnterprise Then
            Me._projectGroup = UserPermission.ProjectGroupController.Instance.GetByManProcId(_manProcId)
        End If
    End Sub

    Private Sub ApplyDpiScaling()
        Dim intInitialHeight As Integer

        Using gfxScreen As Graphics = Me.CreateGraphics()
            ' The factor is measured against the 96-DPI baseline. At 120 DPI it is 1.25, so a tab
            ' item of 100×24 becomes 125×30.
            Dim sngScaleFactorX As Double = gfxScreen.DpiX / 96.0F
            ' A zero DPI reading leaves the layout unscaled and also skips the combo setup at the
            ' end of this method.
            If sngScaleFactorX = 0 Then Exit Sub
            ' for 'Normal DPI' = 1.00, 'Large DPI' = 1.25

            ' Подстраиваем шырину и высоту элементов управления под высоту шрифта.    
            Dim nHeight As Integer = tcProps.ItemSize.Height
            tcProps.ItemSize = New Size(tcProps.ItemSize.Width * sngScaleFactorX, nHeight * sngScaleFactorX)
            ' Only the growth of the tab headers is added to the form height, so the pages keep
            ' their size. For example, 24 growing to 30 adds 6 pixels.
            Dim nDeltaHeight As Double = tcProps.ItemSize.Height - nHeight

            Me.Height += nDeltaHeight

        End Using

        ' The target combo's item height is read before DrawMode changes and is then written to
        ' both combos, so they share that one height.
        intInitialHeight = cmbDebtorAccountTarget.ItemHeight

        cmbDebtorAccountSource.DrawMode = DrawMode.OwnerDrawFixed
        cmbDebtorAccountTarget.DrawMode = DrawMode.OwnerDrawFixed

        cmbDebtorAccountSource.ItemHeight = intInitialHeight
        cmbDebtorAccountTarget.ItemHeight = intInitialHeight
    End Sub

    ''' <summary>
    ''' Order matters in this handler. Accounts and combos are filled before LoadTransactionFields.
    ''' The presets then overwrite loaded values. For a copy, _transactionId is cleared only at the
    ''' end, after the title and loading have used the original id.
    ''' </summary>
    Private Sub InitializeForm(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' scale
        ApplyDpiScaling()
        ApplyFormSettingFlags()
        LoadAccounts()

        _debtorAccountData = BO.DeptorAccountBO.GetByManprocId(_manProcId)

        Dim os_version As Integer = WinVersion.GetWindowsVersion()
        ' The two validator controls are shown only when the reported Windows version is 10 or 11.
        ' The source one is touched only for transfers and otherwise keeps its designer setting.
        Dim view_trfmt As Boolean = os_version = 11 Or os_version = 10


        pvAccountTarget.Visible = view_trfmt
        If _accountingType = DBCommon.AccountingTypeEnum.Transfer Then
            pvAccountSource.Visible = view_trfmt
        End If
        btnMoreAccountTransaction.Visible = _canAddMore

        DataUtils.FillAccountCombo(cmbAccountSource, _manProcId)
        DataUtils.FillAccountCombo(cmbAccountTarget, _manProcId)

        ' Новая транзакция
        If _transactionId = Guid.Empty Then
            ' A new form creates its own rows only when no caller supplied any; both template rows
            ' passed are Nothing.
            If _accountData Is Nothing OrElse Not _accountData.AccountTransaction.Any Then
                CreateAccountTransactionRows(CType(Nothing, AccountDS.AccountTransactionRow), CType(Nothing, AccountDS.AccountTransactionRow))
            End If

            ' New transactions list every debtor account type in both combos; the living-wage
            ' preset later rebinds the target combo to main accounts only.
            BindAccountComboBox(cmbDebtorAccountTarget, DBCommon.AccountTypeEnum.All, True)
            BindAccountComboBox(cmbDebtorAccountSource, DBCommon.AccountTypeEnum.All, True)

            If Settings.Instance.ASaveLog Then _logMessagePrefix = "Создана запись "
            ' A new transaction filters both combos by the NotDefined group; an edited one filters
            ' by the groups of its own accounts.
            DataUtils.ExcludeAccountComboItemsByDeptorAccountGroups(cmbAccountSource, _manProcId, AccountingGroupsEnum.NotDefined)
            DataUtils.ExcludeAccountComboItemsByDeptorAccountGroups(cmbAccountTarget, _manProcId, AccountingGroupsEnum.NotDefined)
        Else                ' изменение проведенной транзакции
            If _accountData Is Nothing OrElse Not _accountData.AccountTransaction.Any Then
                ' When the stored transaction was not passed in, it is loaded by id without a
                ' database transaction.
                _accountData = BO.AccountTransactionBO.GetById(_transactionId, Nothing)
            End If

            ' запоминаем старые значения
            If _accountData.AccountTransaction.Count > 0 Then
                ' The stored row's account and type override what the constructor received.
                _accountId = If(_accountData.AccountTransaction(0).Isaccount_idNull, Guid.Empty, _accountData.AccountTransaction(0).account_id)
                _accountingType = _accountData.AccountTransaction(0).transaction_type
            End If

            If Settings.Instance.ASaveLog Then _logMessagePrefix = "Изменена запись "

            If _accountData.AccountTransaction.Count > 0 AndAlso Not _accountData.AccountTransaction(0).Isaccount_idNull Then
                Dim acc_ds As AccountDS = BO.AccountBO.GetByIdWithoutOpenTransaction(_accountData.AccountTransaction(0).account_id, Nothing)
                ' A missing account group becomes −1 before the cast. Row 0's account filters the
                ' target combo, and for a two-row transfer row 1's account filters the source
                ' combo.
                Dim groupID As Integer = If(acc_ds.Account(0).Isaccount_groupNull, -1, CInt(acc_ds.Account(0).account_group))
                DataUtils.ExcludeAccountComboItemsByDeptorAccountGroups(cmbAccountTarget, _manProcId, CType(groupID, AccountingGroupsEnum))

                If _accountData.AccountTransaction.Count > 1 Then
                    acc_ds = BO.AccountBO.GetByIdWithoutOpenTransaction(_accountData.AccountTransaction(1).account_id, Nothing)
                    groupID = If(acc_ds.Account(0).Isaccount_groupNull, -1, CInt(acc_ds.Account(0).account_group))
                    DataUtils.ExcludeAccountComboItemsByDeptorAccountGroups(cmbAccountSource, _manProcId, CType(groupID, AccountingGroupsEnum))
                End If
            End If

            ' инициализация объекта для обеспечения связи с реестром требований кред-в и транзакцией
            If _accountData?.AccountTransaction.Any Then
                Dim rowtmp As AccountDS.AccountTransactionRow = _accountData.AccountTransaction.First
                ' Claim data is fetched only for a non-empty cur_claim_id and only when the caller
                ' passed no registry, so a passed registry is not refreshed here.
                If Not rowtmp.Iscur_claim_idNull AndAlso rowtmp.cur_claim_id <> Guid.Empty Then
                    If GetCreditorRegistryDS Is Nothing Then
                        _claimRegistry = New CreditorRegistryDS
                        ' GetCreditorRegistryDS returns _claimRegistry, so both calls fill the set
                        ' just created. DateTime.MaxValue as the cutoff takes the whole history.
                        BO.CreditorClaimBO.GetById(rowtmp.cur_claim_id, GetCreditorRegistryDS, Nothing)
                        BO.CreditorClaimHistoryBO.GetListByClaimID(rowtmp.cur_claim_id, DateTime.MaxValue, GetCreditorRegistryDS, Nothing)
                    End If
                End If
            End If
        End If

        ' Merge copies the rows into the kept copy, so later edits to _claimRegistry leave
        ' GetOldClaimRow returning the values as loaded.
        If _claimRegistry IsNot Nothing Then _claimRegistryTemp.Merge(_claimRegistry)

        ' A separator character and a space are appended to the designer caption. Only stored,
        ' non-new records keep this prefix; the other captions below replace it entirely.
        Me.Text = Me.Text & Chr(151) & " "

        Select Case _accountingType
            Case DBCommon.AccountingTypeEnum.Income
                ' The "new" wording is used when the id is empty or _isNewRecord is set. A copy
                ' then replaces either caption.
                Me.Text = IIf(_transactionId <> Guid.Empty AndAlso Not _isNewRecord, Me.Text + "Доход", "Новый доход")
                If _isCopy Then Me.Text = "Копирование дохода"
                ' Log prefixes are set only when logging is switched on in settings.
                If Settings.Instance.ASaveLog Then _logDetailPrefix = "Доход на счет: "
            Case DBCommon.AccountingTypeEnum.Outcome
                Me.Text = IIf(_transactionId <> Guid.Empty AndAlso Not _isNewRecord, Me.Text + "Расход", "Новый расход")
                If _isCopy Then Me.Text = "Копирование расхода"
                If Settings.Instance.ASaveLog Then _logDetailPrefix = "Расход со счета: "
            Case DBCommon.AccountingTypeEnum.Transfer
                Me.Text = IIf(_transactionId <> Guid.Empty AndAlso Not _isNewRecord, Me.Text + "Перенос денежных средств", "Новый перенос денежных средств")
                If _isCopy Then Me.Text = "Копирование переноса денежных средств"
                If Settings.Instance.ASaveLog Then _logDetailPrefix = "Перенос денежных средств: "
        End Select

        ' Runs after the combos and title are ready. The preset blocks that follow overwrite what
        ' it loaded.
        LoadTransactionFields()

        ' Any preset flag first selects the target account by name. The loop does not stop at a
        ' match, so the last matching item wins; with no match, the loaded selection stays. The
        ' flags are then checked one after another, so if several were set, the later block's
        ' payer and category would win.
        If _basingHintShown OrElse _hasDebitFlagC OrElse _hasDebitFlagD OrElse _isAmountEdited Then
            For i As Integer = 0 To cmbAccountTarget.Items.Count - 1
                If DirectCast(cmbAccountTarget.Items(i), DataUtils.NameIdComboItem).Name.Equals("Собственные средства АУ") Then cmbAccountTarget.SelectedIndex = i
            Next
            SetTabOrder()

            ' Outcome on post receipt creating forms only
            If _basingHintShown = True Then
                tbDocType.Text = "чек Почты России"
                cmbCategory.SetTextAndResetFilter("Почтовые услуги")
                listDebit.SetValue("Отправка корреспонденции")
                tbSubcategory.Text = "Отправка корреспонденции"
                Me.Text = "Регистрация почтового чека"
                ' The contact is made to exist before the payer name is written.
                If Not CheckPostOfficeContact() Then CreatePostContactFromAnalytics()
                Dim post_acc_name As String = "АКЦИОНЕРНОЕ ОБЩЕСТВО ""ПОЧТА РОССИИ"""
                tbPayer.Text = post_acc_name
                ' _notesText and _amountValue are applied only when set; a zero amount leaves the
                ' loaded amount in place.
                If Not String.IsNullOrEmpty(_notesText) Then tbNotes.Text = _notesText
                If _amountValue <> 0 Then tbAmount.Text = Util.FormatCurrency(_amountValue)
            End If

            ' Outcome on ELROLOR review creating forms only
            If _hasDebitFlagC = True Then
                tbDocType.Text = "Акт сдачи - приемки"
                cmbCategory.SetTextAndResetFilter("Расходы на опубликование сообщений в ЕФРСБ")
                listDebit.SetValue("Опубликование сведений")
                tbSubcategory.Text = "Опубликование сведений"
                Me.Text = "Регистрация расхода с ЕФРСБ"

                Dim md As ManagerProcedureDS = BO.ManagerProcedureBO.GetByManProcId(_manProcId)
                Dim deptorData As DeptorDS = BO.DeptorBO.GetById(md.ManagerProcedure(0).deptor_id)
                Dim deptorRow As DeptorDS.DeptorRow = deptorData.Deptor(0)

                ' Tariffs are looked up at the earlier of today and the support end date. When
                ' support ended before today, the rate in force at that end date is used.
                Dim pastOrTodayDate As Date = If(Date.Compare(WorkspaceState.MaxSupportDate, Date.Now) < 0, WorkspaceState.MaxSupportDate, Date.Now)
                ' кастомные тарифы
                Dim pairCost As GARTARO.Settings.Model.ElrolorPairCost = DirectCast(GARTARO.Settings.CommonSettings.AMASettings, GARTARO.Settings.Interfaces.IAMAPSettings).ElrolorOutcomesCost.Item(pastOrTodayDate)
                If pairCost IsNot Nothing Then
                    ' The person or company rate is chosen by the debtor's kind. It is written
                    ' with CStr rather than Util.FormatCurrency, unlike the post preset's amount.
                    tbAmount.Text = CStr(If(BO.DeptorBO.IsPhysical(deptorRow), pairCost.PersonCost, pairCost.CompanyCost))
                End If

                Dim post_acc_name As String = ResolveContragentName(False)
                tbPayer.Text = post_acc_name
            End If

            ' Outcome on Commersant publishing creating forms only
            If _hasDebitFlagD = True Then
                cmbCategory.SetTextAndResetFilter("Расходы на опубликование сообщений в газетах")
                listDebit.SetValue("Опубликование сведений")
                tbSubcategory.Text = "Опубликование сведений"
                Me.Text = "Регистрация расхода с Коммерсанта"

                Dim post_acc_name As String = ResolveContragentName(True)
                tbPayer.Text = post_acc_name
            End If

            ' Outcome (living wage payment) subform creating forms only
            If _isAmountEdited = True Then
                ' Selects the main target account, replacing the own-funds choice made at the top
                ' of the preset block.
                For i As Integer = 0 To cmbAccountTarget.Items.Count - 1
                    If DirectCast(cmbAccountTarget.Items(i), DataUtils.NameIdComboItem).Name.Equals("Основной") Then
                        cmbAccountTarget.SelectedIndex = i
                    End If
                Next
                ' Target debtor accounts are narrowed to main accounts only.
                BindAccountComboBox(cmbDebtorAccountTarget, DBCommon.AccountTypeEnum.Main, True)

                tbPayer.Text = GetOrCreateDeptorContactName(True)

                cbOutcomeOnProcedure.Checked = False

                ' _claimsQueueIndex must be −1 or a valid item index, because setting
                ' SelectedIndex outside that range throws.
                cmbCurClaimsQueue.SelectedIndex = _claimsQueueIndex
                linkCalCulationOfAmount.Visible = True
                cmbCategory.SetTextAndResetFilter("Выплата прожиточного минимума")
                listDebit.SetValue("Выплата прожиточного минимума")
                tbSubcategory.Text = "Выплата прожиточного минимума"

                Dim managerProcedureRow As ManagerProcedureDS.ManagerProcedureRow = BO.ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)

                BO.DeptorBO.GetById(managerProcedureRow.deptor_id)
                Dim deptorRow As DeptorDS.DeptorRow = BO.DeptorBO.GetById(managerProcedureRow.deptor_id).Deptor(0)

                ' A zero amount and the warning appear only when both the support and trial dates
                ' are in the past. If either is today or later, the calculator runs, and an empty
                ' result leaves the amount box unchanged.
                If Not (Date.Compare(WorkspaceState.MaxSupportDate, Date.Now) >= 0 Or Date.Compare(WorkspaceState.MaxTrialDate, Date.Now) >= 0) Then
                    lblWarningAboutActualData.Visible = True
                    tbAmount.Text = Util.FormatCurrency(0D)
                Else
                    Dim AmountStr As String = _amountCalculator.CalculateLivingWage(deptorRow)
                    If Not AmountStr.Equals(String.Empty) Then
                        tbAmount.Text = AmountStr
                    End If
                End If
            End If
            ' Focus goes to the date box so the preset form opens ready for date entry.
            mtbTransactionDate.Select()
        End If

        ' Bank-fee mode comes from FormSettings, not from a constructor flag, and runs even when a
        ' preset above already ran.
        If FormSettings.FormTransactionType = TransactionFlags.IsBankFee Then
            SetTabOrder()

            For i As Integer = 0 To cmbAccountTarget.Items.Count - 1
                If DirectCast(cmbAccountTarget.Items(i), DataUtils.NameIdComboItem).Name.Equals("Основной") Then
                    cmbAccountTarget.SelectedIndex = i
                End If
            Next
            Dim deptorAccounts As DeptorAccountDS = BO.DeptorAccountBO.GetByManprocId(_manProcId)
            If Not deptorAccounts Is Nothing Then
                ' Only the first row whose owner type is the debtor and whose account_is_main is
                ' set is used.
                Dim mainAccountRow As DeptorAccountDS.DeptorAccountRow = deptorAccounts.DeptorAccount _
                    .Where(Function(x) x.object_type = DBCommon.AccountOwnerObjectType_Deptor AndAlso
                    x.account_is_main = True) _
                    .FirstOrDefault
                If Not mainAccountRow Is Nothing AndAlso
                    Not mainAccountRow.Isaccount_contact_idNull Then
                    Dim contactRow As ContactDS.ContactRow = _
                        BO.ContactBO.GetById(mainAccountRow.account_contact_id, Nothing).Contact.FirstOrDefault
                    If Not contactRow Is Nothing Then
                        tbPayer.Text = contactRow.lastname
                        For i As Integer = 0 To cmbDebtorAccountTarget.Items.Count - 1
                            ' Matches by substring of the last name. Every match reassigns the
                            ' selection, so the last matching item stays selected.
                            If cmbDebtorAccountTarget.Items.Item(i).ToString.Contains(contactRow.lastname) Then
                                cmbDebtorAccountTarget.SelectedIndex = i
                            End If
                        Next
                    End If
                End If
            End If

            ' задаем категорию и статью расхода на комиссию за операцию
            cmbCategory.SetTextAndResetFilter("Услуги банка")
            listDebit.SetValue("Комиссия за операцию")
            tbSubcategory.Text = "Комиссия за операцию"
            ' _bankFeeQueueIndex must also be within the combo's index range.
            cmbCurClaimsQueue.SelectedIndex = _bankFeeQueueIndex
        End If

        ' The add-more button's visibility is rebuilt from here: hidden, shown for income and
        ' outcome, forced on for the post preset, and finally hidden whenever _canAddMore is
        ' False, which overrides every earlier case. Transfers never show it.
        btnMoreAccountTransaction.Visible = False
        If _accountingType = DBCommon.AccountingTypeEnum.Income Then
            btnMoreAccountTransaction.Visible = True
            btnMoreAccountTransaction.Text = "Сохранить и добавить ещё доход"

            cbIsConfirmed.Visible = True
            ' Only income relabels the checkbox; outcome shows it with its designer text.
            cbIsConfirmed.Text = "Доход подтвержден"
        End If
        If _accountingType = DBCommon.AccountingTypeEnum.Outcome Then
            btnMoreAccountTransaction.Visible = True
            btnMoreAccountTransaction.Text = "Сохранить и добавить ещё расход"
            cbIsConfirmed.Visible = True
        End If

        ' Document number and type start enabled only when the loaded transaction is marked
        ' confirmed.
        tbDocNum.Enabled = cbIsConfirmed.Checked
        tbDocType.Enabled = cbIsConfirmed.Checked

        If _basingHintShown Then
            btnMoreAccountTransaction.Visible = True
            btnMoreAccountTransaction.Text = "Сохранить и добавить ещё расход"
        End If
        If Not _canAddMore Then btnMoreAccountTransaction.Visible = False

        Me.pvAccountTarget.ValidMessage = "Поле не может быть пустым"
        Me.pvAccountSource.ValidMessage = "Поле не может быть пустым"

        ' проверка валидности                
        btnOk.Enabled = ValidateTransaction()

        ' In a read-only form the add-more button's enabled state is not tied to the OK button.
        If (Not FormSettings.FormSettingFlags.HasFlag(FieldOptions.ReadOnlyForm)) Then
            If _canAddMore Then btnMoreAccountTransaction.Enabled = btnOk.Enabled
        End If

        ' Runs after every preset and the bank-fee block, so a category name given by the caller
        ' wins over their categories.
        If Not String.IsNullOrEmpty(_categoryName) Then cmbCategory.SetTextAndResetFilter(_categoryName)

        lblAdd.Image = IconList.GetImage("TAddElement.png")
        lblDelete.Image = IconList.GetImage("TDelete.png")
        lblPrintFile.Image = IconList.GetImage("TPrint.png")
        lblOpenAttachFolder.Image = IconList.GetImage("TOpenFolder.png")

        If _isCopy Then _transactionId = Guid.Empty    ' сбрасываем транзакцию, чтобы при сохранении добавилась операция, а не исправилась
        ' при изменении типа транзакции
        If Not _isCopy AndAlso Not _dialogSuppressed Then
            ' Only row 0's amount is kept. Copies and forms with _dialogSuppressed set leave
            ' _calculatedAmount unchanged.
            If Not _accountData Is Nothing AndAlso _accountData.AccountTransaction.Any Then _calculatedAmount = _accountData.AccountTransaction(0).amount
        End If

        If _dialogSuppressed AndAlso Not _basingHintShown Then
            _autoPaymentBasing = "Тип_документа № Номер_документа Вид_расхода/Источник_поступления (Примечание)"  ' указываем невозможные зн-я в р/с компании, чтобы был не лог о пустых полях
        End If

        ' The tooltip, the collateral section and the attachments are refreshed last, once the
        ' fields and flags hold their final values.
        UpdateConfirmedHelpTooltip()
        UpdateMortgagedPropertySection()

        LoadAttachedFiles()

    End Sub

End Class

End Namespace
