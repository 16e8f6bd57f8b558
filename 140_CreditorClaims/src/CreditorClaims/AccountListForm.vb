' Lists the accounting groups of one procedure identified by a Guid, shows each with its remaining
' amount, and lets the user create, edit and delete them and mark one as main. UpdateList is the
' single refresh path: it reloads every account into a BindingSource of AccountListItem wrappers
' and records the main DebtorsFounds account in accountMainId. It then adjusts the buttons, the
' selection and the panel layout, and each action that changes data calls it again afterwards. In
' enterprise mode, the create, delete and assign actions first check the current user's rights
' against the project group loaded in the constructor. Editing a check box in the grid writes
' straight to the store through the wrapper's property setter.
Imports OBVEVO.Data
Imports OBVEVO.Data.AccountDS.AccountRow
Imports OBVEVO.Data.BO
Imports OBVEVO.Common
Imports OBVEVO.Common.Alert

Imports GARTARO.Data.CS.Account.Model
Imports GARTARO.Data.CS.ImportBankStatement.Model
Imports GARTARO.Data.CS.UserPermission
Imports GARTARO.Domain
Imports GARTARO.UserPermission
Imports GARTARO.Common.CS
Imports OBVEVO.Analytics

Namespace CreditorClaims
    Public Class AccountListForm

        ''' <summary>
        ''' Runs designer initialization before reporting the screen view, so the reported name is
        ''' the form's designed Text.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            InitializeComponent()
            GoogleAnalytics.Instance.SendScreen(Text)
        End Sub

        Private _manproc_id As System.Guid
        ''' <summary>
        ''' Holds the id of the main DebtorsFounds account found by UpdateList. Guid.Empty means
        ''' none was found, which keeps the assign button and the not-found label visible and the
        ''' create panel shown.
        ''' </summary>
        Private accountMainId As Guid = Guid.Empty
        ''' <summary>
        ''' Stays Nothing outside enterprise mode. It is read only by the permission checks, which
        ''' run only in enterprise mode.
        ''' </summary>
        Private ReadOnly _fpManProcUserGroup As ProjectGroup
        ''' <summary>
        ''' Data source of the grid. Its items are AccountListItem objects, and every handler casts
        ''' DataBoundItem back to that type.
        ''' </summary>
        Private ReadOnly _accounts_src As New BindingSource

        ''' <summary>
        ''' Chains to the parameterless constructor first, so the controls exist before the
        ''' procedure id and the project group are stored.
        ''' </summary>
        Public Sub New(ByVal manproc_id As Guid)
            Me.New()
            _manproc_id = manproc_id
            If Common.g_IsEnterprise Then
                _fpManProcUserGroup = ProjectGroupController.Instance.GetByManProcId(_manproc_id)
            End If
        End Sub

        Private Sub FormAccountList_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            Try
                ' Shifts the form 120 pixels left and 80 up from its starting position before the
                ' list is loaded. Any failure while loading shows the error and closes the form.
                Left = Left - 120
                Top = Top - 80
                UpdateList()
            Catch ex As Exception
                ShowErrorBox(ex)
                Close()
            End Try
        End Sub

        ''' <summary>
        ''' Once a main DebtorsFounds account exists, hides the creation panel and moves the grid up
        ''' to Top 5, growing the grid and lifting the buttons by the freed height. Example: with
        ''' the grid at Top 60, diff is 55, so the grid gains 55 pixels and each button moves up 55.
        ''' A later call finds Top already at 5, so diff is 0 and nothing moves again.
        ''' </summary>
        Private Sub UpdateCreateAccountGroupPanel()
            If accountMainId <> Guid.Empty Then
                Dim diff As Integer = dgvAccounts.Top
                dgvAccounts.Top = 5
                diff = diff - dgvAccounts.Top
                dgvAccounts.Height += diff

                btnCancel.Top -= diff
                btnDelete.Top -= diff
                btnEdit.Top -= diff
                btnNew.Top -= diff
                btnAssignDeptorAccountGroup.Top -= diff

                pnlCreateDebtorAccountGroup.Visible = False
            End If
        End Sub

        Private Sub UpdateList()
            ' Remembers the selected row index so the selection can be restored after the list is
            ' rebuilt. It is 0 when no cell is selected.
            Dim addIndex As Integer =
                If(dgvAccounts.CurrentCell Is Nothing, 0, dgvAccounts.CurrentCell.RowIndex)

            _accounts_src.Clear()
            Dim ads As AccountDS = AccountBO.GetAll(_manproc_id, Nothing)
            For Each accountRecord As AccountDS.AccountRow In ads.Account
                Dim accountId As Guid = accountRecord.account_id
                ' Remaining amount computed with the largest representable date as the cutoff, so
                ' no date limit applies.
                Dim currentSum As Decimal =
                    AccountBO.CalculateRestAmount(accountId, Date.MaxValue.Date)
                ' Mortgage groups also add the balance of the procedure's Mortgage-type accounts.
                ' For example, a remainder of 1000 plus a Mortgage balance of 500 shows as 1500.
                If accountRecord.account_group = AccountingGroupsEnum.Mortgage Then
                    currentSum +=
                        AccountGroupInfoHelper.GetBalanceSumByType(_manproc_id, AccountTypeEnum.Mortgage)
                End If

                ' If several rows match, the last one in the loop is kept.
                If CheckDeptorAccountGroup(accountRecord) Then
                    accountMainId = accountRecord.account_id
                End If
                Dim dgvRow As New AccountListItem(accountRecord, currentSum)
                _accounts_src.Add(dgvRow)
            Next

            dgvAccounts.DataSource = _accounts_src

            ' The button and the label are shown only while no main DebtorsFounds account has been
            ' found.
            btnAssignDeptorAccountGroup.Visible = accountMainId = Guid.Empty
            lblDeptorAccountGroupNotFound.Visible = accountMainId = Guid.Empty

            If dgvAccounts.Rows.Count > 0 Then
                ' If rows were removed, falls back to the first row. For example, an old index of
                ' 5 with only 3 rows left selects row 0.
                If dgvAccounts.Rows.Count <= addIndex Then
                    addIndex = 0
                End If
                'NOTE: Такая степень защищенности нужна ввиду Errors по датагриду
                Try
                    ' Setting the current cell makes this row the CurrentRow that the edit, delete
                    ' and assign handlers read.
                    dgvAccounts.CurrentCell = dgvAccounts.Rows(addIndex).Cells(1)
                Catch ex As Exception
                End Try
            End If

            ' Must run after the loop above has set accountMainId.
            UpdateCreateAccountGroupPanel()
        End Sub

        ''' <summary>
        ''' True only for a row flagged is_main whose group is set and equals DebtorsFounds; a null
        ''' group gives False. The result is used both to record accountMainId and to bold the row
        ''' in the grid.
        ''' </summary>
        Private Function CheckDeptorAccountGroup(ByVal accountRecord As AccountDS.AccountRow) As Boolean
            Dim isDeptorAccountGroup As Boolean = False
            Dim main_flag As Boolean = accountRecord.is_main
            If Not accountRecord.Isaccount_groupNull Then
                Dim group_flag As Integer = AccountingGroupsEnum.DebtorsFounds
                If accountRecord.account_group = group_flag Then
                    isDeptorAccountGroup = True
                End If
            End If
            If Not main_flag Then Return False
            Return isDeptorAccountGroup
        End Function

        Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
            If Common.g_IsEnterprise Then
                Try
                    ' If the check itself throws, the error is shown and nothing is created.
                    If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _fpManProcUserGroup, AppCommands.CommonEmployer.Create) Then
                        Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
                        Return
                    End If
                Catch ex As Exception
                    ShowErrorBox(ex)
                    Return
                End Try
            End If
            ' Guid.Empty as the account id opens the dialog for a new group. The list is reloaded
            ' only when the dialog returns OK.
            Dim frm As New AccountGroupForm2(Guid.Empty, _manproc_id)
            If frm.ShowDialog(Me) = DialogResult.OK Then
                UpdateList()
            End If
        End Sub

        Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click
            If dgvAccounts.CurrentRow Is Nothing Then Return
            Dim dgvItem As AccountListItem = CType(dgvAccounts.CurrentRow.DataBoundItem, AccountListItem)
            ' Reloads the account from the store rather than using the grid's row, so the dialog
            ' works on current data.
            Dim account_ds As AccountDS = AccountBO.GetById(dgvItem.GetRow.account_id)
            Dim accountRecord As AccountDS.AccountRow = account_ds.Account(0)
            ' Mortgage groups are edited through a different dialog that also works on the
            ' DeptorAccountDS rows of the procedure's deptor_id.
            If (Not accountRecord.Isaccount_groupNull AndAlso accountRecord.account_group = AccountingGroupsEnum.Mortgage) Then
                Dim manproc_ds As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(accountRecord.manproc_id)
                Dim manproc_row As ManagerProcedureDS.ManagerProcedureRow = manproc_ds.ManagerProcedure(0)
                Dim deptor_account_ds As DeptorAccountDS = DeptorAccountBO.GetByDeptorId(manproc_row.deptor_id)
                Dim frm As New AccountGroupForm(LicenseManager2.CurrentLicense.license_id, WorkspaceState.MaxSupportDate, deptor_account_ds, manproc_row.deptor_id)
                frm.Text = $"{frm.Text} Залоговый"
                frm.AccountGroupInfo = AccountGroupInfoHelper.GetAccountGroupInfo(accountRecord, deptor_account_ds)
                ' On OK, the dialog's values are copied back into the account row and the
                ' DeptorAccountDS rows. The account, the report visibility of its linked
                ' transactions and the DeptorAccountDS rows are then saved in that order before
                ' the list is refreshed.
                If frm.ShowDialog = DialogResult.OK Then
                    AccountGroupInfoHelper.FillAccountGroupInfo(frm.AccountGroupInfo, accountRecord, deptor_account_ds)
                    AccountBO.Update(account_ds)
                    AccountBO.UpdateAllLinkedTransactionsReportVisibility(accountRecord.account_id, accountRecord.inreport, Nothing)
                    DeptorAccountBO.UpdateAll(deptor_account_ds)
                    UpdateList()
                End If
            Else
                ' Any other group opens the same dialog used for creation, passing the existing
                ' account id.
                Dim frm As New AccountGroupForm2(dgvItem.GetRow.account_id, _manproc_id)
                If frm.ShowDialog(Me) = DialogResult.OK Then
                    UpdateList()
                End If
            End If
        End Sub

        Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
            If dgvAccounts.CurrentRow Is Nothing Then Return

            If Common.g_IsEnterprise Then
                Try
                    If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _fpManProcUserGroup, AppCommands.CommonEmployer.Delete) Then
                        Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
                        Return
                    End If
                Catch ex As Exception
                    ShowErrorBox(ex)
                    Return
                End Try
            End If

            Dim dgvItem As AccountListItem = CType(dgvAccounts.CurrentRow.DataBoundItem, AccountListItem)
            ' Deletion is blocked when the account has any transaction whose type is not Initial.
            ' An account with no transactions, or for example three transactions all of type
            ' Initial, may still be deleted after confirmation.
            Dim at_ds As AccountDS = AccountTransactionBO.GetByAccountId(dgvItem.GetRow.account_id)
            If at_ds.AccountTransaction.Count > 0 Then
                Dim isOnlySystemTransaction As Boolean = True
                For Each transactionRecord As AccountDS.AccountTransactionRow In at_ds.AccountTransaction
                    Dim is_system_transaction As Boolean =
                        (transactionRecord.transaction_type = AccountTransactionBO.AccountTransactionTypes.Initial)
                    If Not is_system_transaction Then
                        isOnlySystemTransaction = False
                        Exit For
                    End If
                Next
                If Not isOnlySystemTransaction Then
                    Warning(Nothing,
                            String.Format("По выбранной вами учётной группе ""{0}"" имеются денежные операции, поэтому её удаление невозможно",
                                          dgvItem.Name))
                    Exit Sub
                End If
            End If
            ' Deletes only after the user confirms, then reloads so the removed row disappears.
            If YesNo(Me, String.Format("Вы уверены что хотите удалить учётную группу ""{0}""?", dgvItem.Name)) Then
                AccountBO.Delete(dgvItem.GetRow.account_id)
                UpdateList()
            End If
        End Sub

        Private Sub DgvAccountsDoubleClicked(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgvAccounts.CellDoubleClick
            ' Header double-clicks give RowIndex -1 and are ignored, while a data row opens the
            ' same path as the edit button.
            If e.RowIndex > -1 Then
                btnEdit_Click(Nothing, Nothing)
            End If
        End Sub

        ''' <summary>
        ''' Groups whose code is a defined AccountingGroupsEnum value can't be deleted. The assign
        ''' button is enabled for such groups only when the group is DebtorsFounds, and for every
        ''' group with no code or an undefined code.
        ''' </summary>
        Private Sub dgvAccounts_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles dgvAccounts.SelectionChanged
            If dgvAccounts.Rows.Count > 0 Then

                Dim dgvItem As AccountListItem = CType(dgvAccounts.CurrentRow.DataBoundItem, AccountListItem)
                Dim isVerifiedTypeAccountingGroup As Boolean = False
                Dim isMainAccountType As Boolean = False
                If Not dgvItem.GetRow.Isaccount_groupNull Then
                    'используется в интерфейсной таблице AccountTypeList
                    If [Enum].IsDefined(GetType(AccountingGroupsEnum), dgvItem.GetRow.account_group) Then
                        isVerifiedTypeAccountingGroup = True
                    End If
                    If isVerifiedTypeAccountingGroup Then
                        isMainAccountType = dgvItem.GetRow.account_group = CInt(AccountingGroupsEnum.DebtorsFounds)
                    End If
                End If
                btnDelete.Enabled = Not isVerifiedTypeAccountingGroup

                btnAssignDeptorAccountGroup.Enabled =
                    If(isVerifiedTypeAccountingGroup, isMainAccountType, True)
            Else
                btnDelete.Enabled = False
                btnAssignDeptorAccountGroup.Enabled = False
            End If
        End Sub

        Private Sub btnAssignDeptorAccountGroup_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAssignDeptorAccountGroup.Click
            If Common.g_IsEnterprise Then
                Try
                    If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _fpManProcUserGroup, AppCommands.CommonEmployer.Update) Then
                        Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
                        Return
                    End If
                Catch ex As Exception
                    ShowErrorBox(ex)
                    Return
                End Try
            End If

            ' The permission check runs before the selection check, so a denied user is warned
            ' even when no row is selected.
            If dgvAccounts.CurrentRow Is Nothing Then Return
            ' Marks the selected account as main, then reloads so accountMainId, the buttons and
            ' the bold row follow the new state.
            AccountBO.SetMainAccount(CType(dgvAccounts.CurrentRow.DataBoundItem,
                                           AccountListItem).GetRow.account_id)
            UpdateList()
        End Sub

        ''' <summary>
        ''' Runs for each formatted cell, so every cell of the main DebtorsFounds row is drawn in
        ''' bold.
        ''' </summary>
        Private Sub DgvAccountsCellFormatting(ByVal sender As DataGridView, ByVal e As DataGridViewCellFormattingEventArgs) Handles dgvAccounts.CellFormatting
            If e.RowIndex > -1 Then
                Dim dgvItem As AccountListItem = CType(sender.Rows(e.RowIndex).DataBoundItem, AccountListItem)
                If CheckDeptorAccountGroup(dgvItem.GetRow) Then
                    e.CellStyle.Font = New Font(e.CellStyle.Font, FontStyle.Bold)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Commits each edit as soon as the cell becomes dirty, so toggling a check box reaches the
        ''' bound item's setter, and therefore the store, at once instead of when the cell loses
        ''' focus.
        ''' </summary>
        Private Sub dgvAccounts_CurrentCellDirtyStateChanged(ByVal sender As DataGridView, ByVal e As EventArgs) Handles dgvAccounts.CurrentCellDirtyStateChanged
            sender.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End Sub

        ''' <summary>
        ''' Grid row wrapper around an account row and the remainder computed when the list was
        ''' built. The remainder is not updated until UpdateList creates new items.
        ''' </summary>
        Protected Class AccountListItem
            Private ReadOnly _accountRecord As AccountDS.AccountRow
            Private ReadOnly _currentSum As Decimal
            Private _name As String

            ReadOnly Property GetRow As AccountDS.AccountRow
                Get
                    Return _accountRecord
                End Get
            End Property

            ReadOnly Property Name As String
                Get
                    ' The name is looked up on first read and cached. An empty result is looked up
                    ' again on each read.
                    If String.IsNullOrEmpty(_name) Then
                        _name = AccountingAllController2.GetAccountName(_accountRecord)
                    End If
                    Return _name
                End Get
            End Property

            ReadOnly Property CurrentRemainder As String
                Get
                    ' Formats the remainder captured at construction rather than recalculating it.
                    Return Util.FormatCurrency(_currentSum)
                End Get
            End Property

            Property IsShowInAccountingSummary As Boolean
                Get
                    Return _accountRecord.is_show_in_accounting_summary
                End Get
                Set(ByVal Value As Boolean)
                    ' Writes the flag into the shared account row and saves it immediately. A
                    ' statistic event is sent only when the flag is turned on.
                    _accountRecord.is_show_in_accounting_summary = Value
                    AccountBO.UpdateShowInAccountingSummary(GetRow, Nothing)
                    If Value Then Interop.Datamart.DMStatisticSender.Instance.SendStatistic(String.Empty, String.Empty, String.Empty, Interop.Datamart.DMStatisticSections.SetCheckBoxIsShowInAccountingSummary)
                End Set
            End Property

            Sub New(ByVal accountRecord As AccountDS.AccountRow, ByVal sum As Decimal)
                _accountRecord = accountRecord
                _currentSum = sum
            End Sub

        End Class
    End Class
End Namespace
