' Drives the cash-accounting grid. It maps command strings to enable and check states and to
' handlers that open dialogs for income, outcomes, transfers, cloning, confirmation, deletion,
' account filters and printed documents. Handlers read the selection and current row from
' AMAState. After a dialog succeeds they re-enter DoCommand with "Refresh" and, where a new row
' exists, select it again in the grid. Deletion first collects the selected rows and their paired
' transfers, sorts out linked claims and debtor debts, asks the user, then hands the database work
' to Delete_AccountTransiction. ActionCatalog defines the menu actions, and their command strings
' must match the Select Case branches in EnabledCommand and DoCommand.
Imports System.Text
Imports System.ComponentModel
Imports OBVEVO.Common
Imports OBVEVO.UIBase
Imports OBVEVO.Data
Imports OBVEVO.Data.InternalDS
Imports OBVEVO.Analytics
Imports OBVEVO.Reports
Imports OBVEVO.Reports.CS.ReportLib
Imports GARTARO.UserPermission
Imports GARTARO.Common.CS
Imports GARTARO.Data.CS.Documents.AdvanceReport
Imports Interop.Instruction
Imports Interop.Datamart

Namespace CreditorClaims
''' <summary>
''' Учёт денежных средств
''' </summary>
''' <remarks></remarks>
Public Class AccountingController
    Inherits GridViewBase

    ''' <summary>
    ''' Название раздела для аналитики движений по счетам
    ''' </summary>
    ''' <remarks></remarks>
    Protected Friend AnalyticsSectionName As String = "Движение (старый)"

    ''' <summary>
    ''' Shared holder for the most recent controller. The constructor, CreateInstance and the
    ''' AccountingControllerInstance setter all write it, so whichever of them ran last decides what
    ''' other code sees.
    ''' </summary>
    Private Shared _instance As AccountingController = Nothing

    ''' <summary>
    ''' Besides initialising the base grid view, the constructor registers the new object as the
    ''' shared instance. Building a second controller therefore replaces the first in
    ''' AccountingControllerInstance.
    ''' </summary>
    Public Sub New(ByVal view As IView)
        MyBase.New(view)
        _instance = Me
    End Sub

#Region "Свойства"

    ''' <summary>
    ''' Reads and writes the same shared field that the constructor sets. Assigning Nothing here
    ''' makes later readers get Nothing until another controller is built.
    ''' </summary>
    Public Shared Property AccountingControllerInstance As AccountingController
        Get
            Return _instance
        End Get
        Set(value As AccountingController)
            _instance = value
        End Set
    End Property

    ''' <summary>
    ''' True only when a current row exists and its transaction_type is Income, Outcome or Transfer.
    ''' Any other type code, such as 5, returns False. The same check gates the
    ''' "AccountTransactionCopy" command in EnabledCommand and is repeated inside
    ''' DocCommandsSelectAccount4.
    ''' </summary>
    Private ReadOnly Property IsCloned() As Boolean
        Get
            ' With no current row the property returns False, so cloning stays disabled when
            ' nothing is focused. This check also keeps the CInt conversions below from reading a
            ' missing row.
            If Not Me.AMAState.CurrentRow Is Nothing Then
                Return CInt(Me.AMAState.CurrentRow("transaction_type")) = DBCommon.AccountingTypeEnum.Income OrElse _
                CInt(Me.AMAState.CurrentRow("transaction_type")) = DBCommon.AccountingTypeEnum.Outcome OrElse _
                CInt(Me.AMAState.CurrentRow("transaction_type")) = DBCommon.AccountingTypeEnum.Transfer
            End If
            Return False
        End Get
    End Property
#End Region

#Region " Methods "

    ''' <summary>
    ''' Builds a controller for the view and stores it in the shared field. The constructor has
    ''' already stored the same object there, so the assignment here writes the same reference
    ''' again.
    ''' </summary>
    Public Shared Sub CreateInstance(ByVal view As IView)
        _instance = New AccountingController(view)
    End Sub

    ''' <summary>
    ''' Casts the content view's state to AccountingViewState with CType, which throws
    ''' InvalidCastException if the state is of another type. Only DocCommandsAccountAll uses it, to
    ''' tell the toolbar that the account filter changed.
    ''' </summary>
    Private ReadOnly Property AccountingBaseViewState() As AccountingViewState
        Get
            Return CType(Me.AMAState.ContentView.State, AccountingViewState)
        End Get
    End Property

    ''' <summary>
    ''' Negates the global lite flag. Only the "PrintAdvanceReport" case in EnabledCommand uses
    ''' this, so the advance report stays disabled in the lite build.
    ''' </summary>
    Protected Function IsFullVersion() As Boolean
        Return Not OBVEVO.Common.Common.g_IsLite
    End Function

#End Region ' Methods

#Region "Commands"

    ''' <summary>
    ''' Every case handled locally requires a selected procedure. DoCommand checks this function
    ''' first, so a command that returns False here is silently ignored there rather than reported.
    ''' Commands not listed fall through to the base grid view.
    ''' </summary>
    Public Overrides Function EnabledCommand(ByVal command As String) As Boolean
        Dim CurrentProcSelected = Me.AMAState.IsProcedureSelected

        Select Case command
            Case "AccountTransactionProps"
                ' Properties need exactly one selected row, because
                ' DocCommandsAccountTransactionProps reads CurrentRow("transaction_id").
                Return CurrentProcSelected AndAlso Me.AMAState.IsSingle
            Case "AccountTransactionCopy"
                ' Cloning also needs IsCloned, so a single selected row of a type other than
                ' Income, Outcome or Transfer keeps the copy command greyed out.
                Return CurrentProcSelected AndAlso Me.AMAState.IsSingle AndAlso Me.IsCloned
            Case "ConfirmAccountTransaction"
                Dim FlagEnabled As Boolean = False
                ' Confirmation is offered only when the first selected row is an
                ' AccountingSummaryRow, that is, in the summary grid. For example, a selection of
                ' one unconfirmed outcome and one income enables it. A selection of only incomes,
                ' or only confirmed outcomes and transfers, leaves FlagEnabled False.
                If Me.AMAState.SelectedRows.Count > 0 AndAlso Me.AMAState.SelectedRows(0).GetType Is GetType(AccountingSummaryRow) Then
                    Dim outcomeRows = (From accountroship As AccountingSummaryRow In Me.AMAState.SelectedRows
                                       Where accountroship.transaction_type = DBCommon.AccountingTypeEnum.Outcome OrElse accountroship.transaction_type = DBCommon.AccountingTypeEnum.Transfer).ToList()
                    FlagEnabled = outcomeRows.Count > 0 AndAlso outcomeRows.Any(Function(accountroship) Not accountroship.outcome_is_confirmed)
                End If
                Return CurrentProcSelected AndAlso Me.AMAState.IsHasSelection AndAlso FlagEnabled
            Case "DeleteAccountTransaction", "BDelete"
                ' Deletion needs at least one selected row. DocCommandsDeleteAccountTransaction
                ' then handles single and multiple selections itself.
                Return CurrentProcSelected AndAlso Me.AMAState.IsHasSelection
            Case "Filters", "NewAccountTransactionMenu", "NewAccountTransactionPostOutcome", "AccountList", "PrintExpenseInventory", "GridSettingsMenu", "BInsert"
                Return CurrentProcSelected
            Case "Budget"
                ' "Budget" and "PrintBudget" share the same rule: a selected procedure plus the
                ' workspace flag that shows the budget.
                Return CurrentProcSelected AndAlso WorkspaceState.IsShowBudget
            Case "PrintBudget"
                Return CurrentProcSelected AndAlso WorkspaceState.IsShowBudget
            Case "PrintAdvanceReport"
                Return CurrentProcSelected AndAlso IsFullVersion()
            Case Else
                Return MyBase.EnabledCommand(command)
        End Select
    End Function

    ''' <summary>
    ''' Dynamic commands of the form "Account.&lt;guid&gt;" come from AccountActions. They are
    ''' checked when the GUID after the eight-character prefix equals the shared
    ''' AccountingViewState.AccountingAccount filter. The remaining section keys are compared
    ''' against AMAState.AccountingSummarySectionKey.
    ''' </summary>
    Public Overrides Function CheckedCommand(ByVal command As String) As Boolean
        ' IndexOf = 0 tests for the "Account." prefix, dot included. "AccountAll", "AccountList"
        ' and "AccountTransactionProps" have no dot after "Account", so they skip this test and
        ' reach the Select Case.
        If command.IndexOf("Account.") = 0 Then
            Return AccountingViewState.AccountingAccount = Util.ParseGuid(command.Substring("Account.".Length))
        End If

        Select Case command
            Case "AccountingIncomeSection"
                Return Me.AMAState.AccountingSummarySectionKey = "AccountingIncomeSection"
            Case "AccountingOutcomeSection"
                Return Me.AMAState.AccountingSummarySectionKey = "AccountingOutcomeSection"
            Case "AccountingAllSection"
                Return Me.AMAState.AccountingSummarySectionKey = "AccountingAllSection"
            Case "AccountingSummarySection"
                Return Me.AMAState.AccountingSummarySectionKey = "AccountingSummarySection"
            ' Guid.Empty in the shared filter stands for "all account groups", so "AccountAll"
            ' shows as checked exactly when no single account is chosen.
            Case "AccountAll"
                Return AccountingViewState.AccountingAccount = Guid.Empty
            Case Else
                Return MyBase.CheckedCommand(command)
        End Select
    End Function

    ''' <summary>
    ''' Выполнение команды
    ''' </summary>
    Public Overrides Sub DoCommand(ByVal command As String)
        ' Re-checks EnabledCommand so that toolbar, menu and keyboard entry points all obey the
        ' same rules. Nested calls such as DoCommand("Refresh") from a handler run their own
        ' Finally, which puts the cursor back to Default before the outer handler has finished.
        If EnabledCommand(command) Then
            GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
            Try
                ' Account filter commands are handled before the Select Case and leave through
                ' Exit Sub; the Finally block still restores the cursor.
                If command.IndexOf("Account.") = 0 Then
                    DocCommandsAccountAll(Util.ParseGuid(command.Substring("Account.".Length)))
                    Exit Sub
                End If

                Select Case command
                    Case "ServiceInstruction"
                        ' Opens the help address returned by InstructionUrlHelper through the
                        ' shell. "ServiceInstruction" has no case in EnabledCommand, so whether it
                        ' is enabled is left to the base view.
                        System.Diagnostics.Process.Start(InstructionUrlHelper.GetUrl(InstructionUrlIds.DocCommandsAccountTransactionEdit))
                    Case "NewAccountTransactionPostOutcome"
                        AddPostOutcome()
                    Case "NewAccountTransactionIncome"
                        AddIncome()
                    Case "NewAccountTransactionOutcome"
                        AddOutcome()
                    Case "NewAccountTransactionTransfer"
                        AddTransfer()
                    Case "NewAccountTransactionEfrsbOutcome"
                        AddEfrsbOutcome()
                    Case "NewAccountTransactionBankFeeOutcome"
                        AddBankFeeOutcome()
                    Case "NewAccountTransactionNewspaperOutcome"
                        AddNewspaperOutcome()
                    Case "NewAccountTransactionLivingWageOutcome"
                        AddLivingWageOutcome()
                    ' Double-click ("DClick") and the Enter key ("BEnter") open the same
                    ' properties editor as the menu item. All three first pass the
                    ' single-selection rule in EnabledCommand.
                    Case "AccountTransactionProps", "DClick", "BEnter"
                        DocCommandsAccountTransactionProps()
                    Case "AccountTransactionCopy"
                        DocCommandsAccountTransactionCopy()
                    Case "ConfirmAccountTransaction"
                        DocCommandsConfirmAccountTransaction()
                    Case "DeleteAccountTransaction", "BDelete"
                        DocCommandsDeleteAccountTransaction()
                    Case "AccountList"
                        DocCommandsAccountList()
                    ' "AccountingViewMode" matches a case with an empty body. It therefore does
                    ' not reach MyBase.DoCommand and has no effect here.
                    Case "AccountingViewMode"

                    ' Resets the shared account filter to Guid.Empty, which CheckedCommand reads
                    ' as "all account groups".
                    Case "AccountAll"
                        DocCommandsAccountAll(Guid.Empty)
                    Case "PrintExpenseInventory"
                        DocCommandsPrintExpenseInventory()
                    Case "Budget"
                        DocCommandsBudget()
                    Case "PrintBudget"
                        DocCommandsPrintBudget()
                    Case "PrintAdvanceReport"
                        DocCommandsPrintAdvanceReport()
                    Case "MassRepaymentClaims"
                        DocCommandsMassRepaymentClaims()
                    Case "PrintUnlockMessage"
                        DocCommandsPrintUnlockMessage()
                    Case "PrintNotificationAboutMinimumWage"
                        DocCommandsPrintNotificationAboutMinimumWage()
                    Case "PrintNotificationAboutMinimumWageTransfer"
                        DocCommandsPrintNotificationAboutMinimumWageTransfer()
                    Case "PrintMessageAboutSalaryTransfer"
                        DocCommandsPrintMessageAboutSalaryTransfer()
                    Case "PrintMessageAboutPensionTransfer"
                        DocCommandsPrintMessageAboutPensionTransfer()
                    Case "PrintConsentIssuanceFundsDebtorFromMainAccount"
                        DocCommandsPrintConsentIssuanceFundsDebtorFromMainAccount()
                    ' Unknown commands, including "Refresh" and the import commands listed in
                    ' ActionCatalog, go to the base grid view.
                    Case Else
                        MyBase.DoCommand(command)
                End Select
            Catch ex As Exception
                ' Any exception from a handler, including the BOException thrown by the
                ' confirmation path, ends up in an error box instead of propagating to the caller.
                Alert.ShowErrorBox(ex)
            Finally
                GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try
        End If
    End Sub

#Region "Команды НОВОЕ МЕНЮ"

    ''' <summary>
    ''' In enterprise builds the user must be allowed to create records in the project group.
    ''' Without a main debtor account the user is warned and may still continue. The grid refreshes
    ''' only when the mass-repayment form returns OK, and Using disposes the form afterwards.
    ''' </summary>
    Private Sub DocCommandsMassRepaymentClaims()
        If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End If

        If Not BO.DeptorAccountBO.HasMainDeptorAccount(Me.AMAState.ManProcId) Then
            ' Alert.YesNo returns True for "Yes", so answering Yes continues to the form even
            ' though the main account is missing. Answering No returns without opening anything.
            Dim flagOpen As Boolean = Alert.YesNo(Nothing, "Для массового погашения требований необходимо создать основной счёт должника. Это можно сделать на форме свойств должника, на вкладке ""счета""." & vbNewLine & vbNewLine & "Открыть форму массового погашения требований?")

            If flagOpen = False Then
                Return
            End If
        End If

        Using form As New MassRepaymentForm2(Me.AMAState.ManProcId, Me.AMAState.ProcedureID, Me.AMAState.DebtorID)
            If form.ShowDialog(Me.AMAState.MainForm) = Windows.Forms.DialogResult.OK Then
                DoCommand("Refresh")
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Returns a new, empty array on every read, so no panel actions come from this controller.
    ''' </summary>
    Public Shared ReadOnly Property PanelActions() As MenuItem2()
        Get
            Return New MenuItem2() {}
        End Get

    End Property

#End Region

#Region "Действия"
    ''' <summary>
    ''' Context-menu actions for grid rows. Their command strings lead to the Props, Copy, Confirm
    ''' and Delete handlers; the last entry is the "Ещё" submenu.
    ''' </summary>
    Public Overrides ReadOnly Property PopupActions() As Action()
        Get
            Return {ActionCatalog.PropertiesAction, ActionCatalog.CopyAction,
                    ActionCatalog.ConfirmAction, ActionCatalog.DeleteAction, ActionCatalog.OtherMenuAction}
        End Get
    End Property
    ''' <summary>
    ''' Printing from the grid exposes only the generic grid report action of the base view.
    ''' </summary>
    Public Overrides ReadOnly Property PrintActions() As Action()
        Get
            Return {GridViewBase.ActionDefinitions.GridReportAction}
        End Get
    End Property

#End Region

#Region "Команды"

    ''' <summary>
    ''' Shared entry point for new operations (called with Guid.Empty) and for the properties editor
    ''' (called with a transaction id). A non-empty id of type 5 in "AccountingAllSection" opens
    ''' account editing instead of the transaction editor. If the procedure has no accounts yet, an
    ''' account must be created first. Otherwise the call goes straight to
    ''' DocCommandsSelectAccount2. For example, AddIncome with zero accounts shows AccountGroupForm2
    ''' for a new account, and only if that returns OK does the income editor open.
    ''' </summary>
    Private Sub DocCommandsSelectAccount(ByVal dificationId As Guid, ByVal cal_group_title As DBCommon.AccountingTypeEnum)
        ' Because AndAlso short-circuits, CurrentRow is read only for a non-empty id. New
        ' operations never touch the current row, even when nothing is selected.
        If Not dificationId = Guid.Empty AndAlso Me.AMAState.CurrentSection = "AccountingAllSection" AndAlso CInt(Me.AMAState.CurrentRow("transaction_type")) = 5 Then
            Dim currentAccount = BO.AccountBO.GetById(CType(Me.AMAState.CurrentRow("account_id"), Guid))
            Dim account As AccountDS.AccountRow = currentAccount.Account(0)

            ' Pledge-group accounts are edited in AccountGroupForm together with the debtor's
            ' accounts. Every other group uses AccountGroupForm2 with the account id.
            If Not account.Isaccount_groupNull AndAlso account.account_group = DBCommon.AccountGroup.pledge Then
                Dim procedureRow As ManagerProcedureDS.ManagerProcedureRow = BO.ManagerProcedureBO.GetByManProcId(account.manproc_id).ManagerProcedure(0)
                Dim deptorAccount As DeptorAccountDS = BO.DeptorAccountBO.GetByDeptorId(procedureRow.deptor_id)
                Dim frm As New AccountGroupForm(LicenseManager2.CurrentLicense.license_id, WorkspaceState.MaxSupportDate, deptorAccount, procedureRow.deptor_id)
                frm.Text = String.Format("{0} Залоговый", frm.Text)

                ' Loads the group details from the account and the debtor accounts into the form.
                ' On OK, FillAccountGroupInfo writes the edited values back into both datasets
                ' before each is saved. No Refresh is issued in this branch.
                frm.AccountGroupInfo = GARTARO.Data.CS.Account.Model.AccountGroupInfoHelper.GetAccountGroupInfo(account, deptorAccount)

                If frm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    GARTARO.Data.CS.Account.Model.AccountGroupInfoHelper.FillAccountGroupInfo(frm.AccountGroupInfo, account, deptorAccount)
                    BO.AccountBO.Update(currentAccount)
                    BO.DeptorAccountBO.UpdateAll(deptorAccount)
                    Return
                End If
            Else
                Dim frm As New AccountGroupForm2(CType(Me.AMAState.CurrentRow("account_id"), Guid), Me.AMAState.ManProcId)
                If frm.ShowDialog(Me.AMAState.MainForm) = Windows.Forms.DialogResult.OK Then
                    DoCommand("Refresh")
                    Return
                End If
            End If
        ElseIf BO.AccountBO.GetAll(Me.AMAState.ManProcId, Nothing).Account.Count = 0 Then
            Dim frm As New AccountGroupForm2(Guid.Empty, Me.AMAState.ManProcId)
            Dim res = frm.ShowDialog(Me.AMAState.MainForm)
            If res = Windows.Forms.DialogResult.OK Then
                DocCommandsSelectAccount2(dificationId, cal_group_title)
                Return
            End If
        Else
            DocCommandsSelectAccount2(dificationId, cal_group_title)
        End If
    End Sub

    ''' <summary>
    ''' The loop runs at least once because res starts as Retry. It opens a fresh
    ''' AccountTransactionForm again whenever the form closes with a result other than Cancel, OK or
    ''' None. For example, a form that returns Retry is rebuilt with the same transactionGuid and
    ''' type.
    ''' </summary>
    Private Sub DocCommandsSelectAccount2(ByVal transactionGuid As Guid, ByVal accountingType As DBCommon.AccountingTypeEnum)
        Dim res As DialogResult = Windows.Forms.DialogResult.Retry
        While (res <> Windows.Forms.DialogResult.Cancel) AndAlso Not res = Windows.Forms.DialogResult.OK AndAlso Not res = Windows.Forms.DialogResult.None
            ' Constructor flags are positional. accountingType is None when called from the
            ' properties editor and Income, Outcome or Transfer for new records. The account
            ' passed in is the current account filter, which may be Guid.Empty.
            Using frm As New AccountTransactionForm(Me.AMAState.ManProcId, transactionGuid, AccountingViewState.AccountingAccount, accountingType, False, False, True, False, Nothing, Guid.Empty, True, Nothing, Nothing, Guid.Empty, False)
            res = frm.ShowDialog(Me.AMAState.MainForm)
            If res = Windows.Forms.DialogResult.OK Then
                DoCommand("Refresh")
                ' The refresh rebuilds the grid rows, so the old selection is cleared. The saved
                ' row is then found by frm._transactionId in the grid's index column.
                Me.AMAState.GridContentView.ContentViewGrid.Grid.SelectedRows.Clear()
                Dim currrow As Xceed.Grid.Row = GridRowHelper.FindRowById(Me.AMAState.GridContentView.ContentViewGrid.Grid, frm._transactionId, Me.AMAState.GridContentView.ContentViewState.IndexColumnName)
                If currrow IsNot Nothing Then
                    ' The found row is forced visible before it becomes the selected and current
                    ' row.
                    currrow.Visible = True
                    Me.AMAState.GridContentView.ContentViewGrid.Grid.SelectedRows.Add(currrow)
                    Me.AMAState.GridContentView.ContentViewGrid.Grid.CurrentRow = currrow
                End If

                'Предложить создать текущее требование
                If Not frm.GetCreditorRegistryDS Is Nothing AndAlso _
                   frm.GetCreditorRegistryDS.CreditorClaim.Any AndAlso _
                   frm.cbOpenFormDialogCreateClaimCur.Checked = False Then
                    ' A claim is offered only when the form returned claim rows and its
                    ' cbOpenFormDialogCreateClaimCur box is unchecked. Only the first
                    ' CreditorClaim row is opened, even if there are several.
                    Dim SelectedClaim As New ClaimEditForm(frm.GetCreditorRegistryDS.CreditorClaim(0), Me.AMAState.ManProcId, False)
                    SelectedClaim.ShowDialog()
                End If
            End If
            End Using
        End While
    End Sub

    ''' <summary>
    ''' The same enterprise permission gate used by every create handler. An analytics event under
    ''' AnalyticsSectionName is sent before the account and editor flow starts.
    ''' </summary>
    Protected Sub AddIncome()
        If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End If

        GoogleAnalytics.Instance().SendAction("Регистрация нового дохода", AnalyticsSectionName, "Новый доход")
        DocCommandsSelectAccount(Guid.Empty, DBCommon.AccountingTypeEnum.Income)
    End Sub
    ''' <summary>
    ''' Same as AddIncome but for a new outcome. Both go through DocCommandsSelectAccount with
    ''' Guid.Empty, so no current row is needed.
    ''' </summary>
    Protected Sub AddOutcome()
        If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End If

        GoogleAnalytics.Instance().SendAction("Регистрация нового расхода", AnalyticsSectionName, "Новый расход")
        DocCommandsSelectAccount(Guid.Empty, DBCommon.AccountingTypeEnum.Outcome)
    End Sub

    ''' <summary>
    ''' Outcome variant for postal receipts, opened through ShowAccountTransactionDialog instead of
    ''' DocCommandsSelectAccount. The analytics label depends on whether an account filter is set.
    ''' </summary>
    Protected Sub AddPostOutcome()
        If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End If

        ' OrElse short-circuits, so the new-account dialog appears only when the procedure has
        ' zero accounts. Cancelling it skips the editor altogether.
        If BO.AccountBO.GetAll(Me.AMAState.ManProcId, Nothing).Account.Count <> 0 OrElse New AccountGroupForm2(Guid.Empty, Me.AMAState.ManProcId).ShowDialog(Me.AMAState.MainForm) = Windows.Forms.DialogResult.OK Then
            If AccountingViewState.AccountingAccount = Guid.Empty Then
                GoogleAnalytics.Instance().SendAction("Регистрация нового расхода", AnalyticsSectionName, "Расход Почта")
            Else
                GoogleAnalytics.Instance().SendAction("Свойства расхода", AnalyticsSectionName, "Расход Почта")
            End If
            ' Arguments follow the parameter order of ShowAccountTransactionDialog: isPostOutcome,
            ' isEfrsbOutcome, isNewspaperOutcome, isLivingWageOutcome, isBankFee. Here only the
            ' first is True.
            ShowAccountTransactionDialog(True, False, False, False, False)
        End If
    End Sub

    Protected Sub AddEfrsbOutcome()
        If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End If

        ' Same account-existence rule as the postal variant. With one or more accounts the dialog
        ' opens directly.
        If BO.AccountBO.GetAll(Me.AMAState.ManProcId, Nothing).Account.Count <> 0 OrElse New AccountGroupForm2(Guid.Empty, Me.AMAState.ManProcId).ShowDialog(Me.AMAState.MainForm) = Windows.Forms.DialogResult.OK Then
            If AccountingViewState.AccountingAccount = Guid.Empty Then
                GoogleAnalytics.Instance().SendAction("Регистрация нового расхода", AnalyticsSectionName, "Расход ЕФРСБ")
            Else
                GoogleAnalytics.Instance().SendAction("Свойства расхода", AnalyticsSectionName, "Расход ЕФРСБ")
            End If
            ' Only the second flag is set.
            ShowAccountTransactionDialog(False, True, False, False, False)
        End If
    End Sub

    ''' <summary>
    ''' Bank-fee outcome. It has the same permission and account rules as the other variants but
    ''' sends no analytics event. The flag goes in the last position, which
    ''' ShowAccountTransactionDialog turns into form settings.
    ''' </summary>
    Protected Sub AddBankFeeOutcome()
        If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End If

        If BO.AccountBO.GetAll(Me.AMAState.ManProcId, Nothing).Account.Count <> 0 OrElse New AccountGroupForm2(Guid.Empty, Me.AMAState.ManProcId).ShowDialog(Me.AMAState.MainForm) = Windows.Forms.DialogResult.OK Then
            ShowAccountTransactionDialog(False, False, False, False, True)
        End If
    End Sub

    Protected Sub AddNewspaperOutcome()
        If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End If

        ' Account-existence rule as in the other outcome variants.
        If BO.AccountBO.GetAll(Me.AMAState.ManProcId, Nothing).Account.Count <> 0 OrElse New AccountGroupForm2(Guid.Empty, Me.AMAState.ManProcId).ShowDialog(Me.AMAState.MainForm) = Windows.Forms.DialogResult.OK Then
            If AccountingViewState.AccountingAccount = Guid.Empty Then
                GoogleAnalytics.Instance().SendAction("Регистрация нового расхода", AnalyticsSectionName, "Расход Коммерсант")
            Else
                GoogleAnalytics.Instance().SendAction("Свойства расхода", AnalyticsSectionName, "Расход Коммерсант")
            End If
            ' Only the third flag is set.
            ShowAccountTransactionDialog(False, False, True, False, False)
        End If
    End Sub

    Protected Sub AddLivingWageOutcome()
        If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End If

        If BO.AccountBO.GetAll(Me.AMAState.ManProcId, Nothing).Account.Count <> 0 OrElse New AccountGroupForm2(Guid.Empty, Me.AMAState.ManProcId).ShowDialog(Me.AMAState.MainForm) = Windows.Forms.DialogResult.OK Then
            ' The single-line If picks the analytics action text from the account filter, in the
            ' same way as the multi-line versions above.
            If AccountingViewState.AccountingAccount = Guid.Empty Then GoogleAnalytics.Instance().SendAction("Регистрация нового расхода", AnalyticsSectionName, "Расход на выплату прожиточного минимума") Else GoogleAnalytics.Instance().SendAction("Свойства расхода", AnalyticsSectionName, "Расход на выплату прожиточного минимума")
            ' Only the fourth flag is set.
            ShowAccountTransactionDialog(False, False, False, True, False)
        End If
    End Sub

    ''' <summary>
    ''' Retry loop for the outcome variants. Each pass builds a new CreditorRegistryDS, which the
    ''' form fills with any claim it creates. The transaction type is always Outcome. After OK the
    ''' grid refreshes and the new row is reselected. A claim is offered when the user's stored
    ''' open_create_form_claim_cur setting is False, whereas DocCommandsSelectAccount2 uses the
    ''' form's checkbox for the same choice.
    ''' </summary>
    Protected Sub ShowAccountTransactionDialog(Optional ByVal isPostOutcome As Boolean = False, Optional ByVal isEfrsbOutcome As Boolean = False, Optional ByVal isNewspaperOutcome As Boolean = False, Optional ByVal isLivingWageOutcome As Boolean = False, Optional ByVal isBankFee As Boolean = False)
        Dim res As DialogResult = Windows.Forms.DialogResult.Retry
        While Not (res = Windows.Forms.DialogResult.Cancel) AndAlso Not (res = Windows.Forms.DialogResult.OK) AndAlso Not (res = Windows.Forms.DialogResult.None)
            Dim getCreditorRegistryDS As New CreditorRegistryDS
            ' Uses a shorter constructor overload than DocCommandsSelectAccount2. No transaction
            ' id is passed here, and the account filter and fixed Outcome type come first.
            Dim formEditacctrans = New AccountTransactionForm(Me.AMAState.ManProcId, AccountingViewState.AccountingAccount, DBCommon.AccountingTypeEnum.Outcome, isPostOutcome, True, isEfrsbOutcome, isNewspaperOutcome, isLivingWageOutcome, getCreditorRegistryDS, Guid.Empty, False, False, Guid.Empty)
            If isBankFee Then
                ' The bank-fee case is applied through FormSettings after construction, because
                ' the constructor has no bank-fee parameter.
                formEditacctrans.FormSettings = New AccountTransactionForm.FormOptions() With {.FormTransactionType = AccountTransactionForm.TransactionFlags.IsBankFee}
            End If
            res = formEditacctrans.ShowDialog(Me.AMAState.MainForm)
            If res = Windows.Forms.DialogResult.OK Then
                DoCommand("Refresh")

                Me.AMAState.GridContentView.ContentViewGrid.Grid.SelectedRows.Clear()
                Dim currrow As Xceed.Grid.Row = GridRowHelper.FindRowById(Me.AMAState.GridContentView.ContentViewGrid.Grid, formEditacctrans._transactionId, Me.AMAState.GridContentView.ContentViewState.IndexColumnName)
                If currrow IsNot Nothing Then
                    Me.AMAState.GridContentView.ContentViewGrid.Grid.SelectedRows.Add(currrow)
                    Me.AMAState.GridContentView.ContentViewGrid.Grid.CurrentRow = currrow
                End If

                'Предложить создать текущее требование
                If getCreditorRegistryDS.CreditorClaim.Count > 0 AndAlso Not BO.UserBO.GetById(WorkspaceState.CurrentUser.Id).User(0).open_create_form_claim_cur Then
                    Dim k As New ClaimEditForm(getCreditorRegistryDS.CreditorClaim(0), Me.AMAState.ManProcId, False)
                    k.ShowDialog()
                End If
            End If
        End While
    End Sub

    ''' <summary>
    ''' New transfer, with the same permission gate and account flow as AddIncome but type Transfer.
    ''' </summary>
    Protected Sub AddTransfer()
        If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End If

        GoogleAnalytics.Instance().SendAction("Регистрация нового переноса ДС", AnalyticsSectionName, "Новый перенос ДС")
        DocCommandsSelectAccount(Guid.Empty, DBCommon.AccountingTypeEnum.Transfer)
    End Sub

    ''' <summary>
    ''' Opens the editor for the focused row. The analytics switch sits in an empty Catch, so a
    ''' missing or unconvertible transaction_type only skips the event and the editor still opens.
    ''' The row's type is not passed on: the call always uses AccountingTypeEnum.None.
    ''' </summary>
    Private Sub DocCommandsAccountTransactionProps()
        'Код изменения операции по счетам
        Try
            Select Case CType(Me.AMAState.CurrentRow("transaction_type"), DBCommon.AccountingTypeEnum)
                Case DBCommon.AccountingTypeEnum.Outcome
                    GoogleAnalytics.Instance().SendAction("Свойства расхода", AnalyticsSectionName, "Свойства расхода")
                Case DBCommon.AccountingTypeEnum.Transfer
                    GoogleAnalytics.Instance().SendAction("Свойства переноса ДС", AnalyticsSectionName, "Свойства переноса ДС")
                Case DBCommon.AccountingTypeEnum.Income
                    GoogleAnalytics.Instance().SendAction("Свойства дохода", AnalyticsSectionName, "Свойства дохода")
            End Select
        Catch ex As Exception
        End Try

        DocCommandsSelectAccount(CType(Me.AMAState.CurrentRow("transaction_id"), Guid), DBCommon.AccountingTypeEnum.None)
    End Sub

    ''' <summary>
    ''' Cloning needs create rights in enterprise builds, like adding a record. EnabledCommand has
    ''' already required a single clonable row.
    ''' </summary>
    Private Sub DocCommandsAccountTransactionCopy()
        If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End If

        DocCommandsSelectAccount4(CType(Me.AMAState.CurrentRow("transaction_id"), Guid), DBCommon.AccountingTypeEnum.None)
    End Sub
    ''' <summary>
    ''' Exits for an empty id or a row that IsCloned rejects. Unlike the create paths, the editor
    ''' opens once, without the Retry loop. The fifth constructor argument is True here, where
    ''' DocCommandsSelectAccount2 passes False.
    ''' </summary>
    Private Sub DocCommandsSelectAccount4(ByVal transactionGuid As Guid, ByVal accountingType As DBCommon.AccountingTypeEnum)
        If transactionGuid = Guid.Empty OrElse Not Me.IsCloned Then
            Exit Sub
        End If

        Try
            ' Analytics errors are swallowed for the same reason as in the properties handler: the
            ' clone should still open.
            Select Case CType(Me.AMAState.CurrentRow("transaction_type"), DBCommon.AccountingTypeEnum)
                Case DBCommon.AccountingTypeEnum.Outcome
                    GoogleAnalytics.Instance().SendAction("Клонирование расхода", AnalyticsSectionName, "Клонирование расхода")
                Case DBCommon.AccountingTypeEnum.Transfer
                    GoogleAnalytics.Instance().SendAction("Клонирование переноса ДС", AnalyticsSectionName, "Клонирование переноса ДС")
                Case DBCommon.AccountingTypeEnum.Income
                    GoogleAnalytics.Instance().SendAction("Клонирование дохода", AnalyticsSectionName, "Клонирование дохода")
            End Select
        Catch ex As Exception
        End Try

        ' Filled by the form. Any claim rows in it after OK trigger the claim offer below.
        Dim getCreditorRegistryDS As New CreditorRegistryDS

        'Клонирование операции
        Dim frm As New AccountTransactionForm(Me.AMAState.ManProcId, transactionGuid, AccountingViewState.AccountingAccount, accountingType, True, False, False, False, getCreditorRegistryDS, Guid.Empty, True, Nothing, Nothing, Guid.Empty, False)
        If frm.ShowDialog(Me.AMAState.MainForm) = Windows.Forms.DialogResult.OK Then
            DoCommand("Refresh")

            Me.AMAState.GridContentView.ContentViewGrid.Grid.SelectedRows.Clear()
            Dim currrow As Xceed.Grid.Row = GridRowHelper.FindRowById(Me.AMAState.GridContentView.ContentViewGrid.Grid, frm._transactionId, Me.AMAState.GridContentView.ContentViewState.IndexColumnName)
            If currrow IsNot Nothing Then
                Me.AMAState.GridContentView.ContentViewGrid.Grid.SelectedRows.Add(currrow)
                Me.AMAState.GridContentView.ContentViewGrid.Grid.CurrentRow = currrow
            End If

            ' Uses the same user-setting test as ShowAccountTransactionDialog to decide whether to
            ' open the first created claim.
            If getCreditorRegistryDS.CreditorClaim.Count > 0 AndAlso Not BO.UserBO.GetById(WorkspaceState.CurrentUser.Id).User(0).open_create_form_claim_cur Then
                Dim current = New ClaimEditForm(getCreditorRegistryDS.CreditorClaim(0), Me.AMAState.ManProcId, False)
                current.ShowDialog()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Confirms the chosen outcomes and transfers with one payment document. It refuses mixed
    ''' payers and asks for the document details. In a single database transaction it then marks
    ''' every row of each operation, updates the claim-history dates and writes logs. Any failure
    ''' rolls everything back and is rethrown as BOException, which DoCommand shows to the user.
    ''' </summary>
    Private Sub DocCommandsConfirmAccountTransaction()
        If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End If

        'Находим строки для подтверждения
        Dim SelVerifyRows = (From accountRow As AccountingSummaryRow In Me.AMAState.SelectedRows
                             Where Not accountRow.outcome_is_confirmed AndAlso (accountRow.transaction_type = DBCommon.AccountingTypeEnum.Outcome OrElse _
                                   accountRow.transaction_type = DBCommon.AccountingTypeEnum.Transfer)).ToList()

        'Получаем имя контрагента
        Dim FirstPayer As String = String.Empty
        ' When this runs through DoCommand, EnabledCommand has already required at least one
        ' unconfirmed Outcome or Transfer among the selected rows, so this list has a first
        ' element.
        Dim FirstRow As AccountingSummaryRow = SelVerifyRows(0)
        ' A null or empty payer on the first row leaves FirstPayer as the empty string.
        If Not FirstRow.IspayerNull AndAlso Not String.IsNullOrEmpty(FirstRow.payer) Then FirstPayer = FirstRow.payer

        'Находим строки других контрагентов
        Dim FlagDifferentContrAGent = (From accountRow In SelVerifyRows
                                       Where Not accountRow.IspayerNull AndAlso accountRow.payer <> FirstPayer).Any

        If FlagDifferentContrAGent Then
            Alert.Info(Me.AMAState.MainForm, "Массовое подтверждение расходов платёжным документом доступно только для одного контрагента")
            Return
        End If

        Dim SelectDocument As New ConfirmOutcomesForm
        Dim logs As LogsDS
        Dim LogsConTroller As LogsController
        Dim transaction As IDbTransaction

        ' ConfirmOutcomesForm provides DocumentNumber, DocumentType and TransactionDate. Nothing
        ' is changed unless it returns OK.
        If SelectDocument.ShowDialog = Windows.Forms.DialogResult.OK Then

            logs = New LogsDS
            LogsConTroller = New LogsController(logs)
            transaction = Nothing
            'Работаем с транзакцией выполнения операций с обновлением данных по операциям
            Try
                ' Every read, update, history change and log save below receives this transaction,
                ' so they succeed or fail together.
                transaction = DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted)
                For Each accData As AccountingSummaryRow In SelVerifyRows
                    If Not accData.outcome_is_confirmed Then
                        If (accData.transaction_type = DBCommon.AccountingTypeEnum.Outcome OrElse accData.transaction_type = DBCommon.AccountingTypeEnum.Transfer) Then
                            Dim OpId As Guid = CType(accData("transaction_id"), Guid)
                            Dim AcctrensDs As AccountDS = BO.AccountTransactionBO.GetById(OpId, transaction)

                            'получаем строку, по которой заполняется информация по ПП
                            Dim CurrAccTransRec As AccountDS.AccountTransactionRow = Nothing
                            ' When an operation has several rows, the one with a negative amount
                            ' is used for the log message. A single row is used as it is. With no
                            ' rows CurrAccTransRec stays Nothing.
                            If AcctrensDs.AccountTransaction.Count > 1 Then
                                CurrAccTransRec = AcctrensDs.AccountTransaction.FirstOrDefault(Function(k As AccountDS.AccountTransactionRow) k.amount < 0)
                            ElseIf AcctrensDs.AccountTransaction.Count > 0 Then
                                CurrAccTransRec = AcctrensDs.AccountTransaction(0)
                            End If

                            'Заполняем информацию о ПП по расходу
                            For Each accountTransactionRow As AccountDS.AccountTransactionRow In AcctrensDs.AccountTransaction
                                DBCommon.SetDbValue(accountTransactionRow, "outcome_is_confirmed", True, DBCommon.DBTypeEnum.Boolean)
                                DBCommon.SetDbValue(accountTransactionRow, "docnum", SelectDocument.DocumentNumber, DBCommon.DBTypeEnum.String)
                                DBCommon.SetDbValue(accountTransactionRow, "doctype", SelectDocument.DocumentType, DBCommon.DBTypeEnum.String)
                                DBCommon.SetDbValue(accountTransactionRow, "transaction_date", SelectDocument.TransactionDate, DBCommon.DBTypeEnum.Date)
                                DBCommon.SetDbValue(accountTransactionRow, "payment_date", SelectDocument.TransactionDate, DBCommon.DBTypeEnum.Date)
                            Next

                            BO.AccountTransactionBO.Update(AcctrensDs, transaction)

                            'Обновляем даты истории погашений по расходу
                            For Each accountTransactionRow As AccountDS.AccountTransactionRow In AcctrensDs.AccountTransaction
                                ' Runs after the update so the claim history takes the
                                ' payment_date that was just set.
                                BO.CreditorClaimHistoryBO.UpdateHistoryDateByOutcomeInfo(accountTransactionRow.transaction_id, accountTransactionRow.payment_date, transaction)
                            Next

                            LogMessageAboutOutcomeChange(accData.account_name, CurrAccTransRec, LogsConTroller)
                        End If
                    End If
                Next
                'Сохраняем логи
                If logs.Logs.Count > 0 Then
                    ' Logs are written inside the same transaction, so a rollback also discards
                    ' them.
                    LogsConTroller.SaveLogsToDB(transaction)
                End If
                transaction.Commit()
            Catch ex As Exception
                If Not transaction Is Nothing Then
                    transaction.Rollback()
                End If
                ' The Throw skips the Refresh below, so the grid is refreshed only after a
                ' successful commit.
                Throw New BOException("Произошла ошибка при подтверждении выбранных денежных операций", ex)
            End Try
            DoCommand("Refresh")
        End If


    End Sub


    ''' <summary>
    ''' Builds a log line from the confirmed row. For example, doctype "ПП", docnum "15" and a date
    ''' give "Расход подтверждён документом ПП № 15 от &lt;date&gt;". The entry's date_created,
    ''' account name and amount (for example -100) follow after a semicolon. Null or empty doctype
    ''' and docnum, and a null date, are left out.
    ''' </summary>
    Private Sub LogMessageAboutOutcomeChange(ByVal nameAccount As String, ByVal accData As AccountDS.AccountTransactionRow, ByVal logControllerUpr As LogsController)
        'Добавляем логирование, что расход по счету подтвержден документом
        Dim bulterMessge As New StringBuilder
        bulterMessge.Append("Расход подтверждён документом")

        If Not accData.IsdoctypeNull AndAlso Not String.IsNullOrEmpty(accData.doctype) Then
            bulterMessge.AppendFormat(" {0}", accData.doctype)
        End If

        If Not accData.IsdocnumNull AndAlso Not String.IsNullOrEmpty(accData.docnum) Then
            bulterMessge.AppendFormat(" № {0}", accData.docnum)
        End If

        If Not accData.Istransaction_dateNull Then
            bulterMessge.AppendFormat(" от {0}", accData.transaction_date.ToShortDateString)
        End If

        ' date_created and amount are cast without null checks, so the row must hold both values.
        Dim Simple_BD As String = String.Format("{0}; запись от {1}, счет: {2}, сумма: {3}", bulterMessge.ToString, CType(accData("date_created"), DateTime).ToShortDateString, nameAccount, CType(accData("amount"), Double))
        logControllerUpr.AddLogsToRow(accData, "Изменена запись", Simple_BD,
                                      WorkspaceState.CurrentUser.Id, Me.AMAState.ManProcId)
    End Sub

    ''' <summary>
    ''' Deletes the selected operations. It first gathers them into CloneCorrectionDic, adding the
    ''' other half of any transfer found through merge_id. Each row is then checked for a linked
    ''' claim, for a debtor-debt link, or for type 5, which is reported as an opening balance and
    ''' not deleted. Depending on what was found, one of three confirmation dialogs runs before
    ''' Delete_AccountTransiction. Deletion needs the Delete permission in enterprise builds.
    ''' </summary>
    Private Sub DocCommandsDeleteAccountTransaction()
        If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Delete) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End If

        Dim IsStartSaldoDeleted As Boolean = False
        ' The temporary file gathers one message per opening-balance row for FormViewLog. The
        ' Finally block disposes the writer and deletes the file on every exit, including the
        ' early Return in the debtor-debt branch.
        Dim tmpStartSaldoFileName As String = System.IO.Path.GetTempFileName()
        Dim tmpStartSaldoWriter As New System.IO.StreamWriter(tmpStartSaldoFileName)
        Try
        Dim Logs As New LogsDS
        Dim LogsCon As New LogsController(Logs)
        Dim iCountStartSaldo As Integer = 0
        ' Picks singular or plural Russian word forms in the dialogs. For example, with one row
        ' the title reads "Удаление расхода", with several "Удаление расходов".
        Dim IsSingleSelectedRow = Me.AMAState.SelectedRows.Count = 1
        Dim ListDeletedTransactions As New List(Of Guid)
        Dim deletedCreditClaims As New Dictionary(Of Guid, CreditorRegistryDS.CreditorClaimRow)
        Dim deletedRepayments As New List(Of Guid)
        Dim deletedCleanRedem As New List(Of DebtorDebtLink)
        'Получаем требования кредиторов процедуры
        Dim PledgeCreit = BO.CreditorClaimBO.GetAllByManProcId(Me.AMAState.ManProcId, False)
        'Получаем дебиторскую задолженность до удаления
        Dim DeptorDebtDs As DeptorsDebtDS = BO.DeptorDebtsBO.GetByManProcId(Me.AMAState.ManProcId, Nothing)

        Dim listInfoMessageDeleteins As New StringBuilder

        Dim accountTransactionDs As AccountDS = Nothing
        'Если среди выбранных есть перенос, получаем все переносы процедуры
        For Each accountingdsa As DataRow In Me.AMAState.SelectedRows
            If Not accountingdsa("transaction_type") Is Nothing AndAlso CType(accountingdsa("transaction_type"), Integer) = DBCommon.AccountingTypeEnum.Transfer Then
                accountTransactionDs = BO.AccountTransactionBO.GetByManprocIdTransactionType(Me.AMAState.ManProcId, DBCommon.AccountingTypeEnum.Transfer)
                Exit For
            End If
        Next


        'Здесь собираем список удаляемых записей вместе со связанными переносами
        Dim CloneCorrectionDic As New Dictionary(Of Guid, DataRow)

        ' The dictionary, keyed by transaction id, keeps each row once. Selecting both halves of
        ' one transfer adds the second half only once. Rows of type 5 are not added in this pass.
        For Each accData As DataRow In Me.AMAState.SelectedRows
            Dim transactionId As Guid

            If CType(accData("transaction_type"), Integer) <> 5 Then
                transactionId = CType(accData("transaction_id"), Guid)
                If Not CloneCorrectionDic.ContainsKey(transactionId) Then CloneCorrectionDic.Add(transactionId, accData)


                ' The paired row is taken from the transfers loaded above: same merge_id,
                ' different transaction id. It enters the dictionary as an AccountTransactionRow,
                ' so later code checks which columns each row has.
                If CType(accData("transaction_type"), Integer) = DBCommon.AccountingTypeEnum.Transfer AndAlso Not accData("merge_id") Is Nothing Then
                    Dim mergeId As New Guid(CStr(accData("merge_id")))

                    Dim accCorrection = accountTransactionDs.AccountTransaction.Where(Function(rec) Not rec.Ismerge_idNull AndAlso rec.merge_id = mergeId).FirstOrDefault(Function(rec) rec.transaction_id <> transactionId)

                    If Not CloneCorrectionDic.ContainsKey(accCorrection.transaction_id) Then CloneCorrectionDic.Add(accCorrection.transaction_id, accCorrection)
                End If

            End If

        Next

        ' Second pass over the collected rows. It fills the id list, sorts linked claims into
        ' "claim tied to this transaction" and "repayment", adjusts debtor-debt sums, builds the
        ' message text and logs each row.
        For Each accDataDeleted As DataRow In CloneCorrectionDic.Values
            If CType(accDataDeleted("transaction_type"), Integer) <> 5 Then
                Dim transactionId As Guid = CType(accDataDeleted("transaction_id"), Guid)
                ListDeletedTransactions.Add(transactionId)

                'Требования, связанные с расходом
                If accDataDeleted.Table.Columns.Contains("cur_claim_id") AndAlso Not accDataDeleted.IsNull("cur_claim_id") Then
                    Dim clientExactID = CType(accDataDeleted("cur_claim_id"), Guid)
                    Dim creditorRow As CreditorRegistryDS.CreditorClaimRow = PledgeCreit.CreditorClaim.FirstOrDefault(Function(claimRow As CreditorRegistryDS.CreditorClaimRow) claimRow.claim_id = clientExactID)

                    If creditorRow IsNot Nothing Then
                        ' Only claims whose _queue is 1–3, 10 or 11–15 are sorted into the two
                        ' lists. A claim with queue 5, for example, is not listed, though its
                        ' amount still goes into the message text below.
                        If (creditorRow._queue >= 11 AndAlso creditorRow._queue <= 15) OrElse (creditorRow._queue >= 1 AndAlso creditorRow._queue <= 3 OrElse creditorRow._queue = 10) Then
                            ' If the claim's own transaction_id is this transaction, the pair goes
                            ' into deletedCreditClaims. Otherwise the transaction counts as a
                            ' repayment. Keys cannot repeat, because CloneCorrectionDic already
                            ' removed duplicate ids.
                            If creditorRow.Istransaction_idNull OrElse creditorRow.transaction_id <> transactionId Then
                                deletedRepayments.Add(transactionId)
                            Else
                                deletedCreditClaims.Add(transactionId, creditorRow)
                            End If
                        End If
                    End If
                    If listInfoMessageDeleteins.Length > 0 Then listInfoMessageDeleteins.Append(", ")
                    ' The amount is shown as its absolute value, so an outcome of -500 appears as
                    ' 500 руб. with its payment date. Entries are separated by ", ".
                    listInfoMessageDeleteins.AppendFormat("{0} руб. от {1}", Util.FormatCurrency(Math.Abs(CType(accDataDeleted.Item("amount"), Double))), CType(accDataDeleted.Item("payment_date"), Date).ToShortDateString)
                End If

                'Дебиторская задолженность, связанная с доходом
                If accDataDeleted.Table.Columns.Contains("debtor_debt_id") AndAlso Not accDataDeleted.IsNull("debtor_debt_id") AndAlso CType(accDataDeleted("debtor_debt_id"), Guid) <> Guid.Empty Then
                    Dim debtorDebtId As Guid = CType(accDataDeleted("debtor_debt_id"), Guid)

                    Dim deptorRowDD As DeptorsDebtDS.DeptorsDebtRow = DeptorDebtDs.DeptorsDebt.FindByID(debtorDebtId)
                    If deptorRowDD IsNot Nothing Then
                        If CType(accDataDeleted("is_debt_exact"), Boolean) Then
                            deptorRowDD.ExactSumm -= accDataDeleted("amount")
                            deptorRowDD.sum_exacted -= accDataDeleted("amount")
                        Else
                            deptorRowDD.sum_repaid_debtor -= accDataDeleted("amount")
                        End If
                    End If

                    ' Keeps one link per pair of debt id and exact flag. Two exact incomes on the
                    ' same debt therefore give a single entry, which changes the count compared in
                    ' the dialog choice below.
                    Dim hasExistCLeanRowD = deletedCleanRedem.FirstOrDefault(Function(rowCleanD) rowCleanD.DebtorDebtId = debtorDebtId AndAlso rowCleanD.IsExact = accDataDeleted("is_debt_exact"))
                    If hasExistCLeanRowD Is Nothing Then
                        deletedCleanRedem.Add(New DebtorDebtLink With {.DebtorDebtId = debtorDebtId, .IsExact = CType(accDataDeleted("is_debt_exact"), Boolean)})
                    End If
                End If

                'Начальное сальдо удаляется только вместе со счетом
            Else
                ' A collected row of type 5 is not added to ListDeletedTransactions. Its account
                ' name goes to the temporary file for the report.
                IsStartSaldoDeleted = True

                tmpStartSaldoWriter.Write("Невозможно удалить операцию 'Начальное сальдо' для счета '")
                tmpStartSaldoWriter.WriteLine(CType(accDataDeleted("account_name"), String) & "'.")
                tmpStartSaldoWriter.WriteLine("Операция будет удалена при удалении счета.")

                iCountStartSaldo += 1
            End If

            ' Logging runs for every collected row, opening balances included, before the user has
            ' confirmed the deletion. The entries are saved only in Delete_AccountTransiction.
            If VerifyLogging() Then
                LogChangeAccount(accDataDeleted, LogsCon)
            End If
        Next

        ' Closed here so FormViewLog can read the finished file. The Dispose in Finally is then
        ' harmless.
        tmpStartSaldoWriter.Close()

        If IsStartSaldoDeleted Then
            ' One opening balance gives a short warning. Several show the file with one line pair
            ' per account.
            If iCountStartSaldo = 1 Then
                Alert.Warning(Me.AMAState.MainForm, "Невозможно удалить операцию 'Начальное сальдо'." & System.Environment.NewLine & "Операция будет удалена при удалении счета.")
            Else
                Dim form As New FormViewLog("Удаление операции по счетам", tmpStartSaldoFileName, False)
                form.ShowDialog()
            End If
        End If


        'Удаление расходов со связанными требованиями
        If deletedCreditClaims.Count > 0 OrElse deletedRepayments.Count > 0 Then

            Dim strOperation As String, strCreditorclaim As String
            ' If any claim is tied directly to a deleted transaction, the text speaks of current
            ' claims, even when repayments were found as well.
            If deletedCreditClaims.Count > 0 Then
                strCreditorclaim = "текущие требования"
            Else
                strCreditorclaim = "погашения требований"
            End If

            strOperation = String.Format("Удаление расход{0}", IIf(IsSingleSelectedRow, "а", "ов"))
            Dim dialogCaption1 As String = String.Format("Удалить только расход{0}", IIf(IsSingleSelectedRow, "", "ы"))
            Dim dialogCaption2 As String = String.Format("Удалить расход{0} и связанные с ним{1} {2}", IIf(IsSingleSelectedRow, "", "ы"), IIf(IsSingleSelectedRow, "", "и"), strCreditorclaim)
            Dim dialogCaption As String = String.Format("У расход{0} {1} имеются связанные {2}. Удалить связанные записи?", IIf(IsSingleSelectedRow, "а", "ов"), listInfoMessageDeleteins.ToString, strCreditorclaim)

            Dim dialog As New FormCustomDialog(strOperation, dialogCaption, dialogCaption1, dialogCaption2, SystemIcons.Question, 630, 0, True, True)
            dialog.SetButtonSelected(FormCustomDialog.CustomDialogResults.Btn2)

            dialog.ShowDialog()

            Select Case dialog.CustomDialogResult
                Case FormCustomDialog.CustomDialogResults.Btn1
                    Delete_AccountTransiction(PledgeCreit, ListDeletedTransactions, deletedCreditClaims, deletedRepayments, LogsCon, False, True, DeptorDebtDs, CloneCorrectionDic)
                Case FormCustomDialog.CustomDialogResults.Btn2
                    Delete_AccountTransiction(PledgeCreit, ListDeletedTransactions, deletedCreditClaims, deletedRepayments, LogsCon, True, True, DeptorDebtDs, CloneCorrectionDic)
            End Select

            'Удаление доходов, связанных с дебиторской задолженностью
        ElseIf deletedCleanRedem.Any AndAlso deletedCreditClaims.Count = 0 AndAlso deletedRepayments.Count = 0 Then

            Dim exactCount As Integer = deletedCleanRedem.Where(Function(el) el.IsExact).Count
            Dim dialogCaption As String

            ' When every deleted transaction has its own debt link, a custom dialog explains the
            ' link. exactCount picks the text: 0 means repayment only, all means exaction only,
            ' anything else both. Otherwise, for example 2 transactions but 1 link, a Yes/No
            ' prompt is shown instead.
            If deletedCleanRedem.Count = ListDeletedTransactions.Count Then
                Dim dialogOkBtn As String
                If exactCount = 0 Then
                    dialogCaption = "Данный доход связан с погашением дебиторской задолженности." & vbNewLine & _
                                                    "Вы действительно хотите удалить запись о доходе вместе с записью о погашении?"
                    dialogOkBtn = "Да, удалить доход вместе с записью о погашении"
                ElseIf exactCount = deletedCleanRedem.Count Then
                    dialogCaption = "Данный доход связан с записью о взыскании дебиторской задолженности по исполнительному листу в разделе «Конкурсная масса»." & vbNewLine & _
                                                    "Вы действительно хотите удалить запись о доходе вместе с записью о взыскании?"
                    dialogOkBtn = "Да, удалить доход вместе с записью о взыскании"
                Else
                    dialogCaption = "Данные доходы связаны с записями о погашении и взыскании дебиторской задолженности в разделе «Конкурсная масса»." & vbNewLine & _
                                                   "Вы действительно хотите удалить запись о доходе вместе с записью о погашении и взыскании?"
                    dialogOkBtn = "Да, удалить доход вместе с записями о погашении и взыскании"
                End If

                Dim dialogTitle As String = String.Format("Удаление доход{0}", IIf(IsSingleSelectedRow, "а", "ов"))
                Dim dialogCancelBtn As String = "Отмена"
                Dim newDialog As New FormCustomDialog(dialogTitle, dialogCaption, dialogOkBtn, dialogCancelBtn, SystemIcons.Question, 620, 0, False, True)
                newDialog.ShowDialog()

                If newDialog.CustomDialogResult = FormCustomDialog.CustomDialogResults.Btn1 Then
                    Delete_AccountTransiction(PledgeCreit, ListDeletedTransactions, deletedCreditClaims, deletedRepayments, LogsCon, False, True, DeptorDebtDs, CloneCorrectionDic)
                End If
                ' Leaves after the custom dialog whatever the answer was. The Finally block still
                ' deletes the temporary file.
                Return
            End If

            If exactCount = 0 Then
                dialogCaption = "Среди удаляемых записей, есть доход, связанный с погашением дебиторской задолженности, запись о погашении будет удалена." & vbNewLine & vbNewLine & vbNewLine & "Удалить записи?"
            ElseIf exactCount = deletedCleanRedem.Count Then
                dialogCaption = "Среди удаляемых записей, есть доход, связанный с взысканием дебиторской задолженности, запись о взыскании будет удалена." & vbNewLine & vbNewLine & vbNewLine & "Удалить записи?"
            Else
                dialogCaption = "Среди удаляемых записей, есть доходы, связанные с погашением и взысканием дебиторской задолженности." & vbNewLine & vbNewLine & vbNewLine & "Удалить записи?"
            End If

            If Alert.YesNo(Me.AMAState.MainForm, dialogCaption) = True Then
                Delete_AccountTransiction(PledgeCreit, ListDeletedTransactions, deletedCreditClaims, deletedRepayments, LogsCon, False, True, DeptorDebtDs, CloneCorrectionDic)
            End If

        Else
            If Alert.YesNo(Me.AMAState.MainForm, "Вы уверены, что хотите удалить выбранные записи?") Then
                Delete_AccountTransiction(PledgeCreit, ListDeletedTransactions, deletedCreditClaims, deletedRepayments, LogsCon, False, False, DeptorDebtDs, CloneCorrectionDic)
            End If
        End If
        Finally
            tmpStartSaldoWriter.Dispose()
            System.IO.File.Delete(tmpStartSaldoFileName)
        End Try
    End Sub


    ''' <summary>
    ''' Carries out the deletion in a fixed order. Claims are deleted or unlinked first, then the
    ''' operations, then a statistic is sent, the adjusted debtor debts and logs are saved,
    ''' attachment folders are removed, and the grid is refreshed. Each database call receives
    ''' Nothing for the transaction, so the steps are not atomic.
    ''' </summary>
    Private Sub Delete_AccountTransiction(ByVal PledgeCreit As CreditorRegistryDS, ByVal ListDeletedTransactions As List(Of Guid), ByVal deletedCreditClaims As Dictionary(Of Guid, CreditorRegistryDS.CreditorClaimRow), ByVal repaymentTransactions As List(Of Guid), ByVal Logscon As LogsController, ByVal IsDeletePledgeOutcome As Boolean, ByVal hasLinkedRecords As Boolean, ByVal DebtorSummDSOrigin As DeptorsDebtDS, ByVal deletedRows As Dictionary(Of Guid, DataRow))
        'Список текущих требований
        Dim CreditMetod_currentClaimDs As List(Of CreditorRegistryDS.CreditorClaimRow) = New List(Of CreditorRegistryDS.CreditorClaimRow)
        ' In this mode claims tied directly to a deleted transaction are deleted, and the
        ' repayment history of repayment outcomes is loaded into PledgeCreit and deleted row by
        ' row.
        If IsDeletePledgeOutcome Then 'Удаляем связанные требования и историю погашений
            For Each Creditclaim In deletedCreditClaims

                Dim CurrentTransactionID = Creditclaim.Key
                Dim CImg = Creditclaim.Value
                Dim currentACCID As Guid = CImg.claim_id

                Dim IsrecidCreditors As New List(Of AccountDS.AccountTransactionRow)
                ' DeleteByTransactionId fills IsrecidCreditors with transaction rows it affected,
                ' so they can be logged next to the claim.
                BO.CreditorClaimBO.DeleteByTransactionId(currentACCID, CurrentTransactionID, IsrecidCreditors, Nothing)
                If VerifyLogging() Then ' Логируем движение
                    LogChangeAccount(CImg, Logscon)
                    If IsrecidCreditors.Count > 0 Then
                        For Each AccountR In IsrecidCreditors
                            LogChangeAccount(AccountR, Logscon)
                        Next
                    End If
                End If
            Next

            'Получаем историю погашений по расходам
            For Each outcomeID As Guid In repaymentTransactions
                ' Each call adds the history rows for one outcome to
                ' PledgeCreit.CreditorClaimHistory. The loop below deletes every row that table
                ' then holds.
                BO.CreditorClaimHistoryBO.GetByOutcomeId(outcomeID, PledgeCreit)
            Next

            For Each hist As CreditorRegistryDS.CreditorClaimHistoryRow In PledgeCreit.CreditorClaimHistory
                BO.CreditorClaimHistoryBO.Delete(hist.hist_id)
            Next
        Else
            'Отвязываем требования от удаляемых расходов либо очищаем историю оплаты
            For Each accountTransaction In ListDeletedTransactions
                CreditMetod_currentClaimDs = (From CreditClaim As CreditorRegistryDS.CreditorClaimRow In PledgeCreit.CreditorClaim
                                              Where CreditClaim.Istransaction_idNull = False AndAlso CreditClaim.transaction_id = accountTransaction).ToList

                If CreditMetod_currentClaimDs.Count > 0 Then
                    CreditMetod_currentClaimDs(0).Settransaction_idNull()
                    ' Only the first matching claim is unlinked. The remaining arguments are
                    ' passed positionally, with PledgeCreit's first claim as the second argument.
                    BO.CreditorClaimBO.Update(CreditMetod_currentClaimDs(0), PledgeCreit.CreditorClaim(0), False, PledgeCreit, Nothing, True)
                Else 'Очищаем историю оплаты
                    BO.CreditorClaimHistoryBO.ClearOutcomeId(accountTransaction, Nothing)
                End If
            Next
        End If


        'Удаляем операции по счетам
        BO.AccountTransactionBO.Delete(ListDeletedTransactions.ToArray, Nothing)
        ' Отправляем статистику по удалению
        DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.DeleteAccountTransactions, Nothing)

        'Обновление дебиторской задолженности
        If DebtorSummDSOrigin.HasChanges Then
            BO.DeptorDebtsBO.Update(DebtorSummDSOrigin, Nothing)
        End If

        'Сохраняем логи
        If ListDeletedTransactions.Count > 0 Then Logscon.SaveLogsToDB(Nothing)

        'Удаляем прикреплённые файлы
        Clear_AttachedFilesAndDeleted(deletedRows)
        'Обновляем контент контрол
        Me.DoCommand("Refresh")


    End Sub

    ''' <summary>
    ''' Удаление папок с прикреплёнными файлами удалённых операций
    ''' </summary>
    ''' <param name="deletedRows"></param>
    ''' <remarks></remarks>
    Private Sub Clear_AttachedFilesAndDeleted(ByVal deletedRows As Dictionary(Of Guid, DataRow))
        ' Skips type 5 rows. For each other row it removes the attachment folder built from the
        ' procedure id, the transaction id and the type. TryDeleteFolder receives the main form as
        ' owner.
        For Each accountrTansaction As DataRow In deletedRows.Values.Where(Function(el) Not CInt(el("transaction_type")) = 5)
            GARTARO.Data.CS.AttachedFile.AttachedFileHelper.TryDeleteFolder(GARTARO.Data.CS.AttachedFile.AttachedFileHelper.GetCurrentFilesPath(Me.AMAState.ManProcId, CType(accountrTansaction("transaction_id"), Guid), CType(accountrTansaction("transaction_type"), DBCommon.AccountingTypeEnum)), Me.AMAState.MainForm)
        Next
    End Sub


    ''' <summary>
    ''' Проверка настройки логирования
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function VerifyLogging() As Boolean
        ' Logging runs only when the ASaveLog setting is on and Launcher.Host.MaxDebtors is 0.
        If OBVEVO.Common.Settings.Instance.ASaveLog AndAlso Launcher.Host.MaxDebtors = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Builds and adds a deletion log entry based on the row's exact runtime type. Claim rows get
    ''' the queue name in the genitive case, date, sum, purpose and origin. Other rows get their
    ''' creation date, account name when the column exists, and amount. A row of any type outside
    ''' those listed builds the text but adds no entry.
    ''' </summary>
    Private Sub LogChangeAccount(ByVal accDatadeleted As DataRow, ByVal logsCon As LogsController)
        Dim Simple_Bp = "Удалена запись "
        Dim Simple_Dc As String
        Dim rowType As Type = accDatadeleted.GetType
        If rowType Is GetType(CreditorRegistryDS.CreditorClaimRow) Then
            ' _queue and _part are cast to Byte before formatting the queue name, so they must be
            ' non-null.
            Simple_Bp += "требования " + StringUtils.CreditorQueueName2(CType(accDatadeleted("_queue"), Byte), CType(accDatadeleted("_part"), Byte), False, OBVEVO.Domain.Declension.Padezh.Genitive)
            If Not accDatadeleted.IsNull("claim_date") Then
                ' claim_date is added only when present. claim_sum and _name are formatted as they
                ' are.
                Simple_Dc = String.Format("Требование кредитора {0}, дата возникновения: {1}, размер: {2}", accDatadeleted("_name"), accDatadeleted("claim_date").ToShortDateString, accDatadeleted("claim_sum"))
            Else
                Simple_Dc = String.Format("Требование кредитора {0}, размер: {1}", accDatadeleted("_name"), accDatadeleted("claim_sum"))
            End If

            'логи "назначение и основание"
            If Not accDatadeleted.IsNull("commitment") Then
                Simple_Dc += ", назначение: " & accDatadeleted("commitment")
            End If
            If Not accDatadeleted.IsNull("claim") Then
                Simple_Dc += ", основание возникновения: " & accDatadeleted("claim")
            End If
            logsCon.AddLogsToRow(CType(accDatadeleted, CreditorRegistryDS.CreditorClaimRow), Simple_Bp, Simple_Dc, WorkspaceState.CurrentUser.Id, Me.AMAState.ManProcId, True, False)

        Else
            ' date_created and amount are required. The account name is added only when the row's
            ' table has that column and the value is not null.
            Simple_Dc = String.Format("запись от {0}", CType(accDatadeleted("date_created"), DateTime).ToShortDateString)
            If accDatadeleted.Table.Columns.Contains("account_name") AndAlso Not accDatadeleted.IsNull("account_name") Then
                Simple_Dc &= String.Format(", счет: {0}", CType(accDatadeleted("account_name"), String))
            End If


            Simple_Dc &= String.Format(", сумма: {0}", CType(accDatadeleted("amount"), Double))

            If rowType Is GetType(AccountDS.AccountTransactionRow) Then
                logsCon.AddLogsToRow(CType(accDatadeleted, AccountDS.AccountTransactionRow), Simple_Bp, Simple_Dc, WorkspaceState.CurrentUser.Id, Me.AMAState.ManProcId)
            End If

            'Движение средств
            If rowType Is GetType(InternalDS.AccountingSummaryRow) Then
                logsCon.AddLogsToRow(CType(accDatadeleted, InternalDS.AccountingSummaryRow), Simple_Bp, Simple_Dc, WorkspaceState.CurrentUser.Id, Me.AMAState.ManProcId)
            End If

            'Все
            If rowType Is GetType(InternalDS.AccountingAllRow) Then
                logsCon.AddLogsToRow(CType(accDatadeleted, InternalDS.AccountingAllRow), Simple_Bp, Simple_Dc, WorkspaceState.CurrentUser.Id, Me.AMAState.ManProcId)
            End If

            'Расходы
            If rowType Is GetType(InternalDS.AccountingOutcomeRow) Then
                logsCon.AddLogsToRow(CType(accDatadeleted, InternalDS.AccountingOutcomeRow), Simple_Bp, Simple_Dc, WorkspaceState.CurrentUser.Id, Me.AMAState.ManProcId)
            End If

            'Доходы
            If rowType Is GetType(InternalDS.AccountingIncomeRow) Then
                logsCon.AddLogsToRow(CType(accDatadeleted, InternalDS.AccountingIncomeRow), Simple_Bp, Simple_Dc, WorkspaceState.CurrentUser.Id, Me.AMAState.ManProcId)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Stores the chosen account as the shared filter and refreshes the grid. It then notifies the
    ''' toolbar so the checked items from CheckedCommand are redrawn. Guid.Empty means all accounts.
    ''' </summary>
    Private Sub DocCommandsAccountAll(ByVal accountId As Guid)
        AccountingViewState.AccountingAccount = accountId
        DoCommand("Refresh")
        Me.AccountingBaseViewState.NotifyToolbarChanged()
    End Sub

    ''' <summary>
    ''' The grid refreshes after the account list closes, whatever the dialog result, since accounts
    ''' may have been added or removed there.
    ''' </summary>
    Private Sub DocCommandsAccountList()
        Dim frm As New AccountListForm(Me.AMAState.ManProcId)
        frm.ShowDialog()
        DoCommand("Refresh")
    End Sub

    ''' <summary>
    ''' The statistic is sent before the form opens, so cancelled openings are counted too. A
    ''' refresh follows only after OK.
    ''' </summary>
    Private Sub DocCommandsBudget()
        DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.OpenBudgetForm, Nothing)

        Using frm As New BudgetForm(Me.AMAState.ManProcId)
            If frm.ShowDialog(Me.AMAState.MainForm) = Windows.Forms.DialogResult.OK Then
                DoCommand("Refresh")
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Prints the expense inventory. The permission check uses the Delete operation. Outcomes come
    ''' from the OutcomeCalculator of the procedure and the verdict id from the first
    ''' ManagerProcedure row. Only COM exceptions are handled here; any other exception reaches the
    ''' error box in DoCommand.
    ''' </summary>
    Private Sub DocCommandsPrintExpenseInventory()
        If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Delete) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End If

        Try
            Dim calculator As New BO.AccountTransactionBO.OutcomeCalculator(Me.AMAState.ManProcId)
            ' ManagerProcedure(0) assumes the lookup by manager, procedure and debtor returns at
            ' least one row.
            Dim oProcDeptor As ManagerProcedureDS.ManagerProcedureRow = BO.ManagerProcedureBO.GetById(WorkspaceState.CurrentManagerId, Me.AMAState.ProcedureID, Me.AMAState.DebtorID).ManagerProcedure(0) 'Взяли процедуру/должника
            Dim Context As New ExpenseInventoryContext(oProcDeptor.verdict_id, calculator.GetAll)
            Dim oDoc As IDocument = DocumentFactory.TheInstance.Produce("common::expense_inventory", Context)
            oDoc.AddElement(New EExpenseInventory)
            Dim oGen As New GenerationController(oDoc, False)
            oGen.Generate()
        Catch exc As Runtime.InteropServices.COMException
            Alert.ErrorMessage(Nothing, exc)
        End Try
    End Sub
    Private Sub DocCommandsPrintBudget()

        If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Delete) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End If

        Dim context As New GenerationContext()
        ' The same fixed template id is passed to the constructor and to PrepareParameters. The
        ' generated document then opens in Word.
        Dim generator As New DocumentGenerator(Util.ConvertLongToGuid(222L), Me.AMAState.ManProcId, WorkspaceState.CurrentManagerId, Me.AMAState.ProcedureID, Me.AMAState.DebtorID, Guid.Empty, Guid.Empty, False, False)
        generator.PrepareParameters(Util.ConvertLongToGuid(222L))
        GeneratorUtil.OpenWordDocument(generator.OutputWordDocument(), Guid.Empty, False, False)
    End Sub


    ''' <summary>
    ''' Casts every selected row to AccountingSummaryRow, so it expects the summary grid. It keeps
    ''' only rows with a non-null type of Transfer or Outcome. For example, a selection of two
    ''' incomes gives the info message and nothing else.
    ''' </summary>
    Private Sub DocCommandsPrintAdvanceReport()
        Dim selectedRows As List(Of AccountingSummaryRow) = Me.AMAState.SelectedRows.Cast(Of AccountingSummaryRow)().ToList()

        Dim rows As List(Of AccountingSummaryRow) = (From row As AccountingSummaryRow In selectedRows
                                                    Where row.Istransaction_typeNull = False AndAlso (row.transaction_type = DBCommon.AccountingTypeEnum.Transfer OrElse row.transaction_type = DBCommon.AccountingTypeEnum.Outcome)).ToList()

        If Not rows.Any Then
            Alert.Info(Me.AMAState.MainForm, "Для формирования авансового отчета выберите расходы.")
            Return
        End If

        ' The statistic is sent once there is at least one outcome, before the user confirms the
        ' form.
        DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.AdvanceReport, Nothing)

        Dim frm As New FormAdvanceReport(rows)

        If frm.ShowDialog(Me.AMAState.MainForm) = Windows.Forms.DialogResult.OK Then
            ' The generation uses the rows and date chosen in the form, not the original
            ' selection.
            Dim generation As New AdvanceReportGeneration(Me.AMAState.ManProcId, frm._rowList, frm._advanceDate)
            Dim frmProgress As New FormProgress("Генерация документа", generation)
            ' Generation starts before the modal progress form is shown, which then tracks the
            ' running process.
            generation.StartGeneragingProcess()
            frmProgress.ShowDialog(Me.AMAState.MainForm)
        End If
    End Sub

    ''' <summary>
    ''' The five ActionDocumentForm handlers share the same permission check, procedure, first fixed
    ''' id and owner. They differ only in the second fixed id passed to the form.
    ''' </summary>
    Private Sub DocCommandsPrintUnlockMessage()
        If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Delete) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End If

        Dim form As New ActionDocumentForm(Me.AMAState.ManProcId, Util.ConvertLongToGuid(1190L), Util.ConvertLongToGuid(10610L), Me.AMAState.MainForm, True, WorkspaceState.CurrentUser.Id, Nothing, "")
        form.ShowDialog()
    End Sub
    Private Sub DocCommandsPrintNotificationAboutMinimumWage()
        If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Delete) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End If

        Dim form As New ActionDocumentForm(Me.AMAState.ManProcId, Util.ConvertLongToGuid(1190L), Util.ConvertLongToGuid(10611L), Me.AMAState.MainForm, True, WorkspaceState.CurrentUser.Id, Nothing, "")
        form.ShowDialog()
    End Sub
    Private Sub DocCommandsPrintNotificationAboutMinimumWageTransfer()
        If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Delete) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End If

        Dim form As New ActionDocumentForm(Me.AMAState.ManProcId, Util.ConvertLongToGuid(1190L), Util.ConvertLongToGuid(10612L), Me.AMAState.MainForm, True, WorkspaceState.CurrentUser.Id, Nothing, "")
        form.ShowDialog()
    End Sub
    Private Sub DocCommandsPrintMessageAboutSalaryTransfer()
        If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Delete) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End If

        Dim form As New ActionDocumentForm(Me.AMAState.ManProcId, Util.ConvertLongToGuid(1190L), Util.ConvertLongToGuid(10613L), Me.AMAState.MainForm, True, WorkspaceState.CurrentUser.Id, Nothing, "")
        form.ShowDialog()
    End Sub
    Private Sub DocCommandsPrintMessageAboutPensionTransfer()
        If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Delete) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End If

        Dim form As New ActionDocumentForm(Me.AMAState.ManProcId, Util.ConvertLongToGuid(1190L), Util.ConvertLongToGuid(10614L), Me.AMAState.MainForm, True, WorkspaceState.CurrentUser.Id, Nothing, "")
        form.ShowDialog()
    End Sub

    Private Sub DocCommandsPrintConsentIssuanceFundsDebtorFromMainAccount()
        If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Delete) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End If

        Dim form As New ActionDocumentForm(Me.AMAState.ManProcId, Util.ConvertLongToGuid(1190L), Util.ConvertLongToGuid(485L), Me.AMAState.MainForm, True, WorkspaceState.CurrentUser.Id, Nothing, "")
        form.ShowDialog()
    End Sub

    ''' <summary>
    ''' Rebuilds the filter menu from the database on every read. First an empty entry, then "all
    ''' accounts", then one checked action per account whose command is "Account." plus the id.
    ''' Those commands are what CheckedCommand and DoCommand parse. Two accounts give four actions.
    ''' </summary>
    Private ReadOnly Property AccountActions() As Action()
        Get
            Dim accounts As AccountDS = BO.AccountBO.GetAll(Me.AMAState.ManProcId, Nothing)
            Dim actions As New ArrayList
            actions.Add(Global.CreditorClaims.ActionCatalog.ActionDefinitions.EmptyAction)
            actions.Add(ActionCatalog.AllAccountsAction)
            For Each account As AccountDS.AccountRow In accounts.Account
                actions.Add(New Action("Account." & account.account_id.ToString(), account.account_name, String.Empty, ActionTypes.Checked))
            Next
            Return CType(actions.ToArray(GetType(Action)), Action())
        End Get
    End Property

    ''' <summary>
    ''' Joins the three section actions with the account actions under a "Filters" menu. Each
    ''' reference to AccountActions re-runs the query and builds a new array. With two accounts the
    ''' menu holds 3 + 4 = 7 entries.
    ''' </summary>
    Private ReadOnly Property ModesAction() As Action
        Get
            Dim sections As Action() = {ActionCatalog.IncomeSectionAction, ActionCatalog.OutcomeSectionAction, ActionCatalog.AllSectionAction}
            Dim allActions As Action() = CType(Array.CreateInstance(GetType(Action), sections.Length + Me.AccountActions.Length), Action())
            Array.Copy(sections, allActions, sections.Length)
            Array.Copy(Me.AccountActions, 0, allActions, sections.Length, Me.AccountActions.Length)
            Return New Action("Filters", "Режимы", "filter.gif", ActionTypes.Menu, allActions)
        End Get
    End Property

#End Region

#End Region

#Region "Export"

    ''' <summary>
    ''' Shared action definitions. Their command strings are the keys used by EnabledCommand,
    ''' CheckedCommand and DoCommand. The same instance may appear in several menus;
    ''' OtherOutcomeAction, for example, is in both outcome menus and in AddMenuAction.
    ''' </summary>
    Public Class ActionCatalog
        Public Shared IncomeAction As Action = New Action("NewAccountTransactionIncome", "Учесть доход")
        Public Shared BankFeeAction As Action = New Action("NewAccountTransactionBankFeeOutcome", "Учесть комиссию банка")
        Public Shared OtherOutcomeAction As Action = New Action("NewAccountTransactionOutcome", "Учесть иной расход")
        Public Shared EfrsbOutcomeAction As Action = New Action("NewAccountTransactionEfrsbOutcome", "Учесть расход с ЕФРСБ", String.Empty)
        Public Shared NewspaperOutcomeAction As Action = New Action("NewAccountTransactionNewspaperOutcome", "Учесть расход с Коммерсанта", String.Empty)
        Public Shared LivingWageOutcomeAction As Action = New Action("NewAccountTransactionLivingWageOutcome", "Учесть выплату прожиточного минимума", String.Empty)
        Public Shared TransferAction As Action = New ActionToolbar("NewAccountTransactionTransfer", "Перенос денежных средств", String.Empty) With {.IsVisibleText = True}
        Public Shared PostOutcomeAction As Action = New Action("NewAccountTransactionPostOutcome", "Учесть чек с почты", String.Empty)
        ''' <summary>
        ''' Uses the same command as IncomeAction, so the toolbar button and the menu item both lead
        ''' to AddIncome.
        ''' </summary>
        Public Shared AddIncomeToolbarAction As Action = New ActionToolbar("NewAccountTransactionIncome", "Учесть доход", "new.gif") With {.IsAdd = True,
                                                                                                                                       .IsVisibleText = True}
        ''' <summary>
        ''' Outcome submenu without the living-wage entry. AddOutcomeFullMenuAction below is the
        ''' same list with LivingWageOutcomeAction inserted third.
        ''' </summary>
        Public Shared AddOutcomeMenuAction As Action = New ActionToolbar("NewAccountTransactionOutcome", "Учесть расход", "new.gif", ActionTypes.Menu, New Action() {PostOutcomeAction, EfrsbOutcomeAction, NewspaperOutcomeAction, BankFeeAction, OtherOutcomeAction}) With {
            .IsAdd = True,
            .IsVisibleText = True}
        Public Shared AddOutcomeFullMenuAction As Action = New ActionToolbar("NewAccountTransactionOutcome", "Учесть расход", "new.gif", ActionTypes.Menu, New Action() {PostOutcomeAction, EfrsbOutcomeAction, LivingWageOutcomeAction, NewspaperOutcomeAction, BankFeeAction, OtherOutcomeAction}) With {.IsAdd = True, .IsVisibleText = True}

        ''' <summary>
        ''' "MassRepaymentClaims" has no case in EnabledCommand, so the base view decides whether it
        ''' is enabled.
        ''' </summary>
        Public Shared MassRepaymentAction As Action = New ActionToolbar("MassRepaymentClaims", "Погасить требования", "new.gif") With {.IsAdd = True, .IsVisibleText = True}

        ''' <summary>
        ''' "NewAccountTransactionMenu" only needs a selected procedure. Its entries lead to income,
        ''' other outcome, mass repayment and transfer.
        ''' </summary>
        Public Shared AddMenuAction As Action = New ActionToolbar("NewAccountTransactionMenu", "Добавить", "new.gif", ActionTypes.Menu, New Action() {IncomeAction, OtherOutcomeAction, MassRepaymentAction, TransferAction}) With {
            .IsAdd = True,
            .IsVisibleText = True}

        Public Shared PropertiesAction As Action = New Action("AccountTransactionProps", "Свойства", "TOpenInfo.png")

        Public Shared CopyAction As Action = New ActionToolbar("AccountTransactionCopy", "Клонировать", "TCopy.png") With {.IsVisibleText = True}

        ''' <summary>
        ''' Enabled only under the rules of the "ConfirmAccountTransaction" case, which needs
        ''' unconfirmed outcome or transfer rows in the summary grid.
        ''' </summary>
        Public Shared ConfirmAction As Action = New ActionToolbar("ConfirmAccountTransaction", "Подтвердить операции") With {.IsVisibleText = True}

        Public Shared DeleteAction As Action = New ActionToolbar("DeleteAccountTransaction", "Удалить", "TDelete.png") With {.IsVisibleText = True}

        Public Shared IncomeSectionAction As Action = New Action("AccountingIncomeSection", "Доходы", String.Empty, ActionTypes.Checked)
        Public Shared OutcomeSectionAction As Action = New Action("AccountingOutcomeSection", "Расходы", String.Empty, ActionTypes.Checked)
        ''' <summary>
        ''' Checked state comes from comparing AMAState.AccountingSummarySectionKey with
        ''' "AccountingAllSection". This is also the section in which type 5 rows open account
        ''' editing.
        ''' </summary>
        Public Shared AllSectionAction As Action = New Action("AccountingAllSection", "Движение (старое)", String.Empty, ActionTypes.Checked)
        Public Shared SummarySectionAction As Action = New Action("AccountingSummarySection", "Движение средств", String.Empty, ActionTypes.Checked)

        ''' <summary>
        ''' Its command "AccountAll" clears the account filter to Guid.Empty.
        ''' </summary>
        Public Shared AllAccountsAction As Action = New Action("AccountAll", "Все учётные группы", String.Empty, ActionTypes.Checked)
        Public Shared AccountListAction As Action = New Action("AccountList", "Учётные группы", String.Empty)

        Public Shared PrintExpenseInventoryAction As Action = New Action("PrintExpenseInventory", "Печать описи", String.Empty)


        '--------------------------------->>>>> Действие Бюджет <<<<-------------------------------------------
        Public Shared BudgetAction As Action = New ActionToolbar("Budget", "Бюджет", String.Empty) With {.IsVisibleText = True}
        Public Shared PrintBudgetAction As Action = New Action("PrintBudget", "Печать бюджета", String.Empty)
        Public Shared PrintAdvanceReportAction As Action = New Action("PrintAdvanceReport", "Авансовый отчет", String.Empty)
        Public Shared PrintUnlockAction As Action = New Action("PrintUnlockMessage", "Заявление на разблокировку Основного счета", String.Empty)

        Public Shared PrintMinimumWageAction As Action = New Action("PrintNotificationAboutMinimumWage", "Расписка должника в получении прожиточного минимума", String.Empty)
        Public Shared PrintMinimumWageTransferAction As Action = New Action("PrintNotificationAboutMinimumWageTransfer", "Заявление о перечислении прожиточного минимума на счет третьего лица", String.Empty)
        Public Shared PrintSalaryTransferAction As Action = New Action("PrintMessageAboutSalaryTransfer", "Заявление о перечислении заработной платы на Основной счет", String.Empty)
        Public Shared PrintPensionTransferAction As Action = New Action("PrintMessageAboutPensionTransfer", "Заявление о перечислении пенсии на Основной счет", String.Empty)
        Public Shared PrintConsentAction As Action = New Action("PrintConsentIssuanceFundsDebtorFromMainAccount", "Согласие на выдачу должнику денежных средств с основного счета", String.Empty)
        ''' <summary>
        ''' Full print menu with all nine document actions. PrintDocumentsNonRiMenuAction below
        ''' keeps only the inventory, budget and advance-report entries.
        ''' </summary>
        Public Shared PrintDocumentsMenuAction As Action = New ActionToolbar("PrintDocuments", "Печатать документы", String.Empty, ActionTypes.Menu, New Action() {PrintExpenseInventoryAction,
                                                   PrintBudgetAction, PrintAdvanceReportAction, PrintUnlockAction, PrintMinimumWageAction, PrintMinimumWageTransferAction, PrintSalaryTransferAction, PrintPensionTransferAction,
                                                   PrintConsentAction}) With {
            .IsVisibleText = True}
        Public Shared PrintDocumentsNonRiMenuAction As Action = New ActionToolbar("PrintDocumentsNonRI",
                                                    "Печатать документы", String.Empty, ActionTypes.Menu, New Action() {PrintExpenseInventoryAction,
                                                   PrintBudgetAction, PrintAdvanceReportAction}) With {.IsVisibleText = True}

        ''' <summary>
        ''' "BankExtractsOrders", "ImportBankStatement" and the import commands have no case in this
        ''' controller. Both EnabledCommand and DoCommand pass them to the base view.
        ''' </summary>
        Public Shared BankExtractsAction As Action = New Action("BankExtractsOrders", "Запросы выписок по счетам", String.Empty)

        Public Shared ImportExcelAction As Action = New Action(AppMenuCommands.Import.UniversalFromExcel.IncomeOutcome,
                                                               "Импорт доходов/расходов из MS Excel", String.Empty)

        Public Shared ImportBankStatementAction As Action = New Action("ImportBankStatement", "Импорт банковской выписки", String.Empty)

        Public Shared ImportMenuAction As Action = New ActionToolbar(
            "Import",
            "Импорт", String.Empty,
            ActionTypes.Menu,
            New Action() {ImportExcelAction, BankExtractsAction, ImportBankStatementAction}) _
            With {.IsVisibleText = True}
        ''' <summary>
        ''' The "Ещё" submenu, also placed at the end of PopupActions, holds the account list and
        ''' the budget.
        ''' </summary>
        Public Shared OtherMenuAction As Action = New ActionToolbar("OtherMenu",
                                                    "Ещё", String.Empty, ActionTypes.Menu, New Action() {AccountListAction, BudgetAction}) With {.IsVisibleText = True}
    End Class
#End Region

#Region "DebtorDebtLink"
    ''' <summary>
    ''' Связь удаляемого дохода с записью дебиторской задолженности
    ''' </summary>
    ''' <remarks></remarks>
    Private Class DebtorDebtLink
        ''' <summary>
        ''' Debt record id that a deleted income was tied to. Paired with IsExact, it decides which
        ''' sums were reduced and which text the deletion dialog uses.
        ''' </summary>
        Public Property DebtorDebtId As Guid

        ''' <summary>
        ''' True when the income was recorded as an exacted amount. exactCount counts these links to
        ''' choose between the repayment, exaction and mixed wording.
        ''' </summary>
        Public Property IsExact As Boolean
    End Class

#End Region

End Class
End Namespace
