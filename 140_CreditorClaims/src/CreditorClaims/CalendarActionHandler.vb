' Routes calendar work items and some report documents in a creditor-claims workspace to the modal
' dialog that handles each one. DispatchCalendarAction tests a work id against several static id
' tables in a fixed order and opens the first matching form. It returns True when it handled the
' id and False so the caller can fall back. Every path takes its procedure, debtor and owner
' window from the WorkspaceState passed in, along with shared current-manager and current-user
' values. TryHandleReportDocument does the same for document rows: a small set of document ids
' goes through a check of saved deal data before the document editor opens.
Imports OBVEVO.Data
Imports OBVEVO.Common
Imports OBVEVO.Data.ManagerTaskGroupDS
Imports Interop.Datamart
Imports Interop.Instruction
Imports Interop.Elrolor
Imports OBVEVO.Data.BO
Imports Interop.Datamart.DMStatisticSections
Imports OBVEVO.CS
Imports OBVEVO.Domain.PacketRequest
Imports OBVEVO.Domain.PacketRequest.Fields
Imports OBVEVO.Domain.Workers.PacketRequest
Imports OBVEVO.Common.UIHelpers
Imports OBVEVO.PacketRequest.Forms
Imports OBVEVO.ActionLog
Imports OBVEVO.Common.CS
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms
Imports Newtonsoft.Json

Namespace CreditorClaims
''' <summary>
''' Holds no instance state: every member is Shared and every id table is read-only, so callers
''' reach the class only through its two public functions.
''' </summary>
Public Class CalendarActionHandler

    ''' <summary>
    ''' Work id that opens the personal financial analysis flow in PrepareEfrsbNewOperIsSet; it is
    ''' checked only after the tables above it have failed to match.
    ''' </summary>
    Private Shared ReadOnly NewOperId As Long = 447

    ''' <summary>
    ''' Order matters: DispatchCalendarAction picks the analysis type by position. Indexes 0 and 1
    ''' (324, 10156) give Notification, 2 (10356) gives T8, 3 (10357) gives
    ''' T8a. Appending or reordering ids changes which analysis opens.
    ''' </summary>
    Private Shared ReadOnly WorkersForAnalyzeDeals As Long() = New Long() {324, 10156, 10356, 10357}

    ''' <summary>
    ''' Work ids that open the debtor form on its accounts tab, unless the procedure is one of the
    ''' two external-management types; in that case the id falls through to the remaining checks in
    ''' DispatchCalendarAction.
    ''' </summary>
    Private Shared ReadOnly WorkersForAnalyzeNoCovered As Long() = New Long() {319, 10045, 10114, 10151, 10383, 10447}

    ''' <summary>
    ''' Maps a work id to the request types preselected in the packet request form. Several ids
    ''' share one type, but each id may appear only once, because the From initializer adds keys one
    ''' by one and a duplicate key would make the shared initializer throw when the class is first
    ''' used.
    ''' </summary>
    Private Shared ReadOnly Operations As New Dictionary(Of Long, RequestTypeEnum()) From
        {
            {10417, New RequestTypeEnum() {RequestTypeEnum.SB}},
            {10379, New RequestTypeEnum() {RequestTypeEnum.SB}},
            {10608, New RequestTypeEnum() {RequestTypeEnum.SB}},
            {10609, New RequestTypeEnum() {RequestTypeEnum.SB}},
            {10404, New RequestTypeEnum() {OBVEVO.Domain.PacketRequest.RequestTypeEnum.EGRUL}},
            {10382, New RequestTypeEnum() {OBVEVO.Domain.PacketRequest.RequestTypeEnum.EGRUL}},
            {10384, New RequestTypeEnum() {RequestTypeEnum.Egrip}},
            {10405, New RequestTypeEnum() {RequestTypeEnum.Egrip}},
            {10406, New RequestTypeEnum() {RequestTypeEnum.Rosniidm}},
            {10396, New RequestTypeEnum() {RequestTypeEnum.Rosniidm}},
            {10448, New RequestTypeEnum() {RequestTypeEnum.ZhilisheFL}},
            {10441, New RequestTypeEnum() {RequestTypeEnum.ZhilisheFL}},
            {10385, New RequestTypeEnum() {OBVEVO.Domain.PacketRequest.RequestTypeEnum.Transport}},
            {10407, New RequestTypeEnum() {OBVEVO.Domain.PacketRequest.RequestTypeEnum.Transport}},
            {10386, New RequestTypeEnum() {RequestTypeEnum.Kommersant}},
            {10408, New RequestTypeEnum() {RequestTypeEnum.Kommersant}},
            {10015, New RequestTypeEnum() {RequestTypeEnum.ReqForma1}},
            {10014, New RequestTypeEnum() {RequestTypeEnum.ReqForma1}},
            {10026, New RequestTypeEnum() {OBVEVO.Domain.PacketRequest.RequestTypeEnum.BKI}},
            {10149, New RequestTypeEnum() {OBVEVO.Domain.PacketRequest.RequestTypeEnum.BKI}},
            {317, New RequestTypeEnum() {OBVEVO.Domain.PacketRequest.RequestTypeEnum.BKI}},
            {10017, New RequestTypeEnum() {RequestTypeEnum.Egrip}},
            {10140, New RequestTypeEnum() {RequestTypeEnum.Egrip}},
            {308, New RequestTypeEnum() {RequestTypeEnum.Egrip}},
            {10021, New RequestTypeEnum() {RequestTypeEnum.ZhilisheFL}},
            {10141, New RequestTypeEnum() {RequestTypeEnum.Rosniidm}},
            {10028, New RequestTypeEnum() {RequestTypeEnum.Snils}},
            {10144, New RequestTypeEnum() {RequestTypeEnum.Snils}},
            {312, New RequestTypeEnum() {RequestTypeEnum.Snils}},
            {10020, New RequestTypeEnum() {OBVEVO.Domain.PacketRequest.RequestTypeEnum.RegistryOffice}},
            {10147, New RequestTypeEnum() {OBVEVO.Domain.PacketRequest.RequestTypeEnum.RegistryOffice}},
            {315, New RequestTypeEnum() {OBVEVO.Domain.PacketRequest.RequestTypeEnum.RegistryOffice}},
            {10018, New RequestTypeEnum() {OBVEVO.Domain.PacketRequest.RequestTypeEnum.Transport}},
            {10142, New RequestTypeEnum() {OBVEVO.Domain.PacketRequest.RequestTypeEnum.Transport}},
            {310, New RequestTypeEnum() {OBVEVO.Domain.PacketRequest.RequestTypeEnum.Transport}},
            {10024, New RequestTypeEnum() {RequestTypeEnum.Kommersant}},
            {10146, New RequestTypeEnum() {RequestTypeEnum.Kommersant}},
            {314, New RequestTypeEnum() {RequestTypeEnum.Kommersant}},
            {10027, New RequestTypeEnum() {RequestTypeEnum.Snils}},
            {10143, New RequestTypeEnum() {RequestTypeEnum.Snils}},
            {311, New RequestTypeEnum() {RequestTypeEnum.Snils}},
            {10022, New RequestTypeEnum() {RequestTypeEnum.ZhilisheFL}},
            {10037, New RequestTypeEnum() {RequestTypeEnum.Egrip}},
            {255, New RequestTypeEnum() {RequestTypeEnum.Egrip}},
            {10118, New RequestTypeEnum() {RequestTypeEnum.Egrip}},
            {294, New RequestTypeEnum() {RequestTypeEnum.Egrip}},
            {10032, New RequestTypeEnum() {RequestTypeEnum.ZhilisheFL}},
            {10449, New RequestTypeEnum() {RequestTypeEnum.ZhilisheFL}},
            {10034, New RequestTypeEnum() {RequestTypeEnum.Snils}},
            {10117, New RequestTypeEnum() {RequestTypeEnum.Snils}},
            {10036, New RequestTypeEnum() {OBVEVO.Domain.PacketRequest.RequestTypeEnum.Transport}},
            {10121, New RequestTypeEnum() {OBVEVO.Domain.PacketRequest.RequestTypeEnum.Transport}},
            {10038, New RequestTypeEnum() {RequestTypeEnum.Kommersant}},
            {256, New RequestTypeEnum() {RequestTypeEnum.Kommersant}},
            {10119, New RequestTypeEnum() {RequestTypeEnum.Kommersant}},
            {10035, New RequestTypeEnum() {OBVEVO.Domain.PacketRequest.RequestTypeEnum.EGRUL}},
            {253, New RequestTypeEnum() {OBVEVO.Domain.PacketRequest.RequestTypeEnum.EGRUL}},
            {10033, New RequestTypeEnum() {RequestTypeEnum.Snils}},
            {10116, New RequestTypeEnum() {RequestTypeEnum.Snils}},
            {10005, New RequestTypeEnum(0) {}},
            {10375, New RequestTypeEnum(0) {}},
            {10397, New RequestTypeEnum(0) {}},
            {10460, New RequestTypeEnum(0) {}},
            {10468, New RequestTypeEnum(0) {}}
        }

    ''' <summary>
    ''' Work ids that open the creditor notification form; the value becomes that form's window
    ''' title.
    ''' </summary>
    Private Shared ReadOnly NotifyLettersDebtorAndCreditor As New Dictionary(Of Long, String) From
            {
                { 10046, "Уведомление кредиторов о введении процедуры" },
                { 10258, "Уведомление кредиторов о введении процедуры" },
                { 10378, "Уведомление кредиторов о введении процедуры" },
                { 10401, "Уведомление кредиторов о введении процедуры" },
                { 10576, "Уведомление кредиторов о введении процедуры" },
                { 10577, "Уведомление кредиторов о введении процедуры" }
            }

    ''' <summary>
    ''' Work ids for the procedure report dialogs, honoured only when DBCommon.IsUserProcedureType
    ''' is False for the current procedure.
    ''' </summary>
    Private Shared ReadOnly NotifyLettersProcedure() As Long = New Long() {435, 436, 461, 76, 50}

    ''' <summary>
    ''' Checks the id tables in a fixed order, and the first match wins: accounts form, packet
    ''' request, creditor notification, deal analysis, financial analysis, then procedure reports.
    ''' Each handled branch shows a modal dialog owned by state.MainForm and returns True only after
    ''' the dialog closes. False means no table matched and nothing was shown.
    ''' </summary>
    Public Shared Function DispatchCalendarAction(workId As Long, state As WorkspaceState) As Boolean
        If WorkersForAnalyzeNoCovered.Contains(workId) Then
            ' External-management procedures skip the accounts form; there is no Else, so those
            ' ids continue to the checks below instead of returning.
            If Not state.ProcedureID.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew)) AndAlso Not state.ProcedureID.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagement)) Then
                Dim frmAccounts As New DebtorForm(state.ManProcId)
                frmAccounts.tabProps.SelectedTab = frmAccounts.tabAccount
                ' The hint is raised from Shown rather than before ShowDialog, so it appears over
                ' the already visible form and is owned by it.
                AddHandler frmAccounts.Shown,
                    Sub(sender As Object, e As EventArgs)
                        Alert.Info(frmAccounts, "Добавьте в LORDATEC все известные вам счета должника и нажмите кнопку ""Сформировать документы""")
                    End Sub
                frmAccounts.ShowDialog(state.MainForm)
                Return True
            End If
        End If
        If Operations.ContainsKey(workId) Then
            ' The older packet request form is used when the setting asks for it or when the
            ' procedure is not for a physical person; only physical-person procedures with the
            ' setting off take the external bridge path.
            If Settings.Instance.UseOldPacketRequest OrElse Not DBCommon.ProcedureForPhysical(state.ProcedureID) Then
                Dim formPacketRequest = New PacketRequestForm(state.ManProcId, PartyKind.Debtor, CType(Operations(workId), DBCommon.RequestTypeEnum()))
                formPacketRequest.ShowDialog(state.MainForm)
            Else
                ' The bridge carries the manager, debtor, procedure and owner window into the
                ' external factory, which also receives the shared connection and the request
                ' types listed for this id.
                Dim guiExternal = New PacketRequestBridge(WorkspaceState.CurrentManagerId,
                                                     state.DebtorID,
                                                     state.ManProcId,
                                                     state.ProcedureID,
                                                     state.MainForm)
                Dim packetRequestFormExternal = GARTARO.PacketRequest.Factory.PacketRequestFactory.ExternalFactory.BuildUnionPacketRequestExternal(DB.g_Connection,
                                                                                                                                    guiExternal,
                                                                                                                                    Operations(workId),
                                                                                                                                    False)
                ' SetOwnerWindow is called before ShowDialog so that windows raised through the
                ' bridge are owned by the packet request form rather than the main form; Using
                ' disposes the form once it closes.
                Using formPacketRequest = New GARTARO.PacketRequest.Forms.UnionPacketRequestForm(packetRequestFormExternal,
                                                                                             Helpers.PathHelper.FormsPath,
                                                                                             PacketRequestKind.KO)
                    guiExternal.SetOwnerWindow(formPacketRequest)
                    formPacketRequest.ShowDialog(state.MainForm)
                End Using
            End If
            Return True
        ElseIf NotifyLettersDebtorAndCreditor.ContainsKey(workId) Then

            'Уведомления кредиторов
            Dim formPacketRequest = New CreditorsNotificationForm(state.ManProcId,
                                                                  WorkspaceState.CurrentManagerId,
                                                                  state.DebtorID,
                                                                  state.ProcedureID)
            ' The caption comes from the table value, so ids that share a value also share a
            ' caption.
            formPacketRequest.Text = NotifyLettersDebtorAndCreditor(workId)
            formPacketRequest.ShowDialog(state.MainForm)
            Return True
        ElseIf WorkersForAnalyzeDeals.Contains(workId) Then
            'Определяем тип анализа в зависимости от Id работы
            Dim index As Integer = Array.IndexOf(WorkersForAnalyzeDeals, workId)
            ' IndexOf cannot return -1 here, because Contains has already matched the id.
            Dim typeAnalyze As TypeWorkerPacketRequest = TypeWorkerPacketRequest.Notification
            ' Example: workId 10357 is at index 3, so index = 2 is false and T8a is
            ' used. Indexes 0 and 1 keep Notification.
            If index > 1 Then
                typeAnalyze = If(index = 2, TypeWorkerPacketRequest.T8, TypeWorkerPacketRequest.T8a)
            End If
            Dim dealsFrm = New WorkerPacketRequestForm(state.DebtorID, state.ManProcId, typeAnalyze)
            dealsFrm.ShowDialog(state.MainForm)
            Return True
        ElseIf workId = NewOperId Then
            ' Returns True even when the license check or a cancelled parameters form stops the
            ' flow, so the caller treats the id as handled.
            PrepareEfrsbNewOperIsSet(state)
            Return True
        ElseIf Not DBCommon.IsUserProcedureType(state.ProcedureID) AndAlso NotifyLettersProcedure.Contains(workId) Then
            Dim man_proc_type As DBCommon.ManagerProcedureType = DBCommon.GetProcedureType(state.ProcedureID, Nothing)
            ' Debt restructuring, property realization and deceased-debtor procedures get the mass
            ' report dialog, called with False as its last argument; every other procedure type
            ' gets the section dialog.
            If (man_proc_type = DBCommon.ManagerProcedureType.DebtRestructuring) OrElse (man_proc_type = DBCommon.ManagerProcedureType.PropertyRealization) OrElse (man_proc_type = DBCommon.ManagerProcedureType.DeceasedDebtor) Then
                ReportLauncher.ShowMassReportDialog(state.ManProcId, state.ProcedureID, state.MainForm, False)
            Else
                ReportLauncher.ShowSectionDialog(state.ManProcId, state.ProcedureID, state.MainForm)
            End If
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Gates the financial analysis on the procedure's license state. A warning state shows the
    ''' configured message and continues, a read-only state shows the read-only dialog and stops,
    ''' and any other state continues silently. After the parameters form returns OK, its JSON
    ''' drives both the analytics events and the report generation.
    ''' </summary>
    Private Shared Sub PrepareEfrsbNewOperIsSet(cal_group_title As WorkspaceState)
        Dim coder = LicenseManager.GetProcedureState(cal_group_title.ManProcId)
        Select Case coder
            Case ItemState.WarningState
                Alert.Warning(cal_group_title.MainForm, Settings.Instance.ProcedureWarningOnlyMessage)
            Case ItemState.ReadOnlyState
                ProcedureReadonlyDialog.ShowProcedureMessageOwned(cal_group_title.MainForm)
                Return
        End Select


        Dim efrsbSettingForm = New PersonFinancialParamsForm(cal_group_title.DebtorID, cal_group_title.ManProcId, cal_group_title.ProcedureID)
        Dim proc = ManagerProcedureBO.GetByManProcId(cal_group_title.ManProcId).ManagerProcedure.Item(0)
        ' Cancelling or closing the form leaves the method without sending analytics or generating
        ' anything.
        If efrsbSettingForm.ShowDialog(cal_group_title.MainForm) = System.Windows.Forms.DialogResult.OK Then
            Dim json = efrsbSettingForm._paramsModelJson

            Dim notIncluded As Boolean = False
            ' The parameters are read as a loose string-to-object dictionary; a missing
            ' notIncludedInReport key keeps notIncluded False, and CBool converts the boxed
            ' Boolean that Json.NET yields for a JSON true or false.
            Dim dic = Newtonsoft.Json.JsonConvert.DeserializeObject(Of System.Collections.Generic.Dictionary(Of String, Object))(json)
            If dic.ContainsKey("notIncludedInReport") = True Then
                notIncluded = CBool(dic("notIncludedInReport"))
            End If

            ' The click event is sent on every confirmed run; the second event is sent only when
            ' claims not included in the register are to be shown.
            Dim ga = New OBVEVO.Analytics.GoogleAnalytics
            ga.SendAction("Финансовый анализ ФЛ.", "Click", "Финансовый анализ ФЛ.")
            If notIncluded = True Then
                ga.SendAction("Финансовый анализ ФЛ.", "Показывать требования кредиторов, не включенные в реестр", "Финансовый анализ ФЛ с требованиями кредиторов, не включенными в реестр")
            End If

            ' The processor gets the raw JSON, while the flag goes to StartGeneration; generation
            ' is started before the progress form that receives the processor is shown modally
            ' over the main form.
            Dim efRSBProcessor = New PhysBankruptcyReport(cal_group_title.ManProcId, WorkspaceState.CurrentManagerId, cal_group_title.DebtorID, WorkspaceState.CurrentUser.Id, True, json, cal_group_title.MainForm)
            Dim progressForm2 = New FormProgress("Генерация документа", efRSBProcessor)
            progressForm2.StartPosition = FormStartPosition.CenterParent
            efRSBProcessor.StartGeneration(notIncluded)
            progressForm2.ShowDialog(cal_group_title.MainForm)
        End If
    End Sub

    ''' <summary>
    ''' Converts the row's document GUID to a numeric id and claims only the ids in
    ''' SELLCreateDocList; False tells the caller to handle the row some other way. Example: a row
    ''' whose id converts to 10556 goes through the deal check and returns True.
    ''' </summary>
    Public Shared Function TryHandleReportDocument(row As ViewDocumentsDS.ViewDocumentsRow, state As WorkspaceState) As Boolean
        Dim nDocumentId As Long = Util.ConvertGuidToLong(row.dd_document_id)

        If SELLCreateDocList.Contains(nDocumentId) Then
            CreateDocGenerateDocFromAssignment(row, state)
            Return True
        End If

        Return False
    End Function

    Private Shared Sub CreateDocGenerateDocFromAssignment(row As ViewDocumentsDS.ViewDocumentsRow, state As WorkspaceState)
        ' Unpacks the document and action ids from the row and passes them to the overload that
        ' does the work.
        CreateDocGenerateDocFromAssignment(row.dd_document_id, row.action_id, state)

    End Sub


    ''' <summary>
    ''' With no saved deals, the user chooses between opening the deals browser and generating
    ''' without deals; with deals, the editor opens directly. Both editor paths send a statistic
    ''' before opening the editor, and an OK result triggers a Refresh command on the main
    ''' controller.
    ''' </summary>
    Private Shared Sub CreateDocGenerateDocFromAssignment(docId As Guid, actionId As Guid, state As WorkspaceState)
        If GetDealsCount(state.ManProcId) = 0 Then
            Dim sb As New Text.StringBuilder()
            sb.Append("Данные по сделкам не заполнены, ")
            sb.AppendLine("чтобы заполнить данные, перейдите в раздел Анализ сделок.")
            sb.AppendLine()
            sb.Append("Перейти в раздел?")

            Using dlg As New FormCustomDialog(Application.ProductName, sb.ToString(), "Перейти", "Сформировать без сделок",
                    SystemIcons.Question, 481, 171, False, True)
                dlg.ShowDialog(state.MainForm)
                ' Result1 opens only the deals browser and never the editor; any other outcome,
                ' such as closing the dialog, does nothing.
                Select Case dlg.CustomDialogResult
                    Case FormCustomDialog.CustomDialogResults.Result1
                        ShowDeals(state.MainForm)
                    Case FormCustomDialog.CustomDialogResults.Result2

                        Dim baseController As MainController = DirectCast(AMABaseController.Instance, MainController)

                        baseController.DoSendStatisticToDatamart(DMStatisticSections.ViewDocumentsEditor, Nothing)
                        Using frmDoc = New ActionDocumentForm(state.ManProcId, actionId,
                                       docId, state.MainForm, True, WorkspaceState.CurrentUser.Id, Nothing, "")
                            Dim res = frmDoc.ShowDialog(state.MainForm)
                            If res = DialogResult.OK Then
                                baseController.DoCommand("Refresh")
                            End If
                        End Using
                End Select
            End Using
        Else
            Dim baseController As MainController = DirectCast(AMABaseController.Instance, MainController)
            baseController.DoSendStatisticToDatamart(DMStatisticSections.ViewDocumentsEditor, Nothing)
            Using frmDoc = New ActionDocumentForm(state.ManProcId, actionId,
                        docId, state.MainForm, True, WorkspaceState.CurrentUser.Id, Nothing, "")
                Dim dr As DialogResult = DialogResult.None
                Try
                    ' The shared click handler is attached for each dialog and removed in Finally,
                    ' so it is detached even if ShowDialog throws and never builds up across
                    ' calls; the no-deals path does not attach it.
                    AddHandler frmDoc.btnOpen.Click, AddressOf sendstatdocforanalyzedeal
                    dr = frmDoc.ShowDialog(state.MainForm)
                Finally
                    RemoveHandler frmDoc.btnOpen.Click, AddressOf sendstatdocforanalyzedeal
                End Try
                If dr = DialogResult.OK Then
                    baseController.DoCommand("Refresh")
                End If
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Sends the deal-analysis analytics event when the editor's open button is clicked, labelled
    ''' with the short name of the current procedure; nothing is sent while the procedure id is
    ''' Guid.Empty.
    ''' </summary>
    Private Shared Sub sendstatdocforanalyzedeal(sender As Object, e As EventArgs)
        Dim baseController As MainController = DirectCast(AMABaseController.Instance, MainController)
        If baseController.AMAState.ProcedureID <> Guid.Empty Then
            Dim procedureName = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(baseController.AMAState.ProcedureID, Nothing))
            Dim documentName = "Заключение о признаках фиктивного/преднамеренного банкротства (из мероприятий)"
            OBVEVO.Analytics.GoogleAnalytics.Instance().SendAction("Анализ сделок", documentName, procedureName)
        End If
    End Sub

    ''' <summary>
    ''' Returns 0 when the procedure row is missing or its deal JSON is null or empty; otherwise it
    ''' returns the number of entries in the deserialized deals list. Malformed JSON makes
    ''' JsonConvert throw rather than return 0.
    ''' </summary>
    Private Shared Function GetDealsCount(manProcId As Guid) As Integer
        Dim ds = ManagerProcedureBO.GetByManProcId(manProcId)
        If ds.ManagerProcedure.Count = 0 Then
            Return 0
        End If
        Dim proc = ds.ManagerProcedure(0)
        If proc.Isdeal_jsonNull OrElse String.IsNullOrEmpty(proc.deal_json) Then
            Return 0
        End If
        Dim mod1 = JsonConvert.DeserializeObject(Of OBVEVO.Domain.Deals.BankrupsyModel)(proc.deal_json)
        Return mod1.Сделки.Count
    End Function

    ''' <summary>
    ''' Shows the deals browser modally over the given owner and disposes it on close; the caller
    ''' does nothing further after it returns.
    ''' </summary>
    Private Shared Sub ShowDeals(iWin32Window As System.Windows.Forms.IWin32Window)
        Using analyzeDealsForm = New DealsBrowserForm()
            analyzeDealsForm.ShowDialog(iWin32Window)
        End Using
    End Sub

    ''' <summary>
    ''' Document ids, in the numeric form produced by Util.ConvertGuidToLong, that
    ''' TryHandleReportDocument sends through the deal check; order does not matter because only
    ''' Contains is used.
    ''' </summary>
    Private Shared ReadOnly SELLCreateDocList As Long() = New Long() {10555, 10557, 10556}
End Class
End Namespace
