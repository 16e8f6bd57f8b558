' Drives the cash-movement grid screen for a procedure. It builds the toolbar from the procedure's
' type, routes toolbar and grid commands through DoCommand, and opens modal forms for income,
' outcome, transfer, clone, account and filter editing. After a form returns OK, the handler
' refreshes the grid, finds the saved transaction by the id the form exposes and selects that row.
' Some outcome paths may then open the claim editor for a claim the form wrote into a
' CreditorRegistryDS. The constructor stores the view and the newest controller in shared fields,
' so the last controller built is the one those fields refer to.
Option Strict Off

Namespace CreditorClaims
Public Class AccountingAllController2
    Inherits AccountingController
    ''' <summary>
    ''' Shared by every instance and overwritten by each constructor call. OpenAccountSummaryFilters
    ''' uses it as the owner of the filter dialog.
    ''' </summary>
    Shared _view As OBVEVO.UIBase.IView
    ''' <summary>
    ''' Written to only by ExportExcel, when the permission check throws.
    ''' </summary>
    Shared _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(AccountingAllController2))
    ''' <summary>
    ''' Holds the controller most recently built by the constructor or CreateInstance, or whatever
    ''' the property setter last assigned.
    ''' </summary>
    Shared _instance As AccountingAllController2 = Nothing

    ''' <summary>
    ''' Passes the view to the base controller and also keeps it in the shared field. It then
    ''' registers this object as the shared instance, replacing any earlier one, and sets the
    ''' analytics section name sent with every analytics action from this controller.
    ''' </summary>
    Public Sub New(ByVal view As OBVEVO.UIBase.IView)
        MyBase.New(view)
        AccountingAllController2._view = view
        _instance = Me
        AnalyticsSectionName = "Движение средств"
    End Sub

    Public Shared Property AccountingAllControllerInstance() As AccountingAllController2
        Get
            Return _instance
        End Get
        Set(ByVal value As AccountingAllController2)
            _instance = value
        End Set
    End Property
    Public Overrides ReadOnly Property PrintActions() As OBVEVO.UIBase.Action()
        Get
            ' The print menu for this screen has only the Excel export action.
            Return New OBVEVO.UIBase.Action() {GridViewBase.ActionDefinitions.ExportExcelAction}
        End Get
    End Property

    Public Shared Sub CreateInstance(ByVal view As OBVEVO.UIBase.IView)
        _instance = New AccountingAllController2(view)
    End Sub

    Public Overrides ReadOnly Property ToolbarActions() As OBVEVO.UIBase.Action()
        Get
            Dim actions As New List(Of OBVEVO.UIBase.Action)
            ' Under Option Strict Off, the string returned here is converted to a number for the
            ' comparisons with 10 and 9 below.
            Dim procedureType As String = OBVEVO.Data.DBCommon.GetProcedureType(Me.AMAState.ProcedureID, Nothing)
            Dim isCustom As Boolean = False
            ' The custom flag is looked up only for type 10, so a second database call is made
            ' only in that case.
            If procedureType = 10 Then
                isCustom = OBVEVO.Data.DBCommon.IsProcedureCustom(Me.AMAState.ProcedureID)
            End If
            ' Worked cases: type 10 and not custom gives the full add menu; type 9 also gives the
            ' full add menu; type 10 custom, or any other type, gives the plain add menu.
            If procedureType = 10 And Not isCustom Then
                actions.Add(AccountingController.ActionCatalog.AddOutcomeFullMenuAction)
            ElseIf procedureType = 9 Then
                actions.Add(AccountingController.ActionCatalog.AddOutcomeFullMenuAction)
            Else
                actions.Add(AccountingController.ActionCatalog.AddOutcomeMenuAction)
            End If

            ' Only type 10 and not custom gets PrintDocumentsMenuAction. Every other case, type 9
            ' included, gets PrintDocumentsNonRiMenuAction. The rest of the toolbar is the same in
            ' both branches.
            If procedureType = 10 And Not isCustom Then
                actions.AddRange(New OBVEVO.UIBase.Action() {AccountingController.ActionCatalog.PostOutcomeAction, AccountingController.ActionCatalog.AddIncomeToolbarAction, AccountingController.ActionCatalog.MassRepaymentAction, AccountingController.ActionCatalog.TransferAction, AccountingController.ActionCatalog.CopyAction, AccountingController.ActionCatalog.ConfirmAction, AccountingController.ActionCatalog.ImportMenuAction, AccountingController.ActionCatalog.DeleteAction, AccountingController.ActionCatalog.PrintDocumentsMenuAction, AccountingController.ActionCatalog.OtherMenuAction})
            Else
                actions.AddRange(New OBVEVO.UIBase.Action() {AccountingController.ActionCatalog.PostOutcomeAction, AccountingController.ActionCatalog.AddIncomeToolbarAction, AccountingController.ActionCatalog.MassRepaymentAction, AccountingController.ActionCatalog.TransferAction, AccountingController.ActionCatalog.CopyAction, AccountingController.ActionCatalog.ConfirmAction, AccountingController.ActionCatalog.ImportMenuAction, AccountingController.ActionCatalog.DeleteAction, AccountingController.ActionCatalog.PrintDocumentsNonRiMenuAction, AccountingController.ActionCatalog.OtherMenuAction})
            End If

            Return actions.ToArray
        End Get
    End Property
    Public Overrides ReadOnly Property GridActions() As OBVEVO.UIBase.Action()
        Get
            ' The grid has no row-level actions on this screen.
            Return New OBVEVO.UIBase.Action() {}
        End Get
    End Property
    ''' <summary>
    ''' True only when a row is current and its transaction_type is Income, Outcome or Transfer.
    ''' With no current row it is False, so CloneTransaction does nothing.
    ''' </summary>
    Private ReadOnly Property IsCloned() As Boolean
        Get
            If Me.AMAState.CurrentRow Is Nothing Then
                Return False
            Else
                Return CType(Me.AMAState.CurrentRow("transaction_type"), OBVEVO.Data.DBCommon.AccountingTypeEnum) = OBVEVO.Data.DBCommon.AccountingTypeEnum.Income _
                    OrElse CType(Me.AMAState.CurrentRow("transaction_type"), OBVEVO.Data.DBCommon.AccountingTypeEnum) = OBVEVO.Data.DBCommon.AccountingTypeEnum.Outcome _
                    OrElse CType(Me.AMAState.CurrentRow("transaction_type"), OBVEVO.Data.DBCommon.AccountingTypeEnum) = OBVEVO.Data.DBCommon.AccountingTypeEnum.Transfer
            End If

        End Get
    End Property
    Private Sub OpenAccountSummaryFilters()
        ' In enterprise mode the user needs the Update permission for the project group. Outside
        ' enterprise mode no check is made.
        If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Update) Then
            OBVEVO.Common.Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If
        Dim summaryView As AccountingSummaryView = Me.AMAState.GridContentView.ContentViewState
        Dim settings As GARTARO.Domain.AccountSummarySettings = summaryView.AccountsFilterSettings
        ' Show-for-all-time clears the start date and ends the range at the view's last operation
        ' date, so the dialog opens with a range that covers every operation.
        If settings.ShowForAllTime Then
            settings.DateBegin = Nothing
            settings.DateEnd = summaryView.LastOperationDate
        End If
        ' The procedure id is written into the settings on every call, so the dialog always works
        ' on the current procedure.
        settings.ManProcId = Me.AMAState.ManProcId

        Dim filterForm As New AccountSummaryFilterForm(settings)
        Dim result As System.Windows.Forms.DialogResult
        result = filterForm.ShowDialog(_view)
        If result = System.Windows.Forms.DialogResult.OK Then
            ' On OK, the dialog's settings are saved as JSON on the current user's record, so they
            ' persist across sessions. They are assigned to the view before Refresh runs, so the
            ' refresh uses the new filters.
            settings = filterForm.FilterSettings
            Dim userData As OBVEVO.Data.UserDS = OBVEVO.Data.BO.UserBO.GetById(WorkspaceState.CurrentUser.Id)
            userData.User(0).account_summary_settings = Newtonsoft.Json.JsonConvert.SerializeObject(settings)
            OBVEVO.Data.BO.UserBO.Update(userData, Nothing)
            summaryView.AccountsFilterSettings = settings
            Me.DoCommand("Refresh")
            Me.DoCommand("ResizeCtrl")
            Me.HighlightFirstGridRow()
        Else
            Me.DoCommand("Refresh")
            Me.DoCommand("ResizeCtrl")
            Me.HighlightFirstGridRow()
        End If
    End Sub

    Private Sub OpenCurrentTransaction()
        ' Reads the current row directly. With no current row this throws, and DoCommand catches
        ' it and shows an error box.
        Dim transactionType As OBVEVO.Data.DBCommon.AccountingTypeEnum = Me.AMAState.CurrentRow("transaction_type")
        Dim transactionId As Guid = Me.AMAState.CurrentRow("transaction_id")
        Select Case transactionType
            Case OBVEVO.Data.DBCommon.AccountingTypeEnum.Income
                Me.EditIncome(transactionId)
            Case OBVEVO.Data.DBCommon.AccountingTypeEnum.Outcome
                Me.EditOutcome(transactionId)
            Case OBVEVO.Data.DBCommon.AccountingTypeEnum.Transfer
                Me.EditTransfer(transactionId)
            ' Opening balance rows open the account dialog instead of a transaction form, and refresh
            ' whatever the dialog returns. Other types not listed here do nothing.
            Case OBVEVO.Data.DBCommon.AccountingTypeEnum.Zero
                Dim accountId As Guid = Me.AMAState.CurrentRow("account_id")
                Dim accountForm As New AccountGroupForm2(accountId, Me.AMAState.ManProcId)
                accountForm.ShowDialog()
                Me.DoCommand("Refresh")
        End Select
    End Sub
    ''' <summary>
    ''' Guid.Empty means a new income; any other id opens that income for editing. The id only
    ''' changes the analytics label; the form receives the id either way.
    ''' </summary>
    Private Sub EditIncome(ByVal transactionId As Guid)
        If transactionId = Guid.Empty Then
            OBVEVO.Analytics.GoogleAnalytics.Instance().SendAction("Регистрация нового дохода", AnalyticsSectionName, "Новый доход")
        Else
            OBVEVO.Analytics.GoogleAnalytics.Instance().SendAction("Свойства дохода", AnalyticsSectionName, "Свойства дохода")
        End If

        Dim transactionForm As New AccountTransactionForm(Me.AMAState.ManProcId, transactionId, AccountingViewState.AccountingAccount, OBVEVO.Data.DBCommon.AccountingTypeEnum.Income, False, False, True, False, Nothing, Guid.Empty, True, Nothing, Nothing, Guid.Empty, False)
        Dim result As System.Windows.Forms.DialogResult = transactionForm.ShowDialog(Me.AMAState.MainForm)

        ' Refresh runs before the row lookup because the lookup searches the rebuilt grid for the
        ' id the form saved. On Cancel the grid is left as it was.
        If result = System.Windows.Forms.DialogResult.OK Then
            Me.DoCommand("Refresh")
            Me.SelectTransactionRow(transactionForm)
        End If
    End Sub
    ''' <summary>
    ''' Clearing the selection first means that, if the saved row is not found or is hidden, nothing
    ''' stays selected.
    ''' </summary>
    Private Sub SelectTransactionRow(ByVal transactionForm As AccountTransactionForm)
        Me.AMAState.GridContentView.ContentViewGrid.Grid.SelectedRows.Clear()

        '--найдем строку на которую сбрасываться
        Dim foundRow As Xceed.Grid.Row = OBVEVO.UIBase.GridRowHelper.FindRowById(Me.AMAState.GridContentView.ContentViewGrid.Grid, transactionForm._transactionId, Me.AMAState.GridContentView.ContentViewState.IndexColumnName)

        Me.SelectRow(foundRow)

    End Sub

    Private Sub SelectRow(ByVal row As Xceed.Grid.Row)
        ' Only an existing, already visible row is selected, made current and scrolled into view.
        ' A row hidden by filtering is skipped and not made visible.
        If row IsNot Nothing AndAlso row.Visible Then
            row.Visible = True
            Me.AMAState.GridContentView.ContentViewGrid.Grid.SelectedRows.Add(row)
            Me.AMAState.GridContentView.ContentViewGrid.Grid.CurrentRow = row
            Me.AMAState.GridContentView.ContentViewGrid.Grid.CurrentRow.BringIntoView()
        End If
    End Sub

    Private Sub EditOutcome(ByVal transactionId As Guid)
        If transactionId = Guid.Empty Then
            OBVEVO.Analytics.GoogleAnalytics.Instance().SendAction("Регистрация нового расхода", AnalyticsSectionName, "Новый расход")
        Else
            OBVEVO.Analytics.GoogleAnalytics.Instance().SendAction("Свойства расхода", AnalyticsSectionName, "Свойства расхода")
        End If

        ' Starting at Retry makes the loop body run at least once. The form is rebuilt and shown
        ' again for any result other than Cancel, OK or 0 (None). For example, Retry reopens a
        ' fresh form and OK ends the loop.
        Dim result As System.Windows.Forms.DialogResult = System.Windows.Forms.DialogResult.Retry
        While result <> System.Windows.Forms.DialogResult.Cancel AndAlso result <> System.Windows.Forms.DialogResult.OK AndAlso result <> 0
            Dim transactionForm As New AccountTransactionForm(Me.AMAState.ManProcId, transactionId, AccountingViewState.AccountingAccount, OBVEVO.Data.DBCommon.AccountingTypeEnum.Outcome, False, False, True, False, Nothing, Guid.Empty, True, Nothing, Nothing, Guid.Empty, False)
            result = transactionForm.ShowDialog(Me.AMAState.MainForm)
            If result = System.Windows.Forms.DialogResult.OK Then
                ' The claim editor opens only for the first claim in the form's registry dataset.
                ' It also needs the form's checkbox to be unchecked. It runs before Refresh, so
                ' the refreshed grid shows any change the claim editor made.
                If transactionForm.GetCreditorRegistryDS IsNot Nothing Then
                    If transactionForm.GetCreditorRegistryDS.CreditorClaim.Any AndAlso transactionForm.cbOpenFormDialogCreateClaimCur.Checked = False Then
                        Dim claimForm As ClaimEditForm = New ClaimEditForm(transactionForm.GetCreditorRegistryDS.CreditorClaim.FirstOrDefault, Me.AMAState.ManProcId, False)
                        claimForm.ShowDialog()
                    End If
                End If
                Me.DoCommand("Refresh")
                Me.SelectTransactionRow(transactionForm)
            End If
        End While
    End Sub

    '---ЗАполнение карточки затраты
    Protected Sub ShowExpenseDialog(Optional ByVal registry_mo As Boolean = False, Optional ByVal createPaperSupportClaim As Boolean = False, Optional ByVal createOwnerClaim As Boolean = False)
        Dim result As System.Windows.Forms.DialogResult = System.Windows.Forms.DialogResult.Retry
        While result <> System.Windows.Forms.DialogResult.Cancel AndAlso result <> System.Windows.Forms.DialogResult.OK AndAlso result <> 0
            Dim creditorRegistry As New OBVEVO.Data.CreditorRegistryDS()
            Dim transactionForm As New AccountTransactionForm(Me.AMAState.ManProcId, AccountingViewState.AccountingAccount, OBVEVO.Data.DBCommon.AccountingTypeEnum.Outcome, registry_mo, True, createPaperSupportClaim, createOwnerClaim, False, creditorRegistry, Guid.Empty, False, False, Nothing)
            result = transactionForm.ShowDialog(Me.AMAState.MainForm)

            If result = System.Windows.Forms.DialogResult.OK Then
                Me.DoCommand("Refresh")
                Me.AMAState.GridContentView.ContentViewGrid.Grid.SelectedRows.Clear()

                '--найдем строку на которую сбрасываться
                Dim foundRow As Xceed.Grid.Row = OBVEVO.UIBase.GridRowHelper.FindRowById(Me.AMAState.GridContentView.ContentViewGrid.Grid, transactionForm._transactionId, Me.AMAState.GridContentView.ContentViewState.IndexColumnName)
                ' Unlike SelectRow, this selects the found row even when it is hidden and does not
                ' scroll to it.
                If foundRow IsNot Nothing Then
                    Me.AMAState.GridContentView.ContentViewGrid.Grid.SelectedRows.Add(foundRow)
                    Me.AMAState.GridContentView.ContentViewGrid.Grid.CurrentRow = foundRow
                End If

                ' The claim editor opens for the first claim only, and only when the form's
                ' checkbox is unchecked. It is shown after the grid refresh here, the reverse of
                ' EditOutcome.
                If creditorRegistry.CreditorClaim.Count > 0 AndAlso transactionForm.cbOpenFormDialogCreateClaimCur.Checked = False Then

                    Dim claimForm As ClaimEditForm = New ClaimEditForm(creditorRegistry.CreditorClaim(0), Me.AMAState.ManProcId, False)
                    claimForm.ShowDialog()
                End If
            End If
        End While
    End Sub

    ''' <summary>
    ''' Works like EditIncome but opens the form with the Transfer type. Guid.Empty again means a
    ''' new record and changes only the analytics label.
    ''' </summary>
    Private Sub EditTransfer(ByVal transactionId As Guid)
        If transactionId = Guid.Empty Then
            OBVEVO.Analytics.GoogleAnalytics.Instance().SendAction("Регистрация нового переноса ДС", AnalyticsSectionName, "Новый перенос ДС")
        Else
            OBVEVO.Analytics.GoogleAnalytics.Instance().SendAction("Свойства переноса ДС", AnalyticsSectionName, "Свойства переноса ДС")
        End If

        Dim transactionForm As New AccountTransactionForm(Me.AMAState.ManProcId, transactionId, AccountingViewState.AccountingAccount, OBVEVO.Data.DBCommon.AccountingTypeEnum.Transfer, False, False, True, False, Nothing, Guid.Empty, True, Nothing, Nothing, Guid.Empty, False)
        Dim result As System.Windows.Forms.DialogResult = transactionForm.ShowDialog(Me.AMAState.MainForm)
        If result = System.Windows.Forms.DialogResult.OK Then
            Me.DoCommand("Refresh")
            Me.SelectTransactionRow(transactionForm)
        End If
    End Sub

    ''' <summary>
    ''' Checks the enterprise Create permission, then opens the income form for a new record.
    ''' </summary>
    Protected Sub AddOutcome()
        If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
            OBVEVO.Common.Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If

        Me.EditIncome(Guid.Empty)
    End Sub

    ''' <summary>
    ''' Checks the enterprise Create permission, then opens the outcome form, with its retry loop,
    ''' for a new record.
    ''' </summary>
    Protected Sub AddPostOutcome()
        If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
            OBVEVO.Common.Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If

        Me.EditOutcome(Guid.Empty)
    End Sub

    ''' <summary>
    ''' Checks the enterprise Create permission, then opens the transfer form for a new record.
    ''' DoCommand reaches it from both BInsert and NewAccountTransactionTransfer.
    ''' </summary>
    Protected Sub AddEfrsbOutcome()
        If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
            OBVEVO.Common.Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If

        Me.EditTransfer(Guid.Empty)
    End Sub

    'Расход ЕФРСБ
    Protected Sub AddBankFeeOutcome()
        If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
            OBVEVO.Common.Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If

        ' If the procedure has no accounts yet, a new-account dialog is shown first. Anything
        ' other than OK stops here, so the expense form never opens without an account.
        If OBVEVO.Data.BO.AccountBO.GetAll(Me.AMAState.ManProcId, Nothing).Account.Count = 0 Then
            If New AccountGroupForm2(Guid.Empty, Me.AMAState.ManProcId).ShowDialog(Me.AMAState.MainForm) <> System.Windows.Forms.DialogResult.OK Then
                Exit Sub
            End If
        End If

        ' The analytics label depends only on whether the view has a selected account, not on
        ' whether the transaction is new.
        If AccountingViewState.AccountingAccount = Guid.Empty Then
            OBVEVO.Analytics.GoogleAnalytics.Instance().SendAction("Регистрация нового расхода", AnalyticsSectionName, "Расход ЕФРСБ")
        Else
            OBVEVO.Analytics.GoogleAnalytics.Instance().SendAction("Свойства расхода", AnalyticsSectionName, "Расход ЕФРСБ")
        End If

        ' The flags map to registry_mo, createPaperSupportClaim, createOwnerClaim and livingWage.
        ' Here only createPaperSupportClaim is set.
        Me.ShowExpenseDialogWithOptions(False, True, False, False)
    End Sub

    ''' <summary>
    ''' Same retry loop as ShowExpenseDialog, with an extra livingWage flag for the form. It selects
    ''' the saved row through SelectRow, so hidden rows are skipped and a found row is scrolled into
    ''' view.
    ''' </summary>
    Protected Sub ShowExpenseDialogWithOptions(Optional ByVal registry_mo As Boolean = False, Optional ByVal createPaperSupportClaim As Boolean = False, Optional ByVal createOwnerClaim As Boolean = False, Optional ByVal livingWage As Boolean = False)
        Dim result As System.Windows.Forms.DialogResult = System.Windows.Forms.DialogResult.Retry
        While result <> System.Windows.Forms.DialogResult.Cancel AndAlso result <> System.Windows.Forms.DialogResult.OK AndAlso result <> 0
            Dim creditorRegistry As New OBVEVO.Data.CreditorRegistryDS()
            Dim transactionForm As New AccountTransactionForm(Me.AMAState.ManProcId, AccountingViewState.AccountingAccount, OBVEVO.Data.DBCommon.AccountingTypeEnum.Outcome, registry_mo, True, createPaperSupportClaim, createOwnerClaim, livingWage, creditorRegistry, Guid.Empty, False, False, Nothing)
            result = transactionForm.ShowDialog(Me.AMAState.MainForm)

            If result = System.Windows.Forms.DialogResult.OK Then
                Me.DoCommand("Refresh")
                Me.AMAState.GridContentView.ContentViewGrid.Grid.SelectedRows.Clear()

                '--найдем строку на которую сбрасываться
                Dim foundRow As Xceed.Grid.Row = OBVEVO.UIBase.GridRowHelper.FindRowById(Me.AMAState.GridContentView.ContentViewGrid.Grid, transactionForm._transactionId, Me.AMAState.GridContentView.ContentViewState.IndexColumnName)
                Me.SelectRow(foundRow)

                ' Unlike ShowExpenseDialog, the claim editor is suppressed by the user's stored
                ' open_create_form_claim_cur setting, which is read from the database on each OK,
                ' rather than by the form's checkbox.
                If creditorRegistry.CreditorClaim.Count > 0 AndAlso Not OBVEVO.Data.BO.UserBO.GetById(WorkspaceState.CurrentUser.Id).User(0).open_create_form_claim_cur Then
                    Dim claimForm As ClaimEditForm = New ClaimEditForm(creditorRegistry.CreditorClaim(0), Me.AMAState.ManProcId, False)
                    claimForm.ShowDialog()
                End If
            End If
        End While
    End Sub

    'Расход Коммерсант
    Protected Sub AddNewspaperOutcome()
        If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
            OBVEVO.Common.Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If

        ' Same account precondition as AddBankFeeOutcome: with no accounts, the user must create
        ' one first or the action is abandoned.
        If OBVEVO.Data.BO.AccountBO.GetAll(Me.AMAState.ManProcId, Nothing).Account.Count = 0 Then
            If New AccountGroupForm2(Guid.Empty, Me.AMAState.ManProcId).ShowDialog(Me.AMAState.MainForm) <> System.Windows.Forms.DialogResult.OK Then
                Exit Sub
            End If
        End If

        If AccountingViewState.AccountingAccount = Guid.Empty Then
            OBVEVO.Analytics.GoogleAnalytics.Instance().SendAction("Регистрация нового расхода", AnalyticsSectionName, "Расход Коммерсант")
        Else
            OBVEVO.Analytics.GoogleAnalytics.Instance().SendAction("Свойства расхода", AnalyticsSectionName, "Расход Коммерсант")
        End If

        ' Only createOwnerClaim is set.
        Me.ShowExpenseDialogWithOptions(False, False, True, False)
    End Sub

    'Расход Почта
    Protected Sub AddLivingWageOutcome()
        If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
            OBVEVO.Common.Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If

        ' Same account precondition as the other expense variants.
        If OBVEVO.Data.BO.AccountBO.GetAll(Me.AMAState.ManProcId, Nothing).Account.Count = 0 Then
            If New AccountGroupForm2(Guid.Empty, Me.AMAState.ManProcId).ShowDialog(Me.AMAState.MainForm) <> System.Windows.Forms.DialogResult.OK Then
                Exit Sub
            End If
        End If

        If AccountingViewState.AccountingAccount = Guid.Empty Then
            OBVEVO.Analytics.GoogleAnalytics.Instance().SendAction("Регистрация нового расхода", AnalyticsSectionName, "Расход Почта")
        Else
            OBVEVO.Analytics.GoogleAnalytics.Instance().SendAction("Свойства расхода", AnalyticsSectionName, "Расход Почта")
        End If

        ' Only registry_mo is set.
        Me.ShowExpenseDialogWithOptions(True, False, False, False)
    End Sub

    'Расход на выплату прожиточного минимума
    Protected Sub AddTransfer()
        If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
            OBVEVO.Common.Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If

        ' Same account precondition as the other expense variants.
        If OBVEVO.Data.BO.AccountBO.GetAll(Me.AMAState.ManProcId, Nothing).Account.Count = 0 Then
            If New AccountGroupForm2(Guid.Empty, Me.AMAState.ManProcId).ShowDialog(Me.AMAState.MainForm) <> System.Windows.Forms.DialogResult.OK Then
                Exit Sub
            End If
        End If

        If AccountingViewState.AccountingAccount = Guid.Empty Then
            OBVEVO.Analytics.GoogleAnalytics.Instance().SendAction("Регистрация нового расхода", AnalyticsSectionName, "Расход на выплату прожиточного минимума")
        Else
            OBVEVO.Analytics.GoogleAnalytics.Instance().SendAction("Свойства расхода", AnalyticsSectionName, "Расход на выплату прожиточного минимума")
        End If

        ' Only livingWage is set.
        Me.ShowExpenseDialogWithOptions(False, False, False, True)
    End Sub

    ''' <summary>
    ''' Checks the enterprise Create permission, then clones the current row. With no current row,
    ''' reading transaction_id throws and DoCommand reports the error.
    ''' </summary>
    Private Sub CopyTransaction()
        If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
            OBVEVO.Common.Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If

        Dim transactionId As Guid = Me.AMAState.CurrentRow("transaction_id")
        Me.CloneTransaction(transactionId, CType(Me.AMAState.CurrentRow("transaction_type"), OBVEVO.Data.DBCommon.AccountingTypeEnum))
    End Sub

    Private Sub CloneTransaction(ByVal transactionId As Guid, ByVal transactionType As OBVEVO.Data.DBCommon.AccountingTypeEnum)
        ' An empty id, or a row type other than Income, Outcome or Transfer, makes this do
        ' nothing.
        If transactionId <> Guid.Empty AndAlso Me.IsCloned Then
            ' Any exception from sending analytics is swallowed, so a failure there cannot stop
            ' the clone form from opening.
            Try
                Select Case CType(Me.AMAState.CurrentRow("transaction_type"), OBVEVO.Data.DBCommon.AccountingTypeEnum)
                    Case OBVEVO.Data.DBCommon.AccountingTypeEnum.Outcome
                        OBVEVO.Analytics.GoogleAnalytics.Instance().SendAction("Клонирование расхода", AnalyticsSectionName, "Клонирование расхода")
                    Case OBVEVO.Data.DBCommon.AccountingTypeEnum.Transfer
                        OBVEVO.Analytics.GoogleAnalytics.Instance().SendAction("Клонирование переноса ДС", AnalyticsSectionName, "Клонирование переноса ДС")
                    Case OBVEVO.Data.DBCommon.AccountingTypeEnum.Income
                        OBVEVO.Analytics.GoogleAnalytics.Instance().SendAction("Клонирование дохода", AnalyticsSectionName, "Клонирование дохода")
                End Select
            Catch ex As Exception

            End Try

            Dim creditorRegistry As New OBVEVO.Data.CreditorRegistryDS()
            ' Passes the row's id and type with the first flag set to True, where the edit calls
            ' pass False. It also passes a fresh registry dataset that the form may fill with
            ' claims.
            Dim cloneForm = New AccountTransactionForm(Me.AMAState.ManProcId, transactionId, AccountingViewState.AccountingAccount, transactionType, True, False, False, False, creditorRegistry, Nothing, True, Nothing, Nothing, Guid.Empty, False)
            Dim result As System.Windows.Forms.DialogResult = cloneForm.ShowDialog(Me.AMAState.MainForm)
            If result = System.Windows.Forms.DialogResult.OK Then
                Me.DoCommand("Refresh")
                Me.AMAState.GridContentView.ContentViewGrid.Grid.SelectedRows.Clear()

                '--найдем строку на которую сбрасываться
                Dim foundRow As Xceed.Grid.Row = OBVEVO.UIBase.GridRowHelper.FindRowById(Me.AMAState.GridContentView.ContentViewGrid.Grid, cloneForm._transactionId, Me.AMAState.GridContentView.ContentViewState.IndexColumnName)
                ' Like ShowExpenseDialog, this selects the found row without a visibility check or
                ' scrolling.
                If foundRow IsNot Nothing Then
                    Me.AMAState.GridContentView.ContentViewGrid.Grid.SelectedRows.Add(foundRow)
                    Me.AMAState.GridContentView.ContentViewGrid.Grid.CurrentRow = foundRow
                End If

                ' Uses the same stored user setting as ShowExpenseDialogWithOptions to decide
                ' whether the first claim opens in the claim editor.
                If creditorRegistry.CreditorClaim.Count > 0 AndAlso Not OBVEVO.Data.BO.UserBO.GetById(WorkspaceState.CurrentUser.Id).User(0).open_create_form_claim_cur Then
                    Dim claimForm As ClaimEditForm = New ClaimEditForm(creditorRegistry.CreditorClaim(0), Me.AMAState.ManProcId, False)
                    claimForm.ShowDialog()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the account dialog modally with no owner and returns nothing about its result. Callers
    ''' that need the grid refreshed must do so themselves.
    ''' </summary>
    Public Shared Sub OpenAccountDialog(ByVal accountId As Guid, ByVal managerProcedureId As Guid)
        Dim accountForm As New AccountGroupForm2(accountId, managerProcedureId)
        accountForm.ShowDialog()
    End Sub
    ''' <summary>
    ''' Works only on the first account row. An empty dataset does nothing.
    ''' </summary>
    Public Shared Sub EditPledgeAccount(ByVal accounts As OBVEVO.Data.AccountDS, ByVal deptorId As Guid)
        If accounts.Account.Any() Then
            Dim accountRow As OBVEVO.Data.AccountDS.AccountRow = accounts.Account(0)
            Dim deptorAccounts As OBVEVO.Data.DeptorAccountDS = OBVEVO.Data.BO.DeptorAccountBO.GetByDeptorId(deptorId)
            Dim groupForm As New AccountGroupForm(LicenseManager2.CurrentLicense.license_id, WorkspaceState.MaxSupportDate, deptorAccounts, deptorId)
            ' The form's existing title gets a suffix appended instead of being replaced.
            groupForm.Text = String.Format("{0} Залоговый", groupForm.Text)
            ' Group info is built from both the account row and the debtor's accounts. On OK it is
            ' written back into both, and both datasets are saved, accounts first and then the
            ' debtor's accounts.
            groupForm.AccountGroupInfo = GARTARO.Data.CS.Account.Model.AccountGroupInfoHelper.GetAccountGroupInfo(accountRow, deptorAccounts)

            If groupForm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                GARTARO.Data.CS.Account.Model.AccountGroupInfoHelper.FillAccountGroupInfo(groupForm.AccountGroupInfo, accountRow, deptorAccounts)

                OBVEVO.Data.BO.AccountBO.Update(accounts)
                OBVEVO.Data.BO.DeptorAccountBO.UpdateAll(deptorAccounts)
            End If
        End If
    End Sub

    'подгоняем ширину колонки примечания
    Private Sub FitNoteColumnWidth()
        ' The note column's own width is not counted. Hidden columns are not counted either, so
        ' only visible non-note columns reduce the free space.
        Dim visibleColumnsWidth As Integer = 0
        Dim noteColumn As Xceed.Grid.Column = Nothing
        Dim gridWidth As Integer = Me.AMAState.GridContentView.ContentViewGrid.Grid.Width
        Dim left As Integer = Me.AMAState.GridContentView.ContentViewGrid.Grid.Padding.Left
        Dim right As Integer = Me.AMAState.GridContentView.ContentViewGrid.Grid.Padding.Right
        For Each column As Xceed.Grid.Column In Me.AMAState.GridContentView.ContentViewGrid.Grid.Columns
            If column.FieldName = "information_note" Then
                noteColumn = column
            Else
                If column.Visible Then
                    visibleColumnsWidth += column.Width
                End If
            End If
        Next

        ' If the grid has no information_note column, no width is changed.
        If noteColumn IsNot Nothing Then
            '30 - чтобы влезала на полосу прокрутки
            Dim freeWidth As Integer = (gridWidth - left - right) - 30 - visibleColumnsWidth
            noteColumn.Width = IIf(freeWidth >= 0, freeWidth, 0)

            ' When 20 or less is free, the note column gets a fixed 400, which pushes the grid
            ' into horizontal scrolling instead of leaving a sliver.
            If freeWidth <= 20 Then
                noteColumn.Width = 400
            End If
        End If
    End Sub
    ''' <summary>
    ''' The selection is cleared even when the grid has no rows, so an empty grid ends with nothing
    ''' selected.
    ''' </summary>
    Private Sub HighlightFirstGridRow()
        Dim graphic As Xceed.Grid.GridControl = Me.AMAState.GridContentView.ContentViewGrid.Grid
        Me.AMAState.GridContentView.ContentViewGrid.Grid.SelectedRows.Clear()

        If graphic.DataRows.Count > 0 Then
            Dim firstRow As Xceed.Grid.DataRow = Nothing
            ' Rows are walked in their sorted display order, so the highlighted row is the first
            ' one on screen that is visible and selectable. The grid's current row is not changed.
            For Each DataRow As Xceed.Grid.DataRow In graphic.GetSortedDataRows(False)
                If DataRow.Visible And DataRow.CanBeSelected Then
                    firstRow = DataRow
                    Exit For
                End If
            Next

            If firstRow IsNot Nothing Then
                graphic.SelectedRows.Add(firstRow)
                firstRow.BringIntoView()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns an empty string when the row is missing, when the name is null, or when the name is
    ''' empty. Callers never receive Nothing.
    ''' </summary>
    Public Shared Function GetAccountName(ByVal account As OBVEVO.Data.AccountDS.AccountRow) As String
        If account Is Nothing Then
            Return String.Empty
        End If
        If account.Isaccount_nameNull OrElse String.IsNullOrEmpty(account.account_name) Then
            Return String.Empty
        End If
        Return account.account_name
    End Function

    Private Sub ExportExcel()
        ' When true, the export skips the options dialog and goes straight to the base grid
        ' report.
        Dim mustLoadingBeforeImportData As Boolean = False
        ' If the permission check itself throws, the error is only logged and the export
        ' continues. A clear denial, in contrast, warns the user and stops.
        Try
            If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                OBVEVO.Common.Alert.Warning(Me.AMAState.MainForm, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                Exit Sub
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try

        If OBVEVO.Common.Settings.Instance.EnableRecordCountCheckInExportExcel Then
            Dim amountRecords As Integer = OBVEVO.Data.BO.ManagerProcedureBO.GetCountNotClosedProcedures(OBVEVO.Data.DB.g_Connection)
            ' Example: 0 open procedures or 150 both force the grid report; 50 allows the export
            ' options dialog. The count is taken only when the setting is on; otherwise the flag
            ' stays False.
            mustLoadingBeforeImportData = amountRecords <= 0 OrElse amountRecords > 100
        End If

        If OBVEVO.Common.Common.g_IsLite OrElse mustLoadingBeforeImportData Then
            MyBase.DoCommand("GridReport")
        Else
            Dim exportForm As New GARTARO.Data.CS.Documents.ExportExcel.FormExportExcel
            If exportForm.ShowDialog(Me.AMAState.MainForm) = System.Windows.Forms.DialogResult.OK Then
                ' Export type "0" falls back to the base grid report. Any other type builds a
                ' transaction table for the current manager and generates it under a progress
                ' dialog.
                If exportForm.exportExcelModel.ExportType = "0" Then
                    MyBase.DoCommand("GridReport")
                Else
                    CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.messages_income_expenses_where_child, Nothing)
                    Dim excelTable As GARTARO.Data.CS.Documents.ExportExcel.TransactionExcelTable = New GARTARO.Data.CS.Documents.ExportExcel.TransactionExcelTable(WorkspaceState.CurrentManagerId, exportForm.exportExcelModel)
                    Dim exportController As GARTARO.Data.CS.Documents.ExportExcel.ExportExcelController = New GARTARO.Data.CS.Documents.ExportExcel.ExportExcelController(Me.AMAState.MainForm, excelTable)
                    Dim progressForm As New OBVEVO.Common.FormProgress("Генерация документа", exportController)
                    ' Generation is started before the modal progress form is shown. The progress
                    ' form receives the controller, so ShowDialog returns once the form closes.
                    exportController.StartGeneratingProcess()
                    progressForm.ShowDialog(Me.AMAState.MainForm)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Commands that are not enabled are ignored. For enabled ones, the wait cursor is set, and any
    ''' exception from a handler is shown in an error box instead of being thrown further. The
    ''' cursor is restored in Finally on every path.
    ''' </summary>
    Public Overrides Sub DoCommand(ByVal command As String)
        If EnabledCommand(command) Then
            OBVEVO.Common.GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
            Try
                Select Case command
                    ' BInsert and NewAccountTransactionTransfer both open the new-transfer form.
                    Case "BInsert"
                        Me.AddEfrsbOutcome()
                    Case "OpenFormAccountSummaryFiltersDialog"
                        Me.OpenAccountSummaryFilters()
                    ' Pressing Enter, double-clicking and the properties action all open the
                    ' current row in the same way.
                    Case "AccountTransactionProps", "BEnter", "DClick"
                        Me.OpenCurrentTransaction()
                    ' Each NewAccountTransaction command calls the Add method whose body opens the
                    ' matching form. For example, EfrsbOutcome calls AddBankFeeOutcome and
                    ' LivingWageOutcome calls AddTransfer.
                    Case "NewAccountTransactionIncome"
                        Me.AddOutcome()
                    Case "NewAccountTransactionOutcome"
                        Me.AddPostOutcome()
                    Case "NewAccountTransactionTransfer"
                        Me.AddEfrsbOutcome()
                    Case "NewAccountTransactionEfrsbOutcome"
                        Me.AddBankFeeOutcome()
                    Case "NewAccountTransactionNewspaperOutcome"
                        Me.AddNewspaperOutcome()
                    Case "NewAccountTransactionPostOutcome"
                        Me.AddLivingWageOutcome()
                    Case "NewAccountTransactionLivingWageOutcome"
                        Me.AddTransfer()
                    Case "AccountTransactionCopy"
                        Me.CopyTransaction()
                    Case "HighlightFirstGridRow"
                        Me.HighlightFirstGridRow()
                    Case "ResizeCtrl"
                        Me.FitNoteColumnWidth()
                    Case "ExportExcel"
                        Me.ExportExcel()
                    ' Commands not handled here, including Refresh and GridReport, go to the base
                    ' controller.
                    Case Else
                        MyBase.DoCommand(command)
                End Select
            Catch ex As Exception
                OBVEVO.Common.Alert.ShowErrorBox(ex)
            Finally
                OBVEVO.Common.GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try
        End If
    End Sub
End Class
End Namespace
