' Drives the creditor-claims registry grid: it decides which claim commands are enabled, runs
' them, and shows the dialogs that add, edit, copy, delete, group, distribute and move claims
' between queues and parts. EnabledCommand builds permission flags from the current row (ClaimRow,
' read from AMAState.CurrentRow) and the selection. DoCommand checks those flags again, maps
' queue-specific command names through the ClaimMenuCommands tables, checks enterprise permissions
' and then calls one private handler. Most handlers ask the user to confirm, call CreditorClaimBO,
' repeat the operation for co-creditor rows that share claim_group_id, and end with
' DoCommand("Refresh"). A shared field keeps the most recently constructed controller, and
' column-visibility flags captured when grid settings load decide which statistics are sent when
' they are saved.
Imports System.Text
Imports GARTARO.Common.CS
Imports GARTARO.UserPermission
Imports Interop.Datamart
Imports log4net
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.Controllers
Imports OBVEVO.Data.CreditorRegistryDS
Imports OBVEVO.UIBase

Namespace CreditorClaims
    ''' <summary>
    ''' Specialises the manager-procedure registry controller for creditor claims by overriding
    ''' command enabling and dispatch, the toolbar and popup action lists, and the grid column
    ''' settings hooks.
    ''' </summary>
    Public Class RegistryClaimController2
        Inherits ManagerProcedureForms.RegistryController
        ''' <summary>
        ''' Written to only when an enterprise permission check throws inside claimDelete or
        ''' claimCopy.
        ''' </summary>
        Private ReadOnly _log As ILog = LogManager.GetLogger(GetType(RegistryClaimController2))

        ''' <summary>
        ''' Visibility of the INN, OGRN and bank-details columns as loaded from grid settings;
        ''' OnGridSettingsColumnSaved compares against these to detect a column being switched on.
        ''' </summary>
        Private innColumnShown As Boolean = False
        Private ogrnColumnShown As Boolean = False
        Private bankDetailsColumnShown As Boolean = False

        ''' <summary>
        ''' Holds the latest controller instance; both the constructor and Initialize assign it, so
        ''' it always points at the most recently created controller.
        ''' </summary>
        Private Shared regClaimController As RegistryClaimController2 = Nothing

        Public Sub New(ByVal view As IView)
            MyBase.New(view)
            ' Every construction overwrites the shared reference, so
            ' RegistryClaimControllerInstance returns whichever controller was built last.
            regClaimController = Me
        End Sub

        Private ReadOnly Property ClaimRow As CreditorClaimRow
            Get
                ' Re-evaluated on every access, so it follows the grid's current row; Nothing when
                ' there is no current row or it is not a CreditorClaimRow.
                Return TryCast(AMAState.CurrentRow, CreditorClaimRow)
            End Get
        End Property

        ''' <summary>
        ''' Exposes the shared instance; the setter lets other code replace it or set it to Nothing.
        ''' </summary>
        Public Shared Property RegistryClaimControllerInstance As RegistryClaimController2
            Get
                Return regClaimController
            End Get

            Set(value As RegistryClaimController2)
                regClaimController = value
            End Set
        End Property

        ''' <summary>
        ''' Creates a controller and stores it; the constructor already stores Me, so the assignment
        ''' here sets the same reference again.
        ''' </summary>
        Public Shared Sub Initialize(ByVal view As IView)
            regClaimController = New RegistryClaimController2(view)
        End Sub

        ''' <summary>
        ''' Returns whether a command is available for the current row and selection. Every flag
        ''' starts False, so when there is no claim row only commands that do not depend on the
        ''' flags (properties, delete, insert and the base class's commands) can still be enabled.
        ''' Everything also requires a selected procedure.
        ''' </summary>
        Public Overrides Function EnabledCommand(ByVal commandName As String) As Boolean
            Dim enabled As Boolean = AMAState.IsProcedureSelected

            Dim isSourceClaim As Boolean = False
            Dim vkRowMoveDraft As Boolean = False
            Dim vkRowSetGroup As Boolean = False
            Dim vkRowMoveToFirstQueue As Boolean = False
            Dim vkRowMoveToSecondQueue As Boolean = False
            Dim vkRowMoveToThirdQueue As Boolean = False
            Dim vkRowMoveToFourthQueue As Boolean = False
            Dim vkRowMoveToOtherPart As Boolean = False
            Dim vkRowMoveWithReason As Boolean = False

            If ClaimRow IsNot Nothing Then
                ' Queue 50 is treated as the liquidation-quota queue, and every move flag below
                ' excludes it.
                Dim isLiquidationQuota As Boolean = (ClaimRow._queue = 50)
                ' Queue and part of the current row, used as the reference values when a multi-row
                ' selection is checked for grouping.
                Dim queue As Byte = ClaimRow._queue
                Dim part As Byte = ClaimRow._part
                Dim status As Byte = ClaimRow.status

                ' A source claim is a row whose root_id equals its own claim_id and that is not
                ' archived. Derived and archive rows therefore can never be moved, cloned or
                ' grouped through these flags.
                isSourceClaim = (ClaimRow.root_id = ClaimRow.claim_id) AndAlso
                                (Not ClaimRow.is_archive)
                ' A draft may be moved only while it is not yet included in the registry.
                vkRowMoveDraft = isSourceClaim AndAlso (Not ClaimRow.include) AndAlso Not isLiquidationQuota
                vkRowMoveToFirstQueue = isSourceClaim AndAlso ClaimRow._queue <> 1 AndAlso Not isLiquidationQuota
                vkRowMoveToSecondQueue = isSourceClaim AndAlso ClaimRow._queue <> 2 AndAlso Not isLiquidationQuota
                ' The third-queue rule depends on the debtor type. For a builder debtor, any queue
                ' except 10 qualifies. Otherwise the row must be neither in queue 3 nor in part 3.
                ' Example: a non-builder claim in queue 1, part 1 qualifies, while one in queue 3,
                ' part 2 does not.
                vkRowMoveToThirdQueue =
                    isSourceClaim AndAlso Not isLiquidationQuota AndAlso
                    ((AMAState.IsBuilderDeptor AndAlso ClaimRow._queue <> 10) OrElse
                     (Not AMAState.IsBuilderDeptor AndAlso ClaimRow._queue <> 3 AndAlso ClaimRow._part <> 3))
                ' Available only to builder debtors, whose fourth queue is stored as queue 3 (see
                ' the queue remapping in claimMoveDraftToOtherQueue). Example: a builder claim in
                ' queue 10, part 1 qualifies.
                vkRowMoveToFourthQueue =
                    AMAState.IsBuilderDeptor AndAlso isSourceClaim AndAlso ClaimRow._queue <> 3 AndAlso
                    ClaimRow._part <> 3 AndAlso Not isLiquidationQuota
                ' Changing the part is offered only for claims already in queue 3 or 10, and never
                ' from part 3.
                vkRowMoveToOtherPart =
                    isSourceClaim AndAlso (ClaimRow._queue = 3 OrElse ClaimRow._queue = 10) AndAlso ClaimRow._part <> 3 AndAlso
                    Not isLiquidationQuota
                ' A move with a stated reason needs an included claim that is not excluded and not
                ' in part 3.
                vkRowMoveWithReason =
                    isSourceClaim AndAlso ClaimRow._part <> 3 AndAlso Not ClaimRow._exclude AndAlso ClaimRow.include AndAlso
                    Not isLiquidationQuota

                ' With several rows selected, merging is allowed only when every row shares the
                ' current row's queue, part and include flag, none is excluded or archived, has
                ' status above 0, has next_id or sits in part 3.
                If AMAState.SelectedRows.Count > 1 Then
                    ' The current row's include flag is the reference every selected row must
                    ' match for grouping.
                    Dim _include As Boolean = ClaimRow.include
                    Dim selectedRowList As List(Of CreditorClaimRow) = AMAState.SelectedRows.Cast(Of CreditorClaimRow)().ToList()

                    vkRowSetGroup = Not selectedRowList.Any(Function(row) row._queue <> queue OrElse
                                                                          row._part <> part OrElse
                                                                          row.include <> _include OrElse
                                                                          row._exclude OrElse
                                                                          row.is_archive OrElse
                                                                          row.status > 0 OrElse
                                                                          Not row.Isnext_idNull() OrElse
                                                                          row._part = 3)

                    ' Two selected rows for the same contact block grouping. Example: rows for
                    ' contacts A, A and B give 2 distinct contacts against 3 rows, so
                    ' vkRowSetGroup becomes False.
                    If selectedRowList.Select(Function(row) row._contact_id).Distinct().Count() < selectedRowList.Count Then
                        vkRowSetGroup = False
                    End If

                    ' With several rows selected, this replaces the single-row draft rule: none of
                    ' the selected rows may be included, and all must share the current row's
                    ' queue and part. isSourceClaim is still checked only for the current row.
                    vkRowMoveDraft = isSourceClaim AndAlso
                                     Not selectedRowList.Any(Function(row) row.include OrElse
                                                                           row._queue <> ClaimRow._queue OrElse
                                                                           row._part <> ClaimRow._part) AndAlso
                                     Not isLiquidationQuota
                End If
            End If

            ' Most commands need exactly one selected row. MoveDraftToOtherQueue and SetClaimGroup
            ' rely only on their flags, so they work with several rows. BInsert needs only a
            ' selected procedure. Unknown names, including the queue-specific menu commands, fall
            ' through to the base class.
            Select Case commandName
                Case "ClaimProps", "BEnter"
                    Return enabled AndAlso AMAState.IsSingle

                Case "CloneClaim"
                    ' Cloning is limited to a single source claim that does not belong to a
                    ' co-creditor group.
                    Return enabled AndAlso AMAState.IsSingle AndAlso isSourceClaim AndAlso ClaimRow.Isclaim_group_idNull()

                Case "DelClaim", "BDelete"
                    Return enabled AndAlso AMAState.IsSingle

                Case "MoveDraftToOtherQueue"
                    Return enabled AndAlso vkRowMoveDraft

                Case "SetClaimGroup"
                    Return enabled AndAlso vkRowSetGroup

                Case "MoveClaimToFirstQueue"
                    Return enabled AndAlso AMAState.IsSingle AndAlso vkRowMoveToFirstQueue

                Case "MoveClaimToSecondQueue"
                    Return enabled AndAlso AMAState.IsSingle AndAlso vkRowMoveToSecondQueue

                Case "MoveClaimToThirdQueue"
                    Return enabled AndAlso AMAState.IsSingle AndAlso vkRowMoveToThirdQueue

                Case "MoveClaimToFourthQueue"
                    Return enabled AndAlso AMAState.IsSingle AndAlso vkRowMoveToFourthQueue

                Case "MoveClaimToOtherPart"
                    Return enabled AndAlso AMAState.IsSingle AndAlso vkRowMoveToOtherPart

                Case "MoveClaimToOtherQueueWithReason"
                    Return enabled AndAlso AMAState.IsSingle AndAlso vkRowMoveWithReason

                Case "BInsert"
                    Return enabled

                Case Else
                    Return MyBase.EnabledCommand(commandName)
            End Select
        End Function

        ''' <summary>
        ''' Applies only in enterprise mode. It shows the access-level warning and returns False
        ''' when the operation is not allowed. If the check itself throws, the exception is
        ''' swallowed and the function returns True.
        ''' </summary>
        Private Function CheckUserFuncAccess(ByVal func As String) As Boolean
            Try
                If Common.g_IsEnterprise AndAlso
                   Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, func) Then
                    Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel)
                    Return False
                End If
            Catch ex As Exception
            End Try
            Return True
        End Function

        Public Overrides Sub DoCommand(ByVal commandName As String)
            ' Commands arriving from shortcuts or menus are checked against the same rules as the
            ' UI, so a disabled command does nothing.
            If Not EnabledCommand(commandName) Then
                Exit Sub
            End If

            ' The Finally block restores the cursor on every path, including exceptions and the
            ' Return in the Catch.
            GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
            Try
                ' Both name lists share the single codes table: row i gives the queue in column 0
                ' and the part in column 1. Their order must therefore line up with the table's
                ' rows. Example: a command found at index 2 runs AddCreditor(args(2, 0), args(2,
                ' 1)).
                Dim index As Integer = Array.IndexOf(ClaimMenuCommands.GetNewClaimQueueNames(MyBase.TypeDeptor), commandName)
                Dim args As Byte(,) = ClaimMenuCommands.GetDistributeQueueCodes(MyBase.TypeDeptor)
                If index >= 0 Then
                    If CheckUserFuncAccess(AppCommands.CommonEmployer.Create) Then _
                        AddCreditor(args(index, 0), args(index, 1))
                Else
                    ' This lookup runs only when the command was not a new-claim name, and it
                    ' reuses the same args table for distribution commands.
                    index = Array.IndexOf(ClaimMenuCommands.GetDistributeQueueNames(MyBase.TypeDeptor), commandName)
                    If index >= 0 AndAlso CheckUserFuncAccess(AppCommands.CommonEmployer.Update) Then
                        RegistryClaimInsRow(args(index, 0), args(index, 1))
                    End If
                End If
                ' index stays at or above 0 whenever a name matched, even if the permission check
                ' refused it. A refused queue command therefore never reaches the Select below or
                ' the base class.
                If index < 0 Then
                    Select Case commandName
                        Case "BInsert"
                            If CheckUserFuncAccess(AppCommands.CommonEmployer.Create) Then
                                ' The generic insert always starts a claim in queue 1, part 1.
                                AddCreditor(1, 1)
                            End If

                        ' "DClick" is not listed in EnabledCommand, so the base class decides
                        ' whether a double-click gets this far.
                        Case "ClaimProps", "DClick", "BEnter"
                            claimProperties()

                        Case "DelClaim", "BDelete"
                            If CheckUserFuncAccess(AppCommands.CommonEmployer.Delete) Then
                                claimDelete()
                            End If

                        Case "CloneClaim"
                            If CheckUserFuncAccess(AppCommands.CommonEmployer.Create) Then
                                claimCopy()
                            End If

                        Case "MoveDraftToOtherQueue"
                            If CheckUserFuncAccess(AppCommands.CommonEmployer.Update) Then
                                claimMoveDraftToOtherQueue()
                            End If

                        Case "SetClaimGroup"
                            If CheckUserFuncAccess(AppCommands.CommonEmployer.Update) Then
                                claimSetGroup()
                            End If

                        Case "MoveClaimToFirstQueue"
                            If CheckUserFuncAccess(AppCommands.CommonEmployer.Update) Then
                                claimMoveFirstQueue()
                            End If

                        Case "MoveClaimToSecondQueue"
                            If CheckUserFuncAccess(AppCommands.CommonEmployer.Update) Then
                                claimMoveSecondQueue()
                            End If

                        Case "MoveClaimToThirdQueue"
                            If CheckUserFuncAccess(AppCommands.CommonEmployer.Update) Then
                                ' The third-queue command goes through claimMoveOtherQueue30,
                                ' which chooses queue 10 for builder debtors and queue 3
                                ' otherwise.
                                claimMoveOtherQueue30()
                            End If

                        Case "MoveClaimToFourthQueue"
                            If CheckUserFuncAccess(AppCommands.CommonEmployer.Update) Then
                                claimMoveOtherQueueWithReasons20()
                            End If

                        Case "MoveClaimToOtherPart"
                            If CheckUserFuncAccess(AppCommands.CommonEmployer.Update) Then
                                ' Changing only the part keeps the claim's current queue as the
                                ' target.
                                claimMoveOtherQueueWithReasons(ClaimRow._queue)
                            End If

                        Case "MoveClaimToOtherQueueWithReason"
                            If CheckUserFuncAccess(AppCommands.CommonEmployer.Update) Then
                                claimMoveOtherQueueWithReasons()
                            End If

                        Case Else
                            MyBase.DoCommand(commandName)
                    End Select
                End If
            Catch ex As Exception
                ' Any exception from a handler or a business call is shown to the user rather than
                ' rethrown.
                Alert.ShowErrorBox(ex)
                Return
            Finally
                GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try
        End Sub

        Public Overrides ReadOnly Property ToolbarActions As Action()
            Get
                Return GetToolbarActions()
            End Get
        End Property

        ''' <summary>
        ''' Clears the grid selection and reselects the row whose index column equals the form's
        ''' claim_id. If no visible row matches, the grid is left with nothing selected.
        ''' </summary>
        Public Sub SelectRowForClaim(form As CreditorClaimForm)
            AMAState.GridContentView.ContentViewGrid.Grid.SelectedRows.Clear()

            Dim row As Xceed.Grid.Row = GridRowHelper.FindRowById(AMAState.GridContentView.ContentViewGrid.Grid,
                                                                  form.GetClaimRow.claim_id,
                                                                  AMAState.GridContentView.ContentViewState.IndexColumnName)
            AddHandler5StrokesToGrid(row)
        End Sub

        ''' <summary>
        ''' Despite its name, this only selects the row, makes it the current row and scrolls it
        ''' into view. Missing or hidden rows are ignored.
        ''' </summary>
        Private Sub AddHandler5StrokesToGrid(r As Xceed.Grid.Row)
            If r Is Nothing OrElse r.Visible = False Then
                Exit Sub
            End If
            AMAState.GridContentView.ContentViewGrid.Grid.SelectedRows.Add(r)
            AMAState.GridContentView.ContentViewGrid.Grid.CurrentRow = r
            AMAState.GridContentView.ContentViewGrid.Grid.CurrentRow.BringIntoView()
        End Sub

        ''' <summary>
        ''' The toolbar list is fixed except for the trailing "other" menu, whose contents depend on
        ''' the debtor type.
        ''' </summary>
        Private Function GetToolbarActions() As Action()
            Dim list As List(Of Action) = New List(Of Action) From {
                RegistryActions.NewClaimAction,
                RegistryActions.MassRepaymentAction,
                RegistryActions.PrintRegistryAction,
                RegistryActions.CloneClaimAction,
                RegistryActions.DeleteClaimAction,
                RegistryActions.GetOtherMenu(MyBase.TypeDeptor)}
            Return list.ToArray()
        End Function

        ''' <summary>
        ''' Rebuilt on every read, so the popup reflects the current row and selection at the moment
        ''' the menu opens.
        ''' </summary>
        Public Overrides ReadOnly Property PopupActions As Action()
            Get
                Return GetPopupActions()
            End Get
        End Property

        ''' <summary>
        ''' These flags decide which submenus appear in the popup, not whether a command runs. Each
        ''' flag also requires a single selection, and some rules, such as the status &lt;&gt; 1
        ''' checks, are stricter than the matching rules in EnabledCommand.
        ''' </summary>
        Private Function GetPopupActions() As Action()
            Dim vkRowMoveClaimOtherQueue0 As Boolean = False
            Dim vkRowMoveClaimOtherQueue2 As Boolean = False
            Dim vkRowMoveClaimOtherQueue1 As Boolean = False
            Dim vkRowMoveClaimOtherQueue3 As Boolean = False
            Dim vkRowMoveClaimOtherQueue4 As Boolean = False
            Dim vkRowMoveClaimOtherQueueWithReason As Boolean = False

            If ClaimRow IsNot Nothing Then
                Dim isLiquidationQuota As Boolean = (ClaimRow._queue = 50)
                Dim isSourceClaim As Boolean = (ClaimRow.root_id = ClaimRow.claim_id) AndAlso
                                                (Not ClaimRow.is_archive)
                ' Builder-debtor claims in queue 3 (their fourth queue), outside part 3 and with a
                ' status other than 1, get the with-reason menu.
                vkRowMoveClaimOtherQueue0 =
                    AMAState.IsSingle AndAlso AMAState.IsBuilderDeptor AndAlso isSourceClaim AndAlso ClaimRow._queue = 3 AndAlso
                    ClaimRow._part <> 3 AndAlso ClaimRow.status <> 1 AndAlso
                    Not isLiquidationQuota
                vkRowMoveClaimOtherQueue2 =
                    AMAState.IsSingle AndAlso isSourceClaim AndAlso ClaimRow._queue = 2 AndAlso Not isLiquidationQuota
                vkRowMoveClaimOtherQueue1 =
                    AMAState.IsSingle AndAlso isSourceClaim AndAlso ClaimRow._queue = 1 AndAlso Not isLiquidationQuota
                vkRowMoveClaimOtherQueue3 =
                    AMAState.IsSingle AndAlso AMAState.IsBuilderDeptor AndAlso isSourceClaim AndAlso
                    ClaimRow._queue = 10 AndAlso ClaimRow._part <> 3 AndAlso
                    Not isLiquidationQuota
                ' This flag opens the without-reason menu for included, non-excluded claims in
                ' queue 3 or 10 that are outside part 3.
                vkRowMoveClaimOtherQueue4 =
                    AMAState.IsSingle AndAlso isSourceClaim AndAlso
                    (ClaimRow._queue = 3 OrElse ClaimRow._queue = 10) AndAlso
                    (ClaimRow._part <> 3 AndAlso Not ClaimRow._exclude AndAlso ClaimRow.include) AndAlso
                    Not isLiquidationQuota
                vkRowMoveClaimOtherQueueWithReason =
                    AMAState.IsSingle AndAlso isSourceClaim AndAlso
                    ClaimRow._part <> 3 AndAlso Not ClaimRow._exclude AndAlso ClaimRow.include AndAlso
                    ClaimRow.status <> 1 AndAlso
                    Not isLiquidationQuota
            End If

            ' These base items appear in every popup; whether each is enabled is still decided by
            ' EnabledCommand.
            Dim box As List(Of Action) = New List(Of Action) From {
                RegistryActions.ClaimPropsAction,
                RegistryActions.MassRepaymentAction,
                RegistryActions.CloneClaimAction,
                RegistryActions.PrintRegistryAction,
                RegistryActions.DeleteClaimAction
            }

            ' The grouping action is offered only for multi-row selections; EnabledCommand then
            ' decides whether the rows can actually be grouped.
            If Not AMAState.IsSingle AndAlso AMAState.IsHasSelection Then
                box.Add(RegistryActions.SetClaimGroupAction)
            End If

            If vkRowMoveClaimOtherQueue0 OrElse vkRowMoveClaimOtherQueueWithReason Then
                box.Add(RegistryActions.GetMoveWithReasonMenu(MyBase.TypeDeptor))
            End If

            ' The without-reason menu appears when any of the queue-specific flags above holds.
            If vkRowMoveClaimOtherQueue3 OrElse vkRowMoveClaimOtherQueue2 OrElse vkRowMoveClaimOtherQueue1 OrElse
               vkRowMoveClaimOtherQueue4 Then
                box.Add(RegistryActions.GetMoveWithoutReasonMenu(MyBase.TypeDeptor))
            End If

            ' The "other" menu always comes last.
            box.Add(RegistryActions.GetOtherMenu(MyBase.TypeDeptor))
            Return box.ToArray()
        End Function

        ''' <summary>
        ''' Runs distribution of payments for one queue and part. It loads that registry slice, has
        ''' CreditorClaimBO compute per-claim figures and a total rest sum, and passes the rows
        ''' still owing something to DistributionForm. The form fills accountDS with transactions
        ''' and cds_Insert with new history rows.
        ''' </summary>
        Private Sub RegistryClaimInsRow(ByVal queue As Byte, ByVal part As Byte)
            Dim tbl As New CreditorRegistryDS
            CreditorClaimBO.GetList(AMAState.ManProcId, queue, part, tbl, False, Nothing)

            Dim _TotalRestSum As Decimal = 0
            Dim lstClaimInfo2 As List(Of ClaimInfo) =
                    CreditorClaimBO.CalculateForDistributeClaim(tbl, _TotalRestSum)

            Dim accountDS As New AccountDS

            Dim cds_Insert As New CreditorRegistryDS
            ' Claims with a RestSum of exactly 0 are left out of the distribution dialog.
            Dim frm6 As New DistributionForm(lstClaimInfo2.Where(Function(f) f.RestSum <> 0).ToList(),
                                             _TotalRestSum, AMAState.IsBuilderDeptor,
                                             queue, part,
                                             AMAState.ManProcId, accountDS, cds_Insert)
            ' Saving happens in a fixed order. History rows are created first and account
            ' transactions saved next. Then each history row is given the outcome_id the form
            ' mapped to its hist_id, and that link is written in a separate update. The link step
            ' runs only when transactions exist.
            If frm6.ShowDialog() = DialogResult.OK Then
                If cds_Insert.CreditorClaimHistory.Count > 0 Then
                    CreditorClaimHistoryBO.Create(cds_Insert, Nothing)
                End If
                If accountDS.AccountTransaction.Count > 0 Then
                    AccountTransactionBO.Update(accountDS)

                    For Each historyRow As CreditorClaimHistoryRow In cds_Insert.CreditorClaimHistory
                        ' History rows without an entry in the form's map keep their existing
                        ' outcome_id.
                        If frm6.GetHistIdWithAccountTransactionId.ContainsKey(historyRow.hist_id) Then
                            historyRow.outcome_id = frm6.GetHistIdWithAccountTransactionId(historyRow.hist_id)
                        End If
                    Next

                    CreditorClaimHistoryBO.UpdateOutcomeIdInHistoryDS(cds_Insert)
                End If

                DoCommand("Refresh")
            End If
        End Sub

        ''' <summary>
        ''' Opens an empty claim form for the given queue and part, with empty Guid and string
        ''' arguments. The grid is refreshed only when the form returns OK.
        ''' </summary>
        Private Sub AddCreditor(ByVal queue As Byte, ByVal part As Byte)
            Dim frm As New CreditorClaimForm(AMAState.ManProcId, queue, part, False, Guid.Empty, Guid.Empty, False,
                                             "", "", "", "", "", "", "")
            If frm.ShowDialog() = DialogResult.OK Then
                DoCommand("Refresh")
            End If
        End Sub

        Private Sub claimProperties()
            If ClaimRow Is Nothing Then
                Exit Sub
            End If

            Dim frm As CreditorClaimForm
            ' Opens the existing claim. The grid is refreshed when the form reports IsRestarting,
            ' not according to its dialog result.
            frm = New CreditorClaimForm(ClaimRow.claim_id, AMAState.ManProcId, False, False, False, Nothing)
            frm.ShowDialog()
            If frm.IsRestarting Then
                DoCommand("Refresh")
            End If
        End Sub

        ''' <summary>
        ''' Deletes the current claim after one or two confirmations. In this method a failed
        ''' permission check is only logged, and the deletion flow continues.
        ''' </summary>
        Private Sub claimDelete()
            Try
                If Common.g_IsEnterprise AndAlso
                   Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup,
                                                              AppCommands.CommonEmployer.Delete) Then
                    Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel)
                    Exit Sub
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            End Try

            Dim msg As String = "Вы действительно хотите удалить выделенное требование из реестра?"
            ' A source claim that is ungrouped and not archived warns that its linked archive
            ' claims are deleted too.
            If ClaimRow.root_id = ClaimRow.claim_id AndAlso ClaimRow.Isclaim_group_idNull AndAlso
               ClaimRow.is_archive = False Then
                msg = msg & vbCrLf & "Также будут удалены связанные архивные требования"
            End If

            ' Source claims in queue 3 or 10, part 1 or 2, also warn that interest claims
            ' calculated on the deleted amount are removed.
            If ClaimRow._queue = 3 OrElse ClaimRow._queue = 10 Then
                If ClaimRow._part = 1 OrElse ClaimRow._part = 2 Then
                    If ClaimRow.root_id = ClaimRow.claim_id AndAlso ClaimRow.is_archive = False Then
                        msg =
                            msg & vbCrLf &
                            "Также будут удалены требования по процентам, начисленным на сумму удаляемых требований"
                    End If
                End If
            End If

            ' Deletion proceeds only with exactly one selected row; with several rows nothing
            ' happens and no message is shown.
            If AMAState.IsSingle AndAlso Alert.YesNo(AMAState.MainForm, msg) Then
                ' Если в выделенных записях реестра есть объединенные треования, то подтвержаем удаление
                ' также и сокредиторам
                If Not ClaimRow.Isclaim_group_idNull() AndAlso
                    CreditorClaimBO.GetCountByClaimGroupIdWithoutCurrent(AMAState.ManProcId, ClaimRow.claim_group_id,
                                                                         ClaimRow.claim_id) > 0 Then

                    ' Declining the co-creditor question cancels the whole deletion, including the
                    ' selected row itself.
                    If Alert.YesNo(AMAState.MainForm,
                                   "Будут удалены записи о требовании для всех сокредиторов. Продолжить удаление?") Then
                        With CreditorClaimBO.GetByClaimGroupIdWithoutCurrent(ClaimRow.claim_group_id, ClaimRow.claim_id)
                            Dim rowsForDelete As New List(Of CreditorClaimRow)
                            rowsForDelete.AddRange(.CreditorClaim)

                            ' The other members of the group are deleted before the selected row.
                            CreditorClaimBO.Delete(rowsForDelete, True)
                        End With
                    Else
                        Exit Sub
                    End If
                End If

                ' With the single-selection requirement above, SelectedRows holds just the current
                ' claim.
                CreditorClaimBO.Delete(AMAState.SelectedRows, True)

                ' An audit record is written only when log saving is on and MaxDebtors is 0.
                If Settings.Instance.ASaveLog AndAlso Launcher.Host.MaxDebtors = 0 Then
                    CreditorRegistry_DeleteClaim()
                End If

                DoCommand("Refresh")
            End If
        End Sub

        ''' <summary>
        ''' Builds the audit entry from the claim row. The action text names the queue in the
        ''' genitive case and appends the part number when one is set. The detail text gives the
        ''' creditor name, the date when present, and the sum. The entry is then saved through a new
        ''' LogsController.
        ''' </summary>
        Private Sub CreditorRegistry_DeleteClaim()
            Dim msg As String = "Удалена запись Требование " &
                                StringUtils.CreditorQueueName2(ClaimRow._queue, ClaimRow._part,
                                                               AMAState.IsBuilderDeptor,
                                                               OBVEVO.Domain.Declension.Padezh.Genitive)
            ' Example: a claim in part 2 gets "2 части" appended to the queue name.
            If ClaimRow.Is_partNull = False Then _
                msg &= ClaimRow._part & " части"

            Dim logMessage As String
            If Not ClaimRow.Isclaim_dateNull Then
                logMessage =
                    $"Требование кредитора {ClaimRow._name}, дата возникновения {ClaimRow.claim_date}, размер: {ClaimRow.claim_sum}"
            Else
                logMessage = $"Требование кредитора {ClaimRow._name}, размер: {ClaimRow.claim_sum}"
            End If

            Dim logsController As New LogsController
            logsController.AddLogsToRow(ClaimRow, msg, logMessage, WorkspaceState.CurrentUser.Id,
                                        AMAState.ManProcId, False, False)
            logsController.SaveLogsToDB(Nothing)
        End Sub

        ''' <summary>
        ''' Copies the current claim. After the permission check, a read-only procedure stops the
        ''' copy with a dialog, while a warning-state procedure only shows a warning and continues.
        ''' </summary>
        Private Sub claimCopy()
            Try
                If Common.g_IsEnterprise AndAlso
                   Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup,
                                                              AppCommands.CommonEmployer.Create) Then
                    Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel)
                    Exit Sub
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            End Try

            Dim status As ItemState = LicenseManager.GetProcedureState(AMAState.ManProcId)
            If status = ItemState.ReadOnlyState Then
                ProcedureReadonlyDialog.ShowProcedureMessageOwned(AMAState.MainForm)
                Exit Sub
            ElseIf status = ItemState.WarningState Then
                Alert.Warning(AMAState.MainForm, Settings.Instance.ProcedureWarningOnlyMessage)
            End If

            If ClaimRow Is Nothing Then
                Exit Sub
            End If

            ' Opens the same form as claimProperties except that the third argument is True. The
            ' grid is refreshed on OK.
            Dim frm As CreditorClaimForm = New CreditorClaimForm(ClaimRow.claim_id, AMAState.ManProcId, True, False, False, Nothing)
            If frm.ShowDialog = DialogResult.OK Then
                DoCommand("Refresh")
            End If
        End Sub

        ''' <summary>
        ''' Moves the selected drafts to a queue and part chosen in SelectQueueForm2. The
        ''' confirmation text is built from the numbers the user picked, before the builder-debtor
        ''' remapping.
        ''' </summary>
        Private Sub claimMoveDraftToOtherQueue()
            Dim frm As SelectQueueForm2 = New SelectQueueForm2(ClaimRow._queue, ClaimRow._part, AMAState.IsBuilderDeptor, False)
            If frm.ShowDialog(AMAState.MainForm) = DialogResult.OK Then
                Dim queue As Byte = frm.ResultQueue
                Dim part As Byte = frm.ResultKind
                Dim _qn As String = String.Empty
                Dim _pn As String = String.Empty
                Dim moveMessage As String = getMoveMessage(queue, part)
                ' For builder debtors, 3 maps to 10 and then 4 maps to 3. The order matters: if
                ' the checks were swapped, a chosen 4 would become 3 and then 10.
                If AMAState.IsBuilderDeptor Then
                    If queue = 3 Then
                        queue = 10
                    End If
                    If queue = 4 Then
                        queue = 3
                    End If
                End If

                If Alert.YesNo(AMAState.MainForm, moveMessage) Then
                    ' The same claimCreditorGroup variable, starting as Guid.Empty, is passed to
                    ' every MoveDraftToOtherQueue call for the selected rows and their
                    ' co-creditors alike.
                    Dim claimCreditorGroup As Guid = Guid.Empty
                    For Each row As CreditorClaimRow In AMAState.SelectedRows
                        CreditorClaimBO.MoveDraftToOtherQueue(row, queue, part, AMAState.ManProcId,
                                                              AMAState.MainForm, claimCreditorGroup)
                        ' After each row is moved, a demand record is created for it if one does
                        ' not already exist.
                        GARTARO.AutomationEFRSB.Controllers.EfrsbDemandController.CreateEfrsbDemandIfNotExist(AMAState.ManProcId, AMAState.DebtorID, row)

                        ' Each grouped row also moves the other members of its group to the same
                        ' queue and part.
                        If Not row.Isclaim_group_idNull() Then
                            With CreditorClaimBO.GetByClaimGroupIdWithoutCurrent(row.claim_group_id, row.claim_id)
                                For Each associRow As CreditorClaimRow In .CreditorClaim
                                    CreditorClaimBO.MoveDraftToOtherQueue(associRow, queue, part, AMAState.ManProcId,
                                                                          AMAState.MainForm, claimCreditorGroup)
                                    GARTARO.AutomationEFRSB.Controllers.EfrsbDemandController.CreateEfrsbDemandIfNotExist(AMAState.ManProcId,
                                                                                      AMAState.DebtorID, associRow)
                                Next
                            End With
                        End If

                    Next
                    DoCommand("Refresh")
                End If
            End If
        End Sub

        ''' <summary>
        ''' Builds the confirmation question for a draft move from the user's queue and part
        ''' numbers. Example: queue 43 with qs 2 gives the base question plus " в третью", "
        ''' очередь", " за реестром" and ", не обеспеченные залогом".
        ''' </summary>
        Private Function getMoveMessage(queue As Byte, qs As Byte) As String
            Dim sb As New StringBuilder
            sb.Append("Вы действительно хотите перенести выделенные требования")

            ' Queues not listed in the Select, such as 10, get only " очередь" without an ordinal
            ' word.
            If queue <> 50 Then
                sb.Append(" ")
                Select Case queue
                    Case 1, 41
                        sb.Append("в первую")
                    Case 2, 42
                        sb.Append("во вторую")

                    Case 3, 4, 43, 44
                        If queue = 3 OrElse queue = 43 Then
                            sb.Append("в третью")
                        End If
                        If queue = 4 OrElse queue = 44 Then
                            sb.Append("в четвёртую")
                        End If

                End Select
                sb.Append(" очередь")
                If 41 <= queue AndAlso queue <= 44 Then
                    sb.Append(" за реестром")
                End If
            Else
                sb.Append(" в очередь предшествующую выплате ликвидационной квоты")
            End If

            ' Part wording is added only for queues other than 1, 2, 41 and 42, and only for parts
            ' 1, 2 and 4.
            If Not {1, 2, 41, 42}.Contains(queue) Then
                Select Case qs
                    Case 1
                        sb.Append(", обеспеченные залогом")
                    Case 2
                        sb.Append(", не обеспеченные залогом")
                    Case 4
                        sb.Append(", штрафные санкции")
                End Select
            End If

            Return sb.ToString()
        End Function

        ''' <summary>
        ''' Merges the selected claims into one co-creditor group. All of them receive the main
        ''' claim's field values, sum, group id and, where already set, claim number and line
        ''' number.
        ''' </summary>
        Private Sub claimSetGroup()
            If Alert.YesNo(AMAState.MainForm, "Вы уверены, что хотите объединить выделенные требования в совместное?") Then
                ' A fresh Guid is kept only when no selected row is already grouped. Otherwise
                ' claimGroupId ends as the last distinct existing group id. Example: rows A in G1
                ' plus B and C ungrouped all end in G1 together with G1's other members. With
                ' groups G1 and G2 selected, everything ends in G2.
                Dim claimGroupId As Guid = Guid.NewGuid()
                Dim selectedRows As List(Of CreditorClaimRow) = AMAState.SelectedRows.Cast(Of CreditorClaimRow)().ToList()
                ' The candidates are copied before the selection is expanded, so only rows the
                ' user actually selected can be chosen as the main claim.
                Dim mainCandidates As New List(Of CreditorClaimRow)
                mainCandidates.AddRange(selectedRows)

                Dim groupIds As List(Of Guid) = selectedRows.Where(Function(r) Not r.Isclaim_group_idNull()) _
                                                            .Select(Function(r) r.claim_group_id) _
                                                            .Distinct().ToList()
                If groupIds.Count > 0 Then
                    ' excludedIds keeps a row from being added twice when it is already selected
                    ' or belongs to more than one collected group.
                    Dim excludedIds As List(Of Guid) = selectedRows.Select(Function(r) r.claim_id).ToList()
                    For Each groupId As Guid In groupIds
                        claimGroupId = groupId
                        Dim groupRow As CreditorClaimRow =
                                selectedRows.FirstOrDefault(Function(r) Not r.Isclaim_group_idNull() AndAlso
                                                                        r.claim_group_id = claimGroupId)
                        Dim groupDS As CreditorRegistryDS =
                                CreditorClaimBO.GetByClaimGroupIdWithoutCurrent(claimGroupId, groupRow.claim_id)
                        If groupDS.CreditorClaim.Count > 0 Then
                            Dim otherRows As List(Of CreditorClaimRow) =
                                    groupDS.CreditorClaim.Where(Function(r) Not excludedIds.Contains(r.claim_id)).ToList()
                            selectedRows.AddRange(otherRows)
                            excludedIds.AddRange(otherRows.Select(Function(r) r.claim_id).ToList())
                        End If
                    Next
                End If

                ' After the expansion, a repeated contact stops the merge, because the same
                ' counterparty would appear twice among the co-creditors.
                If selectedRows.Select(Function(r) r._contact_id).Distinct().Count() < selectedRows.Count Then
                    Alert.Info(AMAState.MainForm, "Нельзя добавить контрагента, уже являющегося сокредитором требования!")
                    Exit Sub
                End If

                Dim mainClaim As CreditorClaimRow = Nothing
                Dim frm As New MainClaimSelectionForm(mainCandidates, AMAState.ManProcId, False)
                If frm.ShowDialog() = DialogResult.OK Then
                    mainClaim = frm.SelectedClaim
                End If
                ' Cancelling the main-claim dialog, or closing it without a choice, aborts before
                ' anything is written.
                If mainClaim Is Nothing Then
                    Alert.Info(AMAState.MainForm, "Не выбрано основное требование для объединения")
                    Exit Sub
                End If

                Dim updateDS As New CreditorRegistryDS
                For Each row As CreditorClaimRow In selectedRows
                    ' ImportRow copies the row into updateDS. The edits below therefore apply to
                    ' that copy, which is then saved row by row through CreditorClaimBO.Update.
                    updateDS.CreditorClaim.ImportRow(row)
                    Dim groupedRow As CreditorClaimRow =
                            updateDS.CreditorClaim.Rows.Cast(Of CreditorClaimRow)() _
                                    .FirstOrDefault(Function(r) r.claim_id = row.claim_id)
                    CreditorClaimBO.CloneFieldValue(mainClaim, groupedRow)
                    groupedRow.claim_group_id = claimGroupId
                    groupedRow.claim_sum = mainClaim.claim_sum
                    ' claim_no and number_line are overwritten only on rows where they are already
                    ' non-null; null values stay null.
                    If Not groupedRow.Isclaim_noNull() Then
                        groupedRow.claim_no = mainClaim.claim_no
                    End If
                    If Not groupedRow.Isnumber_lineNull() Then
                        groupedRow.number_line = mainClaim.number_line
                    End If
                    CreditorClaimBO.Update(groupedRow, groupedRow, False, updateDS, Nothing, True)
                Next
                DoCommand("Refresh")
            End If
        End Sub

        ''' <summary>
        ''' Moves the current source claim to the first queue. The confirmation lists the extra
        ''' records that move with it, and pledge obligations are mentioned only for a queue 3 or
        ''' 10, part 1 claim that actually has pawn rows.
        ''' </summary>
        Private Sub claimMoveFirstQueue()
            Dim msg As String = "Вы действительно хотите перенести выделенное требование в первую очередь?"
            msg = msg & vbCrLf & "Также будут перенесены:" & vbCrLf & "- связанные архивные требования"
            If ClaimRow.Isclaim_group_idNull = False Then
                msg = msg & vbCrLf & "- связанные записи сокредиторов"
            End If
            If ClaimRow._queue = 3 OrElse ClaimRow._queue = 10 Then
                If ClaimRow._part = 1 Then
                    Dim mortage As New CreditorRegistryDS
                    CreditorClaimPawnBO.GetListByClaimID(ClaimRow.claim_id, mortage, Nothing)
                    If mortage.CreditorClaimPawn.Count > 0 Then
                        msg = msg & vbCrLf & "- залоговые обязательства, связанные с требованием."
                    End If
                End If
            End If
            If Alert.YesNo(AMAState.MainForm, msg) Then
                ' The current row is moved and gets its demand record before any co-creditor rows
                ' are processed.
                CreditorClaimBO.MoveToFirstQueue(ClaimRow)
                GARTARO.AutomationEFRSB.Controllers.EfrsbDemandController.CreateEfrsbDemandIfNotExist(AMAState.ManProcId, AMAState.DebtorID, ClaimRow)
                ' The MoveCreditorClaimToAnotherQueueWithoutDocument statistic is sent once per move, regardless of how many co-creditor
                ' rows follow.
                CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.MoveCreditorClaimToAnotherQueueWithoutDocument, Nothing)
                ' Co-creditor rows are moved without a separate confirmation; the first message
                ' already names them.
                If ClaimRow.Isclaim_group_idNull = False Then
                    With CreditorClaimBO.GetByClaimGroupIdWithoutCurrent(ClaimRow.claim_group_id, ClaimRow.claim_id)
                        For Each associRow As CreditorClaimRow In .CreditorClaim
                            CreditorClaimBO.MoveToFirstQueue(associRow)
                            GARTARO.AutomationEFRSB.Controllers.EfrsbDemandController.CreateEfrsbDemandIfNotExist(AMAState.ManProcId, AMAState.DebtorID,
                                                                              associRow)
                        Next
                    End With
                End If
                DoCommand("Refresh")
            End If
        End Sub

        ''' <summary>
        ''' Same flow as claimMoveFirstQueue, calling MoveToSecondQueue and using the second-queue
        ''' wording.
        ''' </summary>
        Private Sub claimMoveSecondQueue()
            Dim msg As String = "Вы действительно хотите перенести выделенное требование во вторую очередь?"
            msg = msg & vbCrLf & "Также будут перенесены:" & vbCrLf & "- связанные архивные требования"
            If ClaimRow.Isclaim_group_idNull = False Then
                msg = msg & vbCrLf & "- связанные записи сокредиторов"
            End If
            If ClaimRow._queue = 3 OrElse ClaimRow._queue = 10 Then
                If ClaimRow._part = 1 Then
                    Dim mortage As New CreditorRegistryDS
                    CreditorClaimPawnBO.GetListByClaimID(ClaimRow.claim_id, mortage, Nothing)
                    If mortage.CreditorClaimPawn.Count > 0 Then
                        msg = msg & vbCrLf & "- залоговые обязательства, связанные с требованием."
                    End If
                End If
            End If
            If Alert.YesNo(AMAState.MainForm, msg) Then
                CreditorClaimBO.MoveToSecondQueue(ClaimRow)
                GARTARO.AutomationEFRSB.Controllers.EfrsbDemandController.CreateEfrsbDemandIfNotExist(AMAState.ManProcId, AMAState.DebtorID, ClaimRow)
                CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.MoveCreditorClaimToAnotherQueueWithoutDocument, Nothing)
                If ClaimRow.Isclaim_group_idNull = False Then
                    With CreditorClaimBO.GetByClaimGroupIdWithoutCurrent(ClaimRow.claim_group_id, ClaimRow.claim_id)
                        For Each associRow As CreditorClaimRow In .CreditorClaim
                            CreditorClaimBO.MoveToSecondQueue(associRow)
                            GARTARO.AutomationEFRSB.Controllers.EfrsbDemandController.CreateEfrsbDemandIfNotExist(AMAState.ManProcId, AMAState.DebtorID,
                                                                              associRow)
                        Next
                    End With
                End If
                DoCommand("Refresh")
            End If
        End Sub

        Private Sub claimMoveOtherQueue30()
            ' IIf returns an Object, so CByte turns the chosen 10 or 3 into the Byte the overload
            ' expects.
            claimMoveOtherQueueWithReasons(CByte(IIf(AMAState.IsBuilderDeptor, 10, 3)))
        End Sub

        ''' <summary>
        ''' The builder fourth queue is stored as queue 3, matching the remapping used for drafts.
        ''' </summary>
        Private Sub claimMoveOtherQueueWithReasons20()
            claimMoveOtherQueueWithReasons(3)
        End Sub

        ''' <summary>
        ''' Moves the current claim to the given queue with a part picked in QueuePartForm, without
        ''' a reason document. Unlike the parameterless overload, an exception from the permission
        ''' check is not caught here and reaches DoCommand's error box.
        ''' </summary>
        Private Sub claimMoveOtherQueueWithReasons(ByVal queue As Byte)
            If Common.g_IsEnterprise AndAlso
               PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Update) = False Then
                Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel)
                Exit Sub
            End If

            'перенос
            If True = CreditorClaimBO.IsNullNumberLine(ClaimRow, AMAState.ManProcId) Then
                ' A claim whose creditor has no registry number cannot be moved; the creditor's
                ' name is shown and the method exits without refreshing.
                Alert.Info(AMAState.MainForm,
                           $"Перенос невозможен, потому что у кредитора ""{ContactBO.GetContactName(ClaimRow._contact_id, True, True)}"" не указан номер по реестру")
                Exit Sub
            End If
            ' The move is allowed only while the claim sum exceeds what has been paid up to now.
            ' Example: a sum of 1000 with 1000 paid shows the fully-repaid message, while 400 paid
            ' lets the move go on.
            Dim sumPaid As Decimal = CreditorClaimHistoryBO.GetSumPaid(ClaimRow.claim_id, Date.Now, ClaimRow.root_id, True)

            Dim sumClaim As Decimal = ClaimRow.claim_sum
            If sumClaim > sumPaid Then
                ' queue2 is display text only. It is "4" only for a builder debtor targeting queue
                ' 3, and otherwise "3", even when the real target is 10.
                Dim queue2 As String = "3"
                If AMAState.IsBuilderDeptor AndAlso queue = 3 Then
                    queue2 = "4"
                End If

                ' The form receives the claim's current part and whether the target queue differs
                ' from the current one.
                Dim frm As New QueuePartForm(ClaimRow._part, queue <> ClaimRow._queue)

                If frm.ShowDialog() = DialogResult.OK Then
                    Dim account_recording_id As Long = 0
                    Dim child_registry_number As Long = 0
                    Dim child_claim_id0 As Guid = Guid.Empty

                    ' enus becomes True when any move call reports success and controls the final
                    ' summary message.
                    Dim enus As Boolean = False
                    Dim nm3 As String = ""
                    ' Parts other than 1, 2 and 4 leave the part wording empty in the summary.
                    Select Case frm.SelectedPart
                        Case 1
                            nm3 = "обеспеченное залогом"
                        Case 2
                            nm3 = "не обеспеченное залогом"
                        Case 4
                            nm3 = "штрафные санкции"
                    End Select

                    ' The co-creditor question is prepared here but asked only after the current
                    ' row has already been moved.
                    Dim sndc2 As String = "Вы действительно хотите перенести выделенное требование в " & queue2 & "-ю очередь?"
                    sndc2 =
                        sndc2 & vbCrLf & "Также будут перенесены:" & vbCrLf & "- связанные архивные требования"
                    If ClaimRow.Isclaim_group_idNull = False Then
                        sndc2 = sndc2 & vbCrLf & "- связанные записи сокредиторов"
                    End If

                    If ClaimRow._queue = 3 OrElse ClaimRow._queue = 10 Then
                        If ClaimRow._part = 1 Then
                            ' The pledge warning appears only when the claim leaves its pledged
                            ' part. Staying in queue 3 or 10 with part 1 skips it. Example: queue
                            ' 3, part 1 moved to part 2 with pawn rows asks first, and declining
                            ' exits before any change and without a refresh.
                            If Not ((queue = 3 OrElse queue = 10) AndAlso frm.SelectedPart = 1) Then
                                Dim mortage As New CreditorRegistryDS
                                CreditorClaimPawnBO.GetListByClaimID(ClaimRow.claim_id, mortage, Nothing)
                                If mortage.CreditorClaimPawn.Count > 0 Then
                                    If Not Alert.YesNo(AMAState.MainForm,
                                                       "Будут удалены залоговые обязательства, связанные с требованием. Вы действительно хотите перенести требование в другую очередь?") Then
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' The same account_recording_id, child_registry_number and child_claim_id0
                    ' variables are passed to every MoveClaimToOtherPart call, including those for
                    ' co-creditors.
                    enus =
                        CreditorClaimBO.MoveClaimToOtherPart(ClaimRow, AMAState.ManProcId, queue, frm.SelectedPart, account_recording_id,
                                                             child_registry_number,
                                                             child_claim_id0)
                    GARTARO.AutomationEFRSB.Controllers.EfrsbDemandController.CreateEfrsbDemandIfNotExist(AMAState.ManProcId, AMAState.DebtorID, ClaimRow)
                    CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.MoveCreditorClaimToAnotherQueueWithoutDocument, Nothing)
                    If ClaimRow.Isclaim_group_idNull = False Then
                        With CreditorClaimBO.GetByClaimGroupIdWithoutCurrent(ClaimRow.claim_group_id, ClaimRow.claim_id)
                            ' Declining here leaves the co-creditor rows where they are, although
                            ' the current row has already moved.
                            If Alert.YesNo(AMAState.MainForm, sndc2) Then
                                For Each associRow As CreditorClaimRow In .CreditorClaim
                                    If CreditorClaimBO.MoveClaimToOtherPart(associRow, AMAState.ManProcId, queue,
                                                                            frm.SelectedPart,
                                                                            account_recording_id,
                                                                            child_registry_number, child_claim_id0) Then _
                                        enus = True
                                    GARTARO.AutomationEFRSB.Controllers.EfrsbDemandController.CreateEfrsbDemandIfNotExist(AMAState.ManProcId,
                                                                                      AMAState.DebtorID, associRow)
                                Next
                            End If
                        End With
                    End If

                    If enus Then
                        ' This summary reports the full claim_sum, not the unpaid remainder.
                        Alert.Info(AMAState.MainForm,
                                   $"Создано требование на сумму {sumClaim} руб. в {queue2}-й очереди, {nm3}")
                    End If
                End If
            Else
                Alert.Info(AMAState.MainForm, "Перенос невозможен, потому что требование полностью погашено")
            End If

            ' Refresh runs after a cancelled dialog and after the fully-repaid message, but not
            ' after the early exits above.
            DoCommand("Refresh")
        End Sub

        ''' <summary>
        ''' Moves the current claim to a queue and part chosen by the user, with a reason and date
        ''' from MoveClaimToQueueForm. In this overload an exception from the permission check is
        ''' ignored and the move continues.
        ''' </summary>
        Private Sub claimMoveOtherQueueWithReasons()
            If Common.g_IsEnterprise Then
                Try
                    If PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup,
                                                              AppCommands.CommonEmployer.Update) = False Then
                        Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel)
                        Exit Sub
                    End If
                Catch ex As Exception

                End Try
            End If
            'перенос
            If True = CreditorClaimBO.IsNullNumberLine(ClaimRow, AMAState.ManProcId) Then
                Alert.Info(AMAState.MainForm,
                           $"Перенос невозможен, потому что у кредитора ""{ContactBO.GetContactName(ClaimRow._contact_id, True, True)}"" не указан номер по реестру")
                Exit Sub
            End If
            Dim sumPaid As Decimal = CreditorClaimHistoryBO.GetSumPaid(ClaimRow.claim_id, Date.Now, ClaimRow.root_id, True)

            Dim sumClaim As Decimal = ClaimRow.claim_sum
            If sumClaim > sumPaid Then
                Dim frm As New SelectQueueForm2(ClaimRow._queue, ClaimRow._part, AMAState.IsBuilderDeptor, False)

                If frm.ShowDialog(AMAState.MainForm) = DialogResult.OK Then
                    Dim queue As Byte = frm.ResultQueue
                    Dim part As Byte = frm.ResultKind
                    Dim _QueueName As String = String.Empty
                    Dim _PartName As String = String.Empty
                    ' The display names are computed from the user's numbering, before the
                    ' builder-debtor remapping below.
                    CorrectNamePadez(queue, part, _QueueName, _PartName)

                    If AMAState.IsBuilderDeptor Then
                        If queue = 3 Then
                            queue = 10
                        End If
                        If queue = 4 Then
                            queue = 3
                        End If
                    End If

                    ' A legal-basis text is prefilled only when a claim moves from part 1 of queue
                    ' 3 or 10 to part 2 or 4 of queue 3 or 10, compared after remapping. Example:
                    ' queue 10, part 1 moved to the builder's queue 3 (chosen as 4), part 2 gets
                    ' the text.
                    Dim sndc As String = String.Empty
                    If ClaimRow._queue = 3 OrElse ClaimRow._queue = 10 Then
                        If queue = 3 OrElse queue = 10 Then
                            If part = 2 OrElse part = 4 Then
                                If ClaimRow._part = 1 Then
                                    sndc = "на основании абз. 4 п.2.1. ст. 138 ФЗ ""О несостоятельности (банкротстве)"""
                                End If
                            End If
                        End If
                    End If
                    Dim frm0 As New MoveClaimToQueueForm(queue, part, AMAState.IsBuilderDeptor, sndc)
                    If frm0.ShowDialog = DialogResult.OK Then
                        Dim account_recording_id As Long = 0
                        Dim child_registry_number As Long = 0
                        Dim child_claim_id0 As Guid = Guid.Empty


                        ' The current claim is moved with the user id, reason and inclusion date.
                        ' Its result starts enus, and any successful co-creditor move also sets
                        ' it.
                        Dim enus As Boolean =
                                CreditorClaimBO.MoveClaimToOtherQueueWithReason(ClaimRow, AMAState.ManProcId,
                                                                                WorkspaceState.CurrentUser.Id,
                                                                                frm0.MoveReason, frm0.IncludeDateReason, queue,
                                                                                part, account_recording_id,
                                                                                child_registry_number, child_claim_id0)
                        ' This path records the MoveCreditorClaimToAnotherQueue statistic, unlike
                        ' the without-document statistic sent by the other moves.
                        CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.MoveCreditorClaimToAnotherQueue, Nothing)
                        If ClaimRow.Isclaim_group_idNull = False Then
                            With CreditorClaimBO.GetByClaimGroupIdWithoutCurrent(ClaimRow.claim_group_id,
                                                                                 ClaimRow.claim_id)
                                ' Co-creditor rows move only if the user agrees, after the current
                                ' row has already been moved.
                                If Alert.YesNo(AMAState.MainForm,
                                               "Это требование относится к нескольким кредиторам. Перенести связанные с ним записи?") Then
                                    For Each associRow As CreditorClaimRow In .CreditorClaim
                                        If CreditorClaimBO.MoveClaimToOtherQueueWithReason(associRow, AMAState.ManProcId,
                                                                                           WorkspaceState.CurrentUser.Id,
                                                                                           frm0.MoveReason,
                                                                                           frm0.IncludeDateReason, queue,
                                                                                           part,
                                                                                           account_recording_id,
                                                                                           child_registry_number,
                                                                                           child_claim_id0) _
                                            Then enus = True
                                    Next
                                End If
                            End With
                        End If

                        If enus Then
                            Dim nm1_ As String = String.Empty
                            ' This summary reports the unpaid remainder. Example: a sum of 1000
                            ' with 400 paid reports 600.
                            Dim mg3 As String = StringUtils.FormatCurrency(sumClaim - sumPaid)
                            ' Queue 50 uses its own wording in place of an ordinal queue name.
                            If queue <> 50 Then
                                nm1_ = String.Format("Создано требование на сумму {0} руб. {1} очереди{2}", mg3, _QueueName,
                                                     _PartName)
                            Else
                                nm1_ =
                                    $"Создано требование на сумму {mg3} руб. в очереди предшествующей выплате ликвидационной квоты{_PartName}"
                            End If
                            Alert.Info(AMAState.MainForm, nm1_)
                        End If
                    End If
                End If
            Else
                Alert.Info(AMAState.MainForm, "Перенос невозможен, потому что требование полностью погашено")
            End If

            DoCommand("Refresh")
        End Sub

        ''' <summary>
        ''' Fills the queue phrase (qs_) and a suffix (jum) through ByRef. With FemInv False, as
        ''' every call here uses, the endings fit phrases like "в третьей очереди". Example: queue
        ''' 43 with part 1 gives "в третьей" and " за реестром, обеспеченные залогом".
        ''' </summary>
        Private Sub CorrectNamePadez(queue As Byte, part As Byte, ByRef qs_ As String, ByRef jum As String,
                                     Optional FemInv As Boolean = False)
            ' For queues 41–44 the suffix is assigned rather than appended, so any text the caller
            ' passed in jum is replaced.
            If 41 <= queue AndAlso queue <= 44 Then
                jum = " за реестром"
            End If

            Select Case queue
                Case 1, 41
                    qs_ = $"в перв{IIf(FemInv, "ую", "ой")}"
                Case 2, 42
                    qs_ = $"во втор{IIf(FemInv, "ую", "ой")}"

                ' Queue 50 and other unlisted queues leave qs_ unchanged. Part wording is added
                ' only for queues 3, 4, 43, 44 and 50; queue 1 with part 1 gets no part suffix.
                Case 3, 4, 43, 44, 50
                    If queue = 3 OrElse queue = 43 Then
                        qs_ = $"в треть{IIf(FemInv, "ю", "ей")}"
                    End If
                    If queue = 4 OrElse queue = 44 Then
                        qs_ = $"в четвёрт{IIf(FemInv, "ую", "ой")}"
                    End If

                    If part = 1 Then
                        jum = jum & ", обеспеченные залогом"
                    End If

                    If part = 2 Then
                        jum = jum & ", не обеспеченные залогом"
                    End If

                    If part = 4 Then
                        jum = jum & ", штрафные санкции"
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Records the visibility each tracked column had when grid settings were loaded; other
        ''' column names are ignored.
        ''' </summary>
        Protected Overrides Sub OnGridSettingsColumnLoaded(columnName As String, visible As Boolean)
            Select Case columnName
                Case "_inn"
                    innColumnShown = visible
                Case "_ogrn"
                    ogrnColumnShown = visible
                Case "_bank_details"
                    bankDetailsColumnShown = visible
            End Select
        End Sub

        ''' <summary>
        ''' The loaded flags are not updated here, so a column that was hidden at load is reported
        ''' again on each later save where it is visible.
        ''' </summary>
        Protected Overrides Sub OnGridSettingsColumnSaved(columnName As String, visible As Boolean)
            Select Case columnName
                Case "_inn"
                    ' Usage is reported only when a column that was hidden at load is saved as
                    ' visible. All three columns report FormGridDebtorAdditionalInfoChecked.
                    If Not innColumnShown AndAlso visible Then
                        CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.FormGridDebtorAdditionalInfoChecked, Nothing)
                    End If
                Case "_ogrn"
                    If Not ogrnColumnShown AndAlso visible Then
                        CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.FormGridDebtorAdditionalInfoChecked, Nothing)
                    End If
                Case "_bank_details"
                    If Not bankDetailsColumnShown AndAlso visible Then
                        CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.FormGridDebtorAdditionalInfoChecked, Nothing)
                    End If
            End Select
        End Sub

    End Class
End Namespace
