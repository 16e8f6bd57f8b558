' Handles the creditor-claim registry screen for the selected procedure by turning command names
' from its toolbar and popup menus into enablement checks and actions. DoCommand first asks
' EnabledCommand, then runs the matching action under a wait cursor, and any exception is shown in
' an error box. Most actions share one shape: a permission check that applies only in the ProPlus
' edition, a modal form or confirmation, and a refresh through DoCommand("Refresh") when the form
' returns OK. The current selection, procedure id and main form come from AMAState. Deletion also
' removes linked account transactions, resets teams that no longer have claims and writes log
' entries.
Imports System.Text
Imports GARTARO.Common
Imports GARTARO.Common.CS
Imports GARTARO.Data
Imports GARTARO.Data.CS
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Common
Imports Common = OBVEVO.Common
Imports OBVEVO.Data.CreditorRegistryDS
Imports OBVEVO.UIBase
Imports OBVEVO.Domain
Imports OBVEVO.Domain.Declension
Imports GARTARO.Data.CS.ItemListCreditorClaim.BO
Imports GARTARO.UserPermission

Namespace ManagerProcedureForms
Public Class CreditorClaimController
  Inherits CreditorClaims.RegistryController

  ''' <summary>
  ''' Grid state whose DataSource is read by RefreshGrid; nothing in this class assigns it.
  ''' </summary>
  Public ClaimGrid As CreditorClaimViewState = Nothing

#Region "Поля, свойства, конструкторы"
  ''' <summary>
  ''' Holds the most recently constructed controller, since both the constructor and Create
  ''' overwrite it; RegistryClaimCurControllerInstance reads it and can also replace it.
  ''' </summary>
  Private Shared _instance As CreditorClaimController = Nothing
  Public Sub New(ByVal view As IView)
    MyBase.New(view)
    _instance = Me
  End Sub

  ''' <summary>
  ''' Nothing when there is no current row or when the current row is not a creditor claim row.
  ''' </summary>
  Private ReadOnly Property ClaimRow() As OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow
    Get
      Return TryCast(AMAState.CurrentRow, CreditorClaimRow)
    End Get
  End Property

  Public Shared Property RegistryClaimCurControllerInstance() As CreditorClaimController
    Get
      Return _instance
    End Get
    Set(ByVal value As CreditorClaimController)
      _instance = value
    End Set
  End Property
#End Region

#Region "Методы"
  Public Shared Sub Create(ByVal view As IView)
    _instance = New CreditorClaimController(view)
  End Sub

  Public Overrides Sub DoCommand(ByVal command As String, ByVal parameter As Object)
    MyBase.DoCommand(command, parameter)
  End Sub

  ''' <summary>
  ''' Every command starts from "a procedure is selected". Insert commands need nothing more, while
  ''' property and clone commands need exactly one selected row. The move commands are also disabled
  ''' when the claim already sits in the target queue, so MoveClaimToThirdQueue is off for a claim
  ''' whose _queue is 13. AndAlso makes sure ClaimRow is only read after IsSingle is true. Commands
  ''' not listed here, including NewClaim1–NewClaim5, Refresh and DClick, are decided by the base
  ''' class.
  ''' </summary>
  Public Overrides Function EnabledCommand(ByVal command As String) As Boolean
    Dim enabled As Boolean = AMAState.IsProcedureSelected
    Select Case command
      Case "NewClaimMenu", "BInsert"
      Case "ClaimProps", "BEnter"
        enabled = enabled AndAlso AMAState.IsSingle
      Case "DelClaim", "BDelete"
        enabled = enabled AndAlso AMAState.IsHasSelection
      Case "CloneClaim"
        enabled = enabled AndAlso AMAState.IsSingle
      Case "MoveClaimToFirstQueue"
        enabled = enabled AndAlso AMAState.IsSingle AndAlso ClaimRow._queue <> 11
      Case "MoveClaimToSecondQueue"
        enabled = enabled AndAlso AMAState.IsSingle AndAlso ClaimRow._queue <> 12
      Case "MoveClaimToThirdQueue"
        enabled = enabled AndAlso AMAState.IsSingle AndAlso ClaimRow._queue <> 13
      Case "MoveClaimToFourthQueue"
        enabled = enabled AndAlso AMAState.IsSingle AndAlso ClaimRow._queue <> 14
      Case "MoveClaimToFifthQueue"
        enabled = enabled AndAlso AMAState.IsSingle AndAlso ClaimRow._queue <> 15
      Case Else
        Return MyBase.EnabledCommand(command)
    End Select
    Return enabled
  End Function

  ''' <summary>
  ''' Actions run only when EnabledCommand allows them, and internal refreshes pass through the same
  ''' check. The Finally block puts the cursor back even when an action throws, and the Catch
  ''' swallows the exception after showing it, so callers never see a failure.
  ''' </summary>
  Public Overrides Sub DoCommand(ByVal command As String)
    If EnabledCommand(command) Then
      GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
      Try
        Select Case command
          Case "NewClaimMenu"
            KommersantMessageAdd()
          Case "NewClaim1", "BInsert"
            NewClaimInner(11)
          Case "NewClaim2"
            NewClaimInner(12)
          Case "NewClaim3"
            NewClaimInner(13)
          Case "NewClaim4"
            NewClaimInner(14)
          Case "NewClaim5"
            NewClaimInner(15)
          Case "ClaimProps", "DClick", "BEnter"
            ClaimProps()
          Case "Refresh"
            RefreshGrid()
          Case "DelClaim", "BDelete"
            DelClaim()
          Case "CloneClaim"
            CloneClaim()
          Case "MoveClaimToFirstQueue"
            MoveClaimToQueue(11)
          Case "MoveClaimToSecondQueue"
            MoveClaimToQueue(12)
          Case "MoveClaimToThirdQueue"
            MoveClaimToQueue(13)
          Case "MoveClaimToFourthQueue"
            MoveClaimToQueue(14)
          Case "MoveClaimToFifthQueue"
            MoveClaimToQueue(15)
          Case Else
            ' Distribution commands are matched by name, and BuildPrefixedCode turns the name into
            ' a queue code. A name ending in "3" gives "13" and byte 13. A name whose last
            ' character is not a digit makes Convert.ToByte throw, and the Catch below reports the
            ' error.
            If (ClaimMenuCommands.DistributeClaimNames.Any(Function(name As String) name = command)) Then
              DistributeClaims(Convert.ToByte(BuildPrefixedCode(command)))
            Else
              MyBase.DoCommand(command)
            End If
        End Select
      Catch ex As Exception
        Alert.ShowErrorBox(ex, Nothing)
      Finally
        GAppContext.Instance.MainForm.Cursor = Cursors.Default
      End Try
    End If
  End Sub

  ''' <summary>
  ''' Loads the claims of the given queue for the current procedure and lets CreditorClaimBO compute
  ''' the per-claim info used by the distribution form. The form receives the empty datasets ad and
  ''' hd, and after OK whatever they hold is saved. History rows are saved first and transactions
  ''' next, and then each history row gets its outcome_id from the form's history-to-transaction map
  ''' before the ids are written again. Cancelling saves nothing.
  ''' </summary>
  Public Sub DistributeClaims(ByVal queue As Byte)
    If Common.g_IsProPlus AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
      Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
      Return
    End If
    Dim cd As New CreditorRegistryDS()
    CreditorClaimBO.GetList(AMAState.ManProcId, queue, 0, cd, False, Nothing)
    Dim saldo As Decimal
    Dim createClaimInfo2 As List(Of ClaimInfo) = CreditorClaimBO.CalculateForDistributeClaim(cd, saldo)
    Dim ad As New AccountDS()
    Dim hd As New CreditorRegistryDS()
    Dim fm As New AmountDistributionForm(createClaimInfo2, saldo, AMAState.IsBuilderDeptor, queue, 0, ad, hd, AMAState.ManProcId)
    If fm.ShowDialog() = Windows.Forms.DialogResult.OK Then
      If hd.CreditorClaimHistory.Count > 0 Then
        OBVEVO.Data.BO.CreditorClaimHistoryBO.Create(hd, Nothing)
      End If
      If ad.AccountTransaction.Count > 0 Then
        BO.AccountTransactionBO.Update(ad)
        For Each claimHistory As CreditorRegistryDS.CreditorClaimHistoryRow In hd.CreditorClaimHistory
          If fm.GetHistIdWithAccountTransactionId.ContainsKey(claimHistory.hist_id) Then
            claimHistory.outcome_id = fm.GetHistIdWithAccountTransactionId(claimHistory.hist_id)
          End If
        Next
        OBVEVO.Data.BO.CreditorClaimHistoryBO.UpdateOutcomeIdInHistoryDS(hd)
      End If
      DoCommand("Refresh")
    End If
    fm.Dispose()
  End Sub

  ''' <summary>
  ''' Opens ClaimQueueForm2 modelessly with the main form as owner, so this method does not wait for
  ''' it and triggers no refresh itself.
  ''' </summary>
  Private Sub KommersantMessageAdd()
    If Common.g_IsProPlus AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
      Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
      Return
    End If
    Dim addForm As New ClaimQueueForm2(AMAState.ManProcId, AMAState.IsPhysicalDeptor)
    addForm.Show(AMAState.MainForm)
  End Sub

  ''' <summary>
  ''' Prefixes "1" to the final character of the command name, for example "…5" becomes "15", which
  ''' matches the queue codes 11–15 used elsewhere in this class.
  ''' </summary>
  Public Function BuildPrefixedCode(ByVal commandName As String) As String
    Return "1" & commandName.Last()
  End Function

  ''' <summary>
  ''' Leaves the actual reload to the base class's "Refresh" command.
  ''' </summary>
  Private Sub RefreshGrid()
    Dim dataSource As Object = ClaimGrid.DataSource
    MyBase.DoCommand("Refresh")
  End Sub

  Public Overrides ReadOnly Property ToolbarActions() As OBVEVO.UIBase.Action()
    Get
      Return New OBVEVO.UIBase.Action() {Actions2.NewClaimMenu(TypeDeptor), Actions2.MassRepayment, Actions2.PrintRegistry, Actions2.CloneClaim, Actions2.DeleteClaim, CreateOtherMenu()}
    End Get
  End Property

  Public Overrides ReadOnly Property PopupActions() As OBVEVO.UIBase.Action()
    Get
      ' Both the distribution action and the move-to-queue menu are built for the procedure type
      ' reported by IsPhysicalProcedure.
      Return New OBVEVO.UIBase.Action() {Actions2.ClaimProperties, Actions2.CloneClaim, Actions2.PrintRegistry, Actions2.DeleteClaim, Actions2.DistributeMoney(IsPhysicalProcedure()), Actions2.MoveToOtherQueueMenu(IsPhysicalProcedure())
                         }
    End Get
  End Property

#Region "Строки детализации"

#Region "Требование"
  ''' <summary>
  ''' Opens the selected claim for editing; the number line is passed as text and stays empty when
  ''' the column is null. This form is given False as its third argument, while CloneClaim passes
  ''' True.
  ''' </summary>
  Private Sub ClaimProps()
    If Me.ClaimRow Is Nothing Then
      Return
    End If
    Dim numberLine As String = String.Empty
    If Not ClaimRow.Isnumber_lineNull Then
      numberLine = ClaimRow.number_line.ToString
    End If
    Dim fm As New ClaimEditForm(ClaimRow.claim_id, AMAState.ManProcId, False, numberLine, False, Guid.Empty)
    If fm.ShowDialog = DialogResult.OK Then
      DoCommand("Refresh")
    End If
  End Sub

#End Region

#Region "Общие методы"
  ''' <summary>
  ''' Opens an empty claim form preset to the given queue code (11–15, taken from the
  ''' NewClaim1–NewClaim5 commands) and refreshes only when the user confirms.
  ''' </summary>
  Private Sub NewClaimInner(ByVal queue As Byte)
    If Common.g_IsProPlus AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
      Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
      Return
    End If
    Dim fm As New ClaimEditForm(AMAState.ManProcId, queue, Guid.Empty, "")
    If fm.ShowDialog = DialogResult.OK Then
      DoCommand("Refresh")
    End If
  End Sub

  ''' <summary>
  ''' Walks the selected rows and collects three things. The first is the transactions referenced
  ''' directly by claims. The second is the repayment transactions found through claim history. The
  ''' third is the distinct teams of the claims. The Russian texts switch between singular and
  ''' plural endings from isSingleClaim alone. When nothing is linked, a plain yes/no confirmation
  ''' deletes the claims. Otherwise a two-button dialog chooses between deleting only the claims
  ''' (Button1) and deleting the linked expenses too (Button2). Any other way of closing the dialog
  ''' deletes nothing.
  ''' </summary>
  Private Sub DelClaim()
    If Common.g_IsProPlus AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Delete) Then
      Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
      Return
    End If
    Dim isSingleClaim As Boolean = AMAState.SelectedRows.Count = 1
    Dim listIdAccountTransactionForDelete As New List(Of Guid)
    Dim listIdAccountTransactionExists As New List(Of Guid)
    Dim listTeamId As New List(Of Guid)


    Dim claimTxt As String = String.Format("требовани{0}", IIf(isSingleClaim, "е", "я"))
    Dim titileTxt As String = String.Format("Удаление текущ{0} требовани{1}", IIf(isSingleClaim, "его", "их"), IIf(isSingleClaim, "я", "й"))
    Dim btnDeleteClaimOnlyTxt As String = String.Format("Удалить только {0}", claimTxt)
    Dim btnDeleteAllTxt As String = String.Format("Удалить {0} и связанные с ним{1} расходы", claimTxt, IIf(isSingleClaim, "", "и"))

    Dim strAccounts = New StringBuilder()
    Dim strDeals = New StringBuilder()
    ' History for the whole procedure is loaded once and then searched per claim instead of being
    ' queried inside the loop.
    Dim HistoryDs As CreditorRegistryDS = OBVEVO.Data.BO.CreditorClaimHistoryBO.GetAllByManProcId(AMAState.ManProcId, Nothing)
    For Each row As DataRow In AMAState.SelectedRows
      Dim currentRow = row
      Dim curClaimId As Guid = DirectCast(currentRow("claim_id"), Guid)


      Dim claimHistory As CreditorRegistryDS.CreditorClaimHistoryRow

      If Not currentRow.IsNull("transaction_id") Then
        listIdAccountTransactionForDelete.Add(DirectCast(currentRow("transaction_id"), Guid))
        If strAccounts.Length > 0 Then
          strAccounts.Append(", ")
        End If

        ' Amounts are shown as absolute values, so a claim_sum of -1500 is listed as 1500.
        strAccounts.AppendFormat("{0} руб. от {1}", Util.FormatCurrency(Math.Abs(CType(currentRow("claim_sum"), Double))), CDate(currentRow("claim_date")).ToShortDateString)
      End If

      If Not currentRow.IsNull("man_proc_team_id") Then
        Dim listId As Guid = CType(currentRow("man_proc_team_id"), Guid)
        If listTeamId.IndexOf(listId) = -1 Then
          listTeamId.Add(listId)
        End If
      End If

      ' Only the first history row of the claim that has an outcome_id is taken, so each claim
      ' contributes at most one repayment transaction.
      claimHistory = HistoryDs.CreditorClaimHistory.FirstOrDefault(Function(x) x.claim_id = curClaimId AndAlso Not x.Isoutcome_idNull)

      If claimHistory IsNot Nothing AndAlso Not claimHistory.Isoutcome_idNull Then
        listIdAccountTransactionExists.Add(claimHistory.outcome_id)
        If strDeals.Length > 0 Then
          strDeals.Append(", ")
        End If

        strDeals.AppendFormat("{0} руб. от {1}", Util.FormatCurrency(Math.Abs(CType(currentRow("claim_sum"), Double))), CDate(currentRow("claim_date")).ToShortDateString)
      End If
    Next

    If listIdAccountTransactionExists.Count = 0 AndAlso listIdAccountTransactionForDelete.Count = 0 Then
      Dim resultyes As Boolean = Alert.YesNo(AMAState.MainForm, "Вы действительно хотите удалить выделенные требования из реестра?")
      If resultyes Then
        DeleteManagerProcedureList(isSingleClaim, listIdAccountTransactionForDelete, listIdAccountTransactionExists, False)
        If listTeamId.Count > 0 Then
          ' Team cleanup runs after the claims are deleted, because it checks whether any claim
          ' still refers to the team.
          DeleteManagerProcedureListNotExistClaim(listTeamId)
        End If
      End If
    Else
      ' When claims have no direct transactions, the message speaks of repayments and lists
      ' strDeals. Otherwise it lists strAccounts, and the repayment descriptions are not shown
      ' even if some exist.
      Dim mess As String = String.Format("У {0}требовани{1} {2} имеются связанные расходы. Удалить связанные записи?", IIf(listIdAccountTransactionForDelete.Count = 0, "погашений ", ""), IIf(isSingleClaim, "я", "й"), IIf(listIdAccountTransactionForDelete.Count = 0, strDeals.ToString(), strAccounts.ToString()))

      Dim dlg As FormCustomDialog = New FormCustomDialog(titileTxt, mess, btnDeleteClaimOnlyTxt, btnDeleteAllTxt, SystemIcons.Information, 600, 0, True, True)

      dlg.ShowDialog()

      Select Case dlg.CustomDialogResult
        Case FormCustomDialog.CustomDialogResults.Button1

          DeleteManagerProcedureList(isSingleClaim, listIdAccountTransactionForDelete, listIdAccountTransactionExists, False)
          DeleteManagerProcedureListNotExistClaim(listTeamId)

        Case FormCustomDialog.CustomDialogResults.Button2
          DeleteManagerProcedureList(isSingleClaim, listIdAccountTransactionForDelete, listIdAccountTransactionExists, True)
          DeleteManagerProcedureListNotExistClaim(listTeamId)
      End Select
    End If
  End Sub

  ''' <summary>
  ''' For each team, looks up the claims that still reference it. A team with none left is reset by
  ''' setting is_create_cur_claim to False and queue to -1. The first team row is read by index, so
  ''' the team must still exist.
  ''' </summary>
  Private Sub DeleteManagerProcedureListNotExistClaim(ByVal listTeamId As List(Of Guid))
    For Each teamID In listTeamId
      Dim cd As CreditorRegistryDS = OBVEVO.Data.BO.CreditorClaimBO.GetByManProcTeamId(teamID)
      If cd.CreditorClaim.Count = 0 Then
        Dim domainEntity As ManagerProcedureTeamDS = OBVEVO.Data.BO.ManagerProcedureTeamBO.GetById(teamID)
        Dim _domainEntity As ManagerProcedureTeamDS.ManagerProcedureTeamRow = domainEntity.ManagerProcedureTeam(0)
        _domainEntity.is_create_cur_claim = False
        _domainEntity.queue = -1
        OBVEVO.Data.BO.ManagerProcedureTeamBO.Update(domainEntity)
      End If
    Next
  End Sub

  ''' <summary>
  ''' Runs the deletion in a fixed order: repayment expenses (after an info message), then the
  ''' selected claims, then the claim-linked transactions. Expenses are removed only when
  ''' deleteLinkedExpenses is true. One LogsController gathers the entries from the transaction
  ''' deletions and from the claim rows, and it is saved to the database once at the end.
  ''' isSingleClaim only chooses the wording of the message.
  ''' </summary>
  Private Sub DeleteManagerProcedureList(ByVal isSingleClaim As Boolean, ByVal listIdAccountTransactionForDelete As List(Of Guid), ByVal listIdAccountTransactionExists As List(Of Guid), ByVal deleteLinkedExpenses As Boolean)
    Dim lc As New LogsController()
    If deleteLinkedExpenses Then
      ' Repayment expenses found through claim history are removed whenever there are any, along
      ' with the claim-linked transactions.
      If listIdAccountTransactionExists.Count > 0 Then

        Dim mess As String
        If isSingleClaim Then
          mess = "Требование погашено, будет удален расход, созданный при погашении требования"
        Else
          mess = "Одно или несколько требований погашены, будут удалены расходы, созданные при погашении требований"
        End If
        Alert.Info(AMAState.MainForm, mess)
        DeleteAccountTransaction(listIdAccountTransactionExists, lc)
      End If
    End If

    BO.CreditorClaimBO.Delete(AMAState.SelectedRows, True)

    If deleteLinkedExpenses Then
      DeleteAccountTransaction(listIdAccountTransactionForDelete, lc)
    End If

    If IsNeedAddLogs() Then
      For Each currentRow As CreditorRegistryDS.CreditorClaimRow In AMAState.SelectedRows
        AddLogsToSelectedRow(currentRow, lc)
      Next
      lc.SaveLogsToDB(Nothing)
    End If

    DoCommand("Refresh")
  End Sub

  ''' <summary>
  ''' Logging is on only when the ASaveLog setting is set and the host's MaxDebtors is 0.
  ''' </summary>
  Private Function IsNeedAddLogs() As Boolean
    If Settings.Instance.ASaveLog AndAlso Launcher.Host.MaxDebtors = 0 Then
      Return True
    Else
      Return False
    End If
  End Function

  ''' <summary>
  ''' Picks the log text by the row's exact runtime type, so subclasses do not match. Claim rows get
  ''' a description made of the queue name in the genitive, the creditor, the optional date, the
  ''' sum, and the optional purpose and basis. Any other row gets its creation date, the account
  ''' name when that column exists and is not null, and the amount. Only the four accounting row
  ''' types and AccountTransactionRow are passed to the logger; for any other type the text is built
  ''' but nothing is logged.
  ''' </summary>
  Private Sub AddLogsToSelectedRow(ByVal row As DataRow, ByVal logs As LogsController)
    Dim clmName As String
    Dim action_comment As String = "Удалена запись "

    Dim sm As String

    Dim dataRowType As Type = row.GetType()

    If dataRowType Is GetType(CreditorClaimRow) Then

      action_comment = action_comment & "требования " & StringUtils.CreditorQueueName2(CByte(row("_queue")), CByte(row("_part")), False, Padezh.Genitive)

      If Not row.IsNull("claim_date") Then
        clmName = String.Format("Требование кредитора {0}, дата возникновения: {1}, размер: {2}", row("_name"), row("claim_date").ToShortDateString, row("claim_sum"))
      Else
        clmName = String.Format("Требование кредитора {0}, размер: {1}", row("_name"), row("claim_sum"))
      End If

      If Not row.IsNull("commitment") Then
        clmName += ", назначение: " & row("commitment")
      End If

      If Not row.IsNull("claim") Then
        clmName += ", основание возникновения: " & row("claim")
      End If
      logs.AddLogsToRow(DirectCast(row, CreditorClaimRow), action_comment, clmName, WorkspaceState.CurrentUser.Id, AMAState.ManProcId, True, False)

    Else

      sm = String.Format("запись от {0}", CDate(row("date_created")).ToShortDateString)
      If row.Table.Columns.Contains("account_name") AndAlso Not row.IsNull("account_name") Then
        sm += String.Format(", счет: {0}", CType(row("account_name"), String))
      End If
      sm += String.Format(", сумма: {0}", CType(row("amount"), Double))

      If dataRowType Is GetType(AccountDS.AccountTransactionRow) Then
        logs.AddLogsToRow(DirectCast(row, AccountDS.AccountTransactionRow), action_comment, sm, WorkspaceState.CurrentUser.Id, AMAState.ManProcId)
      End If
      If dataRowType Is GetType(InternalDS.AccountingSummaryRow) Then
        logs.AddLogsToRow(DirectCast(row, InternalDS.AccountingSummaryRow), action_comment, sm, WorkspaceState.CurrentUser.Id, AMAState.ManProcId)
      End If
      If dataRowType Is GetType(InternalDS.AccountingAllRow) Then
        logs.AddLogsToRow(DirectCast(row, InternalDS.AccountingAllRow), action_comment, sm, WorkspaceState.CurrentUser.Id, AMAState.ManProcId)
      End If
      If dataRowType Is GetType(InternalDS.AccountingOutcomeRow) Then
        logs.AddLogsToRow(DirectCast(row, InternalDS.AccountingOutcomeRow), action_comment, sm, WorkspaceState.CurrentUser.Id, AMAState.ManProcId)
      End If
      If dataRowType Is GetType(InternalDS.AccountingIncomeRow) Then
        logs.AddLogsToRow(DirectCast(row, InternalDS.AccountingIncomeRow), action_comment, sm, WorkspaceState.CurrentUser.Id, AMAState.ManProcId)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Each transaction is fetched and logged before the bulk delete, because afterwards there would
  ''' be nothing left to read. Ids that return no row are skipped for logging but are still passed
  ''' to Delete, all in one call.
  ''' </summary>
  Private Sub DeleteAccountTransaction(ByVal listIdAccountTransactionForDelete As List(Of Guid), ByVal logs As LogsController)
    If IsNeedAddLogs() Then
      For Each transId As Guid In listIdAccountTransactionForDelete
        Dim as2 As AccountDS = OBVEVO.Data.BO.AccountTransactionBO.GetById(transId, Nothing)
        If as2.AccountTransaction.Count > 0 Then
          AddLogsToSelectedRow(as2.AccountTransaction(0), logs)
        End If
      Next
    End If

    OBVEVO.Data.BO.AccountTransactionBO.Delete(listIdAccountTransactionForDelete.ToArray, Nothing)

  End Sub

  ''' <summary>
  ''' Opens the edit form in copy mode for the current claim. After OK, the grid is refreshed first
  ''' so the new row exists, then the selection is cleared and replaced by the clone, found by the
  ''' claim_id the form returns. If the clone is not found in the grid, the selection stays empty.
  ''' </summary>
  Private Sub CloneClaim()
    If Common.g_IsProPlus AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
      Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
      Return
    End If
    If Me.ClaimRow Is Nothing Then
      Return
    End If
    Dim fm As New ClaimEditForm(Me.ClaimRow.claim_id, AMAState.ManProcId, True, "", False, Guid.Empty)
    If fm.ShowDialog() = DialogResult.OK Then
      DoCommand("Refresh")
      AMAState.GridContentView.ContentViewGrid.Grid.SelectedRows.Clear()
      Dim row As Xceed.Grid.Row = GridRowHelper.FindRowById(AMAState.GridContentView.ContentViewGrid.Grid, fm.GetClaimRow.claim_id, AMAState.GridContentView.ContentViewState.IndexColumnName)
      If row IsNot Nothing Then
        AMAState.GridContentView.ContentViewGrid.Grid.SelectedRows.Add(row)
        AMAState.GridContentView.ContentViewGrid.Grid.CurrentRow = row
      End If
    End If
  End Sub

  ''' <summary>
  ''' Maps the queue code to its Russian phrase, with Case Else covering 15 and any other value, and
  ''' asks for confirmation. Only a move to 12 of a claim on mortgaged property that has item-list
  ''' links adds a warning and marks those links for deletion.
  ''' </summary>
  Private Sub MoveClaimToQueue(ByVal claimCreditorQueue As Byte)
    If Common.g_IsProPlus AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
      Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
      Return
    End If
    Dim message As String = String.Empty
    Dim needToDeleteConections As Boolean = False
    Dim nameQueue As String

    Select Case claimCreditorQueue
      Case 11
        nameQueue = "в первую"
      Case 12
        nameQueue = "во вторую"
        ' The link check happens here, before the confirmation clears is_mortgaged_property,
        ' because clearing the flag first would make this check false.
        If Me.ClaimRow IsNot Nothing AndAlso Me.ClaimRow.is_mortgaged_property AndAlso ItemListCreditorClaimBO.GetCountByClaimId(Me.ClaimRow.claim_id) > 0 Then
          message = "При переносе требования во вторую очередь связи с конкурсной массой будут удалены." & vbCrLf & vbCrLf
          needToDeleteConections = True
        End If
      Case 13
        nameQueue = "в третью"
      Case 14
        nameQueue = "в четвёртую"
      Case Else
        nameQueue = "в пятую"
    End Select

    message += String.Format("Вы действительно хотите перенести выделенное требование {0} очередь?", nameQueue)
    Dim resultyes As Boolean = Alert.YesNo(AMAState.MainForm, message)
    If resultyes Then
      Dim creditorRegistryDS As CreditorRegistryDS = New CreditorRegistryDS()
      If claimCreditorQueue = 12 Then
        ' The flag is cleared on the current row before ImportRow, so the copy sent to the move
        ' operation already carries False.
        Me.ClaimRow.is_mortgaged_property = False
      End If
      ' The claim is copied into a fresh dataset together with its registry, loaded by
      ' registry_id, so the move operation works on that dataset rather than on the grid's own
      ' one.
      creditorRegistryDS.CreditorClaim.ImportRow(Me.ClaimRow)
      OBVEVO.Data.BO.CreditorRegistryBO.GetById(Me.ClaimRow.registry_id, creditorRegistryDS, Nothing)
      CreditorClaimBO.MoveCurrentClaimToOtherQueue(creditorRegistryDS, claimCreditorQueue, AMAState.ManProcId)
      If needToDeleteConections Then
        ' The item-list links are removed only after the move has been applied.
        ItemListCreditorClaimBO.DeleteAllByClaimId(Me.ClaimRow.claim_id, Nothing)
      End If
      DoCommand("Refresh")
    End If
  End Sub

#End Region
#End Region
#End Region
End Class

End Namespace
