' Backs a meeting screen by passing the current manager, debtor and managed-procedure ids from the
' workspace, AMAState and AssemblyType to JsonDBFactory, usually returning its JSON string
' unchanged so callers get serialized text rather than objects. Other methods open modal dialogs
' for ballot printing, the document browser, the worker list, a creditor lookup and procedure
' properties, and send usage statistics to the datamart through the main controller. Creditor
' representatives are read, created and deleted through ICreditorRepresentativeController on the
' shared DB connection. The class keeps no state of its own here; AMAState,
' CurrentState.AssemblySourceCache and AssemblyType must already be set before any method is
' called.
Imports GARTARO.CreditorMeetings.Core
Imports GARTARO.CreditorMeetings.Core.Interfaces
Imports Interop.Datamart
Imports log4net
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.CreditorMeetings
Imports OBVEVO.Domain.CreditorMeetings.Member
Imports OBVEVO.Model.Assembly
Imports OBVEVO.SharpUtils.Actions
Imports OBVEVO.UIBase
Imports System.Web.Script.Serialization

Namespace ManagerProcedureForms
    Partial Public Class AssemblyController
        Inherits GridViewBase

        ''' <summary>
        ''' Shared action definitions for switching between meeting kinds: creditors' meeting,
        ''' creditors' committee, workers' meeting, construction participants' meeting and
        ''' electronic meeting. Each is a checked toggle built from a key, a caption and an icon.
        ''' </summary>
        Public Class AssemblyActions

            Public Shared CreditorsSection As New OBVEVO.UIBase.Action("AssemblyCreditorSection", "Собрание кредиторов", "claim-list.png", ActionTypes.Checked)

            Public Shared CommitteeSection As New OBVEVO.UIBase.Action("AssemblyCommitteeCreditorSection", "Комитет кредиторов", "claim-list.png", ActionTypes.Checked)

            Public Shared WorkerSection As New OBVEVO.UIBase.Action("AssemblyWorkerSection", "Собрание работников", "claim-list.png", ActionTypes.Checked)

            Public Shared DevelopersSection As New OBVEVO.UIBase.Action("AssemblyDevelopers", "Собрание дольщиков", "claim-list.png", ActionTypes.Checked)

            Public Shared ElectronicSection As New OBVEVO.UIBase.Action("«Перейти в раздел электронных собраний кредиторов»", "Электронное собрание", "claim-list.png", ActionTypes.Checked)

        End Class

        ''' <summary>
        ''' Returns the current manager's work address as JSON, keyed only by the workspace manager
        ''' id.
        ''' </summary>
        Public Function GetManagerWorkAddress() As String
            _log.WarnFormat("AssemblyController начали выполнение GetManagerWorkAddress")
            Return JsonDBFactory.GetManagerWorkAddress(CreditorClaims.WorkspaceState.CurrentManagerId)
        End Function

        ''' <summary>
        ''' parametersJson and flag are passed through untouched; JsonDBFactory combines them with
        ''' the manager, debtor, procedure and meeting type to build the default addresses.
        ''' </summary>
        Public Function GetDefaultAddressesForAssembly(parametersJson As String, flag As Boolean) As String
            _log.WarnFormat("AssemblyController начали выполнение GetDefaultAddressesForAssembly")
            Dim res As String = JsonDBFactory.GetDefaultAddressesForAssembly(
                                           CreditorClaims.WorkspaceState.CurrentManagerId, Me.AMAState.DebtorID,
                                           Me.AMAState.ManProcId, Me.AssemblyType, parametersJson, flag)
            _log.WarnFormat("AssemblyController закончили выполнение GetDefaultAddressesForAssembly")
            Return res
        End Function

        ''' <summary>
        ''' The collector carries membersJson as its ListKey, and its WriteUchsobrIds callback goes
        ''' to the report form, which gets the chosen member ids through it. With useDefaultDocument
        ''' the fixed document opens in the web browser instead and the collector is not used.
        ''' </summary>
        Public Sub PrintBallotPackage(membersJson As String, useDefaultDocument As Boolean)
            Dim collector As New UchsobrCollector()
            collector.Owner = Me
            collector.ListKey = membersJson
            If useDefaultDocument Then
                Me.OpenWebDocumentBrowser("000000d1-0000-0000-0000-000000000000", String.Empty)
            Else
                Try
                    ' The stored current meeting date is switched to the cached meeting's date for
                    ' the length of the dialog and then restored. For example, if the stored date
                    ' is 1 March and the cache holds 15 March, the report runs with 15 March and
                    ' the stored date goes back to 1 March. When the two dates match, nothing is
                    ' written.
                    Dim assemblyCache = Me.CurrentState.AssemblySourceCache
                    Dim startDate As DateTime = GetCurrentAssemblyDate(Me.AssemblyType)
                    If startDate <> assemblyCache.AssemblyDate Then
                        ManagerProcedureBO.SetCurrentAssemblyDate(CreditorClaims.WorkspaceState.CurrentManagerId, Me.AMAState.ProcedureID, Me.AMAState.DebtorID, assemblyCache.AssemblyDate, False)
                    End If
                    ' The action id comes from a number through Util.ConvertLongToGuid; the form
                    ' gets both this id and the id that GetActionId maps it to.
                    Dim actionId As Guid = Util.ConvertLongToGuid(209)
                    Dim frmReport As New ActionEditForm(Me.AMAState.ManProcId,
                                                        New Guid(Me.GetActionId(actionId.ToString())),
                                                        actionId,
                                                        DirectCast(Me.View, Form),
                                                        True,
                                                        Guid.Empty,
                                                        AddressOf collector.WriteUchsobrIds,
                                                        "")
                    frmReport.ShowDialog(DirectCast(Me.View, Form))
                    If startDate <> assemblyCache.AssemblyDate Then
                        ManagerProcedureBO.SetCurrentAssemblyDate(CreditorClaims.WorkspaceState.CurrentManagerId, Me.AMAState.ProcedureID, Me.AMAState.DebtorID, startDate, False)
                    End If
                Catch ex As Exception
                    ' Any failure in the date switch or the report dialog is shown to the user
                    ' here instead of reaching the caller.
                    Alert.Error("Ошибка при печати пакета бюллетеней", ex, Nothing)
                End Try
            End If
        End Sub

        Public Function GetBuildersList() As String
            _log.WarnFormat("AssemblyController начали выполнение GetListBuildersObjects")
            Dim res As String = JsonDBFactory.GetBuildersObject(Me.AMAState.ManProcId)
            _log.WarnFormat("AssemblyController закончили выполнение GetListBuildersObjects")
            Return res
        End Function

        ''' <summary>
        ''' dateJson is read with JsonDBFactory.JsonDateSettings, so it must use the same date
        ''' format JsonDBFactory writes; a malformed value throws to the caller.
        ''' </summary>
        Public Function GetBuildersCreditorCount(objectId As Guid, dateJson As String) As String
            _log.WarnFormat("AssemblyController начали выполнение GetCountBuildersCreditors")
            Dim actualDate As Date = JsonConvert.DeserializeObject(Of Date)(dateJson, JsonDBFactory.JsonDateSettings)
            Return JsonDBFactory.GetCountBuildersCreditors(Me.AMAState.ManProcId, objectId, actualDate)
        End Function

        ''' <summary>
        ''' Returns the agenda filtered by manager and meeting type, whereas GetFullAgenda returns
        ''' every agenda item of the procedure.
        ''' </summary>
        Public Function GetAgenda() As String
            _log.WarnFormat("AssemblyController - начали выполнение GetProceduresAgenda")
            Return JsonDBFactory.GetProceduresAgenda(CreditorClaims.WorkspaceState.CurrentManagerId, Me.AssemblyType, Me.AMAState.ManProcId)
        End Function

        Public Function GetFullAgenda() As String
            _log.WarnFormat("AssemblyController - Начали выполнение GetProcedureAgendaFull")
            Return JsonDBFactory.GetProcedureAgendaFull(Me.AMAState.ManProcId)
        End Function

        ''' <summary>
        ''' Parses membersJson as an array of objects and keeps the entries whose ParticipantId
        ''' string equals participantId exactly, returning their GuidId values as Guids. For
        ''' example, [{"ParticipantId":"2","GuidId":"…"}] with participantId "2" gives one Guid. An
        ''' entry without either key throws KeyNotFoundException, and a GuidId that is not a Guid
        ''' throws FormatException.
        ''' </summary>
        Private Function GetMemberIds(membersJson As String, participantId As String) As List(Of Guid)
            _log.WarnFormat("AssemblyController - начали выполнение GetArrayByMemberStatus")
            Dim serializer = New JavaScriptSerializer()
            Dim jsonObject = serializer.DeserializeObject(membersJson)

            Dim res = (From x As Object In CType(jsonObject, IEnumerable)
                       Let item = CType(x, IDictionary(Of String, Object))
                       Where CType(item("ParticipantId"), String) = participantId
                       Select New Guid(CType(item("GuidId"), String))).ToList()
            Return res
        End Function

        ''' <summary>
        ''' Maps a participant status caption to a role word. Creditor, authorized body and
        ''' construction participant become "кредитор"; "СРО" is returned as is; the four
        ''' representative statuses become "представитель"; the supervisory body and "Иной" become
        ''' "иной". Matching is exact, and any other text, including Nothing, gives an empty string.
        ''' </summary>
        Private Function MapMemberType(memberStatus As String) As String
            _log.WarnFormat("AssemblyController - начали выполнение GetMemberTypeByStatus")
            Dim memberType As String
            Select Case memberStatus
                Case "Конкурсный кредитор",
                    "Уполномоченный орган",
                    "Участник строительства"
                    _log.WarnFormat("AssemblyController закончили выполнение GetMemberTypeByStatus")
                    memberType = "кредитор"
                Case "СРО"
                    _log.WarnFormat("AssemblyController закончили выполнение GetMemberTypeByStatus")
                    memberType = memberStatus
                Case "Представитель собственника имущества должника – унитарного предприятия",
                    "Представитель учредителей (участников) должника",
                    "Представитель работников должника",
                    "Представитель собрания кредиторов"
                    _log.WarnFormat("AssemblyController закончили выполнение GetMemberTypeByStatus")
                    memberType = "представитель"
                Case "Орган по контролю (надзору)",
                    "Иной"
                    _log.WarnFormat("AssemblyController закончили выполнение GetMemberTypeByStatus")
                    memberType = "иной"
                Case Else
                    _log.WarnFormat("AssemblyController закончили выполнение GetMemberTypeByStatus")
                    memberType = String.Empty
            End Select
            Return memberType
        End Function

        ''' <summary>
        ''' Returns the judge information for the current procedure as JSON.
        ''' </summary>
        Public Function GetJudgeInfo() As String
            _log.WarnFormat("AssemblyController начали выполнение GetJudgeInfo")
            Return JsonDBFactory.GetJudgeInfo(Me.AMAState.ManProcId)
        End Function

        Public Sub ShowDocumentsBrowser()
            Dim assemblyCache = Me.CurrentState.AssemblySourceCache

            ' The browser gets the cached meeting JSON plus three callbacks into this controller,
            ' which it uses to convert HTML to Word, print, and open Word documents.
            Dim frm As New OBVEVO.WebForms.WebDocumentsBrowser("0000dddd-0000-dddd-0000-dddd0000dddd",
                                                                Me.AMAState.ManProcId,
                                                                assemblyCache.Json,
                                                                AddressOf HtmlToWord,
                                                                AddressOf PrintHtmlWordDocument,
                                                                AddressOf OpenWordDocument
                                                                )
            frm.ShowDialog(DirectCast(Me.View, Form))
        End Sub

        ''' <summary>
        ''' The default reception time is stored per manager, not per procedure.
        ''' </summary>
        Public Function GetDefaultReceptionTime() As String
            _log.WarnFormat("AssemblyController начали выполнение GetDefaultReceptionTimeJson")
            Return JsonDBFactory.GetDefaultReceptionTimeJson(CreditorClaims.WorkspaceState.CurrentManagerId)
        End Function

        ''' <summary>
        ''' Both times are forwarded as unparsed strings, so their format is whatever JsonDBFactory
        ''' accepts.
        ''' </summary>
        Public Sub SetDefaultReceptionTime(startTime As String, endTime As String)
            _log.WarnFormat("AssemblyController начали выполнение SetDefaultReceptionTime")
            JsonDBFactory.SetDefaultReceptionTime(CreditorClaims.WorkspaceState.CurrentManagerId, startTime, endTime)
        End Sub

        ''' <summary>
        ''' Reading uses the debtor and procedure ids, while SaveRosreestr stores by procedure id
        ''' only.
        ''' </summary>
        Public Function GetRosreestr() As String
            _log.WarnFormat("AssemblyController начали выполнение GetRosreestr")
            Return JsonDBFactory.GetRosreestr(Me.AMAState.DebtorID, Me.AMAState.ManProcId)
        End Function

        Public Sub SaveRosreestr(rosreestrJson As String)
            _log.WarnFormat("AssemblyController начали выполнение SaveRosreestr")
            JsonDBFactory.SaveRosreestr(Me.AMAState.ManProcId, rosreestrJson)
        End Sub

        ''' <summary>
        ''' Returns the worker count for the debtor within this procedure as JSON.
        ''' </summary>
        Public Function GetWorkerCount() As String
            _log.WarnFormat("AssemblyController начали выполнение GetCountWorker")
            Return JsonDBFactory.GetCountWorker(Me.AMAState.DebtorID, Me.AMAState.ManProcId)
        End Function

        Public Sub ShowCreditorsForm()
            ' The worker list dialog opens without an owner form, unlike the other dialogs in this
            ' class.
            Dim wf As New Dismissal.WorkerListForm(Me.AMAState.DebtorID, Me.AMAState.ManProcId)
            wf.ShowDialog()
        End Sub

        ''' <summary>
        ''' Looks up the work calendar for the year under the configured root. If no calendar exists
        ''' for that year, it returns "[]"; otherwise it returns the month's holidays serialized
        ''' with Json.NET.
        ''' </summary>
        Public Function GetHolidaysByDate(yearValue As Integer, monthValue As Integer) As String
            _log.WarnFormat("AssemblyController начали выполнение GetHolidaysByDate")
            Dim mng As New WorkCalendarManager(Settings.Instance.AConnectedFMRoot)
            Dim calendarIndex As Integer = mng.GetCalendarIndexByYear(yearValue)
            If calendarIndex = -1 Then
                Return "[]"
            End If
            _log.WarnFormat("AssemblyController закончили выполнение GetHolidaysByDate")
            Return JsonConvert.SerializeObject(
                mng.Years(calendarIndex).GetHolidaysInMonth(monthValue)
            )
        End Function

        ''' <summary>
        ''' Each numbered statistics method sends one fixed datamart section. Because of TryCast,
        ''' nothing is sent when the application instance is not a MainController.
        ''' </summary>
        Public Sub SendStatisticsSection407()
            Dim controller As MainController = TryCast(AMABaseController.Instance, MainController)
            If controller IsNot Nothing Then
                controller.DoSendStatisticToDatamart(DMStatisticSections.AssemblySaveAsZip, Nothing)
            End If
        End Sub

        Public Sub SendStatisticsSection408()
            Dim controller As MainController = TryCast(AMABaseController.Instance, MainController)
            If controller IsNot Nothing Then
                controller.DoSendStatisticToDatamart(DMStatisticSections.AssemblyZipSignature, Nothing)
            End If
        End Sub

        Public Sub SendStatisticsSection409()
            Dim controller As MainController = TryCast(AMABaseController.Instance, MainController)
            If controller IsNot Nothing Then
                controller.DoSendStatisticToDatamart(DMStatisticSections.AssemblyZipWithoutSignature, Nothing)
            End If
        End Sub

        ''' <summary>
        ''' Unlike the numbered methods, this one uses DirectCast, so a non-MainController instance
        ''' throws InvalidCastException and a missing instance throws NullReferenceException. It
        ''' sends one opening section chosen by isParallel, then extra sections by meeting type. For
        ''' example, an RSKS meeting in a CompetitiveProceedingsNew procedure, opened without
        ''' parallel presentation, sends AssemblyInProceduringOpen and RsksAssemblyRun.
        ''' </summary>
        Public Sub SendAssemblyStatistics(isParallel As Boolean)
            Dim controller As MainController = DirectCast(AMABaseController.Instance, MainController)
            ' Добавление сбора мини-статистики
            If isParallel Then
                controller.DoSendStatisticToDatamart(DMStatisticSections.UseParallelPresentation, Nothing)
            Else
                controller.DoSendStatisticToDatamart(DMStatisticSections.AssemblyInProceduringOpen, Nothing)
            End If

            If Me.AssemblyType = OBVEVO.Data.BO.AssemblyType.RETP Then
                controller.DoSendStatisticToDatamart(DMStatisticSections.RetpAssemblyRun, Nothing)
            End If

            If Me.AssemblyType = OBVEVO.Data.BO.AssemblyType.RSKS Then

                Dim managerProcData As ManagerProcedureDS
                managerProcData = ManagerProcedureBO.GetByManProcId(Me.AMAState.ManProcId)
                ' When no procedure row is found, the RSKS statistic is skipped without error.
                If managerProcData.ManagerProcedure.Count > 0 Then
                    Dim row = managerProcData.ManagerProcedure(0)

                    Dim allProcs As Guid() = New Guid() {
                                DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew),
                                DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew),
                                DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew),
                                DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew)}

                    ' Only the four procedure types listed above count for the RSKS statistic; any
                    ' other type sends nothing extra.
                    If allProcs.Contains(row.procedure_id) Then
                        controller.DoSendStatisticToDatamart(DMStatisticSections.RsksAssemblyRun, Nothing)
                    End If
                End If
            End If

        End Sub

        Public Sub OpenInInternetExplorer(url As String)
            ' The url goes straight to iexplore.exe as its command-line argument, and this method
            ' does no checking of it.
            Process.Start("iexplore.exe", url)
        End Sub

        ''' <summary>
        ''' A creditorContactId that is not a Guid, or any lookup failure, is logged through _logger
        ''' and gives "[]". Callers therefore see the same result for a failure as for a creditor
        ''' with no representatives.
        ''' </summary>
        Public Function GetRepresentatives(creditorContactId As String) As String
            Try
                Dim contactId As Guid = Guid.Parse(creditorContactId)
                Return JsonConvert.SerializeObject(
                    DirectCast(New CreditorRepresentativeController(DB.g_Connection), ICreditorRepresentativeController) _
                    .GetByDebtorIdByCreditorContactId(Me.AMAState.DebtorID, contactId))
            Catch ex As Exception
                _logger.ErrorFormat("Ошибка получении списка представителей: {0}", ex)
            End Try
            Return "[]"
        End Function

        ''' <summary>
        ''' The statistics section is sent before the JSON is read, so it is recorded even when
        ''' creation fails. Deserialization or creation errors are not caught here and reach the
        ''' caller.
        ''' </summary>
        Public Function CreateRepresentative2(representativeJson As String) As String
            DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.OpenListCreditorRepresentative, Nothing)
            Dim creditorRepresentativeController As New CreditorRepresentativeController(DB.g_Connection)
            Dim representative = JsonConvert.DeserializeObject(Of CreditorRepresentativeRegister)(representativeJson)
            Return JsonConvert.SerializeObject(
                DirectCast(creditorRepresentativeController, ICreditorRepresentativeController).CreateRepresentative(
                    representative,
                    Me.AMAState.DebtorID,
                    Me.AMAState.ManProcId)
            )
        End Function

        ''' <summary>
        ''' Returns the controller's delete result directly, with no statistics or logging.
        ''' </summary>
        Public Function DeleteRepresentative(representativeId As Guid) As Boolean
            Return DirectCast(New CreditorRepresentativeController(DB.g_Connection), ICreditorRepresentativeController).DeleteRepresentativeById(representativeId)
        End Function

        ''' <summary>
        ''' Opens the creditor lookup. On OK it converts each selected contact row into an initiator
        ''' with ContactToInitiator and returns them as a JSON array. On cancel it returns an empty
        ''' string rather than "[]", so callers must treat "" as no selection.
        ''' </summary>
        Public Function SelectInitiators() As String
            Dim lookupSettings As New OBVEVO.UIBase.Lookup.LookupSettings("Выбор кредитора",
                                                                           New OBVEVO.UIBase.Lookup.LookupFilter() {OBVEVO.UIBase.Lookup.LFilters.Creditors},
                                                                           OBVEVO.UIBase.Lookup.TypeLookup.Lookup)
            Dim lookupForm As New OBVEVO.UIBase.Lookup.StandartLookup.FormLookup(lookupSettings)
            If lookupForm.ShowDialog() = DialogResult.OK Then
                Dim selectedRows As IEnumerable(Of ContactDS.ContactRow) = lookupForm.MyState.SelectRows(True).Cast(Of ContactDS.ContactRow)()
                Dim selected = selectedRows.Select(Function(row) CreditorRepresentativeController.ContactToInitiator(row))
                Return JsonConvert.SerializeObject(selected.ToArray())
            End If
            Return ""
        End Function

        ''' <summary>
        ''' Runs only for creditor and construction-creditor meetings, and only while the "do not
        ''' show" setting is false. If the procedure has no Rosreestr id, it warns that Rosreestr
        ''' will not receive the meeting notice.
        ''' </summary>
        Public Sub CheckRosreestrField()
            If Me.AssemblyType = OBVEVO.Data.BO.AssemblyType.Creditors OrElse Me.AssemblyType = OBVEVO.Data.BO.AssemblyType.BuilderCreditors Then
                If Not Settings.Instance.DoNotShowNotFoundRosreestrForNewMeeting Then
                    Dim procedureData = ManagerProcedureBO.GetByManProcId(Me.AMAState.ManProcId)
                    If procedureData.ManagerProcedure.FirstOrDefault().Isrosreestr_idNull Then
                        Dim infoIcon = WinAPIWrapper.GetSystemIcon(MessageBoxIcon.Information)
                        Dim result As GARTARO.Data.CS.CustomMessageBox.CustomButtonResult
                        Using message As New GARTARO.Data.CS.CustomMessageBox.FormMessageCustomButtons(
                            "В свойствах процедуры, на вкладке ""Дополнительно"", не заполнено поле" & vbCrLf &
                            """Росреестр""." & vbCrLf &
                            "В созданом собрании, Росреестр не попадет в список лиц, которым" & vbCrLf &
                            "будет направлено уведомление о собрании кредиторов." & vbCrLf &
                            "Если хотите, чтобы Росреестру было направлено уведомление о " & vbCrLf &
                            "собрании кредиторов, заполните поле ""Росреестр"" в свойствах" & vbCrLf &
                            "процедуры, на вкладке ""Дополнительно"".",
                            Application.ProductName,
                            "Заполнить наименование Росреестра",
                            "ОК", "",
                            infoIcon,
                            450, True)
                            message.ShowDialog()
                            result = message.CustomButtonResult
                            ' The dialog's "don't show again" choice is saved to settings, so once
                            ' it is ticked, later calls return before reading the procedure.
                            Settings.Instance.DoNotShowNotFoundRosreestrForNewMeeting = message.DontShowAgain
                        End Using

                        ' The first button means "fill in the Rosreestr name", so the procedure
                        ' properties form opens on its additional tab, owned by the main form.
                        If result = GARTARO.Data.CS.CustomMessageBox.CustomButtonResult.Button1 Then
                            Using frm As New ManagerProcedureForm(Me.AMAState.ManProcId, "AdditionalTab", CType(Nothing, ManagerProcedureForm.SettingFlagsState))
                                frm.ShowDialog(Me.AMAState.MainForm)
                            End Using
                        End If

                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' An empty id returns False without a database read.
        ''' </summary>
        Public Function GetShowInManagerReport(assemblyId As Guid) As Boolean
            If assemblyId <> Guid.Empty Then
                Return AssemblyBO.GetShowInManagerReportValue(assemblyId)
            End If
            Return False
        End Function

        ''' <summary>
        ''' An empty id is ignored. A datamart statistic is sent only when the flag is switched on,
        ''' not when it is cleared.
        ''' </summary>
        Public Sub SetShowInManagerReport(show As Boolean, assemblyId As Guid)
            If assemblyId <> Guid.Empty Then
                AssemblyBO.UpdateShowInManagerReportValue(show, assemblyId)
                If show Then
                    ' Редактирование протокола собрания и очной части заочного собрания
                    Me.DoSendStatisticToDatamart(DMStatisticSections.CreditorMeetingsProtocol, Nothing)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Forwards to ToNotifyMember with the same creditor.
        ''' </summary>
        Private Function ToNotifyMember2(creditor As CreditorMember) As NotifyMember
            Return Me.ToNotifyMember(creditor)
        End Function

    End Class
End Namespace
