' Drives the creditor claims registry grid on top of the building registry controller.
' EnabledCommand decides whether each command is available from the current row, the selection and
' the archive setting. DoCommand re-checks that gate, then dispatches to private handlers under a
' wait cursor and shows any exception in an error box. Most handlers check an employer permission
' in enterprise mode and open a dialog, and many finish by issuing "Refresh". Deleting and moving
' a claim also adjust the building's stored totals through UpdateRegistryClaimBuildingSum, while
' grouping rewrites every member of a joint claim from a chosen main claim.
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Common
Imports OBVEVO.Data.CreditorRegistryDS
Imports GARTARO.Common.CS
Imports GARTARO.UserPermission
Imports GARTARO.Data.CS.BuildingDeveloper.MassRepayment.Forms
Imports UIBase = OBVEVO.UIBase


Namespace CreditorClaims
Public Class RegistryClaimsController
	Inherits RegistryBuildingsController

	Private _logger As log4net.ILog

	''' <summary>
	''' Shared handle to the controller. Every constructor call overwrites it, so the most recently
	''' constructed controller wins, whether it was built through CreateInstance or through New
	''' directly.
	''' </summary>
	Private Shared _controllerInstance As RegistryClaimsController = Nothing

	Public Sub New(ByVal view As UIBase.IView)
		MyBase.New(view)

		_logger = log4net.LogManager.GetLogger(GetType(RegistryClaimsController))
		_controllerInstance = Me

	End Sub

	''' <summary>
	''' Current grid row as a claim. It is Nothing when no row is current or when the current row is
	''' of another type.
	''' </summary>
	Private ReadOnly Property ClaimRow As CreditorClaimRow
		Get
			Return TryCast(AMAState.CurrentRow, CreditorClaimRow)
		End Get
	End Property

	Public Shared Property RegistryClaimBuildingsControllerInstance As RegistryClaimsController
		Get
			Return _controllerInstance
		End Get
		Set(value As RegistryClaimsController)
			_controllerInstance = value
		End Set
	End Property

	Public Shared Sub CreateInstance(view As UIBase.IView)
		_controllerInstance = New RegistryClaimsController(view)
	End Sub

	''' <summary>
	''' The group test runs first and only when a claim is current and more than one row is
	''' selected. Each command then narrows the builder-debtor flag, and commands not listed are
	''' left to the base class.
	''' </summary>
	Public Overrides Function EnabledCommand(ByVal command As String) As Boolean
		Dim isBuilderDeptor As Boolean = AMAState.IsBuilderDeptor
		Dim canSetGroup As Boolean = False
		If ClaimRow IsNot Nothing AndAlso AMAState.SelectedRows.Count > 1 Then
			Dim buildingId As Guid = Guid.Empty
			If Not ClaimRow.Isbuilding_idNull Then
				buildingId = ClaimRow.building_id
			End If
			Dim include As Boolean = ClaimRow.include

			' A row is rejected if its building differs, its include flag differs, or it is
			' excluded, archived, has status above zero or has a next_id. Rows with a null
			' building pass the building test. If the current row has no building, buildingId
			' stays Guid.Empty, so any selected row that has a building fails.
			Dim wrongRows As Func(Of CreditorClaimRow, Boolean) =
				Function(row) (Not row.Isbuilding_idNull AndAlso row.building_id <> buildingId) OrElse row.include <> include OrElse row._exclude OrElse row.is_archive OrElse row.status > 0 OrElse Not row.Isnext_idNull

			' Cast throws if any selected row is not a CreditorClaimRow.
			Dim list = AMAState.SelectedRows.Cast(Of CreditorClaimRow).ToList()
			canSetGroup = (Not list.Any(wrongRows))
			Dim linqList = list.Select(Function(row) row._contact_id).Distinct()
			' Each selected row must belong to a different contact. For example, three rows with
			' contacts A, B, A give 2 distinct contacts, fewer than 3, so grouping is refused.
			If linqList.Count < list.Count Then
				canSetGroup = False
			End If
		End If

		Select Case command
			Case "NewClaim", "BInsert"

			Case "ClaimProps", "BEnter"
				isBuilderDeptor = (isBuilderDeptor AndAlso AMAState.IsSingle)

			Case "CloneClaim"
				' Cloning is offered only for a single ungrouped claim that is its own root, where
				' root_id equals claim_id.
				isBuilderDeptor = (isBuilderDeptor AndAlso AMAState.IsSingle AndAlso ClaimRow.Isclaim_group_idNull AndAlso
								   (ClaimRow.root_id = ClaimRow.claim_id))

			Case "DelClaim", "BDelete"
				isBuilderDeptor = (isBuilderDeptor AndAlso AMAState.IsSingle)

			Case "MoveClaim"
				' Moving requires a single root claim that is included, has no exclude date, and
				' is neither archived nor historical.
				isBuilderDeptor = (isBuilderDeptor AndAlso AMAState.IsSingle _
								   AndAlso ClaimRow IsNot Nothing AndAlso ClaimRow.root_id = ClaimRow.claim_id _
								   AndAlso ClaimRow.include AndAlso ClaimRow.Isexclude_dateNull AndAlso Not ClaimRow.is_archive _
								   AndAlso Not ClaimRow._is_hist)

			Case "SetClaimGroup"
				isBuilderDeptor = (isBuilderDeptor AndAlso canSetGroup)

			Case "ShowArch"
				' ShowArch is enabled only while the archive is hidden and HideArch only while it
				' is shown, so at most one of the two is offered.
				isBuilderDeptor = isBuilderDeptor AndAlso Not Settings.Instance.ARegistryBShowArch

			Case "HideArch"
				isBuilderDeptor = isBuilderDeptor AndAlso Settings.Instance.ARegistryBShowArch

			Case Else
				Return MyBase.EnabledCommand(command)
		End Select
		Return isBuilderDeptor
	End Function

	Public Overrides Sub DoCommand(ByVal command As String)
		' A disabled command is ignored silently. Nested DoCommand("Refresh") calls from the
		' handlers pass through this same gate and cursor handling.
		If EnabledCommand(command) Then
			GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
			Try
				Select Case command
					Case "NewClaim", "BInsert"

						NewClaim()


					Case "ClaimProps", "DClick", "BEnter"

						ClaimProps()


					Case "DelClaim", "BDelete"

						DelClaim()


					Case "CloneClaim"

						CloneClaim()


					Case "ShowArch"

						MyBase.ShowArchive()


					Case "HideArch"

						MyBase.HideArchive()


					Case "MoveClaim"

						MoveClaim()


					Case "SetClaimGroup"

						SetClaimGroup()


					Case "BImport", "ImportFromClipboard"

						Import()


					Case "OpenImportTemplate"

						OpenImportTemplate()


					Case "RepaymentSelectedClaims"

						RepaymentSelectedClaims()

					Case "RepaymentClaimsByBuilding"
						RepaymentClaimsByBuilding()
					Case Else
						MyBase.DoCommand(command)
				End Select
			Catch ex As Exception
				Alert.ShowErrorBox(ex)
			Finally
				GAppContext.Instance.MainForm.Cursor = Cursors.Default
			End Try
		End If
	End Sub

	Public Overrides ReadOnly Property ToolbarActions As UIBase.Action()
		Get
			' Drop-down menu that groups the two mass repayment actions under one toolbar button
			' with visible text.
			Dim massRepaymentClaims = New UIBase.ActionToolbar("MassRepaymentClaims", "Погасить требования",
															  String.Empty, UIBase.ActionTypes.Menu,
															 {RegistryActions.RepaymentSelected,
															  RegistryActions.RepaymentByBuilding}) With {
				.IsAdd = True,
				.IsVisibleText = True
			}

			Return {
				RegistryActions.NewClaim,
				massRepaymentClaims,
				RegistryActions.PrintBuildings,
				RegistryActions.DeleteClaim,
				RegistryActions.CloneClaim,
				RegistryActions.ObjectsOtherMenu
			}
		End Get
	End Property

	Public Overrides ReadOnly Property PopupActions As UIBase.Action()
		Get
			Return {
				RegistryActions.ClaimProps,
				RegistryActions.PrintBuildings,
				RegistryActions.DeleteClaim,
				RegistryActions.CloneClaim,
				RegistryActions.RepaymentClaims,
				RegistryActions.SetClaimGroup,
				RegistryActions.ObjectsOtherMenu
			}
		End Get
	End Property

	Private Sub NewClaim()
		Try
			' If the permission check itself throws, the error is logged and treated as a denial.
			If Common.g_IsEnterprise AndAlso
		Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then

				Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
				Return
			End If
		Catch ex As Exception
			_logger.Error(ex)
			Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
			Return
		End Try

		' Preselects the current row's building for the new claim, or Guid.Empty when there is no
		' current row or its building is null.
		Dim buildingId As Guid = Guid.Empty
		If ClaimRow IsNot Nothing AndAlso Not ClaimRow.Isbuilding_idNull Then
			buildingId = ClaimRow.building_id
		End If

		Dim dialog As New CreditorClaimForm2(AMAState.ManProcId, buildingId)
		If dialog.ShowDialog() = DialogResult.OK Then
			DoCommand("Refresh")
		End If
	End Sub

	Private Sub ClaimProps()
		If ClaimRow IsNot Nothing Then
			' Refresh runs whatever the dialog returns, unlike NewClaim and CloneClaim, which
			' refresh only on OK.
			Dim dialog As New CreditorClaimForm2(ClaimRow.claim_id, AMAState.ManProcId, False, False, False)
			dialog.ShowDialog(AMAState.MainForm)
			DoCommand("Refresh")
		End If
	End Sub

	Private Sub DelClaim()
		Try
			If Common.g_IsEnterprise AndAlso
			Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Delete) Then

				Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
				Return
			End If
		Catch ex As Exception
			_logger.Error(ex)
			Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
			Return
		End Try

		Dim message As String = "Вы действительно хотите удалить выделенное требование из реестра?"
		' Adds the note about archived claims only for a root, ungrouped, non-archived claim.
		If ClaimRow.root_id = ClaimRow.claim_id AndAlso ClaimRow.Isclaim_group_idNull AndAlso Not ClaimRow.is_archive Then
			message &= vbCrLf & "Также будут удалены связанные архивные требования"
		End If
		Dim writeToLog As Boolean = True
		If Alert.YesNo(AMAState.MainForm, message) Then
			' For a grouped claim with other members in its group, a second confirmation is asked.
			' Those co-creditor rows are then deleted before the selection itself.
			If Not ClaimRow.Isclaim_group_idNull AndAlso
				CreditorClaimBO.GetCountByClaimGroupIdWithoutCurrent(AMAState.ManProcId, ClaimRow.claim_group_id, ClaimRow.claim_id) > 0 Then
				If Not Alert.YesNo(AMAState.MainForm, "Будут удалены записи о требовании для всех сокредиторов. Продолжить удаление?") Then
					Return
				End If
				Dim rightDS = CreditorClaimBO.GetByClaimGroupIdWithoutCurrent(ClaimRow.claim_group_id, ClaimRow.claim_id)
				Dim deleteListKP As New List(Of CreditorClaimRow)
				deleteListKP.AddRange(rightDS.CreditorClaim)
				CreditorClaimBO.Delete(deleteListKP, writeToLog)
			End If
			' Building totals are reduced before the delete, while the current row still holds its
			' sums.
			UpdateRegistryClaimBuildingSum()
			' Deletes every selected row, although the messages and the total adjustment are built
			' from the current row only.
			CreditorClaimBO.Delete(AMAState.SelectedRows, writeToLog)
			' A log entry is written only when logging is enabled and the host is enterprise or
			' MaxDebtors is zero.
			If Settings.Instance.ASaveLog AndAlso (Common.g_IsEnterprise OrElse Launcher.Host.MaxDebtors = 0) Then
				WriteLogDelClaim()
			End If
			DoCommand("Refresh")
		End If
	End Sub


	''' <summary>
	''' Builds the operation and text from the current row's creditor name, building name and
	''' formatted building_sum, then saves the log at once.
	''' </summary>
	Private Sub WriteLogDelClaim()
		Dim operation As String = "Удалена запись Требование по """ & ClaimRow._building_name & """"
		Dim text As String = String.Format("Требование кредитора {0}, объект строительства ""{1}"", размер: {2}", ClaimRow._name, ClaimRow._building_name, Util.FormatCurrency(ClaimRow.building_sum))
		Dim logs As New LogsController()
		logs.AddLogsToRow(Me.ClaimRow, operation, text, WorkspaceState.CurrentUser.Id, AMAState.ManProcId, False, True)
		logs.SaveLogsToDB(Nothing)
	End Sub

	Private Sub CloneClaim()
		Try
			If Common.g_IsEnterprise AndAlso
		Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then

				Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
				Return
			End If
		Catch ex As Exception
			_logger.Error(ex)
			Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
			Return
		End Try

		' A read-only procedure stops cloning with a message. A warning state only shows a warning
		' and lets cloning continue.
		Select Case LicenseManager.GetProcedureState(AMAState.ManProcId)
			Case ItemState.ReadOnlyState
				ProcedureReadonlyDialog.ShowProcedureMessageOwned(AMAState.MainForm)
				Exit Sub

			Case ItemState.WarningState
				Alert.Warning(AMAState.MainForm, Settings.Instance.ProcedureWarningOnlyMessage)
		End Select

		If ClaimRow IsNot Nothing Then
			' Same form as ClaimProps, but the third argument is True.
			Dim dialog As New CreditorClaimForm2(ClaimRow.claim_id, AMAState.ManProcId, True, False, False)
			If dialog.ShowDialog = DialogResult.OK Then
				DoCommand("Refresh")
			End If
		End If
	End Sub

	''' <summary>
	''' Reduces the building's building_sum and building_rest by the claim's amounts, but only for a
	''' claim counted in the register: included, its own root, no exclude date, status other than 1,
	''' not archived. For example, a building sum of 1,000,000 and a claim of 250,000 leave 750,000.
	''' Only the first returned building row is changed, and any failure is rethrown with a wrapping
	''' message.
	''' </summary>
	Private Sub UpdateRegistryClaimBuildingSum()
		Try
			If Me.ClaimRow.include AndAlso Not Me.ClaimRow.Isroot_idNull AndAlso Me.ClaimRow.root_id = Me.ClaimRow.claim_id AndAlso
			Me.ClaimRow.Isexclude_dateNull AndAlso Me.ClaimRow.status <> 1 AndAlso Not Me.ClaimRow.is_archive Then
				Dim buildingDS = BuildingBO.GetById(ClaimRow.building_id)
				Dim buildingRow = buildingDS.Building(0)
				buildingRow.building_sum -= ClaimRow.building_sum
				buildingRow.building_rest -= Me.ClaimRow.building_rest
				BuildingBO.Update(buildingDS)
			End If
		Catch ex As Exception
			Throw New Exception("Ошибка при обновлении суммы по объекту строительства", ex)
		End Try
	End Sub

	Private Sub MoveClaim()

		Try
			If Common.g_IsEnterprise AndAlso
			Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Update) Then

				Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
				Return
			End If
		Catch ex As Exception
			_logger.Error(ex)
			Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
			Return
		End Try

		If ClaimRow IsNot Nothing Then
			Dim dialog As New MoveClaimForm2(Me.ClaimRow, AMAState.ManProcId)
			If dialog.ShowDialog() = DialogResult.OK Then
				' On OK, the building totals are reduced using the current row's values before the
				' grid is refreshed.
				UpdateRegistryClaimBuildingSum()
				DoCommand("Refresh")
			End If
		End If
	End Sub

	Private Sub SetClaimGroup()
		Try

			If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Update) Then

				Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
				Return
			End If
		Catch ex As Exception
			_logger.Error(ex)
			Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
			Return
		End Try

		If Alert.YesNo(AMAState.MainForm, "Вы уверены, что хотите объединить выделенные требования в совместное?") Then
			' A fresh group id is used only when no selected row already belongs to a group.
			Dim claimGroupId As Guid = Guid.NewGuid()

			Dim kPList As List(Of CreditorClaimRow) = AMAState.SelectedRows.Cast(Of CreditorClaimRow).ToList()

			'Лист с выделенными строками
			Dim clonedList As New List(Of CreditorClaimRow)
			' Snapshot of the user's own selection, taken before kPList is extended. Only these
			' rows are offered as the main claim.
			clonedList.AddRange(kPList)

			'Получаем список идентификаторов групп выделенных требований
			Dim groupIds = kPList.Where(Function(row) Not row.Isclaim_group_idNull).Select(Function(row) row.claim_group_id).Distinct().ToList()


			If groupIds.Count > 0 Then
				Dim selectedClaimIds As List(Of Guid) = kPList.Select(Function(row) row.claim_id).ToList()

				' Each pass overwrites claimGroupId, so when the selection spans groups G1 and G2,
				' every row ends up in whichever group comes last in groupIds. Members of each
				' group that were not selected are added to kPList.
				For Each groupId As Guid In groupIds
					claimGroupId = groupId
					' The first selected row in the group serves as the reference, and its own id
					' is excluded from the query.
					Dim kpMain = kPList.FirstOrDefault(Function(row) Not row.Isclaim_group_idNull AndAlso row.claim_group_id = claimGroupId)
					Dim rightDS = CreditorClaimBO.GetByClaimGroupIdWithoutCurrent(claimGroupId, kpMain.claim_id)
					If rightDS.CreditorClaim.Count > 0 Then
						Dim listKP As List(Of CreditorClaimRow) = rightDS.CreditorClaim.Where(Function(row) Not selectedClaimIds.Contains(row.claim_id)).ToList()
						kPList.AddRange(listKP)

						'Добавленные требования больше не добавляются повторно
						selectedClaimIds.AddRange(listKP.Select(Function(kp) kp.claim_id).ToList())
					End If
				Next
			End If

			' The contact check runs on the expanded list, so a pulled-in co-creditor with the
			' same contact as a selected row blocks the merge.
			If kPList.Select(Function(row) row._contact_id).Distinct().Count() < kPList.Count Then
				Alert.Info(AMAState.MainForm, "Нельзя добавить контрагента, уже являющегося сокредитором требования!")
				Return
			End If

			Dim versionKP As CreditorClaimRow = Nothing
			Dim ClaimDialog As New MainClaimSelectionForm(clonedList, AMAState.ManProcId, True)
			If ClaimDialog.ShowDialog() = DialogResult.OK Then
				versionKP = ClaimDialog.SelectedClaim
			End If

			If versionKP Is Nothing Then
				Alert.Info(AMAState.MainForm, "Не выбрано основное требование для объединения")
				Return
			End If

			Dim TempClaimDS As New CreditorRegistryDS()

			' Each row is copied into a temporary dataset, overwritten from the main claim and
			' saved. claim_no and number_line are copied only into rows that already have a value.
			For Each selectedRow As CreditorClaimRow In kPList
				TempClaimDS.CreditorClaim.ImportRow(selectedRow)
				' Finds the imported copy by claim_id so that the changes go to the temporary row,
				' not to the grid row.
				Dim TempClaimRow = TempClaimDS.CreditorClaim.Rows.Cast(Of CreditorClaimRow)().FirstOrDefault(Function(row) row.claim_id = selectedRow.claim_id)
				With TempClaimRow
					CreditorClaimBO.CloneFieldValue(versionKP, TempClaimRow)
					.claim_group_id = claimGroupId
					.claim_sum = versionKP.claim_sum
					If Not .Isclaim_noNull Then .claim_no = versionKP.claim_no
					If Not .Isnumber_lineNull Then .number_line = versionKP.number_line

					CreditorClaimBO.Update(TempClaimRow, TempClaimRow, False, TempClaimDS, Nothing, True)
				End With
			Next
			DoCommand("Refresh")
		End If
	End Sub

	Private Sub Import()

		Try
			' Clipboard import needs update permission. No refresh follows.
			If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Update) Then

				Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
				Return
			End If
		Catch ex As Exception
			_logger.Error(ex)
			Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
			Return
		End Try

		Dim dialog As New BuildingClipboardImporter()
		dialog.ImportFromClipboard()
	End Sub

	Private Sub OpenImportTemplate()
		' Opening the sample file needs no permission check.
		Dim dialog As New BuildingClipboardImporter()
		dialog.OpenSampleFile()
	End Sub

	Private Sub RepaymentSelectedClaims()
		Dim claims = AMAState.SelectedRows.OfType(Of CreditorClaimRow)()
		' Ungrouped claims are taken as they are. From each group, only the first selected row
		' represents the joint claim.
		Dim alone = claims.Where(Function(row) row.Isclaim_group_idNull)
		Dim mainRow = claims.Where(Function(row) Not row.Isclaim_group_idNull).GroupBy(Function(row) row.claim_group_id).Select(Function(group) group.First())

		' Keeps only unpaid candidates: included, root, not archived, not excluded and not
		' historical.
		Dim rows = alone.Concat(mainRow).Where(Function(row) row.include AndAlso row.root_id = row.claim_id AndAlso Not row.is_archive AndAlso Not row._exclude AndAlso Not row._is_hist)
		If rows.Count > 0 Then
			' Counts candidates before the filter. For example, three ungrouped rows plus two rows
			' of one group give 3 + 1 = 4, even if some of them fail the filter.
			Dim RegisterSum As Integer = alone.Count() + mainRow.Count()
			Dim form = Global.Accounts.MassRepaymentForm.CreateByClaims(rows.Select(Function(row) row.claim_id), RegisterSum, AMAState.ManProcId, DB.g_Connection)
			form.ShowDialog(AMAState.MainForm)
			DoCommand("Refresh")
		Else
			Alert.Warning(AMAState.MainForm, "Нужно выбрать непогашенные требования, включенные в реестр!")
		End If
	End Sub

	Private Sub RepaymentClaimsByBuilding()
		' Repayment by building works on the whole procedure and does not depend on the selection.
		Dim form = Global.Accounts.MassRepaymentForm.CreateByBuilding(AMAState.ManProcId, DB.g_Connection)
		form.ShowDialog(AMAState.MainForm)
		DoCommand("Refresh")
	End Sub
End Class
End Namespace
