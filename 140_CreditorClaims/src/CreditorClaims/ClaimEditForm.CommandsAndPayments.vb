' Manages the payment history of a creditor claim on its edit form, along with the outgoing
' account transactions that those payments can be linked to. Toolbar commands go through
' ExecuteCommand, which checks IsCommandEnabled, runs the add, change, delete, sort or refresh
' action, and then resets the button states. Adding and changing both pass a detached copy built
' by BuildClaimDataSet to ClaimHistoryHelper.SelectHistoryRow. The result is folded back into
' GetCreditorRegDS, and then RecalculateRests and ValidateClaim run. A history row's outcome_id
' ties it to a row in GetAccountDS: adding can create that transaction, changing syncs it, and
' deleting removes it, including every row that shares its non-empty merge_id.
Imports System.Text
Imports log4net
Imports GARTARO.Domain
Imports GARTARO.UserPermission
Imports GARTARO.Common.CS
Imports OBVEVO.Common
Imports OBVEVO.Common.Validation
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.CreditorRegistryDS

Namespace CreditorClaims

Partial Public Class ClaimEditForm
    Inherits Form

#Region "Поля"

#End Region

#Region "Методы"

    ''' <summary>
    ''' Points the claim at a registry line for the given contact under this procedure (_creditorId)
    ''' and part 0. It reuses the first line that GetByCreditor loads into GetCreditorRegDS, or
    ''' builds a new line when the lookup returns nothing.
    ''' </summary>
    Private Sub LinkClaimToRegistry(ByVal creditorId As Guid)

        CreditorRegistryBO.GetByCreditor(_creditorId, _queue, CType(0, Byte), creditorId, GetCreditorRegDS, False, Nothing)

        If GetCreditorRegDS.CreditorRegistry.Any() Then
            GetClaimRow.registry_id = GetCreditorRegDS.CreditorRegistry(0).registry_id
        Else
            Dim regRow As CreditorRegistryRow = CreditorRegistryBO.NewCreditorRegistryRow(GetCreditorRegDS)
            ' The new line takes the next free line number for this procedure, queue and part 0,
            ' so it lands at the end of the registry.
            regRow.number_line = CreditorRegistryBO.GetNextNumberLine(_creditorId, _queue, CType(0, Byte), Nothing, Nothing)
            DBCommon.SetDbValue(regRow, "date_in", mtbClaimDate.Text, DBCommon.DBTypeEnum.Date)
            regRow.contact_id = creditorId
            regRow.queue = _queue
            regRow.part = CType(0, Byte)
            regRow.manproc_id = _creditorId
            ' root_id copies the new line's own registry_id, making the line its own root.
            regRow.root_id = regRow.registry_id
            GetCreditorRegDS.CreditorRegistry.AddCreditorRegistryRow(regRow)
            GetClaimRow.registry_id = regRow.registry_id
        End If
        ' Index 0 is right in both branches: it is the reused line, or, when the table was empty,
        ' the line just added.
        GetClaimRow._queue = GetCreditorRegDS.CreditorRegistry(0).queue
        ' Once the claim is tied to a registry line, its claim_ref_id is cleared.
        GetClaimRow.Setclaim_ref_idNull()
    End Sub

    ''' <summary>
    ''' linkCreditor.Tag holds the linked creditor's Guid as text, and Guid.Empty stands for no
    ''' link. Text in the Tag that is not a Guid makes the Guid constructor throw.
    ''' </summary>
    Private Function GetLinkedCreditorId() As Guid
        Dim cId As Guid
        If linkCreditor.Tag IsNot Nothing Then
            cId = New Guid(linkCreditor.Tag.ToString())
        Else
            cId = Guid.Empty
        End If
        Return cId
    End Function

    Private Sub OnToolBarButtonClick(ByVal sender As Object, ByVal e As ToolBarButtonClickEventArgs) Handles ctlToolBar.ButtonClick
        ' Each button's Tag carries the command name, and ExecuteCommand rejects any name it does
        ' not know.
        ExecuteCommand(e.Button.Tag.ToString())
    End Sub

    ''' <summary>
    ''' Any command not listed here, such as Sort or Refresh, stays enabled. AddRecord needs a valid
    ''' sum that exceeds _claimSum: an entered 1500 against 1000 gives 500 &gt; 0, so it is enabled,
    ''' while an equal sum disables it. Change and delete need a selected history row.
    ''' </summary>
    Private Function IsCommandEnabled(ByVal command As String) As Boolean
        Dim res As Boolean = True

        Select Case command
            Case "AddRecord"
                res = ValidationContext.CurrencyIsValid(txtClaimSum) AndAlso
                      CDbl(txtClaimSum.Text) - Convert.ToDouble(_claimSum) > 0
            Case "ChangeRecord"
                res = (SelectedHistRow IsNot Nothing)
            Case "DelRecord"
                res = (SelectedHistRow IsNot Nothing)
        End Select
        Return res
    End Function

    Private Sub UpdateToolBarState()
        Dim item As ToolBarButton

        For Each item In ctlToolBar.Buttons
            item.Enabled = IsCommandEnabled(CStr(item.Tag))
        Next
    End Sub

    ''' <summary>
    ''' Builds the sort popup with one radio item for each visible column that has a header. Each
    ''' item's Tag holds the column name, which OnSortMenuItemClick reads.
    ''' </summary>
    Private Sub BuildSortMenu()
        ' Clearing first stops items from piling up when the menu is rebuilt after columns change.
        mnuSortPopup.MenuItems.Clear()
        For Each column As DataGridViewColumn In dgvHist.Columns
            If column.Visible AndAlso Not String.IsNullOrEmpty(column.HeaderText) Then
                Dim item As New MenuItem(column.HeaderText)
                item.RadioCheck = True
                item.Tag = column.Name

                AddHandler item.Click, AddressOf OnSortMenuItemClick
                mnuSortPopup.MenuItems.Add(item)
            End If
        Next
    End Sub

    ''' <summary>A sort menu item sorts the history by the column its Tag names.</summary>
    Private Sub OnSortMenuItemClick(ByVal sender As Object, ByVal e As EventArgs)
        SortHistoryByColumn(CStr(DirectCast(sender, MenuItem).Tag))
    End Sub

    ''' <summary>
    ''' Enablement is checked again here because commands also come from code, such as
    ''' RefreshHistoryGrid issuing Sort, and not only from enabled buttons. Any exception, including
    ''' NotSupportedException for an unknown name, is shown in an error box instead of propagating.
    ''' The toolbar is refreshed afterwards in every case.
    ''' </summary>
    Private Sub ExecuteCommand(ByVal cmd As String)
        Try
            If Not IsCommandEnabled(cmd) Then Exit Sub

            Select Case cmd
                Case "AddRecord"    'добавить сумму удовлетворения требования в реестр
                    SaveNewPayment()
                Case "ChangeRecord" 'изменить сумму удовлетворения требования в реестре
                    UpdateExistingPayment()
                Case "DelRecord"    'удалить сумму удовлетворения требования в реестре
                    DeletePayment()
                Case "Sort"         'сортировка
                    ' Sorting targets the first visible column, and repeating the command flips
                    ' its direction through SortHistoryByColumn.
                    SortHistoryByColumn(dgvHist.Columns.GetFirstColumn(DataGridViewElementStates.Visible).Name)
                Case "Refresh"      'обновить сумму долга и перечень удовлетворений
                    RecalculateRests()
                Case Else
                    Throw New NotSupportedException("Unknown command")
            End Select
        Catch err As Exception
            Alert.ShowErrorBox(err)
        End Try
        UpdateToolBarState()
    End Sub

    Private Function ShouldLogChanges() As Boolean
        ' Logging happens only when the setting is on and the licence sets no debtor limit.
        If (Settings.Instance.ASaveLog AndAlso (Launcher.Host.MaxDebtors = 0)) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Builds a text description of the row (creation date, account name when that column exists
    ''' and is set, and amount) and hands it to LogsController. A blank category or a Nothing date
    ''' or amount means that value was not supplied. For edits, only the supplied values that differ
    ''' from the row are described, and an edit that changes nothing logs nothing.
    ''' </summary>
    Private Sub AddChangeLog(ByVal row As DataRow, ByVal LogsController As LogsController, ByVal IsDelete As Boolean, _
                             Optional ByVal CategoryOutcome As String = "", _
                             Optional ByVal DocDate As Date = Nothing, _
                             Optional ByVal Amount As Decimal = Nothing)
        Dim action As String = If(IsDelete, "Удалена запись ", "Изменена запись ")
        Dim s As String = String.Format("Запись от {0}", CDate(row("date_created")).ToShortDateString())
        If row.Table.Columns.Contains("account_name") AndAlso Not row.IsNull("account_name") Then
            s += String.Format(", счет: {0}", CStr(row("account_name")))
        End If
        s += String.Format(", сумма: {0}", CDbl(row("amount")))

        If Not IsDelete Then
            Dim NeedChangeCategory As Boolean = Not String.IsNullOrEmpty(CategoryOutcome) AndAlso (row.IsNull("category") OrElse (row("category") <> CategoryOutcome))
            ' A Date parameter left as Nothing equals Date.MinValue, so only a real date counts as
            ' supplied.
            Dim NeedChangeDocDate As Boolean = (DocDate <> Nothing) AndAlso (row.IsNull("docdate") OrElse (row("docdate") <> DocDate))
            ' The single DocDate argument is compared with both docdate and payment_date, so one
            ' call can report both dates as changed.
            Dim NeedChangePayDate As Boolean = (DocDate <> Nothing) AndAlso (row.IsNull("payment_date") OrElse (row("payment_date") <> DocDate))
            ' A Decimal left as Nothing equals 0, so a new amount of zero is treated here as not
            ' supplied.
            Dim NeedChangeAmount As Boolean = (Amount <> Nothing) AndAlso (row("amount") <> Amount)

            If Not (NeedChangeCategory OrElse NeedChangeDocDate OrElse NeedChangePayDate OrElse NeedChangeAmount) Then
                Exit Sub
            End If

            If NeedChangeAmount Then
                s += ", изменили сумму " & Util.FormatCurrency(row("amount")) & " на " & Util.FormatCurrency(Amount)
            End If

            If NeedChangeDocDate Then
                If row.IsNull("docdate") Then
                    s += ", установили дату документа " & CDate(DocDate).ToShortDateString()
                Else
                    s += ", изменили дату документа " & row("docdate").ToShortDateString() & " на " & CDate(DocDate).ToShortDateString()
                End If
            End If

            If NeedChangePayDate Then
                If row.IsNull("payment_date") Then
                    s += ", установили дату платежа " & CDate(DocDate).ToShortDateString()
                Else
                    s += ", изменили дату платежа " & row("payment_date").ToShortDateString() & " на " & CDate(DocDate).ToShortDateString()
                End If
            End If

            If NeedChangeCategory Then
                If row.IsNull("category") Then
                    s += ", установили категорию " & CStr(CategoryOutcome)
                Else
                    s += ", изменили категорию " & row("category") & " на " & CategoryOutcome
                End If
            End If

        End If

        ' Types are matched exactly with Is, one AddLogsToRow overload per row type, and a row of
        ' any other type gets no log entry.
        Dim rowType As Type = row.GetType()
        If rowType Is GetType(AccountDS.AccountTransactionRow) Then
            LogsController.AddLogsToRow(CType(row, AccountDS.AccountTransactionRow), action, s, WorkspaceState.CurrentUser.Id, _creditorId)
        End If
        If rowType Is GetType(InternalDS.AccountingSummaryRow) Then
            LogsController.AddLogsToRow(CType(row, InternalDS.AccountingSummaryRow), action, s, WorkspaceState.CurrentUser.Id, _creditorId)
        End If
        If rowType Is GetType(InternalDS.AccountingAllRow) Then
            LogsController.AddLogsToRow(CType(row, InternalDS.AccountingAllRow), action, s, WorkspaceState.CurrentUser.Id, _creditorId)
        End If
        If rowType Is GetType(InternalDS.AccountingOutcomeRow) Then
            LogsController.AddLogsToRow(CType(row, InternalDS.AccountingOutcomeRow), action, s, WorkspaceState.CurrentUser.Id, _creditorId)
        End If
        If rowType Is GetType(InternalDS.AccountingIncomeRow) Then
            LogsController.AddLogsToRow(CType(row, InternalDS.AccountingIncomeRow), action, s, WorkspaceState.CurrentUser.Id, _creditorId)
        End If

    End Sub

    ''' <summary>
    ''' Binds the grid to the history table and hides every column except paid date, paid sum,
    ''' remaining sum and the transaction link, then sorts.
    ''' </summary>
    Private Sub RefreshHistoryGrid()
        dgvHist.DataSource = GetCreditorRegDS.CreditorClaimHistory

        For Each col As DataGridViewColumn In dgvHist.Columns
            col.Visible = False
        Next

        DirectCast(dgvHist.Columns("paidDateCol"), DataGridViewTextBoxColumn).Visible = True
        DirectCast(dgvHist.Columns("paidSumCol"), DataGridViewTextBoxColumn).Visible = True
        DirectCast(dgvHist.Columns("restSumCol"), DataGridViewTextBoxColumn).Visible = True
        DirectCast(dgvHist.Columns("accTransactionLinkCol"), DataGridViewLinkColumn).Visible = True

        ' Going through ExecuteCommand sorts on the first visible column. If the grid is already
        ' sorted on that column, this flips the direction.
        ExecuteCommand("Sort")
    End Sub

    ''' <summary>
    ''' Returns a new dataset holding a copy of the claim row, overlaid with the unsaved values from
    ''' the form, plus copies of the current history rows. The helper works on this copy instead of
    ''' the form's own tables.
    ''' </summary>
    Private Function BuildClaimDataSet() As CreditorRegistryDS
        Dim creditDS As New CreditorRegistryDS()
        creditDS.CreditorClaim.ImportRow(GetClaimRow)
        Dim newClaim As CreditorRegistryDS.CreditorClaimRow = creditDS.CreditorClaim(0)

        'изменения, сделанные на форме свойств требования кредитора
        If ValidationContext.DateIsValid(mtbClaimDate, True) Then
            DBCommon.SetDbValue(newClaim, "claim_date", mtbClaimDate.Text, DBCommon.DBTypeEnum.Date)
        Else
            newClaim.Setclaim_dateNull()
        End If
        DBCommon.SetDbValue(newClaim, "claim_sum", txtClaimSum.Text, DBCommon.DBTypeEnum.Currency)
        DBCommon.SetDbValue(newClaim, "commitment", cbCommitment.Text, DBCommon.DBTypeEnum.String)
        newClaim._queue = _queue

        'изменения, сделанные в истории бухгалтерских записей
        For Each histRow As CreditorRegistryDS.CreditorClaimHistoryRow In
          GetCreditorRegDS.CreditorClaimHistory.
          Where(Function(X) X.RowState <> DataRowState.Deleted)
            creditDS.CreditorClaimHistory.ImportRow(histRow)
        Next

        Return creditDS
    End Function

    ''' <summary>
    ''' In enterprise mode, the user needs Create permission to add. If the check itself throws, the
    ''' error is only logged and the add goes ahead.
    ''' </summary>
    Private Sub SaveNewPayment()
        Try
            If Common.g_IsEnterprise Then
                If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                    Exit Sub
                End If
            End If
        Catch exept As Exception
            _log.Error(exept)
        End Try

        Dim CrReg As CreditorRegistryDS = BuildClaimDataSet()
        ' Passing Nothing as the history id asks for a new payment row. A Nothing result leaves
        ' everything unchanged.
        Dim EfrsbSetting As ClaimHistoryState = ClaimHistoryHelper.SelectHistoryRow(CrReg, _creditorId, Nothing, Me)
        If EfrsbSetting IsNot Nothing Then
            If EfrsbSetting.NeedAddOutcome Then
                ' The transaction is created before the import so that the outcome_id it writes
                ' into HistRow is carried by the copy that ImportRow makes.
                CreateOutcomeTransaction(CrReg, EfrsbSetting)
            End If

            GetCreditorRegDS.CreditorClaimHistory.ImportRow(EfrsbSetting.HistRow)
            RecalculateRests()
            ValidateClaim()
        End If
    End Sub

    ''' <summary>
    ''' Opens the transaction form for a payment built from the history row's sum_paid and
    ''' date_paid, with amount and payment date read-only and the DontSaveInDB flag set. If the form
    ''' returns a model, the history row takes the id of its first transaction, and the accounts are
    ''' merged into GetAccountDS.
    ''' </summary>
    Private Sub CreateOutcomeTransaction(ByVal CrReg As CreditorRegistryDS, ByVal historyState As ClaimHistoryState)

        Dim TransactionSetting = New AccountTransactionForm.FormOptions()
        TransactionSetting.AddSettingFlag(AccountTransactionForm.FieldOptions.ReadOnlyAmount)
        TransactionSetting.AddSettingFlag(AccountTransactionForm.FieldOptions.ReadOnlyPaymentDate)
        TransactionSetting.AddSettingFlag(AccountTransactionForm.FieldOptions.DontSaveInDB)

        Dim AccDS = TransactionHelper.CreatePaymentTransactions(ManProcRow, CrReg, historyState.HistRow.sum_paid, historyState.HistRow.date_paid)
        Dim model = TransactionHelper.EditAccountTransaction(_creditorId, AccDS, Nothing, _claimId, CrReg, Nothing, True, False, TransactionSetting, Me)
        If model IsNot Nothing Then
            historyState.HistRow.outcome_id = model.AccDS.AccountTransaction.First.transaction_id
            GetAccountDS.Merge(model.AccDS)
        End If
    End Sub

    ''' <summary>
    ''' Edits the selected payment, which IsCommandEnabled guarantees exists when called through
    ''' ExecuteCommand. It needs the same Create permission as adding.
    ''' </summary>
    Private Sub UpdateExistingPayment()
        Try
            If Common.g_IsEnterprise Then
                If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                    Exit Sub
                End If
            End If
        Catch exept As Exception
            _log.Error(exept)
        End Try

        Dim CrReg As CreditorRegistryDS = BuildClaimDataSet()

        Dim EfrsbSetting As ClaimHistoryState = ClaimHistoryHelper.SelectHistoryRow(CrReg, _creditorId, SelectedHistRow.hist_id, Me)
        If EfrsbSetting IsNot Nothing Then
            ' The linked transaction and the form fields are synced from the edited row before it
            ' is merged back into the form's history table.
            SyncOutcomeFromHistory(EfrsbSetting)

            GetCreditorRegDS.CreditorClaimHistory.Merge(CrReg.CreditorClaimHistory)
            RecalculateRests()
            ValidateClaim()
        End If
    End Sub

    ''' <summary>
    ''' If the row's outcome transaction is found in GetAccountDS, the user is told what will change
    ''' and the transaction is updated from the row. If it is not found, the dangling outcome_id is
    ''' cleared. When the claim itself came from that same transaction, the claim's sum and date
    ''' fields are also updated to match the payment.
    ''' </summary>
    Private Sub SyncOutcomeFromHistory(ByVal historyState As ClaimHistoryState)
        If Not historyState.HistRow.Isoutcome_idNull() Then
            Dim TransactionRow As AccountDS.AccountTransactionRow = GetAccountDS.AccountTransaction.FindBytransaction_id(historyState.HistRow.outcome_id)

            If TransactionRow IsNot Nothing Then
                Dim message As String = DescribeOutcomeChanges(TransactionRow, historyState.HistRow)
                If Not String.IsNullOrEmpty(message) Then
                    Alert.Info(Me, message)
                End If

                If Not TransactionRow.Ismerge_idNull() AndAlso TransactionRow.merge_id <> Guid.Empty Then
                    'это старый механизм объеднения
                    For Each TransactionRow In
                        GetAccountDS.AccountTransaction.Where(Function(X) Not X.Ismerge_idNull() AndAlso (X.merge_id = TransactionRow.merge_id)).ToArray()
                        TransactionHelper.SyncTransactionWithClaimHistory(TransactionRow, historyState.HistRow)
                    Next
                Else
                    TransactionHelper.SyncTransactionWithClaimHistory(TransactionRow, historyState.HistRow)
                End If

            Else
                historyState.HistRow.Setoutcome_idNull()
            End If

            If Not GetClaimRow.Istransaction_idNull() AndAlso Not historyState.HistRow.Isoutcome_idNull() AndAlso GetClaimRow.transaction_id = historyState.HistRow.outcome_id Then
                ' The sum field is overwritten when it does not hold a valid amount or when it
                ' differs from sum_paid.
                If Not ValidationContext.CurrencyIsValid(txtClaimSum) OrElse CDbl(txtClaimSum.Text) <> Convert.ToDouble(historyState.HistRow.sum_paid) Then
                    txtClaimSum.Text = CStr(historyState.HistRow.sum_paid)
                End If

                If CDate(mtbClaimDate.Text) <> historyState.HistRow.date_paid Then
                    mtbClaimDate.Text = CStr(historyState.HistRow.date_paid)
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Returns an empty string when the helper finds no differences. Otherwise it returns the
    ''' linked-outcome notice, with the claim mentioned too when the claim came from that outcome,
    ''' followed by ": " and the list of differences.
    ''' </summary>
    Private Function DescribeOutcomeChanges(ByVal transactionRow As AccountDS.AccountTransactionRow, ByVal histRow As CreditorRegistryDS.CreditorClaimHistoryRow) As String
        Dim sb As New StringBuilder()
        Dim changes As String = TransactionHelper.DescribeClaimHistoryDifference(transactionRow, histRow)
        If Not String.IsNullOrEmpty(changes) Then
            sb.Append("Будут внесены изменения в связанный расход")
        End If
        If Not String.IsNullOrEmpty(changes) AndAlso Not GetClaimRow.Istransaction_idNull() AndAlso GetClaimRow.transaction_id = histRow.outcome_id Then
            sb.Append(" и текущее требование")
        End If
        If Not String.IsNullOrEmpty(changes) Then
            sb.Append(": ").Append(changes)
        End If
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Refuses to delete a payment whose outcome is the transaction the claim was created from, or
    ''' one whose transaction window is open (_linkedTransactionId). Otherwise it asks for
    ''' confirmation, deletes the linked transactions and then the history row, and recalculates.
    ''' </summary>
    Private Sub DeletePayment()
        Try
            If Common.g_IsEnterprise Then
                If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Delete) Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                    Exit Sub
                End If
            End If
        Catch exept As Exception
            _log.Error(exept)
        End Try

        ' A selected row is guaranteed only on the ExecuteCommand path, where DelRecord requires
        ' one.
        Dim Hist As CreditorRegistryDS.CreditorClaimHistoryRow = SelectedHistRow

        If (Not Hist.Isoutcome_idNull AndAlso Not GetCreditorRegDS.CreditorClaim(0).Istransaction_idNull AndAlso
                                                     Hist.outcome_id = GetCreditorRegDS.CreditorClaim(0).transaction_id) Then
            Alert.Info(Me, String.Format("Текущее требование было создано при регистрации расхода со средств должника, в связи с чем требование не может быть непогашенным и удаление невозможно."))
            Exit Sub
        End If

        If (Not Hist.Isoutcome_idNull AndAlso _linkedTransactionId <> Guid.Empty AndAlso Hist.outcome_id = _linkedTransactionId) Then
            Alert.Info(Me, "Невозможно удалить запись о погашении, так как открыто окно свойств расхода.")
            Exit Sub
        End If

        Dim sb As New StringBuilder()
        sb.AppendLine("Вы действительно хотите удалить выделенную запись о погашении?")
        If Not Hist.Isoutcome_idNull Then
            sb.AppendLine("Будет удалена запись о денежных средствах, созданная из погашения.")
        End If

        ' The prompt warns about the linked money record only when outcome_id is set.
        If Alert.YesNo(Me, sb.ToString()) Then
            If Not Hist.Isoutcome_idNull Then
                Dim AccountTransactionRow As AccountDS.AccountTransactionRow = GetAccountDS.AccountTransaction.FindBytransaction_id(Hist.outcome_id)
                If AccountTransactionRow IsNot Nothing Then
                    If Not AccountTransactionRow.Ismerge_idNull() AndAlso AccountTransactionRow.merge_id <> Guid.Empty Then
                        'это старый механизм объеднения 
                        For Each AccountTransactionRow In
                            GetAccountDS.AccountTransaction.Where(Function(X) Not X.Ismerge_idNull() AndAlso (X.merge_id = AccountTransactionRow.merge_id)).ToArray()
                            AccountTransactionRow.Delete()
                        Next
                    Else
                        AccountTransactionRow.Delete()
                    End If
                End If
            End If
            ' RecalculateRests runs after the row is marked deleted, so the remaining sums are
            ' recomputed without it.
            Hist.Delete()
            RecalculateRests()
            ValidateClaim()
        End If


    End Sub

    ''' <summary>
    ''' Clicking the current sort column alternates ascending and descending (asc, desc, asc on
    ''' three clicks). Any other column starts ascending.
    ''' </summary>
    Private Sub SortHistoryByColumn(ByVal col As String)
        Dim column As DataGridViewColumn = dgvHist.Columns(col)
        If dgvHist.SortedColumn IsNot Nothing AndAlso dgvHist.SortedColumn.Name = col Then
            If dgvHist.SortOrder = SortOrder.Ascending Then
                dgvHist.Sort(column, System.ComponentModel.ListSortDirection.Descending)
            Else
                dgvHist.Sort(column, System.ComponentModel.ListSortDirection.Ascending)
            End If
        Else
            dgvHist.Sort(column, System.ComponentModel.ListSortDirection.Ascending)
        End If
    End Sub

    ''' <summary>
    ''' Creates and adds a history row that pays off the whole claim: the date and sum come from the
    ''' claim, the remaining sum is 0, and outcome_id is the claim's own transaction_id.
    ''' </summary>
    Private Function CreateHistoryRow() As CreditorRegistryDS.CreditorClaimHistoryRow
        Dim newHistRow As CreditorRegistryDS.CreditorClaimHistoryRow = GetCreditorRegDS.CreditorClaimHistory.NewCreditorClaimHistoryRow
        newHistRow.hist_id = Guid.NewGuid()
        newHistRow.claim_id = GetClaimRow.claim_id
        newHistRow.outcome_id = GetClaimRow.transaction_id

        newHistRow.date_paid = GetClaimRow.claim_date
        newHistRow.sum_paid = GetClaimRow.claim_sum
        newHistRow.sum_rest = 0

        newHistRow.root_id = newHistRow.hist_id 'заполняем root_id чтобы при первом открытии была сортировка по дате платежа корректной

        GetCreditorRegDS.CreditorClaimHistory.AddCreditorClaimHistoryRow(newHistRow)
        Return newHistRow
    End Function

#End Region

End Class

End Namespace
