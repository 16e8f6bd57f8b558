' Drives the creditor claim registry grid. It decides which claim commands are enabled for the
' current selection, builds the toolbar and context menu, and runs each command through dialogs
' and CreditorClaimBO calls. DoCommand first asks EnabledCommand, then checks the employee
' permission for the operation, then dispatches to a private handler. Most handlers confirm with
' the user, change data and finish with DoCommand("Refresh"), which the Select Case here hands to
' the base controller. All handlers read the shared AMAState, and ClaimRow is re-read from it on
' each access. Statement-linked claims are routed to statement dialogs instead of claim forms.
Imports System.Text
Imports Interop.Datamart
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.Controllers
Imports OBVEVO.Common.CS.Reports
Imports OBVEVO.Reports.CS.ReportLib
Imports GARTARO.CreditorRegistry.Controllers
Imports GARTARO.CreditorRegistry.Forms
Imports GARTARO.UserPermission

Namespace ManagerProcedureForms
    Public Class RegistryClaimController
        Inherits RegistryController

        ''' <summary>
        ''' Used only to record exceptions raised while checking permissions; in those cases the
        ''' user sees no message and the operation is refused.
        ''' </summary>
        Private ReadOnly _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(RegistryClaimController))


        ''' <summary>
        ''' Returns Nothing whenever the current grid row is not a CreditorClaimRow, so every caller
        ''' that reads fields must cope with Nothing. It is evaluated on each access and not cached,
        ''' so it follows AMAState as the selection changes.
        ''' </summary>
        Private ReadOnly Property ClaimRow() As CreditorRegistryDS.CreditorClaimRow
            Get
                Return CType(IIf(TypeOf AMAState.CurrentRow Is CreditorRegistryDS.CreditorClaimRow, AMAState.CurrentRow, Nothing), CreditorRegistryDS.CreditorClaimRow)
            End Get
        End Property

        ''' <summary>
        ''' Holds the most recently constructed controller, because both Create and the constructor
        ''' assign it.
        ''' </summary>
        Public Shared Property RegistryClaimControllerInstance() As RegistryClaimController

        Public Shared Sub Create(ByVal view As OBVEVO.UIBase.IView)
            RegistryClaimControllerInstance = New RegistryClaimController(view)
        End Sub

        Public Sub New(ByVal view As OBVEVO.UIBase.IView)
            MyBase.New(view)
            ' Set here as well as in Create, so constructing the controller directly also replaces
            ' the shared instance.
            RegistryClaimControllerInstance = Me
        End Sub

        ''' <summary>
        ''' Computes eligibility flags from the current claim row and the selection, then maps each
        ''' command name to a combination of them; unknown names go to the base class. With no claim
        ''' row all flags stay False, so only ClaimProps/BEnter, DelClaim/BDelete and BInsert can be
        ''' enabled. DoCommand calls this first, so a False here silently cancels the command.
        ''' </summary>
        Public Overrides Function EnabledCommand(ByVal commandName As String) As Boolean

            Const _claimID As String = "ClaimProps"
            Const DelClaimID As String = "DelClaim"
            Const SetClaimGroupID As String = "SetClaimGroup"
            Const BEnter As String = "BEnter"
            Const BInsert As String = "BInsert"
            Const BDelete As String = "BDelete"
            ' IsProcedureSelected gates every command decided here; for other names the base class
            ' decides.
            Dim WasSelected As Boolean = AMAState.IsProcedureSelected
            Dim CheckRoot As Boolean = False
            Dim CheckFirst As Boolean = False
            Dim CheckGroup As Boolean = False
            Dim CheckSecond As Boolean = False
            Dim CheckThird As Boolean = False
            Dim CheckFourth As Boolean = False
            Dim CheckOtherPart As Boolean = False
            Dim CheckOtherQueueWithReason As Boolean = False
            Dim CheckIsArchive As Boolean = False
            Dim IsAvailableLinkInRegistry As Boolean = False

            If ClaimRow IsNot Nothing Then

                ' Queue 50 marks the row as external. The external test removes the row from
                ' CheckFirst, CheckSecond, CheckThird, CheckOtherPart, CheckOtherQueueWithReason,
                ' CheckIsArchive and the builder branch of CheckFourth.
                Dim isExternalRow As Boolean = (ClaimRow._queue = 50)
                Dim queueNumber As Byte = ClaimRow._queue
                Dim partNumber As Byte = ClaimRow._part
                Dim claimStatus = ClaimRow.status
                ' When True, the row is tied to a statement: every move command, SetClaimGroup and
                ' CloneClaim are disabled, and OpenEfrsbDemandPropsForCreditorStatement becomes
                ' available. ClaimProps and DeleteClaim also switch to the statement dialogs for
                ' such rows.
                IsAvailableLinkInRegistry = ClaimWorkflow.GetClaimStatementFlag(ClaimRow)

                ' A row is a root when its root_id equals its own claim_id and it is not archived.
                ' Every queue-move flag requires this, so archived or derived rows cannot be
                ' moved.
                CheckRoot = (ClaimRow.root_id = ClaimRow.claim_id AndAlso Not ClaimRow.is_archive)
                ' For a single row, a root row that is neither included nor external can be moved
                ' as a draft.
                CheckFirst = (CheckRoot AndAlso Not ClaimRow.include AndAlso Not isExternalRow)
                ' CheckSecond and CheckThird only exclude the queue the row is already in. A root
                ' row in queue 1 cannot use MoveClaimToFirstQueue, and one in queue 2 cannot use
                ' MoveClaimToSecondQueue.
                CheckSecond = (CheckRoot AndAlso ClaimRow._queue <> 1 AndAlso Not isExternalRow)
                CheckThird = (CheckRoot AndAlso ClaimRow._queue <> 2 AndAlso Not isExternalRow)
                ' There are two alternatives. A builder debtor needs a non-external root row
                ' outside queue 10. Any other debtor only needs a queue other than 3 and a part
                ' other than 3, with no root or external test. Example: a non-builder debtor with
                ' an archived row in queue 2, part 1 gives True through the second branch.
                CheckFourth = ((CheckRoot AndAlso Not isExternalRow AndAlso AMAState.IsBuilderDeptor AndAlso ClaimRow._queue <> 10) OrElse (Not AMAState.IsBuilderDeptor AndAlso ClaimRow._queue <> 3 AndAlso ClaimRow._part <> 3))
                ' Applies only to builder debtors: a root, non-external row outside queue 3 and
                ' part 3. This flag gates the MoveClaimToFourthQueue command.
                CheckOtherPart = (AMAState.IsBuilderDeptor AndAlso CheckRoot AndAlso ClaimRow._queue <> 3 AndAlso ClaimRow._part <> 3 AndAlso Not isExternalRow)
                ' Only root rows already in queue 3 or 10 and outside part 3 qualify; this flag
                ' gates the MoveClaimToOtherPart command.
                CheckOtherQueueWithReason = CheckRoot AndAlso (ClaimRow._queue = 3 OrElse ClaimRow._queue = 10) AndAlso ClaimRow._part <> 3 AndAlso Not isExternalRow
                ' Needs an included, non-excluded, non-external root row outside part 3; it gates
                ' MoveClaimToOtherQueueWithReason. The is_archive test comes in through CheckRoot.
                CheckIsArchive = CheckRoot AndAlso ClaimRow._part <> 3 AndAlso Not ClaimRow._exclude AndAlso ClaimRow.include AndAlso Not isExternalRow

                ' With several rows selected, CheckGroup and a stricter CheckFirst are computed.
                ' With one row CheckGroup stays False, so SetClaimGroup is never enabled for a
                ' single row.
                If AMAState.SelectedRows.Count > 1 Then
                    Dim currentInclude As Boolean = ClaimRow.include
                    ' The Cast assumes every selected row is a CreditorClaimRow; a row of another
                    ' type would throw here.
                    Dim selectedClaimRows = AMAState.SelectedRows.Cast(Of CreditorRegistryDS.CreditorClaimRow).ToList()
                    ' Grouping needs every selected row to share the current row's queue, part and
                    ' include state. No row may be excluded or archived, have a status above 0,
                    ' have next_id set, or sit in part 3.
                    CheckGroup = Not selectedClaimRows.Any(Function(row) row._queue <> queueNumber OrElse row._part <> partNumber OrElse row.include <> currentInclude OrElse row._exclude OrElse row.is_archive OrElse row.status > 0 OrElse Not row.Isnext_idNull OrElse row._part = 3)
                    ' Rows without a contact are left out of the distinct count but stay in the
                    ' total. So a selection containing a null contact, or two rows of the same
                    ' contact, disables grouping. Example: three rows with contacts A, B and null
                    ' give 2 distinct against 3 rows, so CheckGroup becomes False.
                    If selectedClaimRows.Where(Function(row) Not row.Is_contact_idNull).Select(Function(row) row._contact_id).Distinct().Count() < selectedClaimRows.Count Then
                        CheckGroup = False
                    End If

                    ' Replaces the single-row value. Every selected row must be not included and
                    ' must share the current row's queue and part, otherwise MoveDraftToOtherQueue
                    ' is disabled.
                    CheckFirst = CheckRoot AndAlso Not selectedClaimRows.Any(Function(row) row.include OrElse row._queue <> Me.ClaimRow._queue OrElse row._part <> Me.ClaimRow._part) AndAlso Not isExternalRow
                End If

            End If

            ' Each move command is tied to one flag computed above, and all of them also require
            ' that no statement link exists. Only OpenEfrsbDemandPropsForCreditorStatement
            ' requires the link.
            Select Case commandName

                Case _claimID, BEnter
                    Return WasSelected AndAlso AMAState.IsSingle

                Case "CloneClaim"
                    ' Cloning is further limited to root rows that belong to no claim group.
                    Return WasSelected AndAlso AMAState.IsSingle AndAlso CheckRoot AndAlso ClaimRow.Isclaim_group_idNull AndAlso Not IsAvailableLinkInRegistry

                Case DelClaimID, BDelete
                    Return WasSelected AndAlso AMAState.IsSingle

                Case "MoveDraftToOtherQueue"
                    Return WasSelected AndAlso CheckFirst AndAlso Not IsAvailableLinkInRegistry

                Case SetClaimGroupID
                    Return WasSelected AndAlso CheckGroup AndAlso Not IsAvailableLinkInRegistry

                ' Example: MoveClaimToFirstQueue needs CheckSecond, so a single root row in queue
                ' 3 without a statement link enables it, while one already in queue 1 does not.
                Case "MoveClaimToFirstQueue"
                    Return WasSelected AndAlso AMAState.IsSingle AndAlso CheckSecond AndAlso Not IsAvailableLinkInRegistry

                Case "MoveClaimToSecondQueue"
                    Return WasSelected AndAlso AMAState.IsSingle AndAlso CheckThird AndAlso Not IsAvailableLinkInRegistry

                Case "MoveClaimToThirdQueue"
                    Return WasSelected AndAlso AMAState.IsSingle AndAlso CheckFourth AndAlso Not IsAvailableLinkInRegistry

                Case "MoveClaimToFourthQueue"
                    Return WasSelected AndAlso AMAState.IsSingle AndAlso CheckOtherPart AndAlso Not IsAvailableLinkInRegistry

                Case "MoveClaimToOtherPart"
                    Return WasSelected AndAlso AMAState.IsSingle AndAlso CheckOtherQueueWithReason AndAlso Not IsAvailableLinkInRegistry

                Case "MoveClaimToOtherQueueWithReason"
                    Return WasSelected AndAlso AMAState.IsSingle AndAlso CheckIsArchive AndAlso Not IsAvailableLinkInRegistry

                Case "OpenEfrsbDemandPropsForCreditorStatement"
                    Return WasSelected AndAlso AMAState.IsSingle AndAlso IsAvailableLinkInRegistry

                ' BInsert needs only a selected procedure, not a current claim row.
                Case BInsert
                    Return WasSelected

                Case Else
                    Return MyBase.EnabledCommand(commandName)
            End Select

        End Function

        ''' <summary>
        ''' Checks whichever operation is passed in: create, update or delete. The check runs only
        ''' when g_IsProPlus is set; otherwise the answer is True. A denial shows a warning. An
        ''' exception during the check is logged and also counts as denied, so a failing permission
        ''' lookup blocks the operation.
        ''' </summary>
        Private Function CheckIsAvailableInsert(ByVal operation As String) As Boolean
            Try
                If OBVEVO.Common.Common.g_IsProPlus Then
                    If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, operation) Then
                        OBVEVO.Common.Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel)
                        Return False
                    End If
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Return False
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Every command first passes EnabledCommand, so a disabled command does nothing, Refresh
        ''' included if the base class disables it. Nested DoCommand("Refresh") calls from the
        ''' handlers run their own Finally, so the cursor is already back to default when a handler
        ''' finishes. Any exception from a handler ends in an error box instead of propagating.
        ''' </summary>
        Public Overrides Sub DoCommand(ByVal commandName As String)
            If Not EnabledCommand(commandName) Then Return

            Dim context As OBVEVO.Common.GAppContext = OBVEVO.Common.GAppContext.Instance
            context.MainForm.Cursor = Cursors.WaitCursor
            Try

                ' Dynamic menu items: the position of commandName in the new-claim list, or else
                ' in the distribute list, selects a row of GetQueueKeys. Columns 0 and 1 of that
                ' row are passed as queue and part. Both lists must therefore stay aligned with
                ' the rows of GetQueueKeys for the same debtor type.
                Dim idx As Integer = Array.IndexOf(Of String)(MenuCommandNames.GetNewClaimItems(Me.TypeDeptor), commandName)
                Dim vDocKinds As Byte(,) = MenuCommandNames.GetQueueKeys(Me.TypeDeptor)
                If idx >= 0 Then
                    If CheckIsAvailableInsert(GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                        Me.NewClaim(vDocKinds(idx, 0), vDocKinds(idx, 1))
                    End If
                Else
                    idx = Array.IndexOf(Of String)(MenuCommandNames.GetDistributeItems(Me.TypeDeptor), commandName)
                    If idx >= 0 AndAlso CheckIsAvailableInsert(GARTARO.Common.CS.AppCommands.CommonEmployer.Update) Then
                        Me.DistributeClaims(vDocKinds(idx, 0), vDocKinds(idx, 1))
                    End If
                End If

                ' A matched dynamic item ends here even when the permission check failed, so it
                ' never reaches the Select Case below.
                If idx >= 0 Then Return

                Select Case commandName
                    ' The toolbar insert always creates a claim in queue 1, part 1.
                    Case "BInsert"
                        If Not CheckIsAvailableInsert(GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then Return
                        Me.NewClaim(1, 1)
                    Case "ClaimProps", "DClick", "BEnter"
                        ClaimProps()
                    Case "DelClaim", "BDelete"
                        If Not CheckIsAvailableInsert(GARTARO.Common.CS.AppCommands.CommonEmployer.Delete) Then Return
                        Me.DeleteClaim()
                    Case "CloneClaim"
                        If Not CheckIsAvailableInsert(GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then Return
                        Me.CloneClaim()
                    Case "MoveDraftToOtherQueue"
                        If Not CheckIsAvailableInsert(GARTARO.Common.CS.AppCommands.CommonEmployer.Update) Then Return
                        Me.MoveDraftToOtherQueue()
                    Case "SetClaimGroup"
                        If Not CheckIsAvailableInsert(GARTARO.Common.CS.AppCommands.CommonEmployer.Update) Then Return
                        Me.SetClaimGroup()
                    Case "MoveClaimToFirstQueue"
                        If Not CheckIsAvailableInsert(GARTARO.Common.CS.AppCommands.CommonEmployer.Update) Then Return
                        Me.MoveToFirstQueue()
                    Case "MoveClaimToSecondQueue"
                        If Not CheckIsAvailableInsert(GARTARO.Common.CS.AppCommands.CommonEmployer.Update) Then Return
                        Me.MoveToSecondQueue()
                    Case "MoveClaimToThirdQueue"
                        If Not CheckIsAvailableInsert(GARTARO.Common.CS.AppCommands.CommonEmployer.Update) Then Return
                        Me.MoveToThirdQueue()
                    Case "MoveClaimToFourthQueue"
                        If Not CheckIsAvailableInsert(GARTARO.Common.CS.AppCommands.CommonEmployer.Update) Then Return
                        Me.MoveToFourthQueue()
                    Case "MoveClaimToOtherPart"
                        If Not CheckIsAvailableInsert(GARTARO.Common.CS.AppCommands.CommonEmployer.Update) Then Return
                        ' Passes the row's current queue as the target, so MoveToOtherPart opens
                        ' MoveClaimPartForm with its second argument False.
                        Me.MoveToOtherPart(ClaimRow._queue)
                    Case "MoveClaimToOtherQueueWithReason"
                        If Not CheckIsAvailableInsert(GARTARO.Common.CS.AppCommands.CommonEmployer.Update) Then Return
                        Me.MoveToOtherQueueWithReason()
                    Case "OpenEfrsbDemandPropsForCreditorStatement"
                        If Not CheckIsAvailableInsert(GARTARO.Common.CS.AppCommands.CommonEmployer.Update) Then Return
                        Me.OpenEfrsbDemandProps()
                    ' GridReport and DClick are handled here, but EnabledCommand leaves them to
                    ' the base class, so they run only when the base enables them.
                    Case "GridReport"
                        ReportGrid()
                    Case Else
                        MyBase.DoCommand(commandName)
                End Select

            Catch ex As Exception
                OBVEVO.Common.Alert.ShowErrorBox(ex, Nothing)
            Finally
                context.MainForm.Cursor = Cursors.Default
            End Try
        End Sub

        Public Overrides ReadOnly Property ToolbarActions() As OBVEVO.UIBase.Action()
            Get
                Return ToolbarActs()
            End Get
        End Property

        ''' <summary>
        ''' Clears the selection before searching, so when the claim's row is not found or is hidden
        ''' the grid ends with nothing selected. The row is looked up by the form's claim_id in the
        ''' grid's index column.
        ''' </summary>
        Public Sub SelectRowByClaim(ByVal form As CreditorClaimForm)
            AMAState.GridContentView.ContentViewGrid.Grid.SelectedRows.Clear()
            Dim row As Xceed.Grid.Row = OBVEVO.UIBase.GridRowHelper.FindRowById(AMAState.GridContentView.ContentViewGrid.Grid, form.GetClaimRow.claim_id, AMAState.GridContentView.ContentViewState.IndexColumnName)
            SelectRow(row)
        End Sub

        ''' <summary>
        ''' Adds the row to the selection, makes it current and scrolls it into view; Nothing or
        ''' hidden rows are ignored.
        ''' </summary>
        Private Sub SelectRow(ByVal row As Xceed.Grid.Row)
            If row Is Nothing OrElse Not row.Visible Then Return
            AMAState.GridContentView.ContentViewGrid.Grid.SelectedRows.Add(row)
            AMAState.GridContentView.ContentViewGrid.Grid.CurrentRow = row
            AMAState.GridContentView.ContentViewGrid.Grid.CurrentRow.BringIntoView()
        End Sub

        ''' <summary>
        ''' The toolbar is the same fixed list of seven actions for every selection; only the last
        ''' menu depends on the debtor type.
        ''' </summary>
        Private Function ToolbarActs() As OBVEVO.UIBase.Action()
            Dim Actions As New List(Of OBVEVO.UIBase.Action) From {
                RegistryActions.NewStatementAction,
                RegistryActions.NewClaimAction,
                RegistryActions.MassRepaymentAction,
                RegistryActions.PrintRegistryAction,
                RegistryActions.CloneClaimAction,
                RegistryActions.DeleteClaimAction,
                RegistryActions.GetOtherMenu(Me.TypeDeptor)}

            Return Actions.ToArray()
        End Function

        Public Overrides ReadOnly Property PopupActions() As OBVEVO.UIBase.Action()
            Get
                Return ClaimPopupActions()
            End Get
        End Property

        ''' <summary>
        ''' Builds the context menu from the current row and selection each time it is requested.
        ''' Fixed entries are always present. The EFRSB notice, SetClaimGroup and the two move
        ''' submenus are added only when their conditions hold. With no claim row every Menu flag
        ''' stays False, so neither move submenu appears. Example: a single included, non-excluded
        ''' root row in queue 1, part 2, status 0 sets MenuForSecond and MenuForFifth, so both
        ''' submenus appear.
        ''' </summary>
        Private Function ClaimPopupActions() As OBVEVO.UIBase.Action()
            Dim IsRoot As Boolean
            Dim MenuForBasic, MenuForFirst, MenuForSecond, MenuForThird, MenuForFourth As Boolean
            Dim MenuForFifth As Boolean = False
            Dim IsAvailableLinkInRegistry As Boolean = False

            If ClaimRow IsNot Nothing Then

                Dim isExternalQueue As Boolean = (ClaimRow._queue = 50)

                IsRoot = (ClaimRow.root_id = ClaimRow.claim_id AndAlso Not ClaimRow.is_archive)
                ' MenuForBasic and MenuForFifth feed the move-with-reason submenu; the other four
                ' flags feed the move-without-reason submenu.
                MenuForBasic = AMAState.IsSingle AndAlso AMAState.IsBuilderDeptor AndAlso IsRoot AndAlso ClaimRow._queue = 3 AndAlso ClaimRow._part <> 3 AndAlso ClaimRow.status <> 1 AndAlso Not isExternalQueue
                MenuForFirst = AMAState.IsSingle AndAlso IsRoot AndAlso ClaimRow._queue = 2 AndAlso Not isExternalQueue
                MenuForSecond = AMAState.IsSingle AndAlso IsRoot AndAlso ClaimRow._queue = 1 AndAlso Not isExternalQueue

                MenuForThird = AMAState.IsSingle AndAlso AMAState.IsBuilderDeptor AndAlso IsRoot AndAlso ClaimRow._queue = 10 AndAlso ClaimRow._part <> 3 AndAlso Not isExternalQueue

                MenuForFourth = AMAState.IsSingle AndAlso IsRoot AndAlso (ClaimRow._queue = 3 OrElse ClaimRow._queue = 10) AndAlso (ClaimRow._part <> 3 AndAlso Not ClaimRow._exclude AndAlso ClaimRow.include) AndAlso Not isExternalQueue

                MenuForFifth = AMAState.IsSingle AndAlso IsRoot AndAlso ClaimRow._part <> 3 AndAlso Not ClaimRow._exclude AndAlso ClaimRow.include AndAlso ClaimRow.status <> 1 AndAlso Not isExternalQueue

                IsAvailableLinkInRegistry = ClaimWorkflow.GetClaimStatementFlag(ClaimRow)
            End If

            Dim Actions As New List(Of OBVEVO.UIBase.Action) From {
                RegistryActions.ClaimPropsAction}

            If IsAvailableLinkInRegistry = True Then
                Actions.Add(RegistryActions.OpenEfrsbNoticeAction)
            End If

            Actions.Add(RegistryActions.MassRepaymentAction)
            Actions.Add(RegistryActions.CloneClaimAction)
            Actions.Add(RegistryActions.PrintRegistryAction)
            Actions.Add(RegistryActions.DeleteClaimAction)

            ' Shown for any multi-row selection, without the CheckGroup test applied in
            ' EnabledCommand.
            If Not AMAState.IsSingle AndAlso AMAState.IsHasSelection Then
                Actions.Add(RegistryActions.SetClaimGroupAction)
            End If

            If MenuForBasic OrElse MenuForFifth Then
                Actions.Add(RegistryActions.GetMoveWithReasonMenu(Me.TypeDeptor))
            End If

            If MenuForThird OrElse MenuForFirst OrElse MenuForSecond OrElse MenuForFourth Then
                Actions.Add(RegistryActions.GetMoveWithoutReasonMenu(Me.TypeDeptor))
            End If

            Actions.Add(RegistryActions.GetOtherMenu(Me.TypeDeptor))

            Return Actions.ToArray

        End Function

        ''' <summary>
        ''' Loads the procedure's claims for one queue and part and asks CreditorClaimBO for the
        ''' per-claim amounts. It then shows DistributionForm with only the claims whose RestSum is
        ''' non-zero. The form fills resultsSet with account transactions and ResultsHistory with
        ''' history rows. Nothing is saved unless the dialog returns OK.
        ''' </summary>
        Private Sub DistributeClaims(ByVal queue As Byte, ByVal part As Byte)
            Dim lClaims As New CreditorRegistryDS
            CreditorClaimBO.GetList(
                    AMAState.ManProcId,
                    queue,
                    part,
                    lClaims,
                    False,
                    Nothing)
            Dim lTotalRestSum As Decimal
            ' The total handed to DistributionForm is whatever value lTotalRestSum holds after
            ' this call.
            Dim claimsList As List(Of ClaimInfo) = CreditorClaimBO.CalculateForDistributeClaim(lClaims, lTotalRestSum)
            Dim resultsSet As New AccountDS
            Dim ResultsHistory As New CreditorRegistryDS
            ' Only claims whose RestSum is exactly 0 are dropped; negative rest sums are kept.
            Dim claimListToDistribute As List(Of ClaimInfo) = claimsList.Where(Function(claim) claim.RestSum <> 0).ToList()
            Dim distributeForm As New DistributionForm(claimListToDistribute, lTotalRestSum, AMAState.IsBuilderDeptor, queue, part, AMAState.ManProcId, resultsSet, ResultsHistory)

            If distributeForm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                ' History rows are written first. Transaction ids are linked to them only after
                ' AccountTransactionBO.Update, through the form's hist_id-to-transaction-id map,
                ' and are then written back by UpdateOutcomeIdInHistoryDS. History rows missing
                ' from the map keep their outcome_id.
                If ResultsHistory.CreditorClaimHistory.Count > 0 Then
                    CreditorClaimHistoryBO.Create(ResultsHistory, Nothing)
                End If
                If resultsSet.AccountTransaction.Count > 0 Then
                    AccountTransactionBO.Update(resultsSet)
                    For Each itemHist As CreditorRegistryDS.CreditorClaimHistoryRow In ResultsHistory.CreditorClaimHistory
                        If distributeForm.GetHistIdWithAccountTransactionId.ContainsKey(itemHist.hist_id) Then
                            itemHist.outcome_id = distributeForm.GetHistIdWithAccountTransactionId(itemHist.hist_id)
                        End If
                    Next
                    CreditorClaimHistoryBO.UpdateOutcomeIdInHistoryDS(ResultsHistory)
                End If
                DoCommand("Refresh")
            End If
            ' Reached on both the OK and the cancel path, after any saving is done.
            distributeForm.Dispose()
        End Sub

        ''' <summary>
        ''' Opens an empty CreditorClaimForm for the given queue and part; the grid is refreshed
        ''' only when the dialog returns OK.
        ''' </summary>
        Private Sub NewClaim(ByVal queue As Byte, ByVal part As Byte)
            Dim ll As New CreditorClaimForm(AMAState.ManProcId, queue, part, False, Guid.Empty, Guid.Empty, False, "", "", "", "", "", "", "")
            If ll.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                DoCommand("Refresh")
            End If
        End Sub

        ''' <summary>
        ''' Statement-linked rows open the statement properties form. Every other case, including a
        ''' Nothing row, goes to RegistryClaim, which does nothing for Nothing.
        ''' </summary>
        Private Sub ClaimProps()
            If ClaimRow IsNot Nothing AndAlso ClaimWorkflow.GetClaimStatementFlag(ClaimRow) Then
                RegistryClaimOrInner()
                Return
            End If
            RegistryClaim()
        End Sub

        Private Sub RegistryClaim()
            If ClaimRow IsNot Nothing Then
                ' The Using block disposes the form. The refresh depends on IsRestarting, not on
                ' the dialog result.
                Using cp As New CreditorClaimForm(ClaimRow.claim_id, AMAState.ManProcId, False, False, False, Guid.Empty)
                    cp.ShowDialog()
                    If cp.IsRestarting Then
                        DoCommand("Refresh")
                    End If
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Builds a StatementPropsController for the claim_id through a CreditorStatementBridge and
        ''' shows FormStatementProps owned by the main form; the grid is refreshed only on OK.
        ''' </summary>
        Private Sub RegistryClaimOrInner()
            If ClaimRow IsNot Nothing Then
                Dim statementBridge As New CreditorStatementBridge()
                Dim statementPropsController As StatementPropsController =
                    StatementPropsController.CreateByIdStatement(ClaimRow.claim_id, statementBridge)
                Dim formStatementProps As New FormStatementProps(statementPropsController)

                Using formStatementProps
                    If formStatementProps.ShowDialog(AMAState.MainForm) = DialogResult.OK Then
                        DoCommand("Refresh")
                    End If
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Удалить требование
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub DeleteClaim()
            ' Statement-linked rows delete only the statement; all other rows go through
            ' DeleteReg.
            If ClaimRow IsNot Nothing AndAlso ClaimWorkflow.GetClaimStatementFlag(ClaimRow) Then
                DeleteRegOrInner()
                Return
            End If
            DeleteReg()
        End Sub

        ''' <summary>
        ''' Deletes the selected claim after a permission check and one or two confirmations. The
        ''' confirmation text grows with the row's kind. A root outside any group adds a line about
        ''' archived claims. A root in queue 3 or 10, part 1 or 2, adds a line about interest
        ''' claims. Example: a root row in queue 10, part 2 with no group shows both extra lines.
        ''' </summary>
        Private Sub DeleteReg()
            Try
                If OBVEVO.Common.Common.g_IsProPlus Then
                    If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser,
                                                                  AMAState.ProjectGroup,
                                                                  GARTARO.Common.CS.AppCommands.CommonEmployer.Delete) Then
                        OBVEVO.Common.Alert.Warning(Nothing,
                                                     PermissionChecker.NotEnoughEmplAccessLevel)
                        Return
                    End If
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Return
            End Try
            Dim Message As String = "Вы действительно хотите удалить выделенное требование из реестра?"
            If ClaimRow.root_id = ClaimRow.claim_id AndAlso ClaimRow.Isclaim_group_idNull AndAlso Not ClaimRow.is_archive Then
                Message += vbCrLf & "Также будут удалены связанные архивные требования"
            End If
            If ClaimRow._queue = 3 OrElse ClaimRow._queue = 10 Then
                If ClaimRow._part = 1 OrElse ClaimRow._part = 2 Then
                    If ClaimRow.root_id = ClaimRow.claim_id AndAlso Not ClaimRow.is_archive Then
                        Message += vbCrLf & "Также будут удалены требования по процентам, начисленным на сумму удаляемых требований"
                    End If
                End If
            End If
            ' Runs only for a single selection; with several rows the method returns without
            ' asking.
            If AMAState.IsSingle AndAlso
                OBVEVO.Common.Alert.YesNo(AMAState.MainForm, Message) Then
                ' Co-creditor rows sharing claim_group_id are deleted first, after a second
                ' confirmation. Declining that confirmation cancels the whole delete, including
                ' the selected row.
                If Not ClaimRow.Isclaim_group_idNull AndAlso CreditorClaimBO.GetCountByClaimGroupIdWithoutCurrent(AMAState.ManProcId, ClaimRow.claim_group_id, ClaimRow.claim_id) > 0 Then
                    If Not OBVEVO.Common.Alert.YesNo(AMAState.MainForm, "Будут удалены записи о требовании для всех сокредиторов. Продолжить удаление?") Then Return

                    Dim groupClaims As CreditorRegistryDS = CreditorClaimBO.GetByClaimGroupIdWithoutCurrent(ClaimRow.claim_group_id, ClaimRow.claim_id)
                    Dim ClaimRowList As New List(Of CreditorRegistryDS.CreditorClaimRow)
                    ClaimRowList.AddRange(groupClaims.CreditorClaim)

                    CreditorClaimBO.Delete(ClaimRowList, True)
                End If
                ' AMAState.SelectedRows holds exactly one row here, because of the IsSingle test
                ' above.
                CreditorClaimBO.Delete(AMAState.SelectedRows, True)
                ' The deletion is logged only when ASaveLog is on and MaxDebtors is 0.
                If OBVEVO.Common.Settings.Instance.ASaveLog _
                        AndAlso Launcher.Host.MaxDebtors = 0 Then
                    LogDeleteClaim()
                End If
                DoCommand("Refresh")
            End If
        End Sub

        ''' <summary>
        ''' Uses the same permission check as DeleteReg, but removes only the statement with this
        ''' claim_id. The message tells the user that claims created from it stay in the registry.
        ''' </summary>
        Private Sub DeleteRegOrInner()
            Try
                If OBVEVO.Common.Common.g_IsProPlus Then
                    If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser,
                                                                  AMAState.ProjectGroup,
                                                                  GARTARO.Common.CS.AppCommands.CommonEmployer.Delete) Then
                        OBVEVO.Common.Alert.Warning(Nothing,
                                                     PermissionChecker.NotEnoughEmplAccessLevel)
                        Return
                    End If
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Return
            End Try

            Dim stringBuilder As New StringBuilder
            stringBuilder.AppendLine("Вы действительно хотите удалить нерассмотренное заявление?")
            stringBuilder.AppendLine()
            stringBuilder.AppendLine("Обратите внимание, что будет удалено только заявление.")
            stringBuilder.Append("Если из заявления были созданы требования, то они останутся в реестре.")
            Dim Message As String = stringBuilder.ToString()

            If OBVEVO.Common.Alert.YesNo(AMAState.MainForm, Message) Then
                StatementDataController.DeleteStatementById(ClaimRow.claim_id, OBVEVO.Data.DB.g_Connection, Nothing)

                DoCommand("Refresh")
            End If
        End Sub

        ''' <summary>
        ''' Prints the grid only when the current content view state is a CreditorClaimRegistryView;
        ''' otherwise nothing happens.
        ''' </summary>
        Private Sub ReportGrid()
            Dim opController As CreditorClaimRegistryView = TryCast(AMAState.GridContentView.State, CreditorClaimRegistryView)

            If opController IsNot Nothing Then
                Dim grid As Xceed.Grid.GridControl = opController.GridControl.Grid
                Dim context As New CGridContext(grid, False)

                Dim doc As IDocument = DocumentFactory.TheInstance.Produce("common::registry_claim_grid", context)
                ' The produced document's elements are cleared so that the ERegistryClaimGrid
                ' element added next is the only one. If GetElements does not return an ArrayList,
                ' the existing elements stay and the grid element is appended.
                Dim elements As ArrayList = TryCast(doc.GetElements(), ArrayList)
                If elements IsNot Nothing Then
                    elements.Clear()
                End If
                doc.AddElement(New OBVEVO.Reports.ERegistryClaimGrid())
                Dim controller As New GenerationController(doc, False)
                controller.Generate()
            End If
        End Sub

        ''' <summary>
        ''' Builds a log entry from the current row. The action names the queue through
        ''' CreditorQueueName2 and adds the part number when _part is not null. The description
        ''' includes claim_date only when it is set. The entry is saved at once through
        ''' LogsController.
        ''' </summary>
        Private Sub LogDeleteClaim()
            Dim Action As String
            Action = "Удалена запись Требование " & OBVEVO.Common.StringUtils.CreditorQueueName2(ClaimRow._queue, ClaimRow._part, AMAState.IsBuilderDeptor, 1)
            If Not ClaimRow.Is_partNull Then Action += ClaimRow._part & " части"
            Dim Description As String
            If Not ClaimRow.Isclaim_dateNull Then
                Description = String.Format("Требование кредитора {0}, дата возникновения {1}, размер: {2}", ClaimRow._name, ClaimRow.claim_date, ClaimRow.claim_sum)
            Else
                Description = String.Format("Требование кредитора {0}, размер: {1}", ClaimRow._name, ClaimRow.claim_sum)
            End If
            Dim logCtrl As New LogsController
            logCtrl.AddLogsToRow(ClaimRow, Action, Description, WorkspaceState.CurrentUser.Id, AMAState.ManProcId, False, False)
            logCtrl.SaveLogsToDB(Nothing)
        End Sub

        ''' <summary>
        ''' After the permission check, the procedure's license state decides the next step.
        ''' ReadOnlyState shows the read-only dialog and stops; WarningState shows a warning and
        ''' continues. The clone is edited in CreditorClaimForm opened with its third argument True,
        ''' and the grid is refreshed only on OK.
        ''' </summary>
        Private Sub CloneClaim()

            Try
                If OBVEVO.Common.Common.g_IsProPlus Then
                    If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser,
                                                                  AMAState.ProjectGroup,
                                                                  GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                        OBVEVO.Common.Alert.Warning(Nothing,
                                                     PermissionChecker.NotEnoughEmplAccessLevel)
                        Return
                    End If
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Return
            End Try

            Select Case LicenseManager3.GetProcedureState(AMAState.ManProcId)
                Case ValidationState.ReadOnlyState
                    ProcedureReadOnlyDialog.ShowOwned(AMAState.MainForm)
                    Return
                Case ValidationState.WarningState
                    OBVEVO.Common.Alert.Warning(AMAState.MainForm, OBVEVO.Common.Settings.Instance.ProcedureWarningOnlyMessage)
            End Select

            If ClaimRow IsNot Nothing Then
                Dim cp As New CreditorClaimForm(ClaimRow.claim_id, AMAState.ManProcId, True, False, False, Guid.Empty)
                If cp.ShowDialog() = DialogResult.OK Then
                    DoCommand("Refresh")
                End If
            End If
        End Sub

        ''' <summary>
        ''' Moves each selected row, and each co-creditor row of its group, to the queue and part
        ''' chosen in SelectQueueForm2. An EFRSB demand is created for every moved row if none
        ''' exists. The same RootGuid variable is passed to every MoveDraftToOtherQueue call in one
        ''' run. Nothing moves if the dialog is cancelled or the confirmation is declined.
        ''' </summary>
        Private Sub MoveDraftToOtherQueue() ' Перенести проект требования в другую очередь
            Dim fc As SelectQueueForm2
            Dim DestinationQueue As Byte
            Dim DestinationPart As Byte

            fc = New SelectQueueForm2(ClaimRow._queue, ClaimRow._part, AMAState.IsBuilderDeptor, False)
            If fc.ShowDialog(AMAState.MainForm) = System.Windows.Forms.DialogResult.OK Then
                DestinationQueue = fc.ResultQueue
                ' ResultKind is used as the destination part.
                DestinationPart = fc.ResultKind
                ' The confirmation text is built from the queue number the dialog returned, before
                ' the builder-debtor remapping below.
                Dim moveMessage As String = Me.GetQueueLabel(DestinationQueue, DestinationPart)

                ' Order matters: 3 becomes 10 first, then 4 becomes 3. Example: the dialog returns
                ' 4, so the stored queue is 3. With the steps swapped, 4 would become 3 and then
                ' 10.
                If AMAState.IsBuilderDeptor Then
                    If DestinationQueue = 3 Then DestinationQueue = 10
                    If DestinationQueue = 4 Then DestinationQueue = 3
                End If
                If OBVEVO.Common.Alert.YesNo(AMAState.MainForm, moveMessage) Then

                    Dim RootGuid As Guid = Guid.Empty
                    ' Every selected row is moved, not only the current one.
                    For Each row As CreditorRegistryDS.CreditorClaimRow In AMAState.SelectedRows
                        CreditorClaimBO.MoveDraftToOtherQueue(row, DestinationQueue, DestinationPart, AMAState.ManProcId, AMAState.MainForm, RootGuid)
                        GARTARO.AutomationEFRSB.Controllers.EfrsbDemandController.CreateEfrsbDemandIfNotExist(AMAState.ManProcId, AMAState.DebtorID, row)
                        ' Group peers are fetched without the current row, so this inner loop does
                        ' not move the current row a second time.
                        If Not row.Isclaim_group_idNull Then

                            Dim lCreditorClaims As CreditorRegistryDS = CreditorClaimBO.GetByClaimGroupIdWithoutCurrent(row.claim_group_id, row.claim_id)

                            For Each itemClaimRow As CreditorRegistryDS.CreditorClaimRow In lCreditorClaims.CreditorClaim
                                CreditorClaimBO.MoveDraftToOtherQueue(itemClaimRow, DestinationQueue, DestinationPart, AMAState.ManProcId, AMAState.MainForm, RootGuid)
                                GARTARO.AutomationEFRSB.Controllers.EfrsbDemandController.CreateEfrsbDemandIfNotExist(AMAState.ManProcId, AMAState.DebtorID, itemClaimRow)
                            Next
                        End If
                    Next
                    DoCommand("Refresh")
                End If
            End If
        End Sub

        ''' <summary>
        ''' Builds the move confirmation text. Queue 50 gets its own phrase, and queues 1–4 and
        ''' 41–44 get an ordinal, with 41–44 adding " за реестром". The part phrase is added only
        ''' for queues other than 1, 2, 41 and 42, and only for parts 1, 2 and 4. Example: queue 43,
        ''' part 1 gives "в третью очередь за реестром, обеспеченные залогом". Queue 10 matches no
        ''' case and gets only " очередь" after the space.
        ''' </summary>
        Private Function GetQueueLabel(ByVal queue As Byte, ByVal part As Byte) As String
            Dim str As New System.Text.StringBuilder
            str.Append("Вы действительно хотите перенести выделенные требования")

            If queue <> 50 Then
                str.Append(" ")
                Select Case queue
                    Case 1, 41
                        str.Append("в первую")
                    Case 2, 42
                        str.Append("во вторую")
                    Case 3, 4, 43, 44
                        If queue = 3 OrElse queue = 43 Then str.Append("в третью")
                        If queue = 4 OrElse queue = 44 Then str.Append("в четвёртую")
                End Select
                str.Append(" очередь")
                If queue >= 41 AndAlso queue <= 44 Then str.Append(" за реестром")
            Else
                str.Append(" в очередь предшествующую выплате ликвидационной квоты")
            End If

            If Not {1, 2, 41, 42}.Contains(queue) Then
                Select Case part
                    Case 1
                        str.Append(", обеспеченные залогом")
                    Case 2
                        str.Append(", не обеспеченные залогом")
                    Case 4
                        str.Append(", штрафные санкции")
                End Select
            End If

            Return str.ToString
        End Function

        ''' <summary>
        ''' Joins the selected rows into one co-creditor group once the user picks a main claim. If
        ''' some selected rows already belong to groups, the other rows of those groups are pulled
        ''' in and the existing group id is reused; otherwise a new id is used. Every row in the
        ''' final list receives the main claim's field values, claim_sum and group id, and is saved
        ''' through CreditorClaimBO.Update.
        ''' </summary>
        Private Sub SetClaimGroup()
            If OBVEVO.Common.Alert.YesNo(AMAState.MainForm, "Вы уверены, что хотите объединить выделенные требования в совместное?") Then
                Dim claimGroupId As Guid = Guid.NewGuid() 'объединяются записи
                Dim lSelRows As List(Of CreditorRegistryDS.CreditorClaimRow) = AMAState.SelectedRows.Cast(Of CreditorRegistryDS.CreditorClaimRow).ToList()
                Dim lSelRowsToOuter As New List(Of CreditorRegistryDS.CreditorClaimRow)
                ' lSelRowsToOuter keeps only the user's original selection for
                ' MainClaimSelectionForm, while lSelRows grows with rows from existing groups.
                lSelRowsToOuter.AddRange(lSelRows)

                Dim existingGroupIds As List(Of Guid) = (From row In lSelRows Where Not row.Isclaim_group_idNull Select row.claim_group_id).Distinct.ToList
                If existingGroupIds.Count > 0 Then
                    Dim excludedClaimIds As List(Of Guid) = (From row In lSelRows Select row.claim_id).ToList

                    ' With several distinct existing groups, claimGroupId ends as the last one in
                    ' the list and all of them are merged into it. Example: A has no group and B
                    ' is in group G with C. claimGroupId becomes G, C is added, and A, B and C are
                    ' all saved with G.
                    For Each existingGroupId As Guid In existingGroupIds
                        claimGroupId = existingGroupId
                        Dim groupRow As CreditorRegistryDS.CreditorClaimRow = lSelRows.FirstOrDefault(Function(row) Not row.Isclaim_group_idNull AndAlso row.claim_group_id = claimGroupId)
                        Dim groupClaims As CreditorRegistryDS = CreditorClaimBO.GetByClaimGroupIdWithoutCurrent(claimGroupId, groupRow.claim_id)
                        If groupClaims.CreditorClaim.Count > 0 Then

                            ' excludedClaimIds keeps a row from being added twice, whether it is
                            ' already selected or was added from an earlier group.
                            Dim otherClaimRows As List(Of CreditorRegistryDS.CreditorClaimRow) = groupClaims.CreditorClaim.Where(Function(row) Not excludedClaimIds.Contains(row.claim_id)).ToList()
                            lSelRows.AddRange(otherClaimRows)

                            excludedClaimIds.AddRange((From row In otherClaimRows Select row.claim_id).ToList())
                        End If
                    Next
                End If

                ' Any contact appearing twice in the merged list cancels the operation before the
                ' main-claim dialog opens.
                If (From row In lSelRows Select row._contact_id).Distinct.Count < lSelRows.Count Then
                    OBVEVO.Common.Alert.Info(AMAState.MainForm, "Нельзя добавить контрагента, уже являющегося сокредитором требования!")
                    Return
                End If

                Dim ClaimRowFirst As CreditorRegistryDS.CreditorClaimRow = Nothing
                Dim fc As New MainClaimSelectionForm(lSelRowsToOuter, AMAState.ManProcId, False)
                If fc.ShowDialog = DialogResult.OK Then
                    ClaimRowFirst = fc._selectedClaim
                End If
                ' A cancelled dialog leaves ClaimRowFirst as Nothing and ends here without
                ' changes.
                If ClaimRowFirst Is Nothing Then
                    OBVEVO.Common.Alert.Info(AMAState.MainForm, "Не выбрано основное требование для объединения")
                    Return
                End If

                Dim UsersDS As New CreditorRegistryDS
                For Each SelRow As CreditorRegistryDS.CreditorClaimRow In lSelRows
                    ' Each row is copied into a fresh dataset and the copy is found by claim_id,
                    ' so the edits and the update act on the copy, not on the grid's row.
                    UsersDS.CreditorClaim.ImportRow(SelRow)
                    Dim importedRow As CreditorRegistryDS.CreditorClaimRow = UsersDS.CreditorClaim.Rows.Cast(Of CreditorRegistryDS.CreditorClaimRow).FirstOrDefault(Function(row) row.claim_id = SelRow.claim_id)
                    Dim claimRowToOuter As CreditorRegistryDS.CreditorClaimRow = importedRow
                    CreditorClaimBO.CloneFieldValue(ClaimRowFirst, claimRowToOuter)
                    claimRowToOuter.claim_group_id = claimGroupId
                    claimRowToOuter.claim_sum = ClaimRowFirst.claim_sum
                    ' claim_no and number_line are overwritten only where the row already has a
                    ' value; null values stay null.
                    If Not claimRowToOuter.Isclaim_noNull Then claimRowToOuter.claim_no = ClaimRowFirst.claim_no
                    If Not claimRowToOuter.Isnumber_lineNull Then claimRowToOuter.number_line = ClaimRowFirst.number_line
                    CreditorClaimBO.Update(claimRowToOuter, importedRow, False, UsersDS, Nothing, True)
                Next
                DoCommand("Refresh")
            End If
        End Sub

        ''' <summary>
        ''' Moves the current claim to the first queue after one confirmation, then each co-creditor
        ''' row of its group, creating a missing EFRSB demand for each and sending one statistic
        ''' event. The confirmation lists archived claims and, when a group exists, co-creditor
        ''' rows. It also lists linked CreditorClaimPawn rows when the claim sits in queue 3 or 10,
        ''' part 1, and CreditorClaimPawnBO finds any.
        ''' </summary>
        Private Sub MoveToFirstQueue()                                          'Перенести в первую очередь
            Dim addMessage, messageClaimPawn As String
            addMessage = "Вы действительно хотите перенести выделенное требование в первую очередь?" & vbCrLf &
                    "Также будут перенесены:" & vbCrLf &
                    "- связанные архивные требования"
            If Not ClaimRow.Isclaim_group_idNull Then
                addMessage += vbCrLf & "- связанные записи сокредиторов"
            End If

            If ClaimRow._queue = 3 OrElse ClaimRow._queue = 10 Then
                If ClaimRow._part = 1 Then

                    Dim linkClaimPawnCreditorClaimDS As New CreditorRegistryDS 'залоговые обязательства
                    CreditorClaimPawnBO.GetListByClaimID(ClaimRow.claim_id, linkClaimPawnCreditorClaimDS, Nothing)

                    If linkClaimPawnCreditorClaimDS.CreditorClaimPawn.Count > 0 Then
                        messageClaimPawn = vbCrLf & "- залоговые обязательства, связанные с требованием."
                        addMessage += messageClaimPawn
                    End If
                End If
            End If

            If OBVEVO.Common.Alert.YesNo(AMAState.MainForm, addMessage) Then
                ' The current row moves before its group peers. No separate confirmation is asked
                ' for the peers, because the message above already names them.
                CreditorClaimBO.MoveToFirstQueue(ClaimRow)

                GARTARO.AutomationEFRSB.Controllers.EfrsbDemandController.CreateEfrsbDemandIfNotExist(AMAState.ManProcId, AMAState.DebtorID, ClaimRow)

                ' One statistic event is sent per command, not per moved row.
                CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.MoveCreditorClaimToAnotherQueueWithoutDocument, Nothing)

                If Not ClaimRow.Isclaim_group_idNull Then
                    Dim groupClaims As CreditorRegistryDS = CreditorClaimBO.GetByClaimGroupIdWithoutCurrent(ClaimRow.claim_group_id, ClaimRow.claim_id)
                    For Each itemCreditorClaimRow As CreditorRegistryDS.CreditorClaimRow In groupClaims.CreditorClaim
                        CreditorClaimBO.MoveToFirstQueue(itemCreditorClaimRow)
                        GARTARO.AutomationEFRSB.Controllers.EfrsbDemandController.CreateEfrsbDemandIfNotExist(AMAState.ManProcId, AMAState.DebtorID, itemCreditorClaimRow)
                    Next
                End If
                DoCommand("Refresh")
            End If
        End Sub

        ''' <summary>
        ''' Follows the same flow as MoveToFirstQueue, calling CreditorClaimBO.MoveToSecondQueue for
        ''' the current row and every co-creditor row.
        ''' </summary>
        Private Sub MoveToSecondQueue()
            Dim addMessage, messageClaimPawn As String
            addMessage = "Вы действительно хотите перенести выделенное требование во вторую очередь?" & vbCrLf &
                    "Также будут перенесены:" & vbCrLf &
                    "- связанные архивные требования"
            If Not ClaimRow.Isclaim_group_idNull Then
                addMessage += vbCrLf & "- связанные записи сокредиторов"
            End If

            If ClaimRow._queue = 3 OrElse ClaimRow._queue = 10 Then
                If ClaimRow._part = 1 Then

                    Dim linkClaimPawnCreditorClaimDS As New CreditorRegistryDS 'залоговые обязательства
                    CreditorClaimPawnBO.GetListByClaimID(ClaimRow.claim_id, linkClaimPawnCreditorClaimDS, Nothing)

                    If linkClaimPawnCreditorClaimDS.CreditorClaimPawn.Count > 0 Then
                        messageClaimPawn = vbCrLf & "- залоговые обязательства, связанные с требованием."
                        addMessage += messageClaimPawn
                    End If
                End If
            End If

            If OBVEVO.Common.Alert.YesNo(AMAState.MainForm, addMessage) Then
                CreditorClaimBO.MoveToSecondQueue(ClaimRow)

                GARTARO.AutomationEFRSB.Controllers.EfrsbDemandController.CreateEfrsbDemandIfNotExist(AMAState.ManProcId, AMAState.DebtorID, ClaimRow)

                CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.MoveCreditorClaimToAnotherQueueWithoutDocument, Nothing)

                If Not ClaimRow.Isclaim_group_idNull Then
                    Dim groupClaims As CreditorRegistryDS = CreditorClaimBO.GetByClaimGroupIdWithoutCurrent(ClaimRow.claim_group_id, ClaimRow.claim_id)
                    For Each itemCreditorClaimRow As CreditorRegistryDS.CreditorClaimRow In groupClaims.CreditorClaim
                        CreditorClaimBO.MoveToSecondQueue(itemCreditorClaimRow)
                        GARTARO.AutomationEFRSB.Controllers.EfrsbDemandController.CreateEfrsbDemandIfNotExist(AMAState.ManProcId, AMAState.DebtorID, itemCreditorClaimRow)
                    Next
                End If
                DoCommand("Refresh")
            End If
        End Sub

        ''' <summary>
        ''' Builder debtors pass queue 10 and others pass 3. MoveToFourthQueue always passes 3, so
        ''' for a non-builder debtor both commands target queue 3.
        ''' </summary>
        Private Sub MoveToThirdQueue()
            Me.MoveToOtherPart(CByte(IIf(AMAState.IsBuilderDeptor, 10, 3)))
        End Sub


        Private Sub MoveToFourthQueue()
            Me.MoveToOtherPart(3)
        End Sub

        ''' <summary>
        ''' Moves the current claim to the given queue with a part chosen in MoveClaimPartForm,
        ''' after checks for permission, a registry number line and an unpaid balance. The current
        ''' row moves before the user is asked about co-creditor rows, so declining that question
        ''' moves only the current row. The grid is refreshed at the end, except after the early
        ''' exits for permission, a missing number line or a declined pledge prompt.
        ''' </summary>
        Private Sub MoveToOtherPart(ByVal queue As Byte) ' В третью или четвертую очередь 
            ' This check is not wrapped in Try, so an exception from PermissionChecker reaches the
            ' error box in DoCommand.
            If OBVEVO.Common.Common.g_IsProPlus Then
                If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Update) Then
                    OBVEVO.Common.Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel)
                    Exit Sub
                End If
            End If

            If CreditorClaimBO.IsNullNumberLine(ClaimRow, AMAState.ManProcId) Then
                OBVEVO.Common.Alert.Info(AMAState.MainForm,
                String.Format("Перенос невозможен, потому что у кредитора ""{0}"" не указан номер по реестру", ContactBO.GetContactName(ClaimRow._contact_id, True, True)))
                Exit Sub
            End If

            ' Moving needs claim_sum strictly above the amount paid so far. Example: a sum of 1000
            ' with 400 paid proceeds; 1000 or 1200 paid shows the fully-paid message.
            Dim lSumPaid As Decimal = CreditorClaimHistoryBO.GetSumPaid(ClaimRow.claim_id, System.DateTime.Now, ClaimRow.root_id, True)
            Dim lclaim_sum As Decimal = ClaimRow.claim_sum
            If lclaim_sum > lSumPaid Then 'если требование полностью погашено или оплатили больше нельзя переносить
                ' DestQueue is only display text: "4" when a builder debtor targets queue 3,
                ' otherwise "3".
                Dim DestQueue As String = "3" 'target queue
                If AMAState.IsBuilderDeptor AndAlso queue = 3 Then DestQueue = "4" 'target queue for builder

                ' The second argument is True when the target queue differs from the row's current
                ' queue.
                Dim OC As New MoveClaimPartForm(ClaimRow._part, queue <> ClaimRow._queue)
                If OC.ShowDialog() = DialogResult.OK Then
                    Dim quotaNumStart As Long = 0
                    Dim quotaNumEnd As Long = 0
                    Dim SuperClaimNewId As Guid = Guid.Empty
                    Dim ClaimMoved As Boolean = False

                    Dim sReason As String = ""
                    Select Case OC._selectedPart
                        Case 1
                            sReason = "обеспеченное залогом"
                        Case 2
                            sReason = "не обеспеченное залогом"
                        Case 4
                            sReason = "штрафные санкции"
                    End Select

                    Dim addMessage As String
                    addMessage = "Вы действительно хотите перенести выделенное требование в " & DestQueue & "-ю очередь?" & vbCrLf &
                            "Также будут перенесены:" & vbCrLf &
                            "- связанные архивные требования"
                    If Not ClaimRow.Isclaim_group_idNull Then
                        addMessage += vbCrLf & "- связанные записи сокредиторов"
                    End If

                    If ClaimRow._queue = 3 OrElse ClaimRow._queue = 10 Then
                        If ClaimRow._part = 1 Then
                            ' AndAlso binds tighter than OrElse, so this reads as (target not 3
                            ' and not 10) or chosen part not 1. Example: moving from queue 3, part
                            ' 1 to queue 10 with part 1 kept asks nothing. Choosing part 2 prompts
                            ' when CreditorClaimPawn rows exist.
                            If queue <> 3 AndAlso queue <> 10 OrElse OC._selectedPart <> 1 Then

                                Dim linkClaimPawnCreditorClaimDS As New CreditorRegistryDS 'залоговые обязательства
                                CreditorClaimPawnBO.GetListByClaimID(ClaimRow.claim_id, linkClaimPawnCreditorClaimDS, Nothing)

                                If linkClaimPawnCreditorClaimDS.CreditorClaimPawn.Count > 0 AndAlso
                                    Not OBVEVO.Common.Alert.YesNo(AMAState.MainForm, "Будут удалены залоговые обязательства, связанные с требованием. Вы действительно хотите перенести требование в другую очередь?") Then
                                    Return
                                End If
                            End If
                        End If
                    End If

                    ' The same quota and SuperClaimNewId variables go to every
                    ' MoveClaimToOtherPart call of this run, for the main row and for each group
                    ' row.
                    ClaimMoved = CreditorClaimBO.MoveClaimToOtherPart(ClaimRow, AMAState.ManProcId, queue, OC._selectedPart, quotaNumStart, quotaNumEnd, SuperClaimNewId)

                    GARTARO.AutomationEFRSB.Controllers.EfrsbDemandController.CreateEfrsbDemandIfNotExist(AMAState.ManProcId, AMAState.DebtorID, ClaimRow)

                    CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.MoveCreditorClaimToAnotherQueueWithoutDocument, Nothing)

                    If Not ClaimRow.Isclaim_group_idNull Then
                        Dim ccds As CreditorRegistryDS = CreditorClaimBO.GetByClaimGroupIdWithoutCurrent(ClaimRow.claim_group_id, ClaimRow.claim_id)
                        ' addMessage is shown only for grouped claims, after the main row has
                        ' already moved.
                        If OBVEVO.Common.Alert.YesNo(AMAState.MainForm, addMessage) Then
                            For Each itemClaimrow As CreditorRegistryDS.CreditorClaimRow In ccds.CreditorClaim
                                If CreditorClaimBO.MoveClaimToOtherPart(itemClaimrow, AMAState.ManProcId, queue, OC._selectedPart, quotaNumStart, quotaNumEnd, SuperClaimNewId) Then
                                    ClaimMoved = True
                                End If
                                GARTARO.AutomationEFRSB.Controllers.EfrsbDemandController.CreateEfrsbDemandIfNotExist(AMAState.ManProcId, AMAState.DebtorID, itemClaimrow)
                            Next
                        End If
                    End If
                    ' Shown when at least one call returned True, and it reports the full
                    ' claim_sum, not the unpaid balance.
                    If ClaimMoved Then
                        OBVEVO.Common.Alert.Info(AMAState.MainForm, String.Format("Создано требование на сумму {0} руб. в {1}-й очереди, {2}", lclaim_sum, DestQueue, sReason))
                    End If
                End If
            Else
                OBVEVO.Common.Alert.Info(AMAState.MainForm, "Перенос невозможен, потому что требование полностью погашено")
            End If

            DoCommand("Refresh")
        End Sub

        ''' <summary>
        ''' Moves the current claim to a queue and part chosen in SelectQueueForm2, with a reason
        ''' and inclusion date entered in MoveClaimForm. Like MoveToOtherPart, it requires a
        ''' registry number line and an unpaid balance, and asks separately before moving
        ''' co-creditor rows. The result texts come from GetQueueText on the dialog's numbers; the
        ''' builder remapping applies only to the values sent to CreditorClaimBO.
        ''' </summary>
        Private Sub MoveToOtherQueueWithReason() ' В иную очередь с указанием основания
            Dim lSumPaid As Decimal
            Dim lNewSum As Decimal

            If OBVEVO.Common.Common.g_IsProPlus Then
                Try
                    If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Update) Then
                        OBVEVO.Common.Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel)
                        Exit Sub
                    End If
                Catch ex As Exception
                    _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                    Exit Sub
                End Try
            End If

            If CreditorClaimBO.IsNullNumberLine(ClaimRow, AMAState.ManProcId) Then
                OBVEVO.Common.Alert.Info(AMAState.MainForm,
                String.Format("Перенос невозможен, потому что у кредитора ""{0}"" не указан номер по реестру", ContactBO.GetContactName(ClaimRow._contact_id, True, True)))
                Exit Sub
            End If

            lSumPaid = CreditorClaimHistoryBO.GetSumPaid(ClaimRow.claim_id, System.DateTime.Now, ClaimRow.root_id, True)
            lNewSum = ClaimRow.claim_sum

            If lNewSum > lSumPaid Then   'если требование полностью погашено нельзя переносить
                Dim pf As SelectQueueForm2 = New SelectQueueForm2(ClaimRow._queue, ClaimRow._part, AMAState.IsBuilderDeptor, False)
                If pf.ShowDialog(AMAState.MainForm) = DialogResult.OK Then
                    Dim DestQueue As Byte = pf.ResultQueue
                    Dim DestPart As Byte = pf.ResultKind
                    Dim DestInfo As String = String.Empty
                    Dim DestInfoPart As String = String.Empty

                    Me.GetQueueText(DestQueue, DestPart, DestInfo, DestInfoPart, False)

                    If AMAState.IsBuilderDeptor Then
                        ' 3 is remapped to 10 before 4 is remapped to 3, so 4 ends as 3 and not
                        ' 10.
                        If DestQueue = 3 Then DestQueue = 10
                        If DestQueue = 4 Then DestQueue = 3
                    End If

                    ' A legal ground text is preset only for a part-1 claim in queue 3 or 10 that
                    ' moves to queue 3 or 10 with part 2 or 4; otherwise MoveClaimForm gets an
                    ' empty string. The test uses the remapped DestQueue.
                    Dim BankruptcyGroundsName As String = String.Empty
                    If ClaimRow._queue = 3 OrElse ClaimRow._queue = 10 Then
                        If DestQueue = 3 OrElse DestQueue = 10 Then
                            If DestPart = 2 OrElse DestPart = 4 Then
                                If ClaimRow._part = 1 Then
                                    BankruptcyGroundsName = "на основании абз. 4 п.2.1. ст. 138 ФЗ ""О несостоятельности (банкротстве)"""
                                End If
                            End If
                        End If
                    End If

                    Dim bdr As MoveClaimForm = New MoveClaimForm(DestQueue, DestPart, AMAState.IsBuilderDeptor, BankruptcyGroundsName)
                    If bdr.ShowDialog() = DialogResult.OK Then
                        Dim lquotaNumStart As Long = 0
                        Dim lquotaNumEnd As Long = 0
                        Dim lsuperPartnership As Guid = Guid.Empty
                        Dim ClaimMoved As Boolean = False
                        ' ClaimMoved records whether any call, for the main row or a group row,
                        ' returned True; only then is the result message shown.
                        ClaimMoved = CreditorClaimBO.MoveClaimToOtherQueueWithReason(
                            ClaimRow,
                            AMAState.ManProcId,
                            WorkspaceState.CurrentUser.Id,
                            bdr.ReasonMove,
                            bdr.ReasonIncludeDate,
                            DestQueue,
                            DestPart,
                            lquotaNumStart,
                            lquotaNumEnd,
                            lsuperPartnership)
                        CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.MoveCreditorClaimToAnotherQueue, Nothing)

                        If Not ClaimRow.Isclaim_group_idNull Then
                            Dim cc As CreditorRegistryDS = CreditorClaimBO.GetByClaimGroupIdWithoutCurrent(ClaimRow.claim_group_id, ClaimRow.claim_id)
                            If OBVEVO.Common.Alert.YesNo(AMAState.MainForm, "Это требование относится к нескольким кредиторам. Перенести связанные с ним записи?") Then
                                For Each groupRow As CreditorRegistryDS.CreditorClaimRow In cc.CreditorClaim
                                    If CreditorClaimBO.MoveClaimToOtherQueueWithReason(
                                        groupRow,
                                        AMAState.ManProcId,
                                        WorkspaceState.CurrentUser.Id,
                                        bdr.ReasonMove,
                                        bdr.ReasonIncludeDate,
                                        DestQueue,
                                        DestPart,
                                        lquotaNumStart,
                                        lquotaNumEnd,
                                        lsuperPartnership) Then
                                        ClaimMoved = True
                                    End If
                                Next
                            End If
                        End If
                        If ClaimMoved Then
                            Dim addQueueInfo As String = String.Empty
                            ' Reports the unpaid balance. Example: a claim_sum of 1000 with 400
                            ' paid gives 600.
                            Dim claimSumString As String = OBVEVO.Common.StringUtils.FormatCurrency(lNewSum - lSumPaid)
                            ' Queue 50 needs its own text because GetQueueText leaves DestInfo
                            ' empty for it.
                            If DestQueue <> 50 Then
                                addQueueInfo = String.Format("Создано требование на сумму {0} руб. {1} очереди{2}", claimSumString, DestInfo, DestInfoPart)
                            Else
                                addQueueInfo = String.Format("Создано требование на сумму {0} руб. в очереди предшествующей выплате ликвидационной квоты{1}", claimSumString, DestInfoPart)
                            End If
                            OBVEVO.Common.Alert.Info(AMAState.MainForm, addQueueInfo)
                        End If
                    End If
                End If
            Else
                OBVEVO.Common.Alert.Info(AMAState.MainForm, "Перенос невозможен, потому что требование полностью погашено")
            End If

            DoCommand("Refresh")
        End Sub

        ''' <summary>
        ''' Fills queueText and partText for the result message. The accusative flag switches the
        ''' ending between "ую"/"ю" and "ой"/"ей"; MoveToOtherQueueWithReason passes False. Queues
        ''' 41–44 put " за реестром" in partText. Queues 3, 4, 43, 44 and 50 then append a part
        ''' phrase for part 1, 2 or 4. Queue 50 leaves queueText unassigned. Example: queue 44, part
        ''' 2 gives "в четвёртой" and " за реестром, не обеспеченные залогом".
        ''' </summary>
        Private Sub GetQueueText(ByVal queue As Byte, ByVal part As Byte, ByRef queueText As String, ByRef partText As String, Optional ByVal accusative As Boolean = False) ' формирование текста номера очереди или части
            If queue >= 41 AndAlso queue <= 44 Then
                partText = " за реестром"
            End If

            Select Case queue
                Case 1, 41
                    queueText = String.Format("в перв{0}", IIf(accusative, "ую", "ой"))
                Case 2, 42
                    queueText = String.Format("во втор{0}", IIf(accusative, "ую", "ой"))
                Case 3, 4, 43, 44, 50
                    If queue = 3 OrElse queue = 43 Then queueText = String.Format("в треть{0}", IIf(accusative, "ю", "ей"))
                    If queue = 4 OrElse queue = 44 Then queueText = String.Format("в четвёрт{0}", IIf(accusative, "ую", "ой"))
                    If part = 1 Then partText &= ", обеспеченные залогом"
                    If part = 2 Then partText &= ", не обеспеченные залогом"
                    If part = 4 Then partText &= ", штрафные санкции"
            End Select

        End Sub

        ''' <summary>
        ''' Opens the EFRSB demand linked to the claim_id through CreditorStatementBridge; nothing
        ''' happens when there is no claim row.
        ''' </summary>
        Private Sub OpenEfrsbDemandProps()
            If ClaimRow IsNot Nothing Then
                Dim bridge As New CreditorStatementBridge()
                bridge.OpenEfrsbDemandById(ClaimRow.claim_id, OBVEVO.Data.DB.g_Connection, AMAState.MainForm)
            End If
        End Sub

#Region "OnGridSettingsColumnLoad"
        ''' <summary>
        ''' Each flag holds the column's visibility as loaded from grid settings. A column never
        ''' reported at load stays False and so counts as hidden.
        ''' </summary>
        Private _isInnColumnSettingLoad As Boolean = False
        Private _isOgrnColumnSettingLoad As Boolean = False
        Private _isBankDetailsnColumnSettingLoad As Boolean = False

        ''' <summary>
        ''' Remembers the loaded visibility of the three tracked columns; other columns are ignored.
        ''' </summary>
        Protected Overrides Sub OnGridSettingsColumnLoaded(ByVal columnName As String, ByVal isVisible As Boolean)
            Select Case columnName
                Case "_inn"
                    _isInnColumnSettingLoad = isVisible
                Case "_ogrn"
                    _isOgrnColumnSettingLoad = isVisible
                Case "_bank_details"
                    _isBankDetailsnColumnSettingLoad = isVisible
            End Select
        End Sub


        ''' <summary>
        ''' Sends a statistic event only when a tracked column was hidden at load and is saved as
        ''' visible. The loaded flags are not updated here, so every such save sends the event
        ''' again. Example: _inn loaded hidden and then saved visible sends the event; _inn loaded
        ''' visible sends nothing.
        ''' </summary>
        Protected Overrides Sub OnGridSettingsColumnSaved(ByVal columnName As String, ByVal isVisible As Boolean)
            Select Case columnName
                Case "_inn"
                    If _isInnColumnSettingLoad = False AndAlso isVisible Then
                        TryCast(OBVEVO.UIBase.AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.ClaimRegistration_INNColumnEnabled, Nothing)
                    End If
                Case "_ogrn"
                    If _isOgrnColumnSettingLoad = False AndAlso isVisible Then
                        TryCast(OBVEVO.UIBase.AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.ClaimRegistration_INNColumnEnabled, Nothing)
                    End If
                Case "_bank_details"
                    If _isBankDetailsnColumnSettingLoad = False AndAlso isVisible Then
                        TryCast(OBVEVO.UIBase.AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.ClaimRegistration_INNColumnEnabled, Nothing)
                    End If
            End Select
        End Sub


#End Region
    End Class
End Namespace
