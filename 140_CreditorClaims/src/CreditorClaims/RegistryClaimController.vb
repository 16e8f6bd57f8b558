' Drives the creditor-claims registry screen: it decides which commands are enabled for the
' current selection and routes each command to a handler that opens a dialog or calls the BO
' layer. State comes from MyBase.AMAState (selected procedure, current row, selected rows), and
' the shared _instance holds whichever controller was constructed or assigned last. Creating,
' cloning, moving and distributing claims first pass an enterprise permission check. Deletion
' collects linked repayments and transactions, asks the user how far to delete, and logs removed
' rows when action logging is on. After a confirmed change, handlers re-enter
' DoCommand("Refresh").
Imports System.Text

Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Domain
Imports OBVEVO.UIBase
Imports GARTARO.Data.CS.ItemListCreditorClaim.BO
Imports GARTARO.UserPermission

Namespace CreditorClaims
    Public Class RegistryClaimController
        Inherits RegistryController

        ''' <summary>
        ''' Read only by RefreshPage, which dereferences it, so it must be assigned from outside
        ''' before a "Refresh" command reaches that handler.
        ''' </summary>
        Public ClaimGrid As RegistryClaimCurViewState = Nothing

        ''' <summary>
        ''' Shared slot behind RegistryClaimCurControllerInstance; the constructor, CreateInstance
        ''' and the property setter all overwrite it, so the last one wins.
        ''' </summary>
        Private Shared _instance As RegistryClaimController = Nothing

        Public Sub New(ByVal view As IView)
            MyBase.New(view)
            ' Every construction replaces the shared instance, so code reading
            ' RegistryClaimCurControllerInstance sees the most recently created controller.
            _instance = Me
        End Sub

        Private ReadOnly Property ClaimRow As CreditorRegistryDS.CreditorClaimRow
            Get
                ' TryCast yields Nothing when there is no current row or it is not a claim row;
                ' callers check for Nothing, or only read it after IsSingle has passed.
                Return TryCast(MyBase.AMAState.CurrentRow, CreditorRegistryDS.CreditorClaimRow)
            End Get
        End Property

        Public Shared Property RegistryClaimCurControllerInstance() As RegistryClaimController
            Get
                Return _instance
            End Get
            Set(ByVal Value As RegistryClaimController)
                _instance = Value
            End Set
        End Property

        ''' <summary>
        ''' Equivalent to calling the constructor, because the constructor already stores Me in
        ''' _instance; the assignment here stores the same object again.
        ''' </summary>
        Public Shared Sub CreateInstance(ByVal view As IView)
            _instance = New RegistryClaimController(view)
        End Sub

#Region "Overridables"
        ''' <summary>
        ''' Adds no behaviour of its own; the parameterised form is handled entirely by the base
        ''' controller.
        ''' </summary>
        Public Overrides Sub DoCommand(ByVal commandName As String, ByVal parameter As Object)

            MyBase.DoCommand(commandName, parameter)
        End Sub

        Public Overrides Function EnabledCommand(ByVal commandName As String) As Boolean
            ' Every listed case overwrites this value and Case Else returns early, so this initial
            ' value is never the one returned.
            Dim result = MyBase.AMAState.IsProcedureSelected

            Select Case commandName
                Case "NewClaimMenu", "BInsert"
                    result = MyBase.AMAState.IsProcedureSelected
                Case "ClaimProps", "BEnter"
                    result = MyBase.AMAState.IsProcedureSelected AndAlso MyBase.AMAState.IsSingle
                Case "DelClaim", "BDelete"
                    result = MyBase.AMAState.IsProcedureSelected AndAlso MyBase.AMAState.IsHasSelection
                Case "CloneClaim"
                    result = MyBase.AMAState.IsProcedureSelected AndAlso MyBase.AMAState.IsSingle
                Case "MoveClaimToFirstQueue"
                    ' Queue codes 11 to 15 stand for the first through fifth queues, matching the
                    ' text chosen in MoveClaimToOtherQueue. A move is disabled when the claim is
                    ' already in the target queue. AndAlso short-circuits, so ClaimRow is read
                    ' only after IsSingle is true.
                    result = MyBase.AMAState.IsProcedureSelected AndAlso MyBase.AMAState.IsSingle AndAlso Not ClaimRow._queue = 11
                Case "MoveClaimToSecondQueue"
                    result = MyBase.AMAState.IsProcedureSelected AndAlso MyBase.AMAState.IsSingle AndAlso Not ClaimRow._queue = 12
                Case "MoveClaimToThirdQueue"
                    result = MyBase.AMAState.IsProcedureSelected AndAlso MyBase.AMAState.IsSingle AndAlso Not ClaimRow._queue = 13
                Case "MoveClaimToFourthQueue"
                    result = MyBase.AMAState.IsProcedureSelected AndAlso MyBase.AMAState.IsSingle AndAlso Not ClaimRow._queue = 14
                Case "MoveClaimToFifthQueue"
                    result = MyBase.AMAState.IsProcedureSelected AndAlso MyBase.AMAState.IsSingle AndAlso Not ClaimRow._queue = 15
                Case Else
                    ' Commands this controller does not list, such as "NewClaim1" or "Refresh",
                    ' take their enabled state from the base controller.
                    Return MyBase.EnabledCommand(commandName)
            End Select

            Return result
        End Function

        Public Overrides Sub DoCommand(ByVal commandName As String)
            ' Every command, including the re-entrant "Refresh" calls made by handlers, is
            ' silently ignored when EnabledCommand rejects it.
            If Not EnabledCommand(commandName) Then
                Return
            End If

            ' The wait cursor is reset to Default in Finally, so an exception in a handler cannot
            ' leave it stuck.
            GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
            Try
                Select Case commandName
                    Case "NewClaimMenu"
                        CreateCreditorOrder()
                    ' The toolbar insert button creates a claim in the first queue, code 11, the
                    ' same as "NewClaim1".
                    Case "NewClaim1", "BInsert"
                        NewClaim(11)
                    Case "NewClaim2"
                        NewClaim(12)
                    Case "NewClaim3"
                        NewClaim(13)
                    Case "NewClaim4"
                        NewClaim(14)
                    Case "NewClaim5"
                        NewClaim(15)
                    Case "ClaimProps", "DClick", "BEnter"
                        ClaimProps()
                    Case "Refresh"
                        RefreshPage()
                    Case "DelClaim", "BDelete"
                        DeleteClaims()
                    Case "CloneClaim"
                        CloneClaim()
                    Case "MoveClaimToFirstQueue"
                        MoveClaimToOtherQueue(11)
                    Case "MoveClaimToSecondQueue"
                        MoveClaimToOtherQueue(12)
                    Case "MoveClaimToThirdQueue"
                        MoveClaimToOtherQueue(13)
                    Case "MoveClaimToFourthQueue"
                        MoveClaimToOtherQueue(14)
                    Case "MoveClaimToFifthQueue"
                        MoveClaimToOtherQueue(15)
                    Case Else
                        ' Distribution commands are recognised by membership in
                        ' MenuKeys.DistributeClaimNames. The queue code comes from the name's last
                        ' character: a name ending in "3" gives key "13", then byte 13. If the
                        ' last character is not a digit, Convert.ToByte throws and the Catch below
                        ' reports it.
                        If MenuKeys.DistributeClaimNames.Any(Function(s As String) s = commandName) Then
                            DistributeClaimsToQueue(Convert.ToByte(BuildCommandKey(commandName)))
                        Else
                            MyBase.DoCommand(commandName)
                        End If
                End Select
            Catch ex As Exception
                ' Any failure in a handler, including BO errors and conversion errors, is shown to
                ' the user rather than propagated to the caller.
                Alert.ShowErrorBox(ex)
            Finally
                GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try
        End Sub
#End Region

        ''' <summary>
        ''' Loads the claims of one queue, lets the user distribute money across them in
        ''' AmountDistributionForm, then persists the history rows and account transactions the
        ''' dialog filled in.
        ''' </summary>
        Public Sub DistributeClaimsToQueue(ByVal queue As Byte)
            ' The permission check applies only in enterprise mode; elsewhere the operation always
            ' proceeds.
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, MyBase.AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
                Exit Sub
            End If

            Dim ds As CreditorRegistryDS = New CreditorRegistryDS()
            ' A fresh dataset is filled so the distribution works on the stored claims of this
            ' procedure and queue, not on the grid's rows.
            BO.CreditorClaimBO.GetList(MyBase.AMAState.ManProcId, queue, 0, ds, False, Nothing)
            Dim procHasClaimsForDefine As Decimal
            Dim claims As List(Of ClaimInfo) = BO.CreditorClaimBO.CalculateForDistributeClaim(ds, procHasClaimsForDefine)

            Dim ads As AccountDS = New AccountDS()
            Dim hds As CreditorRegistryDS = New CreditorRegistryDS()
            ' ads and hds start empty and are filled by the dialog; they are only read after it
            ' returns OK.
            Dim dlg As AmountDistributionForm = New AmountDistributionForm(claims, procHasClaimsForDefine, MyBase.AMAState.IsBuilderDeptor, queue, 0, ads, hds, MyBase.AMAState.ManProcId)
            If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' History rows are created first so that their hist_id values exist before
                ' transaction ids are linked to them below.
                If hds.CreditorClaimHistory.Count > 0 Then
                    BO.CreditorClaimHistoryBO.Create(hds, Nothing)
                End If

                ' Transactions are saved before linking. Each history row whose hist_id is in the
                ' dialog's map then gets that transaction id as outcome_id, and
                ' UpdateOutcomeIdInHistoryDS persists the link. History rows without a map entry
                ' keep their outcome_id.
                If ads.AccountTransaction.Count > 0 Then
                    BO.AccountTransactionBO.Update(ads)
                    For Each historyRow As CreditorRegistryDS.CreditorClaimHistoryRow In hds.CreditorClaimHistory
                        If dlg.GetHistIdWithAccountTransactionId.ContainsKey(historyRow.hist_id) Then
                            historyRow.outcome_id = dlg.GetHistIdWithAccountTransactionId(historyRow.hist_id)
                        End If
                    Next

                    BO.CreditorClaimHistoryBO.UpdateOutcomeIdInHistoryDS(hds)
                End If

                ' Cancelling the dialog skips all saving and the refresh; the dialog is disposed
                ' on both paths.
                DoCommand("Refresh")
            End If
            dlg.Dispose()
        End Sub

        ''' <summary>
        ''' Opens ClaimQueueForm modelessly, owned by the main form, so this method returns at once
        ''' and triggers no refresh itself.
        ''' </summary>
        Private Sub CreateCreditorOrder()
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, MyBase.AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
                Exit Sub
            End If

            Dim dlg As ClaimQueueForm = New ClaimQueueForm(MyBase.AMAState.ManProcId, MyBase.AMAState.IsPhysicalDeptor)
            dlg.Show(MyBase.AMAState.MainForm)
        End Sub

        ''' <summary>
        ''' Takes the final character of the command name and prefixes "1", producing a two-digit
        ''' queue code such as "12" for a name ending in "2". An empty name makes Last() throw.
        ''' </summary>
        Public Function BuildCommandKey(ByVal queueName As String) As String
            Return "1" & queueName.Last()
        End Function

        Private Sub RefreshPage()
            ' The data source is read but not used; the refresh itself is delegated to the base
            ' controller.
            Dim dataSource = ClaimGrid.DataSource

            MyBase.DoCommand("Refresh")
        End Sub

#Region "Toolbars"

        Public Overrides ReadOnly Property ToolbarActions() As OBVEVO.UIBase.Action()
            Get
                ' A new array is built on each access; the new-claim menu depends on the debtor
                ' type from MyBase.TypeDeptor.
                Return New OBVEVO.UIBase.Action() {
                    RegistryController.Actions2.NewClaimMenu(MyBase.TypeDeptor),
                    RegistryController.Actions2.MassRepayment,
                    RegistryController.Actions2.PrintRegistry,
                    RegistryController.Actions2.CloneClaim,
                    RegistryController.Actions2.DeleteClaim,
                    RegistryController.CreateOtherMenu()
                }
            End Get
        End Property

        Public Overrides ReadOnly Property PopupActions() As OBVEVO.UIBase.Action()
            Get
                ' The distribution and move-to-queue submenus are built according to whether the
                ' procedure is a physical-person procedure.
                Return New OBVEVO.UIBase.Action() {
                    RegistryController.Actions2.ClaimProperties,
                    RegistryController.Actions2.CloneClaim,
                    RegistryController.Actions2.PrintRegistry,
                    RegistryController.Actions2.DeleteClaim,
                    RegistryController.Actions2.DistributeMoney(RegistryController.IsPhysicalProcedure()),
                    RegistryController.Actions2.MoveToOtherQueueMenu(RegistryController.IsPhysicalProcedure())
                }
            End Get
        End Property

#End Region

#Region "Claim"
        ''' <summary>
        ''' Opens the edit dialog for the current claim and refreshes after OK; does nothing when
        ''' there is no current claim row.
        ''' </summary>
        Private Sub ClaimProps()
            If ClaimRow IsNot Nothing Then
                Dim strNumberLine As String = String.Empty
                ' A null number_line is passed to the dialog as an empty string.
                If Not ClaimRow.Isnumber_lineNull() Then
                    strNumberLine = ClaimRow.number_line.ToString()
                End If

                Using dlg As ClaimEditForm = New ClaimEditForm(ClaimRow.claim_id, MyBase.AMAState.ManProcId, False, strNumberLine, False, Guid.Empty)
                    If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        DoCommand("Refresh")
                    End If
                End Using
            End If
        End Sub

        Private Sub NewClaim(ByVal queue As Byte)
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, MyBase.AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
                Exit Sub
            End If

            ' The queue code passed in (11 to 15) fixes which queue the new claim is created in.
            Using dlg As ClaimEditForm = New ClaimEditForm(MyBase.AMAState.ManProcId, queue, Guid.Empty, "")
                If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    DoCommand("Refresh")
                End If
            End Using
        End Sub

        ''' <summary>
        ''' Collects everything linked to the selected claims before asking, so the question can
        ''' name the linked records and the user can choose between deleting only the claims or the
        ''' claims together with their expenses.
        ''' </summary>
        Private Sub DeleteClaims()
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, MyBase.AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Delete) Then
                Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
                Exit Sub
            End If

            ' The singular or plural flag drives the Russian wording of every label below and of
            ' the alert in DeleteClaimsDS.
            Dim isSingleRow = MyBase.AMAState.SelectedRows.Count = 1

            Dim listWithOutcomeId As List(Of Guid) = New List(Of Guid)()
            Dim listWithTransactionId As List(Of Guid) = New List(Of Guid)()
            Dim listForProcreg As List(Of Guid) = New List(Of Guid)()

            ' These labels feed the custom dialog title and its two answer buttons.
            Dim labeldelone = String.Format("требовани{0}", IIf(isSingleRow, "е", "я"))
            Dim labeldeltwo = String.Format("Удаление текущ{0} требовани{1}", IIf(isSingleRow, "его", "их"), IIf(isSingleRow, "я", "й"))
            Dim labeliddeltwoa = String.Format("Удалить только {0}", labeldelone)
            Dim labeliddeltwob = String.Format("Удалить {0} и связанные с ним{1} расходы", labeldelone, IIf(isSingleRow, "", "и"))

            Dim listWithTransactionsInfo As StringBuilder = New StringBuilder()

            Dim listWithOutcomesInfo As StringBuilder = New StringBuilder()

            ' History for the whole procedure is loaded once and searched in memory for each
            ' selected claim.
            Dim historyDS As CreditorRegistryDS = BO.CreditorClaimHistoryBO.GetAllByManProcId(MyBase.AMAState.ManProcId)
            Dim strDialogInfo As String
            For Each record As DataRow In MyBase.AMAState.SelectedRows
                Dim claimId As Guid = CType(record("claim_id"), Guid)

                ' Each claim with a transaction_id adds its id and a description of the absolute
                ' claim sum with its date, joined by commas.
                If Not record.IsNull("transaction_id") Then
                    listWithTransactionId.Add(CType(record("transaction_id"), Guid))
                    If listWithTransactionsInfo.Length > 0 Then listWithTransactionsInfo.Append(", ")

                    listWithTransactionsInfo.AppendFormat("{0} руб. от {1}", Util.FormatCurrency(Math.Abs(CDbl(record("claim_sum")))), CDate(record("claim_date")).ToShortDateString())
                End If

                If Not record.IsNull("man_proc_team_id") Then
                    Dim manProcTeamId = CType(record("man_proc_team_id"), Guid)
                    ' Team ids are kept distinct, so DeleteManProcTeam checks each team once even
                    ' when several selected claims share it.
                    If listForProcreg.IndexOf(manProcTeamId) = -1 Then listForProcreg.Add(manProcTeamId)
                End If

                ' Only the first history row with an outcome_id counts for each claim, so each
                ' claim adds at most one outcome id.
                Dim historyRow = historyDS.CreditorClaimHistory.FirstOrDefault(Function(claim As CreditorRegistryDS.CreditorClaimHistoryRow) claim.claim_id = claimId AndAlso Not claim.Isoutcome_idNull())

                If historyRow IsNot Nothing AndAlso Not historyRow.Isoutcome_idNull() Then
                    listWithOutcomeId.Add(historyRow.outcome_id)
                    If listWithOutcomesInfo.Length > 0 Then listWithOutcomesInfo.Append(", ")
                    listWithOutcomesInfo.AppendFormat("{0} руб. от {1}", Util.FormatCurrency(Math.Abs(CDbl(record("claim_sum")))), CDate(record("claim_date")).ToShortDateString())
                End If
            Next

            ' With no linked transactions or outcomes, a plain yes/no is enough, and only the
            ' claims are deleted.
            If listWithOutcomeId.Count = 0 AndAlso listWithTransactionId.Count = 0 Then
                Dim strQuestion As String = "Вы действительно хотите удалить выделенные требования из реестра?"
                If Alert.YesNo(MyBase.AMAState.MainForm, strQuestion) Then
                    DeleteClaimsDS(isSingleRow, listWithTransactionId, listWithOutcomeId, False)
                    If listForProcreg.Count > 0 Then
                        DeleteManProcTeam(listForProcreg)
                    End If
                End If
            Else
                ' When transactions exist, the message lists them; otherwise it lists the
                ' repayment outcomes and inserts the word for repayments. For example, one
                ' selected claim with a transaction of 100 dated on some day produces a list with
                ' that single entry.
                strDialogInfo = String.Format("У {0}требовани{1} {2} имеются связанные расходы. Удалить связанные записи?",
                                              IIf(listWithTransactionId.Count = 0, "погашений ", ""), IIf(isSingleRow, "я", "й"),
                                              IIf(listWithTransactionId.Count = 0, listWithOutcomesInfo.ToString(), listWithTransactionsInfo.ToString()))

                Dim dlg As FormCustomDialog = New FormCustomDialog(labeldeltwo, strDialogInfo, labeliddeltwoa,
                                                                   labeliddeltwob, SystemIcons.Information, 600, 0, True, True)

                dlg.ShowDialog()
                ' Answer1 deletes only the claims and Answer2 also deletes linked outcomes and
                ' transactions. Any other result, such as closing the dialog, deletes nothing.
                Select Case dlg.CustomDialogResult
                    Case FormCustomDialog.CustomDialogResults.Answer1
                        DeleteClaimsDS(isSingleRow, listWithTransactionId, listWithOutcomeId, False)
                        DeleteManProcTeam(listForProcreg)
                    Case FormCustomDialog.CustomDialogResults.Answer2
                        DeleteClaimsDS(isSingleRow, listWithTransactionId, listWithOutcomeId, True)
                        DeleteManProcTeam(listForProcreg)
                End Select
            End If

        End Sub

        ''' <summary>Проверка и удаление пустой оболочки  </summary>
        Private Sub DeleteManProcTeam(ByVal listForProcreg As List(Of Guid))
            For Each manProcTeamId As Guid In listForProcreg
                ' Runs after the claims are deleted, so a zero count means the team no longer has
                ' claims. Its row is then reset to no current claim and queue -1. GetById is
                ' expected to return at least one row.
                If BO.CreditorClaimBO.GetByManProcTeamId(manProcTeamId).CreditorClaim.Count = 0 Then
                    Dim teamDS As ManagerProcedureTeamDS = BO.ManagerProcedureTeamBO.GetById(manProcTeamId)
                    Dim teamRow As ManagerProcedureTeamDS.ManagerProcedureTeamRow = teamDS.ManagerProcedureTeam(0)
                    teamRow.is_create_cur_claim = False
                    teamRow.queue = -1
                    BO.ManagerProcedureTeamBO.Update(teamDS)
                End If
            Next
        End Sub

        ''' <summary>Удаление сведений о деятоельности </summary>
        Private Sub DeleteClaimsDS(ByVal isSingleRow As Boolean, ByVal listWithTransactionId As List(Of Guid),
                                   ByVal listWithOutcomeId As List(Of Guid), ByVal isNeedDeleteActivityData As Boolean)

            ' One logs controller is shared with DeleteTransaction, so transaction and claim log
            ' entries are saved together in a single SaveLogsToDB call.
            Dim controllerLogs As LogsController = New LogsController
            ' The informational alert and the outcome deletion happen only when the user chose
            ' full deletion and at least one repayment outcome was found.
            If isNeedDeleteActivityData AndAlso listWithOutcomeId.Count > 0 Then

                Dim wordForAlert As String
                If isSingleRow Then
                    wordForAlert = "Требование погашено, будет удален расход, созданный при погашении требования"
                Else
                    wordForAlert = "Одно или несколько требований погашены, будут удалены расходы, созданные при погашении требований"
                End If

                Alert.Info(MyBase.AMAState.MainForm, wordForAlert)
                DeleteTransaction(listWithOutcomeId, controllerLogs)
            End If

            ' Order: outcomes from repayment first (whenever there are any), then the claims, then
            ' their transactions. With isNeedDeleteActivityData False, only the
            ' claims are deleted.
            BO.CreditorClaimBO.Delete(MyBase.AMAState.SelectedRows, True)

            If isNeedDeleteActivityData Then
                DeleteTransaction(listWithTransactionId, controllerLogs)
            End If

            ' Claim log entries are built from the selected rows after BO deletion; each row is
            ' cast to CreditorClaimRow.
            If IsActionLogActive() Then
                For Each claim As CreditorRegistryDS.CreditorClaimRow In MyBase.AMAState.SelectedRows
                    AddLogDeletedRow(claim, controllerLogs)
                Next
                controllerLogs.SaveLogsToDB(Nothing)
            End If

            DoCommand("Refresh")
        End Sub

        ''' <summary>
        ''' Deletes the given account transactions in one BO call. When logging is on, it first
        ''' loads each transaction by id, so its details can be logged before it disappears.
        ''' </summary>
        Private Sub DeleteTransaction(ByVal listWithTransactionId As List(Of Guid), ByVal logsController As LogsController)
            If IsActionLogActive() Then
                For Each transaction As Guid In listWithTransactionId
                    Dim recTransaction As AccountDS = BO.AccountTransactionBO.GetById(transaction, Nothing)
                    ' A transaction id that no longer resolves to a row is skipped for logging but
                    ' still included in the delete call.
                    If recTransaction.AccountTransaction.Count > 0 Then AddLogDeletedRow(recTransaction.AccountTransaction(0), logsController)
                Next
            End If

            BO.AccountTransactionBO.Delete(listWithTransactionId.ToArray(), Nothing)
        End Sub


        Private Function IsActionLogActive() As Boolean
            ' Action logging needs the ASaveLog setting and a MaxDebtors value of zero; otherwise
            ' no log rows are built or saved.
            Return (Settings.Instance.ASaveLog AndAlso Launcher.Host.MaxDebtors = 0)
        End Function

        ''' <summary>
        ''' Builds a log title and detail text for one deleted row and passes them to the
        ''' LogsController overload matching the row's exact runtime type.
        ''' </summary>
        Private Sub AddLogDeletedRow(record As DataRow, ByVal logsController As LogsController)
            Dim nmf As String = "Удалена запись "
            Dim ftq As String
            Dim rowType As Type = record.[GetType]()

            ' Claim rows get a title naming the queue and part in the genitive case. Their detail
            ' lists the creditor name, the optional date, the sum, and the optional purpose and
            ' basis.
            If rowType Is GetType(CreditorRegistryDS.CreditorClaimRow) Then
                nmf = nmf & "требования " & StringUtils.CreditorQueueName2(CByte(record.Item("_queue")), CByte(record.Item("_part")), False, OBVEVO.Domain.Declension.Padezh.Genitive)
                If Not record.IsNull("claim_date") Then
                    ftq = String.Format("Требование кредитора {0}, дата возникновения: {1}, размер: {2}", record.Item("_name"), record.Item("claim_date").ToShortDateString(), record.Item("claim_sum"))
                Else
                    ftq = String.Format("Требование кредитора {0}, размер: {1}", record.Item("_name"), record.Item("claim_sum"))
                End If
                If Not record.IsNull("commitment") Then
                    ftq += ", назначение: " & record.Item("commitment")
                End If
                If Not record.IsNull("claim") Then
                    ftq += ", основание возникновения: " & record.Item("claim")
                End If
                logsController.AddLogsToRow(CType(record, CreditorRegistryDS.CreditorClaimRow), nmf, ftq, WorkspaceState.CurrentUser.Id, MyBase.AMAState.ManProcId, True, False)
            Else
                ' Non-claim rows are described by creation date, account name when that column
                ' exists and is set, and amount. The exact type checks mean a row of any other
                ' type produces text but no log entry.
                ftq = String.Format("запись от {0}", CDate(record.Item("date_created")).ToShortDateString())
                If record.Table.Columns.Contains("account_name") AndAlso Not record.IsNull("account_name") Then
                    ftq = ftq & String.Format(", счет: {0}", CStr(record.Item("account_name")))
                End If
                ftq = ftq & String.Format(", сумма: {0}", CDbl(record.Item("amount")))
                If rowType Is GetType(AccountDS.AccountTransactionRow) Then
                    logsController.AddLogsToRow(CType(record, AccountDS.AccountTransactionRow), nmf, ftq, WorkspaceState.CurrentUser.Id, MyBase.AMAState.ManProcId)
                End If

                If rowType Is GetType(InternalDS.AccountingSummaryRow) Then
                    logsController.AddLogsToRow(CType(record, InternalDS.AccountingSummaryRow), nmf, ftq, WorkspaceState.CurrentUser.Id, MyBase.AMAState.ManProcId)
                End If

                If rowType Is GetType(InternalDS.AccountingAllRow) Then
                    logsController.AddLogsToRow(CType(record, InternalDS.AccountingAllRow), nmf, ftq, WorkspaceState.CurrentUser.Id, MyBase.AMAState.ManProcId)
                End If

                If rowType Is GetType(InternalDS.AccountingOutcomeRow) Then
                    logsController.AddLogsToRow(CType(record, InternalDS.AccountingOutcomeRow), nmf, ftq, WorkspaceState.CurrentUser.Id, MyBase.AMAState.ManProcId)
                End If

                If rowType Is GetType(InternalDS.AccountingIncomeRow) Then
                    logsController.AddLogsToRow(CType(record, InternalDS.AccountingIncomeRow), nmf, ftq, WorkspaceState.CurrentUser.Id, MyBase.AMAState.ManProcId)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Opens the edit dialog in clone mode for the current claim, then reselects the new copy
        ''' in the grid.
        ''' </summary>
        Private Sub CloneClaim()
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, MyBase.AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
                Exit Sub
            End If

            If ClaimRow IsNot Nothing Then
                Using dlg As ClaimEditForm = New ClaimEditForm(ClaimRow.claim_id, MyBase.AMAState.ManProcId, True, "", False, Guid.Empty)
                    If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        DoCommand("Refresh")

                        ' The refresh must happen before the search so the new claim is in the
                        ' grid. The new row is located by the claim_id of the dialog's claim row
                        ' through the view's index column. If it is not found, the selection stays
                        ' empty.
                        MyBase.AMAState.GridContentView.ContentViewGrid.Grid.SelectedRows.Clear()
                        Dim row = GridRowHelper.FindRowById(MyBase.AMAState.GridContentView.ContentViewGrid.Grid, dlg.GetClaimRow.claim_id, MyBase.AMAState.GridContentView.ContentViewState.IndexColumnName)
                        If row IsNot Nothing Then
                            MyBase.AMAState.GridContentView.ContentViewGrid.Grid.SelectedRows.Add(row)
                            MyBase.AMAState.GridContentView.ContentViewGrid.Grid.CurrentRow = row
                        End If
                    End If
                End Using
            End If
        End Sub


        ''' <summary>
        ''' Moves the single current claim to the given queue after confirmation. Moving to the
        ''' second queue also clears the mortgaged-property flag and removes the claim's links to
        ''' the estate inventory.
        ''' </summary>
        Private Sub MoveClaimToOtherQueue(ByVal queue As Byte)
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, MyBase.AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
                Exit Sub
            End If

            Dim cuf As String = String.Empty
            Dim addAddit As Boolean = False
            Dim strQueue As String
            ' Codes 11 to 14 get their own text; 15 and any other value fall to the fifth-queue
            ' text.
            Select Case queue
                Case 11
                    strQueue = "в первую"
                Case 12
                    strQueue = "во вторую"
                    ' The warning and later link deletion apply only when a mortgaged claim moves
                    ' to queue 12 and has at least one inventory link. For example, with a count
                    ' of 3 the question starts with the warning, and the links are deleted after
                    ' the move.
                    If ClaimRow IsNot Nothing AndAlso ClaimRow.is_mortgaged_property = True Then
                        If ItemListCreditorClaimBO.GetCountByClaimId(ClaimRow.claim_id) > 0 Then
                            cuf = "При переносе требования во вторую очередь связи с конкурсной массой будут удалены." & vbNewLine & vbNewLine
                            addAddit = True
                        End If
                    End If
                Case 13
                    strQueue = "в третью"
                Case 14
                    strQueue = "в четвёртую"
                Case Else
                    strQueue = "в пятую"
            End Select

            cuf = cuf & String.Format("Вы действительно хотите перенести выделенное требование {0} очередь?", strQueue)

            If Not Alert.YesNo(MyBase.AMAState.MainForm, cuf) Then
                Exit Sub
            End If

            Dim instanseCorDataset As CreditorRegistryDS = New CreditorRegistryDS()

            ' The flag is cleared on the grid's current row before ImportRow, so the copy sent to
            ' the BO already carries False.
            If queue = 12 Then
                ClaimRow.is_mortgaged_property = False
            End If

            ' The claim is copied into a fresh dataset together with its registry row, so the BO
            ' receives the claim and its registry without the rest of the grid data.
            instanseCorDataset.CreditorClaim.ImportRow(ClaimRow)

            BO.CreditorRegistryBO.GetById(ClaimRow.registry_id, instanseCorDataset, Nothing)

            BO.CreditorClaimBO.MoveCurrentClaimToOtherQueue(instanseCorDataset, queue, MyBase.AMAState.ManProcId)

            ' Inventory links are removed only after the move call returns; if the move throws,
            ' the Catch in DoCommand reports it and the links stay.
            If addAddit Then
                ItemListCreditorClaimBO.DeleteAllByClaimId(ClaimRow.claim_id, Nothing)
            End If

            DoCommand("Refresh")
        End Sub


#End Region

    End Class
End Namespace
