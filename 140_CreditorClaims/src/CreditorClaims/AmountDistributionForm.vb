' A dialog that splits a payment sum across one creditor queue's current claims, previews the
' split and, on OK, records it and can create outgoing account transactions. The constructor
' stores the claims, the starting limit and two caller-owned datasets. Date and sum edits
' revalidate and call RefreshPreview, which picks the open claims dated on or before the payment
' date into _includedClaims and computes each claim's share. btnOk_Click distributes only those
' claims. It may then write transactions into DebtorAccountDS through CreateOutcomeTran, and it
' copies the new history rows into CreditorRegistryDS. Afterwards the caller reads the
' history-to-transaction map through GetHistIdWithAccountTransactionId.
Imports System.Windows.Forms
Imports OBVEVO.Common
Imports OBVEVO.Data.BO
Imports OBVEVO.UIBase
Imports OBVEVO.Data.DBCommon
Imports System.Text
Imports OBVEVO.Data
Imports OBVEVO.Common.Alert
Namespace CreditorClaims
Public Class AmountDistributionForm
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Logs exceptions from the TextChanged handlers, which otherwise swallow them.
    ''' </summary>
    Shared log As log4net.ILog = log4net.LogManager.GetLogger(GetType(AmountDistributionForm))
#Region "Fields"

    ''' <summary>
    ''' Together with _debtorType and _accountTakeState, selects the queue used for the window
    ''' title, the messages and the late-history check.
    ''' </summary>
    Private _creditorType As Byte
    Private _debtorType As Byte
    'Флаг "учитывая очередность".
    Private _accountTakeState As Boolean
    'Общий список требований.
    Private _allClaims As List(Of OBVEVO.Data.ClaimInfo)
    'Список требований в соответствии с очередностью.
    Private _includedClaims As List(Of OBVEVO.Data.ClaimInfo)

    'Информация с какого счета было произведено погашение требования
    Private ReadOnly outcomeTransactionInfo As New Dictionary(Of Guid, Guid)
    ''' <summary>
    ''' Starts as the total rest sum passed in. Each preview replaces it with the sum of RestSum
    ''' over the included claims, and ValidateUI uses it as the upper bound for the entered sum.
    ''' </summary>
    Private _limitClientSum As Double = 0.0

    ''' <summary>
    ''' Owned by the caller. CreateOutcomeTran appends new transaction rows to it.
    ''' </summary>
    Private DebtorAccountDS As AccountDS
    ''' <summary>
    ''' Owned by the caller. MergeDataWithOtherClaim appends copies of the new history rows to it.
    ''' </summary>
    Private CreditorRegistryDS As OBVEVO.Data.CreditorRegistryDS
    Private _managerProcId As Guid

    Private isValid As Boolean = False

    ''' <summary>
    ''' {0} is the total that was distributed and {1} is the remainder that no claim absorbed, both
    ''' already formatted as currency.
    ''' </summary>
    Private emptyMessageFormat As String = "Внимание! Распределилась сумма в размере {0} руб." & vbCrLf & "Остался не распределённым остаток в размере {1} руб."
#End Region

#Region "Constructor"
    Sub New()

        ' Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
        OBVEVO.Analytics.GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub
    ''' <summary>
    ''' The list object is kept as is, so the claim objects are shared with the caller. The Decimal
    ''' rest sum is stored as Double.
    ''' </summary>
    Sub New(ByRef claims As List(Of OBVEVO.Data.ClaimInfo), ByRef totalRestSum As Decimal, ByRef accountTakeState As Boolean, ByVal creditorType As Byte, ByVal debtorType As Byte, ByVal DebtorAccountDS As AccountDS, ByVal CreditorRegistryDS As OBVEVO.Data.CreditorRegistryDS, ByVal managerProcId As Guid)
        Me.New()
        _creditorType = creditorType
        _debtorType = debtorType
        _allClaims = claims
        _limitClientSum = Convert.ToDouble(totalRestSum)
        _accountTakeState = accountTakeState
        Me.DebtorAccountDS = DebtorAccountDS
        Me.CreditorRegistryDS = CreditorRegistryDS
        Me._managerProcId = managerProcId
    End Sub
#End Region

    ''' <summary>
    ''' Returns the live map from history id to new transaction id. It is filled only when outcome
    ''' transactions are created, so it is empty if the user never confirmed that step.
    ''' </summary>
    Public ReadOnly Property GetHistIdWithAccountTransactionId As Dictionary(Of Guid, Guid)
        Get
            Return outcomeTransactionInfo
        End Get
    End Property

#Region "Event Handlers"
    ''' <summary>
    ''' Any failure while loading is shown to the user and closes the form.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.ChangeCombo_DrawMode()
            Me.Text = Me.Text & " " & OBVEVO.Common.StringUtils.CreditorQueueName2(_creditorType, _debtorType, _accountTakeState, OBVEVO.Domain.Declension.Padezh.Genitive)
            ' With no claims, or with a zero total, the user is told and OK is disabled. The date
            ' and sum defaults are then left unset.
            If _allClaims.Count = 0 Then
                Info(Me, "Требований по " & OBVEVO.Common.StringUtils.CreditorQueueName2(_creditorType, _debtorType, _accountTakeState, OBVEVO.Domain.Declension.Padezh.Genitive) & " не найдено.")
                Me.btnOk.Enabled = False
            ElseIf CDec(_limitClientSum) = 0 Then
                Info(Me, "Общая сумма требований по " & OBVEVO.Common.StringUtils.CreditorQueueName2(_creditorType, _debtorType, _accountTakeState, OBVEVO.Domain.Declension.Padezh.Genitive) & " равна нулю.")
                Me.btnOk.Enabled = False
            Else
                ' Setting these texts can raise their TextChanged handlers, which run validation
                ' and build the first preview.
                Me.mtbDatePaid.Text = Util.GetDate(DateTime.Now, Util.DateFormat.ShortDate)
                txtSum.Text = Util.FormatCurrency(0.0)
            End If

            lblLimitNote.Text = Util.FormatCurrency(_limitClientSum)
            ' No account is preselected. While the account combo is enabled, validation fails
            ' until the user picks one.
            cmbDebtorAccount.DataSource = GetNormalAccount()
            cmbDebtorAccount.SelectedIndex = -1
        Catch ex As Exception
            OBVEVO.Common.Alert.ShowErrorBox(ex)
            Me.Close()
        End Try

    End Sub
    ''' <summary>
    ''' Switches the combo to owner drawing so that cmbDebtorAccount_DrawItem renders each item. The
    ''' item height read before the switch is written back afterwards.
    ''' </summary>
    Private Sub ChangeCombo_DrawMode()

        Dim comboHeight As Integer = cmbDebtorAccount.ItemHeight
        cmbDebtorAccount.DrawMode = DrawMode.OwnerDrawFixed
        cmbDebtorAccount.ItemHeight = comboHeight
    End Sub

    ''' <summary>
    ''' The preview is cleared first, so a sum that fails to parse leaves an empty list.
    ''' </summary>
    Public Sub RefreshPreview()
        ctlPreview.Items.Clear()
        If txtSum IsNot Nothing Then
            'заполняем
            Dim curSum As Decimal
            If Decimal.TryParse(txtSum.Text, curSum) Then
                Dim paymentDate As DateTime = Util.ParseDate(mtbDatePaid.Text, Util.DateFormat.ShortDate)
                ' Only claims with Status 0 that arose on or before the payment date take part.
                ' Changing the date therefore changes both the claim set and the limit.
                _includedClaims = _allClaims.Where(Function(c) c.Status = 0 AndAlso c.DateIn <= paymentDate).ToList()
                'добавляем рассчитанную сумму
                _limitClientSum = Convert.ToDouble(_includedClaims.Sum(Function(c) c.RestSum))

                ' The loop below reads each claim's SumToPaid after this call.
                CreditorClaimBO.CalculatePaidSumForDemands(_includedClaims, curSum)

                lblLimitNote.Text = Util.FormatCurrency(_limitClientSum)

                Dim totalSumToPaid As Decimal = 0
                'добавляем строки в preview
                For Each claimInfo In _includedClaims
                    'Выводим только строки, которые будут погашаться
                    If claimInfo.RestSum <> 0 AndAlso claimInfo.DateIn <= paymentDate Then
                        Dim item = ctlPreview.Items.Add(claimInfo.Name)
                        item.SubItems.Add(claimInfo.GetPaidPercentString())
                        item.SubItems.Add(Util.FormatCurrency(claimInfo.SumToPaid))
                        totalSumToPaid = totalSumToPaid + Decimal.Round(claimInfo.SumToPaid, 2)
                    End If
                Next

                ' The remainder label appears only when the entered sum is more than the claims
                ' absorb.
                If (curSum > totalSumToPaid) Then
                    Dim differentValue As Decimal = Decimal.Round(curSum - totalSumToPaid, 2)
                    lblDifferentPaid.Visible = True
                    lblDifferentPaid.Text = String.Format(emptyMessageFormat, Util.FormatCurrency(totalSumToPaid), Util.FormatCurrency(differentValue))
                Else
                    lblDifferentPaid.Visible = False
                End If
                ' Flags that this queue already has repayment history after the chosen payment
                ' date.
                Dim hasLateClaims = CreditorClaimHistoryBO.HasHistoryAfterDateByQueue(_managerProcId, _creditorType, _debtorType, paymentDate)

                lblHasLateClaims.Visible = hasLateClaims
            End If
        End If
    End Sub
    ''' <summary>
    ''' The TextChanged handlers call this before RefreshPreview, so the sum's upper bound is the
    ''' limit left by the previous preview.
    ''' </summary>
    Private Function ValidateUI() As Boolean

        Dim vc As Validation.ValidationContext = New Validation.ValidationContext(tipValidation)
        vc.ValidateRequired(mtbDatePaid)
        vc.ValidateDate(mtbDatePaid, False)
        ' Captures only the date checks, because it is read before the sum and account are
        ' validated.
        isValid = vc.Validated

        vc.ValidateRequired(txtSum, -1, False)
        vc.ValidateCurrency(txtSum, 0.01, Me._limitClientSum)
        ' The account is required only while the combo is enabled, which follows the
        ' create-outcome checkbox.
        If (cmbDebtorAccount.Enabled) Then
            vc.ValidateRequiredSelected(cmbDebtorAccount)
        Else
            vc.MarkValid(cmbDebtorAccount)
        End If
        Return vc.Validated
    End Function
    Private Sub mtbDatePaid_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mtbDatePaid.TextChanged
        Try
            btnOk.Enabled = ValidateUI()
            Me.RefreshPreview()

        Catch ex As Exception
            log.Error("Error", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Handles the date box's Enter event. When the mask is still empty, it puts the caret at the
    ''' start. BeginInvoke defers the call so that it runs after the control's own focus handling.
    ''' </summary>
    Private Sub txtSum_Enter(ByVal sender As MaskedTextBox, ByVal e As System.EventArgs) Handles mtbDatePaid.Enter
        Dim invoker = New MethodInvoker(Sub() sender.Select(0, 0))
        If sender.Text = "  .  ." Then
            BeginInvoke(invoker)
        End If
    End Sub
    ''' <summary>
    ''' On a failure the preview is also cleared, so no stale split stays visible.
    ''' </summary>
    Private Sub txtSum_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSum.TextChanged
        Try
            btnOk.Enabled = ValidateUI()
            Me.RefreshPreview()
        Catch ex As Exception
            log.Error("Error", ex)
            ctlPreview.Items.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Distributes only _includedClaims as prepared by the last preview. Declining the confirmation
    ''' or hitting an error clears DialogResult and shows the error where there is one.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            Try
                Dim limit As Double = Util.ParseCurrency(txtSum.Text)
                Dim ptl As DateTime = Util.ParseDate(mtbDatePaid.Text, Util.DateFormat.ShortDate)
                Dim registryDS As OBVEVO.Data.CreditorRegistryDS
                ' The returned dataset holds the new history rows. When it has none, no
                ' transactions are created and nothing is merged.
                registryDS = CreditorClaimBO.DistributeClaimCurrent(True, _includedClaims, limit, ptl, txtComment.Text)
                If registryDS.CreditorClaimHistory.Count > 0 Then
                    If (cbCreateOutcome.Checked) Then
                        If (Not OkCancel(Me, BuildConfirmMessage())) Then
                            Me.DialogResult = DialogResult.None
                            Return
                        End If
                        ' Transactions are created before the statistic is sent. The statistic
                        ' reads the same combo selection.
                        CreateOutcomeTran(registryDS, ptl)
                        CreateDebtorAccountMessages()
                    End If
                    ' Runs whether or not transactions were created, so the caller's registry
                    ' always gets the new history rows.
                    MergeDataWithOtherClaim(registryDS)
                End If
            Finally
                Me.Cursor = Cursors.Default
            End Try
        Catch ex As Exception
            Me.DialogResult = DialogResult.None
            Alert.ShowErrorBox(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Отправляет статистику по счету, с которого выполнено погашение требований
    ''' </summary>
    Private Sub CreateDebtorAccountMessages()
        ' Sends the statistic when the Cash option (no debtor account) or any account whose type
        ' is not 1 was chosen.
        Dim item As AccountOption
        item = DirectCast(cmbDebtorAccount.SelectedItem, AccountOption)
        'Проверяем, был ли выбран основной счет
        If item.DebtorAccount Is Nothing OrElse item.DebtorAccount.account_type <> 1 Then
            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.ClaimDistributeNotMainAccount, Nothing)
        End If
    End Sub
    'Добавляет в коллекцию истории погашения "Чужие" записи в этой очереди
    ''' <summary>
    ''' Добавляет в TypediDataSet коллекцию историй погашения Чужой очереди. Надо это делать, чтобы затем использовать все
    ''' погашения при оформлении и создании движений и расходов. Иначе будет несходимость по колличеству погашений и движений.
    ''' </summary>
    Private Sub MergeDataWithOtherClaim(registryDS As OBVEVO.Data.CreditorRegistryDS)

        ' Each row is copied through a new row of the caller's table, because a DataRow can belong
        ' to only one table.
        For Each clHitoryRow As OBVEVO.Data.CreditorRegistryDS.CreditorClaimHistoryRow In registryDS.CreditorClaimHistory
            Dim cloneHistoryRow = Me.CreditorRegistryDS.CreditorClaimHistory.NewCreditorClaimHistoryRow()
            cloneHistoryRow.ItemArray = clHitoryRow.ItemArray
            Me.CreditorRegistryDS.CreditorClaimHistory.AddCreditorClaimHistoryRow(cloneHistoryRow)
        Next
    End Sub

    ''' <summary>
    ''' For each included claim with a nonzero share, builds an outgoing transaction in
    ''' DebtorAccountDS from the chosen account. It sets a category by queue and records the claim's
    ''' history id against the new transaction id. A claim linked to a transaction on the client
    ''' account (account_group 0) whose name contains the manager's name becomes a transfer pair of
    ''' type 3 instead.
    ''' </summary>
    Private Sub CreateOutcomeTran(registryDS As OBVEVO.Data.CreditorRegistryDS, paymentDate As DateTime)

        Dim item As AccountOption
        item = CType(cmbDebtorAccount.SelectedItem, AccountOption)

        ' The client account is the first account whose account_group is 0. If there is none, no
        ' transfer pairs are built.
        Dim clientAccount = AccountBO.GetAll(Me._managerProcId, Nothing).Account.FirstOrDefault(Function(a) Not a.Isaccount_groupNull() AndAlso a.account_group.Equals(0))

        ' Uses the manager of the first ManagerProcedure row for this procedure.
        Dim managerName = ManagerBO.GetManagerName(ManagerProcedureBO.GetByManProcId(_managerProcId).ManagerProcedure.Item(0).manager_id, False, Nothing, False, Nothing)
        For Each claimInfo In _includedClaims
            If claimInfo.SumToPaid <> 0 Then
                ' Loads the claim row into registryDS so that the next line can find it. If the
                ' row is not found, the accesses below throw and btnOk_Click reports the error.
                CreditorClaimBO.GetById(claimInfo.ClaimID, registryDS, Nothing)
                Dim crClaimRow = registryDS.CreditorClaim.FirstOrDefault(Function(c) c.claim_id = claimInfo.ClaimID)


                Dim debtorTran As AccountDS.AccountTransactionRow = AccountTransactionBO.NewAccountTransactionRow(Me.DebtorAccountDS)

                ' The amount is written negative because this is an outgoing payment.
                SetDbValue(debtorTran, "amount", "-" & Util.FormatCurrency(claimInfo.SumToPaid), DBTypeEnum.Currency)
                debtorTran.notes = txtComment.Text

                'Добавляем категорию в выписку только в том случае, если погашаем текущее требование
                debtorTran.payment_date = paymentDate
                debtorTran.transaction_date = paymentDate

                ' Queues 11 to 15 are current claims. Their ordinal is queue minus 10, so queue 12
                ' gives GetCategoryName(2, True), which uses the "второй" wording. The claim's
                ' commitment text takes precedence for the category. Queues 1 to 3 use the plain
                ' wording, and other queues get no category.
                Dim categoryWithSubCategoryNeeded = crClaimRow._queue >= 11 AndAlso crClaimRow._queue <= 15

                If categoryWithSubCategoryNeeded Then
                    If Not String.IsNullOrEmpty(crClaimRow.commitment) Then
                        debtorTran.category = crClaimRow.commitment
                    Else
                        debtorTran.category = GetCategoryName(crClaimRow._queue - 10, categoryWithSubCategoryNeeded)
                    End If
                    debtorTran.subcategory = GetCategoryName(crClaimRow._queue - 10, categoryWithSubCategoryNeeded)
                ElseIf crClaimRow._queue >= 1 AndAlso crClaimRow._queue <= 3 Then
                    debtorTran.category = GetCategoryName(crClaimRow._queue, categoryWithSubCategoryNeeded)
                    debtorTran.subcategory = GetCategoryName(crClaimRow._queue, categoryWithSubCategoryNeeded)
                End If
                'проверяем есть ли связ с транзакцией
                If crClaimRow.Istransaction_idNull OrElse crClaimRow.transaction_id.Equals(Guid.Empty) Then
                    ' A claim with no linked transaction becomes a type 2 expense on the chosen
                    ' account. A debtor account is set only when the choice is not Cash.
                    debtorTran.transaction_type = 2
                    debtorTran.payer = claimInfo.CreditorName
                    debtorTran.account_id = item.Account.account_id
                    If (Not item.DebtorAccount Is Nothing) Then
                        debtorTran.deptor_account_id = item.DebtorAccount.deptor_account_id
                    End If
                End If
                ' The id is assigned here so that the history map at the end refers to this row.
                debtorTran.transaction_id = Guid.NewGuid()
                debtorTran.cur_claim_id = claimInfo.ClaimID

                AccessInspector.SetRowAuthor(debtorTran, WorkspaceState.CurrentUser, True, WorkspaceState.CurrentUser)
                'Дожно добавляться первой 
                Me.DebtorAccountDS.AccountTransaction.AddAccountTransactionRow(debtorTran)


                'Изменяем контекст
                If (Not crClaimRow.Istransaction_idNull) Then
                    If (Not crClaimRow.transaction_id.Equals(Guid.Empty)) Then
                        ' Only a linked transaction that still exists can turn this row into a
                        ' transfer.
                        If AccountTransactionBO.GetById(crClaimRow.transaction_id, Nothing).AccountTransaction.Count > 0 Then
                            Dim accaountTransacRow = AccountTransactionBO.GetById(crClaimRow.transaction_id, Nothing).AccountTransaction.Item(0)
                            Dim hasManagerCreditorName = claimInfo.Name.Contains(managerName)
                            If (Not clientAccount Is Nothing AndAlso accaountTransacRow.account_id.Equals(clientAccount.account_id)) Then
                                If (hasManagerCreditorName) Then
                                    'Добавляем движение
                                    debtorTran.merge_id = Guid.NewGuid()
                                    ' The paired row copies the still-negative amount, date,
                                    ' category, notes and merge_id and stays on the chosen
                                    ' account. debtorTran then becomes type 3, gets a positive
                                    ' amount and moves to the client account.
                                    Dim accountTransactionRow = Me.DebtorAccountDS.AccountTransaction.NewAccountTransactionRow
                                    accountTransactionRow.transaction_id = Guid.NewGuid()
                                    If (Not debtorTran.IsnotesNull() AndAlso Not debtorTran.notes.Equals(String.Empty)) Then
                                        debtorTran.notes &= ", перенос д/с создан из погашения текущего требования"
                                    Else
                                        debtorTran.notes = "Перенос д/с создан из погашения текущего требования"
                                    End If
                                    accountTransactionRow.transaction_date = debtorTran.transaction_date
                                    accountTransactionRow.amount = debtorTran.amount
                                    AccessInspector.SetRowAuthor(accountTransactionRow, WorkspaceState.CurrentUser, True, WorkspaceState.CurrentUser)
                                    accountTransactionRow.payment_date = debtorTran.payment_date
                                    accountTransactionRow.date_created = debtorTran.date_created
                                    accountTransactionRow.merge_id = debtorTran.merge_id
                                    accountTransactionRow.category = debtorTran.category
                                    accountTransactionRow.subcategory = debtorTran.subcategory
                                    accountTransactionRow.notes = debtorTran.notes
                                    accountTransactionRow.transaction_type = 3
                                    debtorTran.transaction_type = 3
                                    accountTransactionRow.cur_claim_id = claimInfo.ClaimID
                                    accountTransactionRow.account_id = item.Account.account_id
                                    ' Formatting and parsing back gives the positive amount
                                    ' rounded to currency precision.
                                    SetDbValue(debtorTran, "amount", CStr(Decimal.Parse(Util.FormatCurrency(claimInfo.SumToPaid))), DBTypeEnum.Currency)
                                    If (Not clientAccount Is Nothing) Then
                                        debtorTran.account_id = clientAccount.account_id
                                    End If
                                    Me.DebtorAccountDS.AccountTransaction.AddAccountTransactionRow(accountTransactionRow)
                                End If
                            End If
                        End If
                        ' A linked claim that was not turned into a transfer still has no type at
                        ' this point, so it falls back to a type 2 expense on the chosen account.
                        If (debtorTran.Istransaction_typeNull()) Then
                            debtorTran.transaction_type = 2
                            debtorTran.account_id = item.Account.account_id
                            If (Not item.DebtorAccount Is Nothing) Then
                                debtorTran.deptor_account_id = item.DebtorAccount.deptor_account_id
                            End If
                        End If
                    End If
                End If
                '' Погрузка в Словарь связанности новой транзакции и истории погашения
                Dim crHistoryRow As OBVEVO.Data.CreditorRegistryDS.CreditorClaimHistoryRow = registryDS.CreditorClaimHistory.FirstOrDefault(Function(c) c.claim_id = claimInfo.ClaimID)
                ' Dictionary.Add throws if the same hist_id is added a second time.
                If crHistoryRow IsNot Nothing Then
                    GetHistIdWithAccountTransactionId.Add(crHistoryRow.hist_id, debtorTran.transaction_id)
                End If

            End If
        Next
    End Sub

    ''' <summary>
    ''' num indexes a five-word ordinal table, so it must be between 1 and 5. createNew chooses the
    ''' wording for current claims.
    ''' </summary>
    Private Function GetCategoryName(num As Integer, createNew As Boolean) As String

        Dim result As String
        Dim sNUm() = {"первой", "второй", "третьей", "четвёртой", "пятой"}
        If (createNew) Then
            result = String.Format("Погашение текущего требований {0} очереди", sNUm(num - 1))
        Else
            result = String.Format("Погашение требовния {0} очереди", sNUm(num - 1))
        End If
        Return result
    End Function
    ''' <summary>
    ''' The account requirement in ValidateUI depends on this checkbox, so validation runs again.
    ''' </summary>
    Private Sub cbCreateOutcome_CheckedChanged(sender As Object, e As EventArgs) Handles cbCreateOutcome.CheckedChanged
        cmbDebtorAccount.Enabled = cbCreateOutcome.Checked
        Me.btnOk.Enabled = ValidateUI()
    End Sub
    ''' <summary>
    ''' The total covers SumToPaid over all included claims, formatted with group separators and two
    ''' decimals.
    ''' </summary>
    Private Function BuildConfirmMessage() As String

        Dim builder As StringBuilder = New StringBuilder()
        builder.AppendFormat("Будут созданы записи расходов в подразделе Движение средств на общую сумму {0:#,#.00} рублей",
                             _includedClaims.Sum(Function(c) c.SumToPaid))
        builder.Append(vbCrLf)
        builder.Append("Все расходы не подтверждены платежным документом!")
        Return builder.ToString()
    End Function
    ''' <summary>
    ''' Accounts are loaded fresh each time. The call order sets the combo order: main, pledge,
    ''' deposit, then Cash.
    ''' </summary>
    Private Function GetNormalAccount() As List(Of AccountOption)
        Dim result = New List(Of AccountOption)
        Dim accountList = AccountBO.GetAll(Me._managerProcId, Nothing).Account.ToList()
        Dim debtorAccounts = DeptorAccountBO.GetByManprocIdWithContactInfo(Me._managerProcId).DeptorAccount.ToList()
        AddAccountsToDebtorAccountCombo(result, accountList, debtorAccounts, 1)
        AddAccountsToDebtorAccountCombo(result, accountList, debtorAccounts, 3)
        AddAccountsToDebtorAccountCombo(result, accountList, debtorAccounts, 4)
        AddAccountsToDebtorAccountCombo(result, accountList, debtorAccounts, 2)
        Return result
    End Function
    ''' <summary>
    ''' Формирует коллекцию аккаунтов
    ''' </summary>
    Private Sub AddAccountsToDebtorAccountCombo(Items As List(Of AccountOption), accountList As List(Of AccountDS.AccountRow), debtorAccounts As List(Of DeptorAccountDS.DeptorAccountRow), accountType As Long)

        ' Only the first client account in the given group is used. If the group has none, it adds
        ' no options. Group 4 pairs with debtor accounts of type 2, and group 2 adds a single Cash
        ' option with no debtor account.
        Dim clientAccount = accountList.FirstOrDefault(Function(a) Not a.Isaccount_groupNull() AndAlso a.account_group = accountType)
        If clientAccount IsNot Nothing Then
            Select Case accountType
                Case 1
                    'Основные счета
                    For Each debtorAccount In debtorAccounts.Where(Function(d) d.account_type = 1)
                        Items.Add(New AccountOption(debtorAccount, clientAccount))
                    Next
                Case 2
                    'Счета Касса
                    Items.Add(New AccountOption(Nothing, clientAccount))
                Case 3
                    'Залоговые счета
                    For Each debtorAccount In debtorAccounts.Where(Function(d) d.account_type = 3)
                        Items.Add(New AccountOption(debtorAccount, clientAccount))
                    Next
                Case 4
                    'Счета задатков
                    For Each debtorAccount In debtorAccounts.Where(Function(d) d.account_type = 2)
                        Items.Add(New AccountOption(debtorAccount, clientAccount))
                    Next
            End Select
        End If
    End Sub


    ''' <summary>
    ''' Picking an account can satisfy the required-selection check.
    ''' </summary>
    Private Sub cmbDebtorAccount_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbDebtorAccount.SelectedIndexChanged
        Me.btnOk.Enabled = ValidateUI()
    End Sub

    ''' <summary>
    ''' Draws each item with AccountOption.ToString on the default background and focus rectangle.
    ''' Index -1 draws only the background.
    ''' </summary>
    Private Sub cmbDebtorAccount_DrawItem(sender As ComboBox, e As DrawItemEventArgs) Handles cmbDebtorAccount.DrawItem
        e.DrawBackground()
        If e.Index >= 0 Then
            Dim item As AccountOption = CType(cmbDebtorAccount.DataSource(e.Index), AccountOption)
            e.Graphics.DrawString(item.ToString(), sender.Font, New System.Drawing.SolidBrush(e.ForeColor), e.Bounds)
            If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                sender.GetItemText(sender.Items(e.Index))
            End If
        End If
        e.DrawFocusRectangle()
    End Sub

    ''' <summary>
    ''' Код элемента выподающего списка расчетных счетов должника
    ''' </summary>
    Private Class AccountOption
    ''' <summary>
    ''' debtorAccount is Nothing for the Cash option. clientAccount supplies the account_id that is
    ''' written into new transactions.
    ''' </summary>
    Public Sub New(debtorAccount As DeptorAccountDS.DeptorAccountRow, clientAccount As AccountDS.AccountRow)
        Me.DebtorAccount = debtorAccount
        Me.Account = clientAccount
    End Sub

    Private _debtorAccount As DeptorAccountDS.DeptorAccountRow

    Public Property DebtorAccount As DeptorAccountDS.DeptorAccountRow
        Get
            Return _debtorAccount
        End Get
        Set
            _debtorAccount = Value
        End Set
    End Property


    Private _account As AccountDS.AccountRow

    Public Property Account As AccountDS.AccountRow
        Get
            Return _account
        End Get
        Set
            _account = Value
        End Set
    End Property

    ''' <summary>
    ''' Gives bank name, account number and a type label, with the closed suffix taking precedence
    ''' over the blocked one. An option without a debtor account shows as Cash.
    ''' </summary>
    Public Overrides Function ToString() As String

        If (Me.DebtorAccount Is Nothing) Then
            Return "Касса"
        End If


        Dim result As String
        Select Case Me.DebtorAccount.account_type
            Case 1
                result = "{0} {1} (Основной"
            Case 2
                result = "{0} {1} (Задатки"
            Case 3
                result = "{0} {1} (Залоговый"
            Case Else
                result = String.Empty
        End Select

        If Not Me.DebtorAccount.Isis_closeNull() AndAlso Me.DebtorAccount.is_close Then
            result &= ", закрыт)"
        ElseIf Not Me.DebtorAccount.Isis_blockedNull() AndAlso Me.DebtorAccount.is_blocked Then
            result &= ", заблокирован)"
        Else
            result &= ")"
        End If
        Return String.Format(result, Me.DebtorAccount.bank_fullname, Me.DebtorAccount.account)
    End Function
End Class
#End Region
End Class
End Namespace
