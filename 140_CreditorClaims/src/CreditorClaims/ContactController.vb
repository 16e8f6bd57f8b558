' Drives the counterparty (contact) grid: it decides which commands are available from the current
' selection, routes each command to a handler, and records audit-log entries describing contact
' rows. DoCommand checks EnabledCommand first, sets a wait cursor and turns any exception into an
' error box. Most handlers run an enterprise-mode permission check, open a dialog and then
' re-issue "Refresh" so the grid reloads. The deletion path and the shared logging helpers use
' DescribeContact, which turns a ContactRow into a one-line "label: value" text. A shared field
' keeps the most recently created controller so other code can reach it.
Imports System.Text
Imports GARTARO.Common.CS
Imports OBVEVO.Common
Imports OBVEVO.UIBase
Imports OBVEVO.UIBase.Lookup
Imports GARTARO.Data.CS.CourtContact.CourtSync.Forms
Imports OBVEVO.Data
Imports log4net

Namespace CreditorClaims
	Public Class ContactController
		Inherits GridViewBase

		''' <summary>
		''' Shared by every instance; it records failed permission checks and the
		''' missing-contact-type case in DescribeContact.
		''' </summary>
		Private Shared Log As ILog = LogManager.GetLogger(GetType(ContactController))

		''' <summary>
		''' Holds whichever controller was constructed or assigned last. The constructor, Initialize
		''' and the property setter all overwrite it.
		''' </summary>
		Private Shared _instance As ContactController = Nothing

		''' <summary>
		''' Registers the new object as the shared instance, so creating a second controller
		''' replaces the first one for every caller of ContactControllerInstance.
		''' </summary>
		Public Sub New(view As OBVEVO.UIBase.IView)
			MyBase.New(view)
			_instance = Me
		End Sub

		Public Shared Property ContactControllerInstance As ContactController
			Get
				Return ContactController._instance
			End Get
			Set(value As ContactController)
				ContactController._instance = value
			End Set
		End Property

		''' <summary>
		''' The constructor has already stored the instance, so after this call the shared field
		''' holds the controller built here.
		''' </summary>
		Public Shared Sub Initialize(view As OBVEVO.UIBase.IView)
			ContactController._instance = New ContactController(view)
		End Sub

		''' <summary>
		''' Selection rules: property and clone commands need exactly one selected row; delete,
		''' print, envelope and bind need at least one. For example, with two rows selected,
		''' "ShowContactProps" is off but "ContactDelete" is on. Ids not listed here, including the
		''' double-click and key aliases handled in DoCommand, get the base class's answer.
		''' </summary>
		Public Overrides Function EnabledCommand(commandId As String) As Boolean
			Dim enabled_ = True
			Select Case commandId
				Case "ShowContactProps"
					enabled_ = MyBase.AMAState.IsSingle

				Case "CloneContact"
					enabled_ = MyBase.AMAState.IsSingle

				Case "ContactDelete"
					enabled_ = MyBase.AMAState.IsHasSelection

				Case "Print"
					enabled_ = MyBase.AMAState.IsHasSelection

				Case "PrintEnvelope"
					enabled_ = MyBase.AMAState.IsHasSelection

				Case "ContactBindToDeptor"
					enabled_ = MyBase.AMAState.IsHasSelection

				' The import commands are enabled here whatever the selection, even when the grid
				' has no rows.
				Case AppMenuCommands.Import.UniversalFromExcel.Contacts
					enabled_ = True

				Case "ServiceImportCreditorExcel"
					enabled_ = True

				' Returns straight away so that the base result is not overwritten by the default
				' True.
				Case Else
					Return MyBase.EnabledCommand(commandId)
			End Select
			Return enabled_
		End Function

		''' <summary>
		''' The only case is Case Else, so every id gets the base class's checked state.
		''' </summary>
		Public Overrides Function CheckedCommand(commandId As String) As Boolean
			Dim result As Boolean
			Select Case commandId
				Case Else
					result = MyBase.CheckedCommand(commandId)
			End Select
			Return result
		End Function

		''' <summary>
		''' Runs only when EnabledCommand allows it, so a disabled id does nothing and shows no
		''' message. The Finally block restores the cursor even when a handler throws, and the Catch
		''' shows the exception instead of passing it on.
		''' </summary>
		Public Overrides Sub DoCommand(commandId As String)
			If Me.EnabledCommand(commandId) Then
				GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
				Try
					Select Case commandId
						Case "ServiceInstruction"
							Process.Start(Interop.Instruction.InstructionUrlHelper.GetUrl(Interop.Instruction.InstructionUrlIds.Contacts))

						' "BInsert", "DClick", "BEnter" and "BDelete" are aliases for the named
						' commands. They are not listed in EnabledCommand, so the base class
						' decides whether they run, not the selection rules above.
						Case "NewContact", "BInsert"
							Me.CreateContact()

						Case "ShowContactProps", "DClick", "BEnter"
							Me.ShowContactProps()

						Case "CloneContact"
							Me.CloneContact()

						Case "ContactDelete", "BDelete"
							Me.DeleteContacts()

						Case "ContactBindToDeptor"
							Me.BindToDebtor()

						Case "UpdateCourts"
							Me.UpdateCourts()

						' "Refresh", "Print", "PrintEnvelope" and any other id are handled by the
						' base class.
						Case Else
							MyBase.DoCommand(commandId)
					End Select
				Catch ex As Exception
					Alert.ShowErrorBox(ex)
				Finally
					GAppContext.Instance.MainForm.Cursor = Cursors.Default
				End Try
			End If
		End Sub

		''' <summary>
		''' An upper bound of -1 gives a zero-length array, so the panel gets no items.
		''' </summary>
		Public Shared ReadOnly Property PanelActions As MenuItem2()
			Get
				Return New MenuItem2(-1) {}
			End Get
		End Property

		Public Overrides ReadOnly Property ToolbarActions As Action()
			Get
				Return New Action() {ContactController.ContactMenuActions.AddAction, ContactController.ContactMenuActions.UpdateCourtsAction, GridViewBase.ActionDefinitions.PrintEnvelopeAction, ContactController.ContactMenuActions.BindAction, ContactController.ContactMenuActions.DeleteAction, ContactController.ContactMenuActions.OtherMenuAction}
			End Get
		End Property

		''' <summary>
		''' Unlike the toolbar, the popup has a properties entry in place of the add and
		''' update-courts entries.
		''' </summary>
		Public Overrides ReadOnly Property PopupActions As Action()
			Get
				Return New Action() {ContactController.ContactMenuActions.ShowPropsAction, GridViewBase.ActionDefinitions.PrintEnvelopeAction, ContactController.ContactMenuActions.BindAction, ContactController.ContactMenuActions.DeleteAction, ContactController.ContactMenuActions.OtherMenuAction}
			End Get
		End Property

		''' <summary>
		''' The permission check applies only when g_IsEnterprise is set. If the check itself
		''' throws, the error is logged and shown, and no form opens. Guid.Empty tells OpenContact
		''' that a new contact is being created.
		''' </summary>
		Private Sub CreateContact()
			Try
				If Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
					Alert.Warning(Me.AMAState.MainForm, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
					Return
				End If
			Catch ex As Exception
				ContactController.Log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
				Alert.ShowErrorBox(ex)
				Return
			End Try
			Me.OpenContact(Guid.Empty, False)
		End Sub

		''' <summary>
		''' Has no permission check. It relies on CurrentRow being a ContactRow; any other row type
		''' makes DirectCast throw, which DoCommand then shows.
		''' </summary>
		Private Sub ShowContactProps()
			Me.OpenContact(DirectCast(Me.AMAState.CurrentRow, ContactDS.ContactRow).contact_id, False)
		End Sub

		''' <summary>
		''' Needs the Create permission, not Update, because a clone results in a new record. It
		''' opens the editor on the current row's id with isClone set to True.
		''' </summary>
		Private Sub CloneContact()
			Try
				If Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
					Alert.Warning(Me.AMAState.MainForm, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
					Return
				End If
			Catch ex As Exception
				ContactController.Log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
				Alert.ShowErrorBox(ex)
				Return
			End Try
			Me.OpenContact(DirectCast(Me.AMAState.CurrentRow, ContactDS.ContactRow).contact_id, True)
		End Sub

		''' <summary>
		''' A new contact (empty id) opens the counterparty lookup dialog only when both the
		''' access-link check and the analytics authorization pass. Otherwise, including every
		''' existing id, the edit form opens. For example, an empty id with no authorization opens
		''' ContactEditForm on Guid.Empty. Either dialog returning OK triggers a grid refresh.
		''' </summary>
		Private Sub OpenContact(ByVal contactId As Guid, Optional ByVal isClone As Boolean = False)
			If contactId = Guid.Empty AndAlso Settings.VerifyingAccessLink("") AndAlso OBVEVO.Analytics.API.ContactAPI.Instance.IsAuthorized() Then
				Dim lookupSettings As LookupSettings
				Try
					' This repeats the Create check, so when CreateContact is the caller the
					' permission is checked twice.
					If Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
						Alert.Warning(Me.AMAState.MainForm, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
						Return
					End If
				Catch ex As Exception
					ContactController.Log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
					Alert.ShowErrorBox(ex)
					Return
				End Try
				lookupSettings = New LookupSettings("Заполнение первичных данных", New LookupFilter() {LFilters.NewContacts}, TypeLookup.NewCounterparty)
				Dim formLookup As New StandartLookup.FormLookup(lookupSettings)
				If formLookup.ShowDialog(Me.AMAState.MainForm) = DialogResult.OK Then
					Me.DoCommand("Refresh")
				End If
			Else
				Dim editForm As New ContactEditForm(contactId, Guid.Empty, isClone, False)
				If editForm.ShowDialog(Me.AMAState.MainForm) = DialogResult.OK Then
					Me.DoCommand("Refresh")
				End If
			End If
		End Sub

		''' <summary>
		''' Needs the Delete permission and a Yes answer. Deletion is all-or-nothing: first every
		''' selected row is tested with CantDelete, and rows are deleted only if none is blocked.
		''' For example, if 3 rows are selected and 1 is still referenced, nothing is deleted and
		''' the usage form lists that one contact.
		''' </summary>
		Private Sub DeleteContacts()
			Try
				If Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.[Delete]) Then
					Alert.Warning(Me.AMAState.MainForm, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
					Return
				End If
			Catch ex As Exception
				ContactController.Log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
				Alert.ShowErrorBox(ex)
				Return
			End Try
			If Alert.YesNo(Me.AMAState.MainForm, "Вы уверены, что хотите удалить контрагента(ов)?") Then
				' flag records that at least one row was deleted (which triggers a refresh). flag2
				' is set exactly when deptorIsd gains an entry.
				Dim flag As Boolean = False
				Dim flag2 As Boolean = False
				Dim deptorIsd As New List(Of Model.CantDeleteInfoModel)()
				For Each row As ContactDS.ContactRow In Me.AMAState.SelectedRows
					Dim cantDeleteInfoModel As New Model.CantDeleteInfoModel(row.ContactFullName)
					If OBVEVO.Data.BO.ContactBO.CantDelete(row.contact_id, cantDeleteInfoModel, True) Then
						deptorIsd.Add(cantDeleteInfoModel)
						flag2 = True
					End If
				Next
				If Not deptorIsd.Any() Then
					For Each row2 As ContactDS.ContactRow In Me.AMAState.SelectedRows
						' The audit entry is written after the database delete. The in-memory row
						' still holds its values, so DescribeContact can describe it. It does look
						' up the contact type by type_id.
						OBVEVO.Data.BO.ContactBO.Delete(row2.contact_id)
						ContactController.AddLogsForRow(row2, "Удалена запись ", Me.AMAState.ManProcId, Nothing)
						' Only the first worker returned for this contact has its contact_id
						' cleared and saved; any further worker rows are left unchanged.
						Dim workerDS As WorkerDS = OBVEVO.Data.BO.WorkerBO.GetWorkerByCreditorId(row2.contact_id)
						If workerDS.Worker.Count > 0 Then
							Dim worker As WorkerDS.WorkerRow = workerDS.Worker(0)
							worker.contact_id = Nothing
							OBVEVO.Data.BO.WorkerBO.Update(workerDS)
						End If
						flag = True
					Next
				End If
				If flag Then
					Me.DoCommand("Refresh")
				End If
				If flag2 AndAlso deptorIsd.Any() Then
					Dim usageForm As New ContactUsageForm("Удаление контрагентов", deptorIsd.ToArray())
					usageForm.ShowDialog()
				End If
			End If
		End Sub

		''' <summary>
		''' Uses the Create permission like the other non-delete actions, then prints the list of
		''' all selected rows.
		''' </summary>
		Protected Overrides Sub DoPrint()
			Try
				If Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
					Alert.Warning(Me.AMAState.MainForm, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
					Return
				End If
			Catch ex As Exception
				ContactController.Log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
				Alert.ShowErrorBox(ex)
				Return
			End Try
			OBVEVO.Reports.BO.ReportBO.PrintContactList(Me.AMAState.SelectedRows)
		End Sub

		''' <summary>
		''' Stops with a warning when no procedure manager is set. With no selection it silently
		''' does nothing. Otherwise it builds one envelope per selected row and opens a single print
		''' preview.
		''' </summary>
		Protected Overrides Sub DoPrintEnvelope(ByVal addressKind As AddressKind)
			Try
				If Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
					Alert.Warning(Me.AMAState.MainForm, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
					Return
				End If
			Catch ex As Exception
				ContactController.Log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
				Alert.ShowErrorBox(ex)
				Return
			End Try
			If WorkspaceState.CurrentManagerId = Guid.Empty Then
				Alert.Warning(Me.AMAState.MainForm, "Нужно выбрать процедуру")
				Return
			End If
			If Me.AMAState.IsHasSelection Then
				' The upper bound is Count - 1, so the array has exactly one slot per selected
				' row. For example, 3 rows fill indices 0 to 2 through num.
				Dim array(Me.AMAState.SelectedRows.Count - 1) As GALRIRIX.PrintEnvelope.Data
				Dim num As Integer = 0
				' With EnvelopeFrom set to ManagerDeptor2 or ManagerSRO, the debtor's short name is used as the sender.
				' Any other value uses the full name.
				Dim text As String = IIf(Settings.Instance.EnvelopeFrom = Settings.EnvelopeFromEnum.ManagerDeptor2 OrElse Settings.Instance.EnvelopeFrom = Settings.EnvelopeFromEnum.ManagerSRO, Me.AMAState.DebtorShortName, Me.AMAState.DebtorName).ToString()
				For Each contactRow As ContactDS.ContactRow In Me.AMAState.SelectedRows
					array(num) = EnvelopeBuilder.CreateFromContact(WorkspaceState.CurrentManagerId, Me.AMAState.ProcedureID, text, contactRow, addressKind, Me.AMAState.DebtorID)
					num += 1
				Next
				GALRIRIX.PrintEnvelopeAPI.PrintEnvelope.ShowPrintPreview(Me.AMAState.MainForm, array)
			End If
		End Sub

		''' <summary>
		''' Needs the Update permission. The user picks a debtor of either kind (enterprise or
		''' physical person), and all selected contact ids are linked to it in one Insert call.
		''' Statistics are then sent and the grid refreshed. Cancelling the lookup changes nothing.
		''' </summary>
		Private Sub BindToDebtor()
			Try
				If Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Update) Then
					Alert.Warning(Me.AMAState.MainForm, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
					Return
				End If
			Catch ex As Exception
				ContactController.Log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
				Alert.ShowErrorBox(ex)
				Return
			End Try
			Dim formLookup As StandartLookup.FormLookup = New StandartLookup.FormLookup(New LookupSettings("Выбор процедуры", New LookupFilter() {LFilters.DebtorsEnterprise, LFilters.DebtorsPhysical}, TypeLookup.Lookup))
			If formLookup.ShowDialog(Me.AMAState.MainForm) = DialogResult.OK Then
				Dim deptorRow As DeptorDS.DeptorRow = DirectCast(formLookup.MyState.SelectItem, DeptorDS.DeptorRow)
				Dim arrayList As New ArrayList()
				For Each contactRow As ContactDS.ContactRow In Me.AMAState.SelectedRows
					arrayList.Add(contactRow.contact_id)
				Next
				OBVEVO.Data.BO.DeptorContactsBO.Insert(deptorRow.deptor_id, arrayList)
				' Assumes AMABaseController.Instance is a MainController; any other type makes
				' DirectCast throw after the links are already inserted.
				DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.ProjectContacts, Nothing)
				Me.DoCommand("Refresh")
			End If
		End Sub

		Private Sub UpdateCourts()
			' The comparison is >=, so a support date equal to the current moment still counts as
			' active. An expired date shows the activation form instead of syncing.
			If WorkspaceState.MaxSupportDate >= DateTime.Now Then
				Dim syncCourtForm As SyncCourtForm = SyncCourtForm.Create(OBVEVO.Data.DB.g_Connection, Settings.Instance.RRasLink)
				syncCourtForm.ShowDialog(Me.AMAState.MainForm)
			Else
				Dim updateCourtsForm As New SupportActivationForm()
				updateCourtsForm.Text = "Обновление данных по арбитражным судам"
				updateCourtsForm.StartPosition = FormStartPosition.CenterParent
				updateCourtsForm.ShowDialog(Me.AMAState.MainForm)
			End If
		End Sub

		''' <summary>
		''' Builds "Контрагент: &lt;full name&gt;" and appends ", Label: value" only for non-null
		''' columns. The contact type must exist: if it is missing, the method logs and throws, so
		''' the caller's logging fails. The transaction is passed to the type lookup only, not to
		''' the account-category lookup.
		''' </summary>
		Private Shared Function DescribeContact(row As ContactDS.ContactRow, Optional transaction As IDbTransaction = Nothing) As String
			Dim contactType As ContactTypeDS.ContactTypeRow = OBVEVO.Data.BO.ContactTypeBO.GetById(row.type_id, transaction).ContactType.FirstOrDefault()
			If contactType Is Nothing Then
				ContactController.Log.Error("Тип контрагента при создании записи в журнале событий NULL")
				Throw New Exception("Тип контрагента при создании записи в журнале событий NULL")
			End If
			Dim stringBuilder As New StringBuilder()
			stringBuilder.AppendFormat("Контрагент: {0}", row.ContactFullName)
			' The same columns mean different things per type. For persons, lastname, firstname
			' and middlename are name parts. For other types, lastname is the organisation name,
			' and firstname holds a tax code or a BIC. For banks, middlename is the correspondent
			' account.
			If contactType.person Then
				If Not row.IslastnameNull() Then
					stringBuilder.AppendFormat(", Фамилия: {0}", row.lastname)
				End If
				If Not row.IsfirstnameNull() Then
					stringBuilder.AppendFormat(", Имя: {0}", row.firstname)
				End If
				If Not row.IsmiddlenameNull() Then
					stringBuilder.AppendFormat(", Отчество: {0}", row.middlename)
				End If
				If Not row.IsinnNull() Then
					stringBuilder.AppendFormat(", ИНН: {0}", row.inn)
				End If
				If Not row.IsogrnNull() Then
					stringBuilder.AppendFormat(", ОГРНИП: {0}", row.ogrn)
				End If
				If Not row.Ispassport_idNull() Then
					Dim accountCategoryRow As AccountDS.AccountCategoryRow = OBVEVO.Data.BO.AccountCategoryBO.GetById(row.passport_id).AccountCategory.FirstOrDefault()
					If accountCategoryRow IsNot Nothing Then
						stringBuilder.AppendFormat(", Документ, удостоверяющий личность: {0}", accountCategoryRow.category_name)
					End If
				End If
				If Not row.Ispassport_seriesNull() Then
					stringBuilder.AppendFormat(", Серия: {0}", row.passport_series)
				End If
				If Not row.Ispassport_numberNull() Then
					stringBuilder.AppendFormat(", Номер: {0}", row.passport_number)
				End If
				If Not row.Ispassport_givenNull() Then
					stringBuilder.AppendFormat(", Выдан: {0}", row.passport_given)
				End If
			Else
				If Not row.IsshortnameNull() Then
					stringBuilder.AppendFormat(", Сокращённое наименование: {0}", row.shortname)
				End If
				If Not row.IslastnameNull() Then
					stringBuilder.AppendFormat(", Наименование: {0}", row.lastname)
				End If
				' And does not short-circuit, but both sides are plain Booleans. A type flagged
				' both tax and bank prints firstname twice, once as Код and once as БИК.
				If contactType.tax And Not row.IsfirstnameNull() Then
					stringBuilder.AppendFormat(", Код: {0}", row.firstname)
				End If
				If contactType.bank Then
					If Not row.IsfirstnameNull() Then
						stringBuilder.AppendFormat(", БИК: {0}", row.firstname)
					End If
					If Not row.IsmiddlenameNull() Then
						stringBuilder.AppendFormat(", Кор. счет: {0}", row.middlename)
					End If
				End If
				If Not row.IsdirectorNull() Then
					stringBuilder.AppendFormat(", Руководитель: {0}", row.director)
				End If
				If Not row.IsinnNull() Then
					stringBuilder.AppendFormat(", ИНН: {0}", row.inn)
				End If
				If Not row.IsogrnNull() Then
					stringBuilder.AppendFormat(", ОГРН: {0}", row.ogrn)
				End If
				If Not row.IskppNull() Then
					stringBuilder.AppendFormat(", КПП: {0}", row.kpp)
				End If
			End If
			' Accreditation text is added only for company or person types, and only when the flag
			' is not null. True and False produce opposite phrases.
			If (contactType.company Or contactType.person) AndAlso Not row.IsisAccreditedNull() Then
				stringBuilder.Append(IIf(row.isAccredited, ", Аккредитованная организация", ", Неаккредитованная организация"))
			End If
			' The address, phone and note sections below apply to every contact type: first the
			' registration address, then the postal address.
			If Not row.Ispost_indexNull() Then
				stringBuilder.AppendFormat(", Индекс местонахождения / регистрации: {0}", row.post_index)
			End If
			If Not row.Isregion1Null() Then
				stringBuilder.AppendFormat(", Регион местонахождения / регистрации: {0}", row.region1)
			End If
			If Not row.IscityNull() Then
				stringBuilder.AppendFormat(", Населённый пункт местонахождения / регистрации: {0}", row.city)
			End If
			If Not row.Isa_addressNull() Then
				stringBuilder.AppendFormat(", Адрес (улица) местонахождения / регистрации: {0}", row.a_address)
			End If
			If Not row.Ispost_index2Null() Then
				stringBuilder.AppendFormat(", Индекс для почтовых уведомлений: {0}", row.post_index2)
			End If
			If Not row.Isregion2Null() Then
				stringBuilder.AppendFormat(", Регион для почтовых уведомлений: {0}", row.region2)
			End If
			If Not row.Iscity2Null() Then
				stringBuilder.AppendFormat(", Населённый пункт для почтовых уведомлений: {0}", row.city2)
			End If
			If Not row.Isa_address2Null() Then
				stringBuilder.AppendFormat(", Адрес (улица) для почтовых уведомлений: {0}", row.a_address2)
			End If
			If Not row.Isphone_codeNull() Then
				stringBuilder.AppendFormat(", Телефонный код: {0}", row.phone_code)
			End If
			If Not row.IsphoneNull() Then
				stringBuilder.AppendFormat(", Телефон: {0}", row.phone)
			End If
			If Not row.IsemailNull() Then
				stringBuilder.AppendFormat(", Эл. почта: {0}", row.email)
			End If
			If Not row.IsfaxNull() Then
				stringBuilder.AppendFormat(", Факс: {0}", row.fax)
			End If
			If Not row.IscelphoneNull() Then
				stringBuilder.AppendFormat(", Мобильный: {0}", row.celphone)
			End If
			' A null structure flag prints no bank data at all. True prints each structured part
			' that is present. False prints only the free-text requisites.
			If Not row.Isbank_is_structuredNull() Then
				If row.bank_is_structured Then
					stringBuilder.Append(", Банковские данные структурированные")
					If Not row.Isbank_nameNull() Then
						stringBuilder.AppendFormat(", Банк: {0}", row.bank_name)
					End If
					If Not row.Isbank_branch_nameNull() Then
						stringBuilder.AppendFormat(", Отделение банка: {0}", row.bank_branch_name)
					End If
					If Not row.Isbank_korrschetNull() Then
						stringBuilder.AppendFormat(", Корр/счет: {0}", row.bank_korrschet)
					End If
					If Not row.Isbank_bikNull() Then
						stringBuilder.AppendFormat(", БИК: {0}", row.bank_bik)
					End If
					If Not row.Isbank_licschetNull() Then
						stringBuilder.AppendFormat(", Расчётный счет: {0}", row.bank_licschet)
					End If
				ElseIf Not row.Isbank_requisitesNull() Then
					stringBuilder.AppendFormat(", Банковские данные неструктурированные: {0}", row.bank_requisites)
				End If
			End If
			If Not row.IsdescriptionNull() Then
				stringBuilder.AppendFormat(", Примечание: {0}", row.description)
			End If
			Return stringBuilder.ToString()
		End Function

		''' <summary>
		''' Adds one entry per row to a single LogsController and saves once at the end, so all
		''' entries go through the same transaction. If any row lacks a contact type,
		''' DescribeContact throws before the save and no entries from this call are stored.
		''' </summary>
		Public Shared Sub AddLogsForDataSet(contacts As ContactDS, message As String, procedureId As Guid, Optional transaction As IDbTransaction = Nothing)
			Dim logsController As New LogsController()
			For Each contact As ContactDS.ContactRow In contacts.Contact.Rows
				logsController.AddLogsToRow(contact, message, ContactController.DescribeContact(contact, transaction), WorkspaceState.CurrentUser.Id, procedureId)
			Next
			logsController.SaveLogsToDB(transaction)
		End Sub

		''' <summary>
		''' The single-row form of AddLogsForDataSet; DeleteContacts calls it once per deleted row,
		''' and each call saves on its own.
		''' </summary>
		Public Shared Sub AddLogsForRow(row As ContactDS.ContactRow, message As String, procedureId As Guid, Optional transaction As IDbTransaction = Nothing)
			Dim logsController As New LogsController()
			logsController.AddLogsToRow(row, message, ContactController.DescribeContact(row, transaction), WorkspaceState.CurrentUser.Id, procedureId)
			logsController.SaveLogsToDB(transaction)
		End Sub

		''' <summary>
		''' Shared action definitions whose command ids must match the strings in EnabledCommand and
		''' DoCommand. Ids that this class does not handle, such as the section and update-courts
		''' ids, are passed to the base class.
		''' </summary>
		Public Class ContactMenuActions
			Public Shared AddAction As Action = New ActionToolbar("NewContact", "Добавить", "TAddButton.png") With {
				.IsAdd = True,
				.IsVisibleText = True
			}

			Public Shared ShowPropsAction As Action = New ActionToolbar("ShowContactProps", "Свойства", "TOpenInfo.png") With {
				.IsVisibleText = True
			}

			Public Shared DeleteAction As Action = New ActionToolbar("ContactDelete", "Удалить", "TDelete.png") With {
				.IsVisibleText = True
			}

			Public Shared BindAction As Action = New ActionToolbar("ContactBindToDeptor", "Привязать к процедуре", "TConnect.png") With {
				.IsVisibleText = True
			}

			Public Shared ImportAction As Action = New Action(GARTARO.Common.CS.AppMenuCommands.Import.UniversalFromExcel.Contacts, "Импорт контрагентов из MS Excel", String.Empty)

			''' <summary>
			''' A menu-type toolbar entry whose only child is ImportAction. ImportAction uses the
			''' same constant that EnabledCommand always enables.
			''' </summary>
			Public Shared OtherMenuAction As ActionToolbar = New ActionToolbar("OtherMenu", "Ещё", String.Empty, ActionTypes.Menu, New Action() {ContactMenuActions.ImportAction}) With {
				.IsVisibleText = True
			}

			Public Shared SectionByProcedureAction As Action = New Action("ContactSectionByProcedure", "По текущей процедуре", String.Empty)

			Public Shared SectionByTypeAction As Action = New Action("ContactSectionByType", "По типу контрагента", String.Empty)

			Public Shared UpdateCourtsAction As Action = New ActionToolbar("UpdateCourts", "Обновить список судов", "TScales.png") With {
				.IsVisibleText = True
			}
		End Class
	End Class
End Namespace
