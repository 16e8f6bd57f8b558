' Sends a requested document id to the modal dialog that produces it. OpenDocumentForRequest tests
' the id against the shared lookup tables in a fixed order and opens the form for the first match.
' It returns True when it handled the id, or False so the caller can use its own handling.
' TryHandleViewDocument does the same for document-view rows: asset-provision report ids go to
' OpenDocumentEditor, which first checks whether the procedure has any recorded deals. Besides the
' read-only shared tables, the code reads only the WorkspaceState it is given and the main
' controller singleton.
Imports System.Text
Imports Newtonsoft.Json
Imports OBVEVO.Analytics
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.Deals
Imports OBVEVO.Domain.PacketRequest
Imports OBVEVO.Domain.Workers.PacketRequest
Imports GARTARO.PacketRequest.Factory
Imports GARTARO.PacketRequest.Forms
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms.Helpers

Namespace ManagerProcedureForms
''' <summary>
''' Has only shared members and no instance state, so every entry point can be called without
''' creating an instance.
''' </summary>
Public Class DocumentActions2

	''' <summary>
	''' Ids that open the debtor form on its account tab, but only outside the two
	''' external-management procedure types.
	''' </summary>
	Private Shared ReadOnly PauSonDocIds As Long() = New Long() {319, 10045, 10114, 10151, 10383, 10447}
	''' <summary>
	''' Membership is tested first, then the position in this array is read.
	''' </summary>
	Private Shared ReadOnly DebtorSigningsSonDocIds As Long() = New Long() {324, 10156, 10356, 10357}
	''' <summary>
	''' The only ids TryHandleViewDocument claims; every other row returns False to the caller.
	''' </summary>
	Private Shared ReadOnly AssetsProvisionReportSonDocIds As Long() = New Long() {10555, 10557, 10556}

	''' <summary>
	''' Maps an id to the request types passed to the packet request form. The last five entries
	''' each hold a one-element array whose single element is the enum's zero value, because New
	''' RequestTypeEnum(0) {} sets the upper bound to 0.
	''' </summary>
	Private Shared ReadOnly SingleDocById As New Dictionary(Of Long, RequestTypeEnum()) From {
		{10417, {RequestTypeEnum.SB}},
		{10379, {RequestTypeEnum.SB}},
		{10608, {RequestTypeEnum.SB}},
		{10609, {RequestTypeEnum.SB}},
		{10404, {RequestTypeEnum.EGRUL}},
		{10382, {RequestTypeEnum.EGRUL}},
		{10384, {RequestTypeEnum.Egrip}},
		{10405, {RequestTypeEnum.Egrip}},
		{10406, {RequestTypeEnum.Rosniidm}},
		{10396, {RequestTypeEnum.Rosniidm}},
		{10448, {RequestTypeEnum.ZhilisheFL}},
		{10441, {RequestTypeEnum.ZhilisheFL}},
		{10385, {RequestTypeEnum.Transport}},
		{10407, {RequestTypeEnum.Transport}},
		{10386, {RequestTypeEnum.Kommersant}},
		{10408, {RequestTypeEnum.Kommersant}},
		{10015, {RequestTypeEnum.ReqForma1}},
		{10014, {RequestTypeEnum.ReqForma1}},
		{10026, {RequestTypeEnum.BKI}},
		{10149, {RequestTypeEnum.BKI}},
		{317, {RequestTypeEnum.BKI}},
		{10017, {RequestTypeEnum.Egrip}},
		{10140, {RequestTypeEnum.Egrip}},
		{308, {RequestTypeEnum.Egrip}},
		{10021, {RequestTypeEnum.ZhilisheFL}},
		{10141, {RequestTypeEnum.Rosniidm}},
		{10028, {RequestTypeEnum.Snils}},
		{10144, {RequestTypeEnum.Snils}},
		{312, {RequestTypeEnum.Snils}},
		{10020, {RequestTypeEnum.RegistryOffice}},
		{10147, {RequestTypeEnum.RegistryOffice}},
		{315, {RequestTypeEnum.RegistryOffice}},
		{10018, {RequestTypeEnum.Transport}},
		{10142, {RequestTypeEnum.Transport}},
		{310, {RequestTypeEnum.Transport}},
		{10024, {RequestTypeEnum.Kommersant}},
		{10146, {RequestTypeEnum.Kommersant}},
		{314, {RequestTypeEnum.Kommersant}},
		{10027, {RequestTypeEnum.Snils}},
		{10143, {RequestTypeEnum.Snils}},
		{311, {RequestTypeEnum.Snils}},
		{10022, {RequestTypeEnum.ZhilisheFL}},
		{10037, {RequestTypeEnum.Egrip}},
		{255, {RequestTypeEnum.Egrip}},
		{10118, {RequestTypeEnum.Egrip}},
		{294, {RequestTypeEnum.Egrip}},
		{10032, {RequestTypeEnum.ZhilisheFL}},
		{10449, {RequestTypeEnum.ZhilisheFL}},
		{10034, {RequestTypeEnum.Snils}},
		{10117, {RequestTypeEnum.Snils}},
		{10036, {RequestTypeEnum.Transport}},
		{10121, {RequestTypeEnum.Transport}},
		{10038, {RequestTypeEnum.Kommersant}},
		{256, {RequestTypeEnum.Kommersant}},
		{10119, {RequestTypeEnum.Kommersant}},
		{10035, {RequestTypeEnum.EGRUL}},
		{253, {RequestTypeEnum.EGRUL}},
		{10033, {RequestTypeEnum.Snils}},
		{10116, {RequestTypeEnum.Snils}},
		{10005, New RequestTypeEnum(0) {}},
		{10375, New RequestTypeEnum(0) {}},
		{10397, New RequestTypeEnum(0) {}},
		{10460, New RequestTypeEnum(0) {}},
		{10468, New RequestTypeEnum(0) {}}
	}

	''' <summary>
	''' Checked by plain equality and only after the three tables above and the signings array fail
	''' to match.
	''' </summary>
	Private Shared ReadOnly IntroductionNotice As Long = 447

	''' <summary>
	''' The value is used as the caption of the creditor notification form; all six ids share the
	''' same caption.
	''' </summary>
	Private Shared ReadOnly NotifySingleDocById As New Dictionary(Of Long, String) From {
		{10046, "Уведомление кредиторов о введении процедуры"},
		{10258, "Уведомление кредиторов о введении процедуры"},
		{10378, "Уведомление кредиторов о введении процедуры"},
		{10401, "Уведомление кредиторов о введении процедуры"},
		{10576, "Уведомление кредиторов о введении процедуры"},
		{10577, "Уведомление кредиторов о введении процедуры"}
	}

	''' <summary>
	''' Used only when the procedure is not a user-defined type (see the check in
	''' OpenDocumentForRequest).
	''' </summary>
	Private Shared ReadOnly OtherDocByFOR As Long() = New Long() {
		435, 436, 461, 76, 50
	}

	Public Shared Function OpenDocumentForRequest(ByVal sonDoc As Long, ByVal state As WorkspaceState) As Boolean

		' Обработка LORDATEC
		If PauSonDocIds.Contains(sonDoc) Then
			' For the two external-management types, none of these ids appears in any later table,
			' so the function falls through and returns False.
			If (state.ProcedureID <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew) AndAlso
				state.ProcedureID <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagement)) Then

				Dim accountsForm As New DebtorForm(state.ManProcId)
				accountsForm.tabProps.SelectedTab = accountsForm.tabAccount

				' The hint is attached to Shown so it appears over the dialog once the dialog is
				' visible, rather than before it exists.
				AddHandler accountsForm.Shown,
					Sub()
						Alert.Info(accountsForm, "Добавьте в LORDATEC все известные вам счета должника и нажмите кнопку ""Сформировать документы""")
					End Sub

				accountsForm.ShowDialog(state.MainForm)
				Return True
			End If
		End If

		If SingleDocById.ContainsKey(sonDoc) Then

			' The older packet form is used when the setting asks for it or when the procedure is
			' not for an individual. Only the individual-debtor case with the new flow enabled
			' reaches the union form.
			If Settings.Instance.UseOldPacketRequest OrElse Not DBCommon.ProcedureForPhysical(state.ProcedureID) Then
				Dim packetRequestForm = New PacketRequestForm(state.ManProcId, PartyKind.Debtor, CType(SingleDocById(sonDoc), DBCommon.RequestTypeEnum()))
				With packetRequestForm
					.ShowDialog(state.MainForm)
				End With
			Else
				' The bridge carries the workspace ids into the factory. It receives the union
				' form as its owner window before that form is shown.
				Dim bridge As New PacketRequestBridge(WorkspaceState.CurrentManagerId, state.DebtorID, state.ManProcId, state.ProcedureID, state.MainForm)
				Dim packetRequestExternal = PacketRequestFactory.ExternalFactory.BuildUnionPacketRequestExternal(DB.g_Connection, bridge, SingleDocById(sonDoc), False)
				Using unionPacketRequestForm = New UnionPacketRequestForm(packetRequestExternal, PathHelper.FormsPath, PacketRequestKind.KO)
					bridge.SetOwnerWindow(unionPacketRequestForm)
					unionPacketRequestForm.ShowDialog(state.MainForm)
				End Using
			End If

			Return True
		End If

		' Уведомление кредиторов о введении процедуры
		If NotifySingleDocById.ContainsKey(sonDoc) Then
			' The form gets its ids from the passed state and from
			' WorkspaceState.CurrentManagerId.
			Dim creditorNotifyForm As New CreditorsNotificationForm(state.ManProcId, WorkspaceState.CurrentManagerId, state.DebtorID, state.ProcedureID)
			creditorNotifyForm.Text = NotifySingleDocById(sonDoc)
			creditorNotifyForm.ShowDialog(state.MainForm)
			Return True
		End If

		If DebtorSigningsSonDocIds.Contains(sonDoc) Then
			' Position in DebtorSigningsSonDocIds picks the worker type, so the array order must
			' be kept. Indexes 0 and 1 (324, 10156) pass Nothing, 2 (10356) passes T8
			' and 3 (10357) passes T8a.
			Dim index = Array.IndexOf(DebtorSigningsSonDocIds, sonDoc)
			Dim worker_type As TypeWorkerPacketRequest = Nothing
			If index > 1 Then
				worker_type = If(index = 2, TypeWorkerPacketRequest.T8, TypeWorkerPacketRequest.T8a)
			End If
			Dim wsel As New WorkersPacketRequestForm(state.DebtorID, state.ManProcId,
								   worker_type)
			wsel.ShowDialog(state.MainForm)
			Return True
		End If

		' An id reaches this check only if none of the earlier tables matched it.
		If sonDoc = IntroductionNotice Then
			ShowFinancialAnalysisForm(state)
			Return True
		End If

		' The short-circuit means OtherDocByFOR is consulted only for procedures that are not
		' user-defined.
		If Not DBCommon.IsUserProcedureType(state.ProcedureID) AndAlso OtherDocByFOR.Contains(sonDoc) Then
			Dim type = DBCommon.GetProcedureType(state.ProcedureID, Nothing)
			' Debt restructuring, property realization and deceased-debtor procedures get the mass
			' report dialog. Every other procedure type gets the section dialog.
			If type = DBCommon.ManagerProcedureType.DebtRestructuring OrElse type = DBCommon.ManagerProcedureType.PropertyRealization OrElse type = DBCommon.ManagerProcedureType.DeceasedDebtor Then
				ReportLauncher.ShowMassReportDialog(state.ManProcId, state.ProcedureID, state.MainForm, False)
			Else
				ReportLauncher.ShowSectionDialog(state.ManProcId, state.ProcedureID, state.MainForm)
			End If
			Return True
		End If

		Return False

	End Function

	Private Shared Sub ShowFinancialAnalysisForm(ByVal state As WorkspaceState)
		' The license state decides whether the analysis can be opened at all.
		Dim warningState = LicenseManager3.GetProcedureState(state.ManProcId)
		Select Case warningState
			Case ValidationState.WarningState
				' A warning only shows an alert and then carries on to the form. Only the
				' read-only state leaves without opening it.
				Alert.Warning(state.MainForm, Settings.Instance.ProcedureWarningOnlyMessage)
			Case ValidationState.ReadOnlyState
				ProcedureReadOnlyDialog.ShowOwned(state.MainForm)
				Exit Sub
		End Select

		Dim analysisForm As New PersonFinancialAnalysisForm(state.DebtorID, state.ManProcId, state.ProcedureID)

		Dim PDT As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(state.ManProcId).ManagerProcedure.Item(0)
		' Nothing happens unless the user confirms the analysis with OK.
		If analysisForm.ShowDialog(state.MainForm) = DialogResult.OK Then
			' The form's JSON model is read once for the report flag and then passed unchanged to
			' the generator.
			Dim data As String = analysisForm._modelJson
			Dim showNotIncludedInReport As Boolean = False
			Dim dUsual = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(data)
			' A missing key leaves the flag False. CBool converts the value Newtonsoft produced
			' for that JSON property.
			If dUsual.ContainsKey("notIncludedInReport") Then
				showNotIncludedInReport = CBool(dUsual("notIncludedInReport"))
			End If
			' The click action is sent on every confirmed analysis. The second action is sent only
			' when the flag is set.
			Dim ga = New GoogleAnalytics()
			ga.SendAction("Финансовый анализ ФЛ.", "Click", "Финансовый анализ ФЛ.")
			If showNotIncludedInReport Then
				ga.SendAction("Финансовый анализ ФЛ.", "Показывать требования кредиторов, не включенные в реестр", "Финансовый анализ ФЛ с требованиями кредиторов, не включенными в реестр")
			End If
			Dim SM As New FinancialReportGenerator(state.ManProcId, WorkspaceState.CurrentManagerId, state.DebtorID, WorkspaceState.CurrentUser.Id, True, data, state.MainForm)
			Dim saveProcess As New FormProgress("Генерация документа", SM)
			saveProcess.StartPosition = FormStartPosition.CenterParent
			' The generator is started before its progress dialog is shown modally with the
			' generator attached, and it receives the same flag that was read from the model.
			SM.Start(showNotIncludedInReport)
			saveProcess.ShowDialog(state.MainForm)
		End If
	End Sub

	Public Shared Function TryHandleViewDocument(ByVal row As ViewDocumentsDS.ViewDocumentsRow, ByVal state As WorkspaceState) As Boolean
		' The row's document Guid is turned into a numeric id so it can be matched against the
		' long array.
		Dim sonDoc = CType(Util.ConvertGuidToLong(row.dd_document_id), Long)
		If AssetsProvisionReportSonDocIds.Contains(sonDoc) Then
			HandleAssetsProvisionReport(row, state)
			Return True
		End If
		Return False
	End Function

	Private Shared Sub HandleAssetsProvisionReport(ByVal row As ViewDocumentsDS.ViewDocumentsRow, ByVal state As WorkspaceState)
		OpenDocumentEditor(row.dd_document_id, row.action_id, state)
	End Sub

	Private Shared Sub OpenDocumentEditor(ByVal sonDoc As Guid, ByVal actionId As Guid, ByVal state As WorkspaceState)
		' With no deals recorded (no procedure row, empty deal JSON or an empty list), the user is
		' asked before the editor opens.
		If GetCountOfDealsRecords(state.ManProcId) = 0 Then
			Dim sb As New StringBuilder
			sb.Append("Данные по сделкам не заполнены, ")
			sb.AppendLine("чтобы заполнить данные, перейдите в раздел Анализ сделок.")
			sb.AppendLine()
			sb.Append("Перейти в раздел?")
			Using dialog As New FormCustomDialog(Application.ProductName, sb.ToString(), "Перейти", "Сформировать без сделок", SystemIcons.Question, 481, 171, False, True)
				dialog.ShowDialog(state.MainForm)
				' Any result other than Yes or No, such as closing the dialog, ends the method
				' without opening anything.
				Select Case dialog.CustomDialogResult

					Case FormCustomDialog.CustomDialogResults.Yes
						' Yes sends the user to the deals form instead of the editor; the document
						' is not generated in this call.
						ShowDealsForm(state.MainForm)
						Exit Sub

					Case FormCustomDialog.CustomDialogResults.No

						' This path opens the same editor as the else branch but does not attach
						' the open-button analytics handler.
						Dim controller As MainController = DirectCast(AMABaseController.Instance, MainController)
						controller.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.ViewDocumentsEditor, Nothing)
						Using h As New ActionEditForm(state.ManProcId, actionId, sonDoc, state.MainForm, True, WorkspaceState.CurrentUser.Id, Nothing, "")
							If h.ShowDialog(state.MainForm) = DialogResult.OK Then
								' The main view is refreshed only when the editor closes with OK.
								controller.DoCommand("Refresh")
							End If
							Exit Sub
						End Using
				End Select
			End Using
		Else

			Dim myController As MainController = DirectCast(AMABaseController.Instance, MainController)
			myController.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.ViewDocumentsEditor, Nothing)

			Using h As New ActionEditForm(state.ManProcId, actionId, sonDoc, state.MainForm, True, WorkspaceState.CurrentUser.Id, Nothing, "")
				Dim dlgResult As DialogResult = DialogResult.None
				Try
					' The handler is shared, so it is removed in Finally to detach it from this
					' form instance even if ShowDialog throws.
					AddHandler h.btnOpen.Click, AddressOf OnOpenButtonClick
					dlgResult = h.ShowDialog(state.MainForm)
				Finally
					RemoveHandler h.btnOpen.Click, AddressOf OnOpenButtonClick
				End Try

				If dlgResult = DialogResult.OK Then
					myController.DoCommand("Refresh")
				End If
			End Using
		End If
	End Sub

	Private Shared Sub OnOpenButtonClick(ByVal sender As Object, ByVal e As EventArgs)
		Dim controller As MainController = DirectCast(AMABaseController.Instance, MainController)
		' Reads the controller's current state rather than any passed state, and sends nothing
		' when no procedure is selected.
		If (controller.AMAState.ProcedureID <> Guid.Empty) Then

			Dim procedureName = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(controller.AMAState.ProcedureID, Nothing))

			Dim eventName = "Заключение о признаках фиктивного/преднамеренного банкротства (из мероприятий)"
			GoogleAnalytics.Instance().SendAction("Анализ сделок", eventName, procedureName)
		End If
	End Sub

	Private Shared Function GetCountOfDealsRecords(manProcId As Guid) As Integer
		Dim manam As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(manProcId)
		' No procedure row counts as zero deals rather than failing.
		If manam.ManagerProcedure.Count = 0 Then Return 0
		Dim PDT As ManagerProcedureDS.ManagerProcedureRow = manam.ManagerProcedure.Item(0)
		' A null or empty deal_json column also counts as zero, so deserialization runs only on
		' non-empty text.
		If PDT.Isdeal_jsonNull() OrElse String.IsNullOrEmpty(PDT.deal_json) Then Return 0

		Dim model = JsonConvert.DeserializeObject(Of BankrupsyModel)(PDT.deal_json)
		' The count is the number of entries in the model's deals collection after the stored JSON
		' is deserialized.
		Return model.Сделки.Count
	End Function

	Private Shared Sub ShowDealsForm(owner As IWin32Window)
		' The deals form is disposed after its modal dialog closes; it gets no procedure id from
		' this method.
		Using form As New DealsForm
			form.ShowDialog(owner)
		End Using
	End Sub
End Class

End Namespace
