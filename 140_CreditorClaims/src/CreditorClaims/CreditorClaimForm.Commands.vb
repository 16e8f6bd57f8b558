' Runs the toolbar commands of a creditor claim form: a single dispatcher routes command names to
' handlers that add, edit or delete repayment history records, pawn records and co-creditors. In
' enterprise mode, each data-changing handler first asks PermissionChecker whether the current
' user may perform the operation. If that check throws, the handler logs and shows the error and
' stops. Editing dialogs are modal, and on OK the affected grid is reloaded from storage. A
' repayment may produce an outcome account transaction whose id is written back into the history
' row, so deleting the repayment can also delete that transaction. Co-creditor names in
' lstCoOwners and ids in CoOwnerIds are parallel collections that must keep the same order.
#Region " Imports "
Imports OBVEVO.Data
Imports OBVEVO.Data.CreditorRegistryDS
Imports System.Windows.Forms
Imports System.Drawing
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Common.Printing.EnvelopePrint
Imports GARTARO.ServerLicense
Imports GARTARO.UserPermission
Imports OBVEVO.UIBase
Imports OBVEVO.Data.Events
Imports OBVEVO.Common
Imports OBVEVO.Common.Common
Imports OBVEVO.Reports.CS
Imports OBVEVO.Reports

Imports Xceed.Grid
Imports GARTARO.Domain
Imports AMA.WebForms.Common.EfrsbPublishHelper
#End Region

Namespace CreditorClaims
Partial Public Class CreditorClaimForm
	Inherits System.Windows.Forms.Form
	Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Creditor.IExternalCreditor

#Region " Declarations "

#End Region

#Region " Methods "

#Region "ExecuteCommand"
	''' <summary>
	''' Disabled commands leave through Exit Sub before UpdateToolbarState runs. Handled commands
	''' and any exception, including an unknown command name, end with the toolbar refreshed. Errors
	''' are shown in an error box and not rethrown.
	''' </summary>
	Private Sub ExecuteCommand(ByVal cmd As String)
		Try
			If Not IsToolBarButtonEnabled(cmd) Then Exit Sub
			Select Case cmd
				Case "AddRecord"
					Me.EditHistoryRecord(True)

				Case "ChangeRecord"
					EditHistoryRecord(False)
				Case "DelRecord"
					Me.DeleteHistoryRecord()
				Case "Sort"
					' hist_id is the last sort key, so rows with the same date and line number
					' still get a fixed order.
					ApplySort(_creditorRegistryData.CreditorClaimHistory, String.Format("{0},{1},{2}", "date_in", "number_line", "hist_id"), False)

				Case "Refresh"
					Me.ReloadHistory()
				Case "AddPawn"
					Me.EditPawn(True)

				Case "PawnProperties"
					Me.EditPawn(False)
				Case "DelPawn"
					Me.DeletePawn()
				Case "SortPawn"
					ApplySort(_creditorRegistryData.CreditorClaimPawn, "date_in", False)
				Case "RefreshPawn"
					Me.ReloadPawns()
				Case "AddCoOwner"
					Me.AddCoOwner()
				Case "DelCoOwner"
					Me.RemoveCoOwner()
				Case Else
					' Caught by the handler below and shown to the user, so a misspelled command
					' name never escapes this method.
					Throw New NotSupportedException("Unknown command")
			End Select
		Catch ex As Exception
			Alert.ShowErrorBox(ex)
		End Try

		UpdateToolbarState()
	End Sub
#End Region

#Region "EditHistoryRecord и EditAccountTransaction"
	''' <summary>
	''' When createNew is True a new repayment record is created, and the permission check for
	''' creating applies only in that case. Otherwise the selected row is edited.
	''' </summary>
	Private Sub EditHistoryRecord(Optional ByVal createNew As Boolean = False)
		Dim historyId As Guid = Guid.Empty

		' Only creation is permission-checked here; editing an existing record goes straight to
		' the dialog.
		If createNew AndAlso Common.g_IsEnterprise Then
			Try
				If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser,
					_projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then

					Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
					Return
				End If
			Catch ex As Exception
				_log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
				Alert.ShowErrorBox(ex)
				Return
			End Try
		End If

		' historyId stays Guid.Empty for a new record; the check after the dialog relies on this
		' to tell creation from editing.
		If Not createNew Then historyId = SelectedHistRow.hist_id

		' Passed into the history dialog; rows it gains in AccountTransaction decide whether an
		' outcome transaction is created after OK.
		Dim accountDs = New AccountDS

		Dim claimGroupId = Guid.Empty
		' Item(0) requires the claim table to hold at least one row; a null group id leaves
		' claimGroupId as Guid.Empty.
		With _creditorRegistryData.CreditorClaim.Item(0)
			If Not .Isclaim_group_idNull Then
				claimGroupId = .claim_group_id
			End If
		End With

		Dim dlgHistory = New ClaimHistoryEditForm(historyId, ClaimId,
										  New RegistryTotalsCalculator(New RegistryTotalsArgs(ClaimId2, Nothing)),
										  accountDs,
										  ClaimId2,
										  claimGroupId)
		If dlgHistory.ShowDialog = DialogResult.OK Then
			' For a new record, the id is known only after the dialog has saved it, so it is read
			' back from the dialog here.
			If historyId = Guid.Empty Then
				DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.CreateCreditorClaimHistory, Nothing)

				historyId = dlgHistory.HistoryId
			End If

			If accountDs.AccountTransaction.Count > 0 Then
				Dim accs = BO.AccountBO.GetAll(ClaimId2, Nothing)
				Dim payAdded = False
				' With no accounts for the procedure, the user must first create one in
				' AccountGroupForm2; accounts are then fetched again. Cancelling that form leaves
				' payAdded False.
				If accs.Account.Count > 0 Then
					payAdded = EditAccountTransaction(accountDs, accs)
				Else
					Dim dlg As New AccountGroupForm2(Guid.Empty, ClaimId2)
					If dlg.ShowDialog(Me) = DialogResult.OK Then
						payAdded = EditAccountTransaction(accountDs, BO.AccountBO.GetAll(ClaimId2, Nothing))
					End If
				End If

				If payAdded Then
					' Stores the first transaction id as the history row's outcome id;
					' GetOutcomeIds later reads it when deleting the repayment.
					BO.CreditorClaimHistoryBO.UpdateOutcomeIdByHistId(accountDs.AccountTransaction(0).transaction_id, historyId)
				End If
			End If

			' Runs after any OK, whether or not a transaction was created.
			ReloadHistory()
			UpdateLinkedExpenseLabels()
		End If
	End Sub


	''' <summary>
	''' Fills the first transaction row of accountDs and shows the transaction form. Returns True
	''' only if that form closes with OK. acc is the first account flagged undistributed; when none
	''' exists, account_id is not set.
	''' </summary>
	Private Function EditAccountTransaction(ByVal accountDs As AccountDS, ByVal accs As AccountDS) As Boolean
		Dim acc = accs.Account.FirstOrDefault(Function(x) x.undistributed)
		Dim newTransact = accountDs.AccountTransaction(0)

		If acc IsNot Nothing Then
			newTransact.account_id = acc.account_id
		End If

		Dim deptorbankaccounts = BO.DeptorAccountBO.GetByDeptorId(ProcedureRow.deptor_id)
		' The last active debtor account in the list wins; with no active account the field keeps
		' its previous value.
		For Each bankacc In deptorbankaccounts.DeptorAccount
			If bankacc.is_active Then newTransact.deptor_account_id = bankacc.deptor_account_id
		Next

		newTransact.transaction_type = 2
		If IsCoOwnerEdit Then
			newTransact.payer = BO.CreditorClaimBO.GetCreditorNameByClaimId(ClaimId, Nothing)
		Else
			newTransact.payer = linkCreditor.txtText.Text
		End If

		' Category follows FormMode and Part. For example, FormMode 3, not fourth priority, Part 1
		' gives the third-queue category for pawn-secured obligations. FormMode 10 sets a category
		' only when IsFourthPriority is True. Values not listed leave the category untouched.
		Select Case FormMode
			Case 1
				newTransact.category = "Погашение первой очереди реестра требований кредиторов"
			Case 2
				newTransact.category = "Погашение второй очереди реестра требований кредиторов"
			Case 3
				If IsFourthPriority Then
					newTransact.category = "Погашение четвертой очереди реестра требований кредиторов"
				Else
					Select Case Part
						Case 1
							newTransact.category = "Погашение третьей очереди реестра требований кредиторов по обязательствам обеспеченных залогом имущества"
						Case Else
							newTransact.category = "Погашение третьей очереди реестра требований кредиторов"
					End Select
				End If
			Case 10
				If IsFourthPriority Then
					newTransact.category = "Погашение третьей очереди реестра требований кредиторов"
				End If
			Case 41, 42, 43, 44
				newTransact.category = "Погашение требований, подлежащих удовлетворению после погашения реестра требований кредиторов"
			Case 50
				newTransact.category = "Погашение требований, подлежащих удовлетворению перед распределением ликвидационной квоты"
		End Select
		newTransact.is_outcome_on_procedure = False

		' With an account, the row is saved first so the form can open it by id; without one, the
		' unsaved row itself is handed to the other constructor.
		If acc IsNot Nothing Then BO.AccountTransactionBO.Update(accountDs)
		Dim d = If(acc IsNot Nothing,
					New AccountTransactionForm(ClaimId2, newTransact.transaction_id, newTransact.account_id, AccountingTypeEnum.Outcome, False, True, False, True, Nothing, Guid.Empty, True, Nothing, Nothing, _creditorRegistryData.CreditorClaim(0).claim_id, False),
					New AccountTransactionForm(ClaimId2, newTransact, AccountingTypeEnum.Outcome, False, True, True, True, _creditorRegistryData.CreditorClaim(0).claim_id))

		' A transaction saved above but not confirmed in the form is deleted again, so cancelling
		' leaves no stored transaction.
		If d.ShowDialog <> DialogResult.OK AndAlso acc IsNot Nothing Then BO.AccountTransactionBO.Delete({newTransact.transaction_id}, Nothing)

		Return d.DialogResult = DialogResult.OK
	End Function

#End Region

#Region "DeleteHistoryRecord"
	''' <summary>
	''' Requires the Delete permission in enterprise mode and a confirmed Yes before anything is
	''' removed.
	''' </summary>
	Private Sub DeleteHistoryRecord()
		Try
			If Common.g_IsEnterprise Then
				If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Delete) Then
					Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
					Return
				End If
			End If
		Catch ex As Exception
			_log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
			Alert.ShowErrorBox(ex)
			Return
		End Try
		Dim warning As String = "Вы действительно хотите удалить выделенную запись о погашении?"

		' Fixed at True, so linked outcome transactions are always deleted together with the
		' repayment.
		Dim deleteLinkedAccountTransactions As Boolean = True

		Dim historyId = SelectedHistRow.hist_id
		If historyId <> Guid.Empty Then
			Dim outcomeIds = GetOutcomeIds()

			' Deletion is refused while the expense window for this repayment's linked outcome is
			' open, so that window never shows a deleted transaction.
			If outcomeIds.Any AndAlso OpenExpenseId <> Guid.Empty AndAlso outcomeIds.Contains(OpenExpenseId) Then
				Alert.Info(Me, "Невозможно удалить запись о погашении, так как открыто окно свойств расхода.")
				Return
			End If

			If deleteLinkedAccountTransactions Then
				If outcomeIds.Any Then warning &= vbCrLf & "Будет удалена запись о денежных средствах, созданная из погашения."

				warning &= vbCrLf & "Также будут удалены связанные архивные записи о погашении."
			ElseIf outcomeIds.Any Then
				warning &= vbCrLf & "Связанный расход НЕ БУДЕТ УДАЛЕН, если вам требуется изменить/удалить запись о расходе, то сделайте это в разделе Денежные операции."
			End If

			If Alert.YesNo(Me, warning) Then
				' Linked transactions are deleted before the history row.
				If deleteLinkedAccountTransactions AndAlso outcomeIds.Count > 0 Then
					BO.AccountTransactionBO.Delete(outcomeIds.ToArray, Nothing)
				End If
				BO.CreditorClaimHistoryBO.Delete(historyId)
				ReloadHistory()
			End If
		End If
	End Sub
#End Region

#Region "EditPawn"
	''' <summary>
	''' Creation and editing both require the Update permission.
	''' </summary>
	Private Sub EditPawn(Optional ByVal createNew As Boolean = False)
		Try
			If Common.g_IsEnterprise Then
				If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Update) Then
					Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
					Return
				End If
			End If
		Catch ex As Exception
			_log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
			Alert.ShowErrorBox(ex)
			Return
		End Try
		Dim pawnId As Guid = Guid.Empty
		Dim firstOnGroup = True
		' If the grid has no current row, Guid.Empty comes back, the same value used for a new
		' pawn.
		If Not createNew Then pawnId = GetSelectedPawnId(ctlPawnGrid, firstOnGroup)

		Dim dlgPawn = New PawnPropertiesForm(pawnId, ClaimId)
		If dlgPawn.ShowDialog = DialogResult.OK Then
			ReloadPawns()
		End If
	End Sub
#End Region

#Region "DeletePawn"
	Private Sub DeletePawn()
		Try
			If Common.g_IsEnterprise Then
				If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Delete) Then
					Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
					Return
				End If
			End If
		Catch ex As Exception
			_log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
			Alert.ShowErrorBox(ex)
			Return
		End Try
		Dim fisrtOnGroupFlag As Boolean = True
		' fisrtOnGroupFlag starts True and stays True when no row is current, so the archive
		' warning is then shown as well.
		Dim pawnId As Guid = GetSelectedPawnId(ctlPawnGrid, fisrtOnGroupFlag)

		Dim warning As String = "Вы действительно хотите удалить выделенную запись залогового обязательства?"
		If fisrtOnGroupFlag Then
			warning &= vbCrLf & "Также будут удалены связанные архивные записи залогового обязательства"
		End If
		If OBVEVO.Common.Alert.YesNo(Me, warning) Then
			BO.CreditorClaimPawnBO.Delete(pawnId)
			ReloadPawns()
		End If
	End Sub
#End Region

#Region "RemoveCoOwner"
	Private Sub RemoveCoOwner()
		Try
			If Common.g_IsEnterprise Then
				If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Delete) Then
					Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
					Return
				End If
			End If
		Catch ex As Exception
			_log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
			Alert.ShowErrorBox(ex)
			Return
		End Try

		Dim warning As String = "Вы действительно хотите удалить сокредитора требования?"

		If OBVEVO.Common.Alert.YesNo(Me, warning) Then
			' Removes the id at the selected index before the list item, keeping both collections
			' aligned. Remove drops the first equal id, and AddCoOwner keeps ids unique.
			CoOwnerIds.Remove(CoOwnerIds.Item(lstCoOwners.SelectedIndex))
			lstCoOwners.Items.RemoveAt(lstCoOwners.SelectedIndex)
		End If
	End Sub

	''' <summary>
	''' Wraps the row in a one-item list for the bulk Delete with CascadeDelete. A Nothing row
	''' deletes nothing. Failures restore the cursor and are rethrown as BOException.
	''' </summary>
	Private Sub RemoveCreditorClaim(ByVal cr As CreditorClaimRow)
		Cursor = Cursors.WaitCursor
		Try
			If cr IsNot Nothing Then
				Dim alErrors As New List(Of CreditorClaimRow)
				alErrors.Add(cr)
				BO.CreditorClaimBO.Delete(alErrors, CascadeDelete)
				lstCoOwners.SelectedIndex = lstCoOwners.Items.Count - 1
			End If
			Cursor = Cursors.Default
		Catch ex As Exception
			Cursor = Cursors.Default
			Throw New BOException("Ошибка при удалении совладельца", ex)
		End Try
	End Sub
#End Region

#Region "AddCoOwner"
	Private Sub AddCoOwner()
		Try
			If Common.g_IsEnterprise Then
				If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Update) Then
					Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
					Return
				End If
			End If
		Catch ex As Exception
			_log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
			Alert.ShowErrorBox(ex)
			Return
		End Try
		Dim frmContact As New OBVEVO.UIBase.Lookup.StandartLookup.FormLookup(New OBVEVO.UIBase.Lookup.LookupSettings("Выбор кредитора", OBVEVO.UIBase.Lookup.LSuiteFilters.CC, OBVEVO.UIBase.Lookup.TypeLookup.Lookup))
		' The lookup's first selected item is converted to a Guid through its string form.
		If frmContact.ShowDialog = DialogResult.OK AndAlso frmContact.MyState.SelectItem IsNot Nothing Then
			Dim contactId As New Guid(frmContact.MyState.SelectItem(0).ToString())
			' Rejects the claim's own creditor and any contact already listed, so no id appears
			' twice in CoOwnerIds.
			If contactId = _creditorRegistryData.CreditorClaim.Item(0)._contact_id OrElse CoOwnerIds.Contains(contactId) Then
				Alert.Info(Me, "Нельзя добавить контрагента, уже являющегося сокредитором требования!")
				Exit Sub
			End If

			Dim row As ContactDS.ContactRow = BO.ContactBO.GetById(contactId, Nothing).Contact(0)

			lstCoOwners.Items.Add(row.ContactFullName)
			CoOwnerIds.Add(contactId)

			' Gives the main claim a group id the first time a co-creditor is added; this only
			' changes the dataset row, it does not save it.
			With _creditorRegistryData.CreditorClaim.Item(0)
				If .Isclaim_group_idNull Then
					.claim_group_id = Guid.NewGuid
				End If
			End With
			lstCoOwners.SelectedIndex = lstCoOwners.Items.Count - 1

			DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.AddCoOwner, Nothing)
		End If
	End Sub
#End Region

#Region "AddCreditorClaim"
	''' <summary>
	''' Reuses the first registry row for this creditor in the procedure, queue and part, or builds
	''' a new one. Only when cbInclude is checked does a new row get a creditor number, line number
	''' and entry date. Both paths end in CreateClaimRow.
	''' </summary>
	Private Sub AddCreditorClaim(ByVal contactId As Guid, ByVal efrsbSetting As Boolean, Optional ByVal claimGroupId As Guid = Nothing, Optional ByVal prevGroupId As Guid = Nothing)
		Dim registryDs As New CreditorRegistryDS
		BO.CreditorRegistryBO.GetByCreditor(ClaimId2, FormMode, Part, contactId, registryDs, False, Nothing)
		If registryDs.CreditorRegistry.Count = 0 Then
			Dim registryRow As CreditorRegistryRow = BO.CreditorRegistryBO.NewCreditorRegistryRow(registryDs)
			If cbInclude.Checked Then
				' A number the contact already has is reused; zero or less means none, so the next
				' number in the queue is taken.
				Dim creditorNo As Long = GetCreditorNumberForContact(contactId)
				If creditorNo > 0 Then
					registryRow.creditor_no = creditorNo
				Else
					registryRow.creditor_no = BO.CreditorRegistryBO.GetNextCreditorNumberByQueue(ClaimId2, FormMode, Nothing)
				End If
				If cbInclude.Checked Then
					registryRow.number_line = BO.CreditorRegistryBO.GetNextNumberLine(ClaimId2, FormMode, Part, Guid.Empty, Nothing)
				End If
				DBCommon.SetDbValue(registryRow, "date_in", mtbDateIn.Text, DBCommon.DBTypeEnum.Date)
			End If
			registryRow.contact_id = contactId
			registryRow.queue = FormMode
			registryRow.part = Part
			registryRow.manproc_id = ClaimId2
			registryDs.CreditorRegistry.AddCreditorRegistryRow(registryRow)
			CreateClaimRow(registryDs, contactId, registryRow.registry_id, efrsbSetting, claimGroupId, prevGroupId)
			Return
		End If
		CreateClaimRow(registryDs, contactId, registryDs.CreditorRegistry(0).registry_id, efrsbSetting, claimGroupId, prevGroupId)
	End Sub

	''' <summary>
	''' Builds a claim row under registryId, copying the group id from the form's main claim, and
	''' saves it with Create. Errors are shown, and DialogResult is reset to None so a closing modal
	''' form stays open.
	''' </summary>
	Private Sub CreateClaimRow(ByVal registryDs As CreditorRegistryDS, ByVal contactId As Guid, ByVal registryId As Guid, ByVal efrsbSetting As Boolean, ByVal claimGroupId As Guid, ByVal prevGroupId As Guid)
		Try
			Dim claimRow As CreditorClaimRow = BO.CreditorClaimBO.NewCreditorClaimRow(registryDs)
			registryDs.CreditorClaim.AddCreditorClaimRow(claimRow)
			claimRow.registry_id = registryId
			claimRow.claim_group_id = _creditorRegistryData.CreditorClaim(0).claim_group_id
			claimRow._contact_id = contactId
			SaveClaimRow(claimRow, False, BuildReasonText(), True)
			' Applied after SaveClaimRow, so these group ids replace any group values that call
			' left in the row.
			If efrsbSetting Then
				claimRow.claim_group_id = claimGroupId
				claimRow.prev_group_id = prevGroupId
			End If
			claimRow.note = String.Empty
			claimRow.Setsave_changed_dateNull()
			BO.CreditorClaimBO.Create(registryDs, "", Nothing)
		Catch ex As Exception
			DialogResult = DialogResult.None
			Alert.ShowErrorBox(ex)
		End Try
	End Sub
#End Region

#Region "GetSelectedPawnId"

	''' <summary>
	''' Moves the binding manager to the grid's current row so Current is that row. Column 0 is
	''' returned as the pawn id, and the flag is True when column 0 equals column 7. With no current
	''' row, Guid.Empty is returned and the flag is left as the caller set it.
	''' </summary>
	Private Function GetSelectedPawnId(ByVal dg As System.Windows.Forms.DataGrid, ByRef fisrtOnGroupFlag As Boolean) As Guid
		Dim bm As BindingManagerBase = BindingContext(dg.DataSource)
		Dim r As Integer = dg.CurrentRowIndex
		If r >= 0 Then
			bm.Position = r
			Dim drv As DataRowView = CType(bm.Current, DataRowView)
			fisrtOnGroupFlag = CType(drv.Item(0), Guid) = CType(drv.Item(7), Guid)
			Return CType(drv.Item(0), Guid)
		Else
			Return Guid.Empty
		End If
	End Function
#End Region

#Region "GetOutcomeIds"

	''' <summary>
	''' Returns at most one id: the selected history row's outcome id. The list is empty when no row
	''' is selected or outcome_id is null.
	''' </summary>
	Private Function GetOutcomeIds() As List(Of Guid)
		Dim ids As New List(Of Guid)

		If SelectedHistRow IsNot Nothing AndAlso Not SelectedHistRow.Isoutcome_idNull Then ids.Add(SelectedHistRow.outcome_id)

		Return ids
	End Function

#End Region

#End Region

#Region "Functions"
	''' <summary>
	''' True only for debt restructuring, property realization and deceased-debtor procedure types;
	''' any other type gives False.
	''' </summary>
	Private Overloads Shared Function IsSpecialProcedure(ByVal manProcId As Guid) As Boolean
		Dim proc_type As ManagerProcedureType = GetProcedureType(manProcId, Nothing)
		Return proc_type = DBCommon.ManagerProcedureType.DebtRestructuring OrElse proc_type =
			   DBCommon.ManagerProcedureType.PropertyRealization OrElse proc_type =
			   DBCommon.ManagerProcedureType.DeceasedDebtor
	End Function
#End Region

End Class
End Namespace
