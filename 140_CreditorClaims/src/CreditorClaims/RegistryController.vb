' Drives the current-claims registry screen: it decides which commands are enabled or checked,
' runs them, and builds the toolbar and menu actions for that screen. Commands arrive through
' DoCommand, which lets only enabled ones run and routes them to printing the registry report,
' mass repayment or an Excel export of repayment history. Any other command goes to the
' GridViewBase base class. The constructor stores the newest controller in a shared field, and the
' shared helpers IsPhysicalProcedure, CreateOtherMenu and Actions2.NewClaimMenu read procedure
' state through it, so a controller must be built before they are called. Physical procedures get
' four claim queues in the menus instead of five.
Imports OBVEVO.Data

Namespace CreditorClaims
	Public Class RegistryController
		Inherits GridViewBase
	''' <summary>
	''' Holds the most recently constructed controller (or whatever the property last set), giving
	''' shared methods access to the current AMAState; it stays Nothing until the first constructor
	''' runs.
	''' </summary>
	Private Shared _registryCurControllerInstance As RegistryController = Nothing
	''' <summary>
	''' Returns True when the current procedure type is debt restructuring or property realization,
	''' or when the first manager-procedure row for the current ManProcId has one of those two types
	''' as its parent. It returns False when there is no row or the parent is null.
	''' </summary>
	Public Shared Function IsPhysicalProcedure() As Boolean
		Dim restructuringId As System.Guid = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.DebtRestructuring)
		Dim realizationId As System.Guid = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.PropertyRealization)


		' The procedure's own type is checked first, so the database lookup below runs only when
		' this check does not match.
		Dim procedureId As System.Guid = RegistryCurControllerInstance.AMAState.ProcedureID
		If procedureId = restructuringId _
		OrElse procedureId = realizationId Then
			Return True
		End If

		' Only the first returned row is examined; any further rows do not affect the result.
		Dim procedures As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureDataTable = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(RegistryCurControllerInstance.AMAState.ManProcId).ManagerProcedure
		If procedures.Count > 0 Then
			If Not procedures(0).Isp_parent_idNull Then
				Dim parentId As System.Guid = procedures(0).p_parent_id
				If parentId = restructuringId _
				OrElse parentId = realizationId Then
					Return True
				End If
			End If
		End If

		Return False
	End Function

		Public Sub New(ByVal view As OBVEVO.UIBase.IView)
			MyBase.New(view)
			' Registers this instance as the shared current controller, replacing any earlier one,
			' which the shared menu builders depend on.
			_registryCurControllerInstance = Me
		End Sub
		Public Shared Property RegistryCurControllerInstance() As RegistryController
			Get
				Return _registryCurControllerInstance
			End Get
			Set(ByVal Value As RegistryController)
				_registryCurControllerInstance = Value
			End Set
		End Property

		''' <summary>
		''' IsPhysicalProcedure is evaluated at build time, so both submenus are sized for the
		''' procedure that is current when the menu is created and do not change later.
		''' </summary>
		Public Shared Function CreateOtherMenu() As OBVEVO.UIBase.Action
			Return New OBVEVO.UIBase.ActionToolbar("OtherMenu", "Ещё", String.Empty, OBVEVO.UIBase.ActionTypes.Menu, New OBVEVO.UIBase.Action() {Actions2.DistributeMoney(IsPhysicalProcedure()), Actions2.MoveToOtherQueueMenu(IsPhysicalProcedure())}) With {.IsVisibleText = True}
		End Function
		''' <summary>
		''' Builder status is tested before physical status, so a debtor flagged as both is treated
		''' as Builder; a debtor with neither flag becomes Standart.
		''' </summary>
		Protected ReadOnly Property TypeDeptor() As ObjectKind
			Get
				If MyBase.AMAState.IsBuilderDeptor Then
					Return ObjectKind.Builder
				ElseIf MyBase.AMAState.IsPhysicalDeptor Then
					Return ObjectKind.Physical
				Else
					Return ObjectKind.Standart
				End If
			End Get
		End Property
		''' <summary>
		''' These four commands need a selected procedure, because each one reads ManProcId or
		''' ProcedureID from AMAState; all other ids defer to the base class.
		''' </summary>
		Public Overrides Function EnabledCommand(ByVal commandId As String) As Boolean
			Dim isSelected As Boolean = MyBase.AMAState.IsProcedureSelected

			Select Case commandId
				Case "PrintRegistryCurrent", "GridSettingsMenu", "Filters", "MassRepaymentClaims"
					Return isSelected
				Case Else
					Return MyBase.EnabledCommand(commandId)
			End Select
		End Function

		''' <summary>
		''' Each section toggle is checked only when the stored section key equals its own id, so at
		''' most one of the two is checked at a time.
		''' </summary>
		Public Overrides Function CheckedCommand(ByVal commandId As String) As Boolean
			Select Case commandId
				Case "RegistryClaimCurSection"
					Return MyBase.AMAState.RegistryClaimCurSectionKey = "RegistryClaimCurSection"
				Case "RegistryCreditorCurSection"
					Return MyBase.AMAState.RegistryClaimCurSectionKey = "RegistryCreditorCurSection"
				Case Else
					Return MyBase.CheckedCommand(commandId)
			End Select
		End Function
		''' <summary>
		''' Builds the per-queue submenu from MenuKeys.DistributeClaimNames. The physical variant
		''' has one slot fewer and only indexes 0 to 3 are filled, so with five names it yields four
		''' actions labelled 1 to 4. Otherwise every name gets an action, labelled with its index
		''' plus one.
		''' </summary>
		Public Shared Function CreateQueueActions(Optional ByVal forPhysicalPerson As Boolean = False) As OBVEVO.UIBase.Action()
			Dim count As Integer = MenuKeys.DistributeClaimNames.Count()
			Dim actions As OBVEVO.UIBase.Action()
			If forPhysicalPerson Then
				actions = New OBVEVO.UIBase.Action(count - 2) {}
			Else
				actions = New OBVEVO.UIBase.Action(count - 1) {}
			End If

			For i As Integer = 0 To count - 1
				If (forPhysicalPerson AndAlso i < 4) OrElse Not forPhysicalPerson Then
					actions(i) = New OBVEVO.UIBase.Action(MenuKeys.DistributeClaimNames(i), String.Format("{0}-я очередь", i + 1))
				End If
			Next i
			Return actions
		End Function
		''' <summary>
		''' Ignores commands that EnabledCommand rejects, shows a wait cursor while the command runs
		''' and restores the default cursor in Finally, even after an error.
		''' </summary>
		Public Overrides Sub DoCommand(ByVal commandId As String)
			If EnabledCommand(commandId) Then
				OBVEVO.Common.GAppContext.Instance.MainForm.Cursor = System.Windows.Forms.Cursors.WaitCursor

				Try
					Select Case commandId
						Case "ServiceInstruction"
							Process.Start(Interop.Instruction.InstructionUrlHelper.GetUrl(Interop.Instruction.InstructionUrlIds.CurrentClaimsRegistry))
						Case "PrintRegistryCurrent"
							PrintRegistryCurrent()
						Case "MassRepaymentClaims"
							MassRepaymentClaims()
						Case "ExportExcelHistoryList"
							ExportExcelHistoryList()
						Case Else
							MyBase.DoCommand(commandId)
					End Select
				Catch ex As System.Exception
					OBVEVO.Common.Alert.ShowErrorBox(ex)
				Finally
					OBVEVO.Common.GAppContext.Instance.MainForm.Cursor = System.Windows.Forms.Cursors.Default
				End Try
			End If
		End Sub
		''' <summary>
		''' In the enterprise edition the user needs the employer-create permission for the project
		''' group, or the method stops with a warning. Without a main debtor account the user is
		''' asked whether to open the form anyway.
		''' </summary>
		Private Sub MassRepaymentClaims()
			If OBVEVO.Common.Common.g_IsEnterprise Then
				If Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, MyBase.AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
					OBVEVO.Common.Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
					Return

				End If
			End If
			Dim hasMainAccount As Boolean = OBVEVO.Data.BO.DeptorAccountBO.HasMainDeptorAccount(MyBase.AMAState.ManProcId)
			' OrElse short-circuits, so the Yes/No question appears only when no main account
			' exists; answering No ends the method.
			If hasMainAccount OrElse OBVEVO.Common.Alert.YesNo(Nothing, "Для массового погашения требований необходимо создать основной счёт должника. Это можно сделать на форме свойств должника, на вкладке ""счета""." & vbCrLf & vbCrLf & "Открыть форму массового погашения требований?") Then
				Using repaymentForm As MassRepaymentForm2 = New MassRepaymentForm2(MyBase.AMAState.ManProcId, MyBase.AMAState.ProcedureID, MyBase.AMAState.DebtorID)
					If repaymentForm.ShowDialog(MyBase.AMAState.MainForm) = System.Windows.Forms.DialogResult.OK Then
						' Goes back through DoCommand, so the refresh is also subject to
						' EnabledCommand and the base-class handling.
						DoCommand("Refresh")
					End If
				End Using
			End If
		End Sub
		''' <summary>
		''' The print area offers only the Excel export menu, which holds the claim-list grid report
		''' and the repayment-history export.
		''' </summary>
		Public Overrides ReadOnly Property PrintActions() As OBVEVO.UIBase.Action()
			Get
				Return New OBVEVO.UIBase.Action() {Actions2.ExportExcelMenu}
			End Get
		End Property

		''' <summary>
		''' Collects options from CurrentClaimsRegistryForm, loads the current claims, filters them,
		''' fills a RegistryCurrentContext with procedure dates and names, and generates the
		''' registry report. The enterprise permission check here is the same one used for mass
		''' repayment.
		''' </summary>
		Private Sub PrintRegistryCurrent()
			Dim registryForm As CurrentClaimsRegistryForm

			If OBVEVO.Common.Common.g_IsEnterprise Then
				If Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, MyBase.AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
					OBVEVO.Common.Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
					Return

				End If
			End If
			' The informational notice appears only while the user setting is on and the procedure
			' has unconfirmed claim history; ticking the dialog checkbox turns the setting off so
			' the notice is not shown again.
			If OBVEVO.Common.Settings.Instance.ShowWarning410RegistryCurrent AndAlso OBVEVO.Data.BO.CreditorClaimHistoryBO.HasAnyNotConfirmedClaimHistory(MyBase.AMAState.ManProcId) Then
				Dim message As String = "С версии 4.1 в Реестре текущих требований не отображаются погашения связанные с неподтверждёнными расходами."
				Dim caption As String = System.Windows.Forms.Application.ProductName
				Using warningForm As New GARTARO.Data.CS.CustomMessageBox.FormMessageWithCheckBox(message, caption, System.Windows.Forms.MessageBoxIcon.Asterisk, System.Windows.Forms.MessageBoxButtons.OK, 450)
					warningForm.ShowDialog(MyBase.AMAState.MainForm)
					If warningForm.DontShowAgain Then
						OBVEVO.Common.Settings.Instance.ShowWarning410RegistryCurrent = False
					End If
				End Using
			End If

			registryForm = New CurrentClaimsRegistryForm()
			' The Finally block disposes the options form whether the user cancels, the report is
			' produced or an exception occurs.
			Try
			If registryForm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
				Dim claimsData As OBVEVO.Data.CreditorRegistryDS = New OBVEVO.Data.CreditorRegistryDS()
				' The form's only-unpaid flag is passed inverted as the last argument of the
				' loader.
				OBVEVO.Data.BO.CreditorClaimBO.GetListCurrent(MyBase.AMAState.ManProcId, claimsData, 0, True, Not registryForm.OnlyNotPayedClaims)

				Dim context As New OBVEVO.Reports.RegistryCurrentContext()

				Dim procedureRow As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow = OBVEVO.Data.BO.ManagerProcedureBO.GetById(WorkspaceState.CurrentManagerId, MyBase.AMAState.ProcedureID, MyBase.AMAState.DebtorID).ManagerProcedure(0)
				' Resolution dates take priority: the start date uses proc_start_resolute when
				' present and procedure_start otherwise; the manager-assignment and end dates
				' below follow the same pattern.
				If procedureRow.Isproc_start_resoluteNull Then
					context.DateStart = procedureRow.procedure_start
				Else
					context.DateStart = procedureRow.proc_start_resolute
				End If

				context.DateFinish = DateTime.Now
				Dim creditors As IEnumerable(Of OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow)
				' For a physical debtor the name is declined into the genitive case from the
				' declension data; for other debtors the stored debtor name is used as it is.
				If MyBase.AMAState.IsPhysicalDeptor Then
					Dim declension As OBVEVO.Domain.Declension.DeclensionFIOInfo = OBVEVO.Data.BO.DebtorDeclension.GetNameDeclension(OBVEVO.Data.BO.DeptorBO.GetById(procedureRow.deptor_id).Deptor(0))
					context.DeptorName = GARTARO.NameDeclension.Core.DeclensionUtils.GetFullName(declension, OBVEVO.Domain.Declension.Padezh.Genitive)
				Else
					context.DeptorName = OBVEVO.Data.BO.DeptorBO.GetDeptorName(procedureRow.deptor_id, Nothing, Nothing)
				End If

				context.ManagerTitle = OBVEVO.Data.BO.ProcedureBO.GetById(MyBase.AMAState.ProcedureID, Nothing).Procedure(0).managertitle
				context.ManagerShortname = GetManagerShortName(procedureRow.manager_id)

				If procedureRow.Isassigned_manager_resoluteNull Then
					context.DateAssignedManager = procedureRow.assigned_manager_date
				Else
					context.DateAssignedManager = procedureRow.assigned_manager_resolute
				End If


				If procedureRow.Isprocedure_continueNull Then
					context.DateProcedureEnd = procedureRow.procedure_finish
				Else
					context.DateProcedureEnd = procedureRow.procedure_continue
				End If

				' Unpaid mode keeps claims whose sum differs from the confirmed paid sum and whose
				' date is not in the future, e.g. a claim of 1000 with 1000 confirmed as paid is
				' dropped. The other mode keeps every claim dated up to now.
				If registryForm.OnlyNotPayedClaims Then
					creditors = From claim In claimsData.CreditorClaim Where claim.claim_sum <> claim._confirmed_sum_paid AndAlso Not claim.claim_date > DateTime.Now Select claim
				Else
					creditors = From claim In claimsData.CreditorClaim Where claim.claim_date <= DateTime.Now Select claim
				End If
				' A Guid compared with Nothing is compared with Guid.Empty, so the creditor filter
				' and the creditor name apply only when a creditor was actually chosen.
				If registryForm.SelectedCreditorId <> Nothing Then
					creditors = creditors.Where(Function(c) c._contact_id = registryForm.SelectedCreditorId)

					Dim contact As OBVEVO.Data.ContactDS.ContactRow = OBVEVO.Data.BO.ContactBO.GetById(registryForm.SelectedCreditorId, Nothing).Contact.FirstOrDefault()
					If contact IsNot Nothing Then
						context.CreditorName = contact.ContactFullName
					End If
				End If

				Dim table As New System.Data.DataTable()

				' CopyToDataTable throws on an empty sequence, so an empty result keeps the blank
				' table and the merge below adds no rows.
				If creditors.Count() > 0 Then
					table = creditors.CopyToDataTable()
				End If

				' Merging into a fresh typed dataset hands the report the CreditorRegistryDS
				' schema whether or not any claims matched.
				Dim resultData As New OBVEVO.Data.CreditorRegistryDS()
				resultData.CreditorClaim.Merge(table)

				context.Data = resultData
				context.IsPhysicalProcedure = IsPhysicalProcedure()
				context.ProcedureId = MyBase.AMAState.ProcedureID
				context.GroupAward = registryForm.GroupAwardLines
				context.PrintClaimDate = registryForm.ByClaimDate
				context.PrintClaimProcedure = registryForm.ByClaimProcedure
				context.OnlyNotPayedClaims = registryForm.OnlyNotPayedClaims
				' The document is produced by the "common::registry_current" key, and the
				' ERegistryCurrent element is added before generation starts.
				Dim document As OBVEVO.Reports.CS.ReportLib.IDocument = OBVEVO.Reports.CS.ReportLib.DocumentFactory.TheInstance.Produce("common::registry_current", context)

				document.AddElement(New OBVEVO.Reports.ERegistryCurrent())

				Dim generator As OBVEVO.Reports.CS.ReportLib.GenerationController = New OBVEVO.Reports.CS.ReportLib.GenerationController(document, False)
				generator.Generate()
			End If
			Finally
				registryForm.Dispose()
			End Try
		End Sub

		''' <summary>
		''' Builds initials plus surname: a first name starting with A, a middle name starting with
		''' B and last name X give "A. B. X". A null name part is skipped together with its ". "
		''' suffix.
		''' </summary>
		Public Function GetManagerShortName(ByVal managerId As System.Guid) As String
			Dim shortName As String = String.Empty

			Dim manager As OBVEVO.Data.ManagerDS.ManagerRow = OBVEVO.Data.BO.ManagerBO.GetById(managerId).Manager(0)
			If Not manager.IsfirstnameNull Then
				shortName = manager.firstname.Substring(0, 1) & ". "
			End If

			If Not manager.IsmiddlenameNull Then
				shortName = shortName & manager.middlename.Substring(0, 1) & ". "
			End If

			shortName = shortName & manager.lastname

			Return shortName
		End Function

		''' <summary>
		''' Not offered in the lite edition. Asks for a period, loads the repayments in it, and
		''' exports them to Excel behind a progress dialog. Statistics are sent only after a
		''' non-empty export has run.
		''' </summary>
		Private Sub ExportExcelHistoryList()
			If OBVEVO.Common.Common.g_IsLite Then
				OBVEVO.Common.Alert.Info(MyBase.AMAState.MainForm, "Данный функционал недоступен для редакции ЛАЙТ.")
				Return
			End If

			' The period form gets its ManProcId from the main controller instance, while the
			' history query below uses this controller's AMAState.ManProcId.
			Dim manProcId As System.Guid = CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).AMAState.ManProcId

			Using periodForm As New GARTARO.Data.CS.CustomMessageBox.Forms.FormPeriodSelection(manProcId, GARTARO.Data.CS.CustomMessageBox.Controller.PeriodSelectionController.GetSettingsForHistory())
				Dim periodDialogResult As DialogResult = periodForm.ShowDialog(MyBase.AMAState.MainForm)

				' Cancelling the period dialog ends the export without a message or statistics.
				If periodDialogResult <> System.Windows.Forms.DialogResult.OK Then
					Return
				End If

				Dim historyRows As IEnumerable(Of GARTARO.Data.CS.Documents.ExportExcel.Model.CreditorClaimHistory.HistoryRowExcelModel) = GetHistoryRows(MyBase.AMAState.ManProcId, periodForm.GetStartPeriodDate, periodForm.GetEndPeriodDate)
				If Not historyRows.Any() Then
					OBVEVO.Common.Alert.Info(MyBase.AMAState.MainForm, "В выбранном периоде нет погашений.")
					Return
				End If

				Dim excelTable As New GARTARO.Data.CS.Documents.ExportExcel.Model.CurrentCreditorClaimHistory.CurrentCreditorClaimHistoryExcelTable(MyBase.AMAState.ManProcId, periodForm.GetStartPeriodDate, periodForm.GetEndPeriodDate, historyRows, periodForm.GetCheckBoxStates)
				Dim exportController As New GARTARO.Data.CS.Documents.ExportExcel.ExportExcelController(MyBase.AMAState.MainForm, excelTable)
				Using progressForm As New OBVEVO.Common.FormProgress("Генерация документа", exportController)
				' Generation is started before the modal progress dialog is shown, and ShowDialog
				' blocks until that dialog closes.
				exportController.StartGeneratingProcess()
				progressForm.ShowDialog(MyBase.AMAState.MainForm)
				End Using

				SendStatistic(Interop.Datamart.DMStatisticSections.ExportCurrentCreditorClaimHistoriesInExcel)
			End Using
		End Sub

		''' <summary>
		''' Runs GetHistoryListQuery on the shared connection, reusing the command object from the
		''' history DAO with its text replaced, and maps each row to an Excel model. Any error is
		''' rethrown as a BOException that keeps the original as the inner exception.
		''' </summary>
		Private Function GetHistoryRows(ByVal manproc_id As System.Guid, ByVal periodStart As System.DateTime, ByVal periodEnd As System.DateTime) As IEnumerable(Of GARTARO.Data.CS.Documents.ExportExcel.Model.CreditorClaimHistory.HistoryRowExcelModel)
			Try
				Dim rows As New List(Of GARTARO.Data.CS.Documents.ExportExcel.Model.CreditorClaimHistory.HistoryRowExcelModel)()

				Using command As IDbCommand = (New OBVEVO.Data.DAO.CreditorClaimHistoryDAO(OBVEVO.Data.DB.g_Connection)).SelectAllCommand
					command.CommandText = GetHistoryListQuery()

					' Parameters are added in the order they appear in the query text, and both
					' period bounds are passed as dates.
					command.AddParameterWithValue("@manproc_id", manproc_id, DbType.Guid)
					command.AddParameterWithValue("@period_start", periodStart, DbType.[Date])
					command.AddParameterWithValue("@period_end", periodEnd, DbType.[Date])

					Using reader As IDataReader = command.ExecuteReader()
						Do While reader.Read()
							rows.Add(New GARTARO.Data.CS.Documents.ExportExcel.Model.CreditorClaimHistory.HistoryRowExcelModel(reader, False))
						Loop
					End Using

					' The list is fully read before the command is disposed, so callers can
					' enumerate it after the connection work ends.
					Return rows
				End Using
			Catch ex As Exception
				Throw New OBVEVO.Data.BOException("Произошла ошибка при получении списка погашений", ex)
			End Try
		End Function

		''' <summary>
		''' Selects each repayment with its claim, registry queue and creditor INN/OGRN. Rows are
		''' limited to queues 11 to 15, the same numbers the new-claim actions use, to the given
		''' procedure, and to payment dates inside the period with both ends included. The filters
		''' on CR in the WHERE clause also drop repayments whose claim has no registry row.
		''' </summary>
		Private Function GetHistoryListQuery() As String
			Dim query As New System.Text.StringBuilder()
			query.Append("SELECT CR.contact_id AS contact_id, CR.queue AS claim_queue, ")
			query.Append("CC.claim_id AS claim_id, CC.claim_sum AS claim_sum, ")
			query.Append("CCH.date_paid AS hist_paid_date, CCH.sum_paid AS hist_paid_sum, ")
			query.Append("C.inn, C.ogrn ")
			query.Append("FROM ((CreditorClaimHistory AS CCH ")
			query.Append("LEFT JOIN CreditorClaim AS CC ON CC.claim_id = CCH.claim_id) ")
			query.Append("LEFT JOIN CreditorRegistry AS CR ON CR.registry_id = CC.registry_id) ")
			query.Append("LEFT JOIN Creditor AS C ON CR.contact_id = C.contact_id ")
			query.Append("WHERE CR.queue >= 11 AND CR.queue <= 15 AND CR.manproc_id = @manproc_id AND CCH.date_paid >= @period_start AND CCH.date_paid <= @period_end ")
			Return query.ToString()
		End Function

		''' <summary>
		''' Sends the statistic through the main controller, so AMABaseController.Instance must be a
		''' MainController or the cast throws.
		''' </summary>
		Private Shared Sub SendStatistic(ByVal section As Interop.Datamart.DMStatisticSections)
			CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).DoSendStatisticToDatamart(section, Nothing)
		End Sub
		''' <summary>
		''' Shared action definitions for the registry screen. Their command ids are the strings
		''' that EnabledCommand, CheckedCommand and DoCommand match on, so renaming an id here means
		''' changing those Select Case branches as well.
		''' </summary>
		Public Class Actions2
			''' <summary>
			''' Both section actions are of the Checked type, and their check state comes from
			''' CheckedCommand comparing the stored section key.
			''' </summary>
			Public Shared RegistryClaimSection As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action("RegistryClaimCurSection", "Текущие требования", "claim-list.png", OBVEVO.UIBase.ActionTypes.Checked)
			Public Shared RegistryCreditorSection As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action("RegistryCreditorCurSection", "Кредиторы по ТТ", "creditor-list.png", OBVEVO.UIBase.ActionTypes.Checked)

			Public Shared CreditorProperties As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action("CreditorProps", "Свойства", "TOpenInfo.png")
			Public Shared DeleteCreditor As OBVEVO.UIBase.Action = New OBVEVO.UIBase.ActionToolbar("DelCreditor", "Удалить", "TDelete.png") With {.IsVisibleText = True}
			Public Shared CreditorCard As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action("CreditorCard", "Карта кредитора", String.Empty)
			Public Shared CreditorMenu As OBVEVO.UIBase.ActionToolbar = New OBVEVO.UIBase.ActionToolbar("OtherMenu", "Ещё", String.Empty, OBVEVO.UIBase.ActionTypes.Menu, New OBVEVO.UIBase.Action() {CreditorCard}) With {.IsVisibleText = True}

			Public Shared PrintRegistry As OBVEVO.UIBase.Action = New OBVEVO.UIBase.ActionToolbar("PrintRegistryCurrent", "Печать реестра", "TPrint.png") With {.IsVisibleText = True}
			Public Shared MassRepayment As OBVEVO.UIBase.Action = New OBVEVO.UIBase.ActionToolbar("MassRepaymentClaims", "Погасить требования", "new_claim.png") With {.IsAdd = True, .IsVisibleText = True}

			Public Shared ClaimProperties As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action("ClaimProps", "Свойства", "TOpenInfo.png")
			Public Shared DeleteClaim As OBVEVO.UIBase.Action = New OBVEVO.UIBase.ActionToolbar("DelClaim", "Удалить", "TDelete.png") With {.IsVisibleText = True}
			Public Shared CloneClaim As OBVEVO.UIBase.Action = New OBVEVO.UIBase.ActionToolbar("CloneClaim", "Клонировать", "TCopy.png") With {.IsVisibleText = True}

			Public Shared MoveToFirstQueue As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action("MoveClaimToFirstQueue", "1-я очередь", String.Empty)
			Public Shared MoveToSecondQueue As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action("MoveClaimToSecondQueue", "2-я очередь", String.Empty)
			Public Shared MoveToThirdQueue As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action("MoveClaimToThirdQueue", "3-я очередь", String.Empty)
			Public Shared MoveToFourthQueue As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action("MoveClaimToFourthQueue", "4-я очередь", String.Empty)
			Public Shared MoveToFifthQueue As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action("MoveClaimToFifthQueue", "5-я очередь", String.Empty)

			''' <summary>
			''' Queue numbers 11 to 15 are passed to the queue-name helper for the labels, and the
			''' same range bounds the history export query.
			''' </summary>
			Public Shared NewClaimQueue1 As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action("NewClaim1", OBVEVO.Common.StringUtils.CreditorQueueName2(11, 0, False, OBVEVO.Domain.Declension.Padezh.Nominative))
			Public Shared NewClaimQueue2 As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action("NewClaim2", OBVEVO.Common.StringUtils.CreditorQueueName2(12, 0, False, OBVEVO.Domain.Declension.Padezh.Nominative))
			Public Shared NewClaimQueue3 As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action("NewClaim3", OBVEVO.Common.StringUtils.CreditorQueueName2(13, 0, False, OBVEVO.Domain.Declension.Padezh.Nominative))
			Public Shared NewClaimQueue4 As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action("NewClaim4", OBVEVO.Common.StringUtils.CreditorQueueName2(14, 0, False, OBVEVO.Domain.Declension.Padezh.Nominative))
			Public Shared NewClaimQueue5 As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action("NewClaim5", OBVEVO.Common.StringUtils.CreditorQueueName2(15, 0, False, OBVEVO.Domain.Declension.Padezh.Nominative))

			Public Shared GridReport As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action("GridReport", "Список требований", String.Empty)
			Public Shared ExportHistoryList As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action("ExportExcelHistoryList", "Список погашений", String.Empty)

			''' <summary>
			''' The export menu is created when this class is initialized and reuses the GridReport
			''' and ExportHistoryList instances defined just above it.
			''' </summary>
			Public Shared ExportExcelMenu As OBVEVO.UIBase.ActionToolbar = New OBVEVO.UIBase.ActionToolbar("MenuExportExcel", "Экспорт в MS Excel", String.Empty, OBVEVO.UIBase.ActionTypes.Menu, New OBVEVO.UIBase.Action() {GridReport, ExportHistoryList}) With {.IsVisibleText = True}

			''' <summary>
			''' The menu length depends only on IsPhysicalProcedure: four new-claim items for a
			''' physical procedure and five otherwise. This reads the shared current controller.
			''' </summary>
			Public Shared Function NewClaimMenu(ByVal deptorType As ObjectKind) As OBVEVO.UIBase.Action
				Dim items As OBVEVO.UIBase.Action()
				If RegistryController.IsPhysicalProcedure() Then
					items = New OBVEVO.UIBase.Action() {NewClaimQueue1, NewClaimQueue2, NewClaimQueue3, NewClaimQueue4}
				Else
					items = New OBVEVO.UIBase.Action() {NewClaimQueue1, NewClaimQueue2, NewClaimQueue3, NewClaimQueue4, NewClaimQueue5}
				End If

				Return New OBVEVO.UIBase.ActionToolbar("NewClaimMenu", "Зарегистрировать требование", "new_claim.png", OBVEVO.UIBase.ActionTypes.Menu, items) With {.IsAdd = True, .IsVisibleText = True}
			End Function


			''' <summary>
			''' The submenu items come from CreateQueueActions, so their ids are the
			''' DistributeClaimNames entries rather than fixed action fields.
			''' </summary>
			Public Shared Function DistributeMoney(ByVal forPhysicalPerson As Boolean) As OBVEVO.UIBase.Action
				Return New OBVEVO.UIBase.ActionToolbar("DistrributeMoney", "Распределить сумму", String.Empty, OBVEVO.UIBase.ActionTypes.Menu, CreateQueueActions(forPhysicalPerson))
			End Function


			''' <summary>
			''' Reuses the shared move actions; the fifth-queue move is left out when
			''' forPhysicalPerson is True.
			''' </summary>
			Public Shared Function MoveToOtherQueueMenu(ByVal forPhysicalPerson As Boolean) As OBVEVO.UIBase.Action
				Dim items As OBVEVO.UIBase.Action()
				If forPhysicalPerson Then
					items = New OBVEVO.UIBase.Action() {MoveToFirstQueue, MoveToSecondQueue, MoveToThirdQueue, MoveToFourthQueue}
				Else
					items = New OBVEVO.UIBase.Action() {MoveToFirstQueue, MoveToSecondQueue, MoveToThirdQueue, MoveToFourthQueue, MoveToFifthQueue}
				End If

				Return New OBVEVO.UIBase.ActionToolbar("MoveClaimToOtherQueueMenu", "Перенести в другую очередь", String.Empty, OBVEVO.UIBase.ActionTypes.Menu, items) With {.IsVisibleText = True}
			End Function
		End Class
	End Class
End Namespace
