' Prepares the creditor claim editing form. Each constructor records the claim id, the procedure
' id (kept in _creditorId), and optionally the queue, a caller-supplied data set, and copy or view
' flags. InitializeClaim then creates or loads the single claim row with its account and
' collateral data, and ConfigureControls copies that row into the controls; ConfigureControls
' reads GetClaimRow, so it relies on InitializeClaim having added or loaded a row first. Snapshots
' taken at load time (_creditorRegistry2, _accountDataCopy, _initialSelection) let
' HasUnsavedChanges and ShowChangeSummary compare edits with the loaded state. CollectClaimChanges
' and AppendClaimLog build a text in _claimDate and write it to the log only when _hasChanges is
' set.
Imports System.Text
Imports OBVEVO.Data
Imports OBVEVO.Common
Imports OBVEVO.UIBase
Imports OBVEVO.Domain.Declension
Imports GARTARO.Domain
Imports GARTARO.Data.CS.BankruptcyEstate.SelectionCollateralProperty
Imports GARTARO.Data.CS.ItemListCreditorClaim.Controllers

Namespace CreditorClaims
Partial Public Class ClaimEditForm
    Inherits Form
    ''' <summary>
    ''' The procedure row is looked up by _creditorId, which every constructor fills from
    ''' claim_manproc_id. It is fetched on first access and then cached. Item(0) assumes the lookup
    ''' returns at least one row.
    ''' </summary>
    Private ReadOnly Property ManProcRow() As ManagerProcedureDS.ManagerProcedureRow
        Get
            ' Later reads reuse the cached row without querying again.
            If _manProcRowCache Is Nothing Then
                _manProcRowCache = BO.ManagerProcedureBO.GetByManProcId(_creditorId).ManagerProcedure.Item(0)
            End If

            Return _manProcRowCache
        End Get
    End Property
    ''' <summary>Получение выбранной строки из таблицы CreditorClaimHistory,
    ''' которая отображается в Поле История</summary>
    ''' <returns></returns>
    Private ReadOnly Property SelectedHistRow() As CreditorRegistryDS.CreditorClaimHistoryRow
        Get
            ' Returns Nothing when the grid has no selection. Otherwise only the first selected
            ' row is used.
            If dgvHist.SelectedRows Is Nothing OrElse dgvHist.SelectedRows.Count = 0 Then
                Return Nothing
            Else
                ' Looks up the hist_id cell value in the form's own data set, so the result is
                ' Nothing if that history row is not loaded there.
                Return Me._creditorRegistry.CreditorClaimHistory.FindByhist_id(dgvHist.SelectedRows(0).Cells("hist_id").Value)
            End If
        End Get
    End Property

    Private ReadOnly Property IsNew() As Boolean
        Get
            ' Copy mode counts as new even when a source claim id is set. This makes
            ' InitializeClaim create a fresh row instead of editing the source.
            Return (Me._claimId = Guid.Empty OrElse _isCopyMode)
        End Get
    End Property
    ''' <summary>Получение строки CreditorClaimRow открытой в форме записи</summary>
    ''' <value>Открытая в форме строка, которая отображается на редактировании</value>
    ''' <returns></returns>
    ''' <remarks>Получение новой строки при открытии диалогового окна, или активной, уже имеющейся строки</remarks>
    Public ReadOnly Property GetClaimRow() As CreditorRegistryDS.CreditorClaimRow
        Get
            ' The form works with one claim at a time and always takes the first CreditorClaim
            ' row. The result is Nothing while the table is still empty.
            Return Me._creditorRegistry.CreditorClaim.FirstOrDefault()
        End Get
    End Property
    ''' <summary>Получение DataSet с дополнительными хранимыми данными (кредитор, над-кредитор, б/с)</summary>
    ''' <value>DataSet с кредитором хранимый на форме</value>
    ''' <returns></returns>
    ''' <remarks>Используется когда нужна конкретная ссылка на Dataset не ее значение</remarks>
    Public ReadOnly Property GetCreditorRegDS() As CreditorRegistryDS
        Get
            Return Me._creditorRegistry
        End Get
    End Property

    ''' <summary>Получение текущего DataSet с информацией по счетам требования</summary>
    ''' <returns></returns>
    ''' <value>Возвращает DataSet, который хранится на форме</value>
    Public ReadOnly Property GetAccountDS() As AccountDS
        Get
            Return Me._accountData
        End Get
    End Property

    ''' <summary>Получение текущего списка объектов залога</summary>
    ''' <returns></returns>
    ''' <value>Возвращает список объектов залогов, который хранится на форме</value>
    Public ReadOnly Property GetSelectionList() As List(Of SelectionInfo)
        Get
            ' Stays Nothing until a constructor passes a list or InitializeClaim loads one.
            Return _selectionList
        End Get
    End Property
#Region "Constructors"

    ''' <summary>
    ''' Opens an existing claim by id, or copies it when isCopyMode is set. Me.New() runs first so
    ''' the designer controls exist before they are touched. moveClaimToOtherCategory is stored in
    ''' _isNew, and InitializeClaim uses that to disable the creditor link.
    ''' </summary>
    Public Sub New(ByVal claimId As Guid, ByVal claim_manproc_id As Guid,
                    Optional ByVal isCopyMode As Boolean = False, Optional numberLine As String = "", Optional moveClaimToOtherCategory As Boolean = False, Optional linkedTransactionId As Guid = Nothing)
        Me.New()
        ' An empty numberLine leaves the default _numberLine unchanged.
        If Not String.IsNullOrEmpty(numberLine) Then
            Me._numberLine = numberLine
        End If
        ' The log prefix is only set when logging is on. InitializeClaim later appends the form
        ' title to it.
        If Settings.Instance.ASaveLog Then
            Me._logPrefix = "Изменена запись "
        End If
        txtNumberLine.ReadOnly = True
        txtNumberLine.Text = Me._numberLine
        _isCopyMode = isCopyMode
        _claimId = claimId
        Me._creditorId = claim_manproc_id
        Me._isNew = moveClaimToOtherCategory
        Me._linkedTransactionId = linkedTransactionId
        ' The project group is resolved only in enterprise mode.
        If Common.g_IsEnterprise Then
            _projectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(Me._creditorId)
        End If

    End Sub


    ''' <summary>
    ''' Creates a new claim in the given queue. No claim id is assigned here, so the form opens in
    ''' the new-claim path.
    ''' </summary>
    Public Sub New(ByVal claim_manproc_id As Guid, ByVal queue As Byte, Optional accountId As Guid = Nothing,
                   Optional ByVal commitment As String = "")
        Me.New()
        Me._creditorId = claim_manproc_id
        ' The queue argument is stored as the queue number, not as an amount.
        Me._queue = queue
        If Settings.Instance.ASaveLog Then
            Me._logPrefix = "Создана запись "
        End If
        txtNumberLine.ReadOnly = True
        ' Only a non-empty accountId is kept. ConfigureControls uses it as a contact id to prefill
        ' the creditor.
        If accountId <> Guid.Empty Then
            _accountId = accountId
        End If
        ' The default commitment for a new claim; ConfigureControls applies it only when not
        ' copying.
        Me._commitment = commitment
        If Common.g_IsEnterprise Then
            Me._projectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(Me._creditorId)
        End If
    End Sub

    ''' <summary>
    ''' Only claim_id and number_line are taken from the passed row. The claim data itself is loaded
    ''' again by InitializeClaim into the form's data set.
    ''' </summary>
    Public Sub New(ByVal claimRow As CreditorRegistryDS.CreditorClaimRow, claim_manproc_id As Guid, Optional isCopyMode As Boolean = False)
        Me.New()
        If Not String.IsNullOrEmpty(CStr(claimRow.number_line)) Then
            _numberLine = CStr(claimRow.number_line)
        End If
        If Settings.Instance.ASaveLog Then
            Me._logPrefix = "Изменена запись "
        End If
        txtNumberLine.ReadOnly = True
        txtNumberLine.Text = _numberLine
        _isCopyMode = isCopyMode
        _claimId = claimRow.claim_id
        Me._creditorId = claim_manproc_id
        _isNew = False
        If Common.g_IsEnterprise Then
            _projectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(Me._creditorId)
        End If
    End Sub

    ''' <summary>
    ''' The caller supplies a prepared data set. If it already holds a claim row, InitializeClaim
    ''' skips the database reload. A supplied listSelection likewise skips loading the collateral
    ''' list.
    ''' </summary>
    Public Sub New(ByVal claim_manproc_id As Guid, FilterDS As CreditorRegistryDS, Optional ByVal Claim_Id As Guid = Nothing, Optional listSelection As List(Of SelectionInfo) = Nothing, Optional isCopyMode As Boolean = False, Optional moveClaimToOtherCategory As Boolean = False, Optional linkedTransactionId As Guid = Nothing)
        Me.New()
        If Settings.Instance.ASaveLog Then
            Me._logPrefix = "Изменена запись "
        End If
        _creditorRegistry = FilterDS
        _selectionList = listSelection
        _isCopyMode = isCopyMode
        _claimId = Claim_Id
        Me._creditorId = claim_manproc_id
        Me._isNew = moveClaimToOtherCategory
        Me._linkedTransactionId = linkedTransactionId

        If Common.g_IsEnterprise Then
            Me._projectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(_creditorId)
        End If

    End Sub

    ''' <summary>
    ''' View-only variant. It delegates to the by-id constructor with defaults, then locks the
    ''' controls when onlyView is set.
    ''' </summary>
    Public Sub New(ByVal claimId As Guid, claim_manproc_id As Guid, onlyView As Boolean)
        Me.New(claimId, claim_manproc_id, False, "", False, Nothing)


        If onlyView Then
            Me.linkCreditor.txtText.ReadOnly = True
            Me.txtNumberLine.ReadOnly = True
            Me.mtbClaimDate.ReadOnly = True
            Me.txtClaimSum.ReadOnly = True
            Me.txtClaim.ReadOnly = True
            Me.linkCreditor.lnkOpen.Enabled = False

            Me.linkSetManagerData.Enabled = False
            Me.linkEditContact.Enabled = False

            Me.DatePicker2.Enabled = False
            Me.linkSetToday.Enabled = False
            Me.cbCommitment.Enabled = False
            Me.ctlToolBar.Enabled = False
            Me.dgvHist.Enabled = False

            ' Hiding OK and relabelling Cancel leaves closing as the only button action.
            Me.btnOK.Visible = False
            Me.btnCancel.Text = "Закрыть"
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Either builds a new claim row (fresh or copied) or loads the existing one with its history,
    ''' transactions and accounts. It then loads the collateral selection and sets the title and log
    ''' prefix.
    ''' </summary>
    Private Sub InitializeClaim()
        If IsNew Then
            Dim claim As CreditorRegistryDS.CreditorClaimRow = BO.CreditorClaimBO.NewCreditorClaimRow(GetCreditorRegDS)
            If _isCopyMode Then
                ' The source claim is loaded into a separate data set so it is never added to the
                ' form's own tables.
                Dim DS As New CreditorRegistryDS

                'Получаем строку с основной информацией о требовании кредитора
                BO.CreditorClaimBO.GetById(_claimId, DS, Nothing)
                ' Assumes the source claim exists; index 0 fails on an empty result.
                Dim ClaimRow As CreditorRegistryDS.CreditorClaimRow = DS.CreditorClaim(0)

                'заполняем поля создаваемого требования, которые нужно перенести
                'из исходного требования (остальные поля заполняются методом CloneFieldValue)
                BO.CreditorClaimBO.CloneFieldValue(ClaimRow, claim)

                ' These fields are assigned explicitly after CloneFieldValue, so the copy keeps
                ' the same registry entry, creditor and amount.
                claim.registry_id = ClaimRow.registry_id
                claim._contact_id = ClaimRow._contact_id
                claim._name = ClaimRow._name
                claim.claim_sum = ClaimRow.claim_sum
                ' The queue is read from the new row after cloning, so the title and later
                ' registry lookups follow the copied claim.
                _queue = claim._queue
            Else
                ' A fresh claim defaults to today's date and to being included.
                claim.date_in = Date.Now.Date
                claim.include = True
            End If
            ' Adding the row is what makes GetClaimRow return it from now on.
            GetCreditorRegDS.CreditorClaim.AddCreditorClaimRow(claim)
        Else
            ' Reloads only when the caller did not supply claim rows. Date.MaxValue passes no
            ' upper date limit for the history.
            If GetCreditorRegDS Is Nothing OrElse (Not GetCreditorRegDS.CreditorClaim.Any()) Then
                BO.CreditorClaimBO.GetById(_claimId, GetCreditorRegDS, Nothing)

                BO.CreditorClaimHistoryBO.GetListByClaimID(_claimId, Date.MaxValue, GetCreditorRegDS, Nothing)
            End If

            ' Snapshot of the loaded claim and history. ShowChangeSummary compares against it.
            Me._creditorRegistry2.Merge(Me.GetCreditorRegDS)

            _queue = GetClaimRow._queue
            ' When the claim is being moved to another category, the creditor cannot be changed.
            linkCreditor.Enabled = Not _isNew

            'Получаем информацию по тразакциям
            _accountData = BO.AccountTransactionBO.GetByCurrentClaimId(_claimId, Nothing)

            ' Adds every account of the procedure so the transaction rows can reference any of
            ' them.
            GetAccountDS.Account.Merge(BO.AccountBO.GetAll(ManProcRow.manproc_id, Nothing).Account)
            ' Snapshot of the account data for the transaction diff in ShowChangeSummary.
            _accountDataCopy.Merge(GetAccountDS)
        End If

        ' For an existing claim, the items stored for it are marked as selected. wasChange is then
        ' reset so this load is not counted as a user edit.
        If _selectionList Is Nothing Then
            _selectionList = SelectionCollateralPropertyController.GetSelectionList(ManProcRow.manproc_id)
            If Not IsNew Then
                SelectionCollateralPropertyController.CheckAndSetSelectionInDBByClaimId(_selectionList, GetClaimRow.claim_id)
                _selectionList.ForEach(Sub(x) x.wasChange = False)
            End If
        End If
        ' ToList creates a new list holding the same item objects; it is the baseline for
        ' CheckChangesBySelected.
        _initialSelection = _selectionList.ToList

        ' The title uses the genitive form of the queue name, and the logged text includes that
        ' title.
        Me.Text = "Требование " & StringUtils.CreditorQueueName2(_queue, 0, False, Padezh.Genitive)
        If Settings.Instance.ASaveLog Then
            _logPrefix &= Me.Text
        End If
    End Sub

    ''' <summary>
    ''' Fills the controls from the claim row and sets the creditor, number line, commitment and
    ''' collateral fields according to new, copy or existing mode.
    ''' </summary>
    Private Sub ConfigureControls()
        ' A new claim has no history, so the history area is hidden. The form is shrunk to fixed
        ' 96-DPI sizes and scales by DPI.
        If IsNew Then
            Me.dgvHist.Visible = False
            Me.ctlToolBar.Visible = False
            Me.Panel1.Visible = False
            Me.lblHistory.Visible = False
            Me.tlpDontTakeInMassRepayment.Location = New Point(tlpDontTakeInMassRepayment.Location.X, 180)
            Me.ClientSize = New Size(682, 282)
            Me.AutoScaleDimensions = New SizeF(96.0!, 96.0!)
            Me.AutoScaleMode = AutoScaleMode.Dpi
        End If

        ' A missing icon is ignored so the form still opens.
        Try
            pbMortgagedProperty.Image = IconList.GetImage("quest_black.png")
            pbDontTakeInMassRepayment.Image = IconList.GetImage("quest_black.png")
        Catch ex As Exception
        End Try

        pvCreditor.Visible = False

        linkCreditor.Init(New Lookup.LookupSettings("Выбор кредитора", Lookup.LSuiteFilters.CC, Lookup.TypeLookup.Lookup), True)
        ' A fresh claim, not a copy, gets a preset number line and, when an account id was given,
        ' a prefilled creditor.
        If IsNew AndAlso Not _isCopyMode Then

            ' The creditor preview is shown only on Windows 7.
            pvCreditor.Visible = WinVersion.GetWindowsVersion() = WinVersion.WindowVersion.Win7

            'Предустановка номера строки при создании
            ApplyNumberLine()
            If _accountId <> Guid.Empty Then
                Dim _contactrow As ContactDS.ContactRow
                _contactrow = BO.ContactBO.GetById(_accountId, Nothing).Contact(0)
                If Not IsNothing(_contactrow) Then
                    ' Uses the short name when it is present, otherwise the full contact name; the
                    ' same rule appears in ApplyContactToClaim and SetPickerContact.
                    If _contactrow.IsshortnameNull OrElse String.IsNullOrEmpty(_contactrow.shortname) Then
                        linkCreditor.txtText.Text = _contactrow.ContactFullName
                    Else
                        linkCreditor.txtText.Text = _contactrow.shortname
                    End If

                    ' The picker's Tag holds the creditor id; the text is only a display name.
                    linkCreditor.Tag = _accountId
                End If

            End If
        Else
            ' Existing and copied claims show the creditor stored on the claim row.
            linkCreditor.txtText.Text = GetClaimRow._name
            linkCreditor.Tag = GetClaimRow._contact_id
            ' A number line passed to a constructor takes priority over the one stored on the row.
            If Not String.IsNullOrEmpty(_numberLine) Then
                txtNumberLine.Text = _numberLine.ToString()
            ElseIf Not (GetClaimRow.Isnumber_lineNull) Then
                txtNumberLine.Text = GetClaimRow.number_line
            End If
        End If
        ' StringDBValue turns a DBNull date into text for the masked box.
        mtbClaimDate.Text = DBCommon.StringDBValue(GetClaimRow, "claim_date", DBCommon.DBTypeEnum.Date)
        txtClaimSum.Text = OBVEVO.Common.Util.FormatCurrency(GetClaimRow.claim_sum)

        cbCommitment.Init(Lookup.LFilters.CategoriesExpences, False, "{0}", New String() {"category_name"}, False, -1)
        ' Existing and copied claims show their stored commitment; a new claim gets the value from
        ' its constructor.
        If Not IsNew OrElse _isCopyMode Then
            cbCommitment.SetValue(DBCommon.StringDBValue(GetClaimRow, "commitment", DBCommon.DBTypeEnum.String))
        Else
            cbCommitment.SetValue(_commitment)
        End If
        txtClaim.Text = DBCommon.StringDBValue(GetClaimRow, "claim", DBCommon.DBTypeEnum.String)
        cbDontTakeInMassRepayment.Checked = GetClaimRow.dont_take_in_mass_repayment

        cbMortgagedProperty.Checked = GetClaimRow.is_mortgaged_property

        ' The collateral link text is built only when the mortgaged flag is set.
        If cbMortgagedProperty.Checked Then
            linkMortgagedProperty.Text = SelectionCollateralPropertyController.GetLinkTextBySelected(GetSelectionList)
        End If


    End Sub

    ''' <summary>
    ''' Hides every collateral control for queue 12, or for a procedure where collateral items are
    ''' not available. AndAlso binds tighter than OrElse, so queue 12 alone is enough. The procedure
    ''' check applies only when ManProcRow is not Nothing.
    ''' </summary>
    Private Sub HideMortgageControls()
        'Те секции кредиторов, для которых не загружаются объекты залога не видны на форме
        If _queue = 12 OrElse ManProcRow IsNot Nothing AndAlso Not ItemListCreditorClaimController.CheckAvailableForThisProcedure(ManProcRow.procedure_id) Then
            cbMortgagedProperty.Visible = False
            cbMortgagedProperty.Enabled = False
            pbMortgagedProperty.Visible = False
            pbMortgagedProperty.Enabled = False
            lblMortgagedPropertyText.Visible = False
            lblMortgagedPropertyText.Enabled = False

            linkMortgagedProperty.Visible = False
            linkMortgagedProperty.Enabled = False
        End If
    End Sub


    Private Sub ApplyNumberLine()
        If Not String.IsNullOrEmpty(_numberLine) Then
            txtNumberLine.Text = _numberLine.ToString()
        End If

    End Sub
    'проверка изменения данных
    Private Function HasUnsavedChanges() As Boolean
        ' True when either data set has added, deleted or modified rows, or when the collateral
        ' selection differs from the snapshot taken in InitializeClaim.
        Return Me.GetCreditorRegDS.HasChanges(DataRowState.Added Or DataRowState.Deleted Or DataRowState.Modified) OrElse
            Me.GetAccountDS.HasChanges(DataRowState.Added Or DataRowState.Deleted Or DataRowState.Modified) OrElse
            SelectionCollateralPropertyController.CheckChangesBySelected(_selectionList, _initialSelection)
    End Function

    ''' <summary>
    ''' Runs only for a claim linked to a transaction. It compares the live transaction and claim
    ''' outcome with the snapshots taken at load and shows one info message. If only the transaction
    ''' changed, the message holds the header and the linked expense line only. With no differences,
    ''' nothing is shown.
    ''' </summary>
    Private Sub ShowChangeSummary()
        If GetClaimRow IsNot Nothing AndAlso Not GetClaimRow.Istransaction_idNull() AndAlso GetClaimRow.transaction_id <> Guid.Empty Then
            ' Deleted rows are skipped because their fields can no longer be read in the current
            ' version.
            Dim transaction As AccountDS.AccountTransactionRow = GetAccountDS.AccountTransaction.Where(Function(x) x.RowState <> DataRowState.Deleted).FirstOrDefault(AddressOf IsCurrentTransaction)
            If transaction IsNot Nothing Then
                ' The old transaction is matched by transaction_id in the load-time snapshot.
                Dim oldTransaction As AccountDS.AccountTransactionRow = _accountDataCopy.AccountTransaction.Where(Function(x) x.RowState <> DataRowState.Deleted).FirstOrDefault(Function(x) x.transaction_id = transaction.transaction_id)
                If oldTransaction IsNot Nothing Then
                    Dim message As New StringBuilder()
                    Dim transactionChanges As String = TransactionHelper.DescribeTransactionDifference(transaction, oldTransaction)
                    Dim claimChanges As String = String.Empty
                    Dim outcome As CreditorRegistryDS.CreditorClaimHistoryRow = GetCreditorRegDS.CreditorClaimHistory.Where(Function(x) x.RowState <> DataRowState.Deleted).FirstOrDefault(AddressOf IsCurrentOutcome)
                    If outcome IsNot Nothing Then
                        ' The claim part of the message needs both the current outcome and its
                        ' snapshot; if either is missing, only the transaction difference is
                        ' reported.
                        Dim oldOutcome As CreditorRegistryDS.CreditorClaimHistoryRow = _creditorRegistry2.CreditorClaimHistory.Where(Function(x) x.RowState <> DataRowState.Deleted).FirstOrDefault(AddressOf IsOutcomeOfCurrentClaim)
                        If oldOutcome IsNot Nothing Then
                            claimChanges = ClaimHistoryHelper.DescribeHistoryChanges(outcome, oldOutcome)
                        End If
                    End If
                    If Not String.IsNullOrEmpty(transactionChanges) OrElse Not String.IsNullOrEmpty(claimChanges) Then
                        message.AppendLine("Внесены следующие изменения: ")
                        If Not String.IsNullOrEmpty(claimChanges) Then
                            message.AppendFormat("Текущее требование: {0}", claimChanges).AppendLine()
                        End If
                        If Not String.IsNullOrEmpty(transactionChanges) Then
                            message.AppendFormat("Связанный расход: {0}", transactionChanges)
                        End If
                        Alert.Info(Me, message.ToString())
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the log entry for the claim. For a new claim it builds the full description here and
    ''' always logs it. For an existing claim it relies on CollectClaimChanges having filled
    ''' _claimDate and _hasChanges beforehand.
    ''' </summary>
    Private Sub AppendClaimLog(ByVal claimRow As CreditorRegistryDS.CreditorClaimRow)
        If IsNew Then
            _claimDate = "Требование кредитора " & linkCreditor.txtText.Text & ", дата возникновения: " & mtbClaimDate.Text & ", размер: " & txtClaimSum.Text
            _hasChanges = True
            ' Purpose and basis are appended only when they are filled in.
            If Not String.IsNullOrEmpty(cbCommitment.Text) Then
                _claimDate &= ", назначение: " & cbCommitment.Text
            End If
            If Not String.IsNullOrEmpty(txtClaim.Text) Then
                _claimDate &= ", основание возникновения: " & txtClaim.Text
            End If
        End If
        If _hasChanges Then
            Dim logs As New LogsController()
            logs.AddLogsToRow(claimRow, _logPrefix, _claimDate, WorkspaceState.CurrentUser.Id, _creditorId, True, False)
            logs.SaveLogsToDB(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Compares the stored row with the control values. It appends a Russian description of each
    ''' difference to _claimDate and sets _hasChanges when anything differs.
    ''' </summary>
    Private Sub CollectClaimChanges(ByVal claimRow As CreditorRegistryDS.CreditorClaimRow)
        ' An unchanged creditor still writes the heading, so the following fragments starting with
        ' a comma read correctly.
        If claimRow._name.Equals(linkCreditor.txtText.Text) Then
            _claimDate &= "Требование кредитора " & claimRow._name
        Else
            _claimDate &= "Изменили кредитора " & claimRow._name & " на " & linkCreditor.txtText.Text
            _hasChanges = True
        End If
        ' A previously empty date is logged only when the new date is valid. Otherwise, dates are
        ' compared as short-date strings.
        If claimRow.Isclaim_dateNull() AndAlso Validation.ValidationContext.DateIsValid(mtbClaimDate, False) Then
            _claimDate &= ", изменили дату возникновения на " & mtbClaimDate.Text
            _hasChanges = True
        ElseIf Not claimRow.Isclaim_dateNull() Then
            If Not claimRow.claim_date.ToShortDateString().Equals(mtbClaimDate.Text) Then
                _claimDate &= ", изменили дату возникновения " & claimRow.claim_date.ToShortDateString() & " на " & mtbClaimDate.Text
                _hasChanges = True
            End If
        End If
        ' Both sides are converted with CDbl, so text that formats the same amount differently is
        ' not treated as a change.
        If CDbl(claimRow.claim_sum) <> CDbl(txtClaimSum.Text) Then
            _claimDate &= ", изменили сумму требования " & claimRow.claim_sum & " на " & txtClaimSum.Text
            _hasChanges = True
        End If
        If Not claimRow.commitment.Equals(cbCommitment.Text) Then
            _claimDate &= ", изменили назначение " & claimRow.commitment & " на " & cbCommitment.Text
            _hasChanges = True
        End If
        If Not claimRow.claim.Equals(txtClaim.Text) Then
            _claimDate &= ", изменили основание возникновения " & claimRow.claim & " на " & txtClaim.Text
            _hasChanges = True
        End If
    End Sub

    ''' <summary>
    ''' Links the claim to the registry entry of the chosen contact. Nothing changes when the first
    ''' registry row already belongs to that contact. Otherwise it reloads the entry for this
    ''' procedure, queue and part 0. If none exists, it creates one with the next number line, and
    ''' that new entry is its own root.
    ''' </summary>
    Private Sub ApplyContactToClaim(ByVal contact As ContactDS.ContactRow)
        If Not GetCreditorRegDS.CreditorRegistry.Any() OrElse Not (GetCreditorRegDS.CreditorRegistry(0).contact_id = contact.contact_id) Then
            ' Clearing first ensures that index 0 below refers only to rows loaded for this
            ' contact.
            GetCreditorRegDS.CreditorRegistry.Clear()
            BO.CreditorRegistryBO.GetByCreditor(_creditorId, _queue, 0, contact.contact_id, GetCreditorRegDS, False, Nothing)
            If GetCreditorRegDS.CreditorRegistry.Any() Then
                Dim registryRow As CreditorRegistryDS.CreditorRegistryRow = GetCreditorRegDS.CreditorRegistry(0)
                ' The claim is relinked only when its registry id is empty or different.
                If GetClaimRow.Isregistry_idNull() OrElse GetClaimRow.registry_id <> registryRow.registry_id Then
                    GetClaimRow.registry_id = registryRow.registry_id
                    GetClaimRow._contact_id = registryRow.contact_id
                    GetClaimRow._name = If(contact.IsshortnameNull() OrElse String.IsNullOrEmpty(contact.shortname), contact.ContactFullName, contact.shortname)
                End If
            Else
                Dim newRow As CreditorRegistryDS.CreditorRegistryRow = BO.CreditorRegistryBO.NewCreditorRegistryRow(GetCreditorRegDS)
                newRow.number_line = BO.CreditorRegistryBO.GetNextNumberLine(_creditorId, _queue, 0, Nothing, Nothing)
                DBCommon.SetDbValue(newRow, "date_in", mtbClaimDate.Text, DBCommon.DBTypeEnum.Date)
                newRow.contact_id = contact.contact_id
                newRow.queue = _queue
                newRow.part = 0
                newRow.manproc_id = _creditorId
                newRow.root_id = newRow.registry_id
                GetCreditorRegDS.CreditorRegistry.AddCreditorRegistryRow(newRow)
                GetClaimRow.registry_id = newRow.registry_id
                GetClaimRow._contact_id = newRow.contact_id
                GetClaimRow._name = If(contact.IsshortnameNull() OrElse String.IsNullOrEmpty(contact.shortname), contact.ContactFullName, contact.shortname)
            End If
        End If
    End Sub

    Private Sub SetPickerContact(ByVal picker As UCObjectPicker, ByVal contact As ContactDS.ContactRow)

        If contact.IsshortnameNull OrElse String.IsNullOrEmpty(contact.shortname) Then
            picker.SetValue(contact.ContactFullName, contact.contact_id)
        Else
            picker.SetValue(contact.shortname, contact.contact_id)
        End If

    End Sub

    ''' <summary>
    ''' Shows whether the obligation arose in the past or the current procedure. The start date is
    ''' the resolution date when set, otherwise procedure_start. A claim date one day before that
    ''' start selects the past procedure name, and the start date itself selects the current one. An
    ''' invalid date clears the label.
    ''' </summary>
    Private Sub UpdateProcedureLabel()
        If Validation.ValidationContext.DateIsValid(mtbClaimDate, False) Then
            Dim procedureStart As Date
            If Not ManProcRow.Isproc_start_resoluteNull() AndAlso Not String.IsNullOrEmpty(CStr(ManProcRow.proc_start_resolute)) Then
                procedureStart = ManProcRow.proc_start_resolute
            Else
                procedureStart = ManProcRow.procedure_start
            End If
            lblClaimProcedure.Text = "Обязательство возникло в ходе " & If(CDate(mtbClaimDate.Text) < procedureStart, GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(DBCommon.GetPastProcedureName(ManProcRow.procedure_id), Padezh.Genitive), GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(DBCommon.GetCurrentProcedureName(ManProcRow.procedure_id), Padezh.Genitive))
        Else
            lblClaimProcedure.Text = String.Empty
        End If
    End Sub

End Class
End Namespace
