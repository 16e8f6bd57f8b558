' Gives the creditor-meeting UI data for agendas, default addresses, builder objects, worker
' counts and reception times, and opens dialogs for bulletins, web documents, worker lists,
' creditor selection and a Rosreestr reminder. Most data methods log a start message and pass the
' current manager, debtor or procedure ids from WorkspaceState and AMAState to JsonDBFactory,
' returning its JSON string unchanged. Dialog methods use View or AMAState.MainForm as owner.
' PrintBulletins depends on CurrentState.AssemblySourceCache and may switch the procedure's stored
' current assembly date while its dialog is open, then switch it back.
Imports Newtonsoft.Json
Imports Interop.Datamart
Imports OBVEVO.UIBase
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.UIBase.Lookup
Imports OBVEVO.Common
Imports OBVEVO.Domain.CreditorMeetings
Imports OBVEVO.Domain.CreditorMeetings.Initiator
Imports OBVEVO.SharpUtils.Actions
Imports OBVEVO.WebForms
Imports OBVEVO.Model.Assembly
Imports GARTARO.CreditorMeetings.Core
Imports GARTARO.CreditorMeetings.Core.Interfaces
Imports GARTARO.Data.CS
Imports GARTARO.Data.CS.CreditorMeeting
Imports AssemblyAdapter = GARTARO.Data.CS.CreditorMeeting.AssemblyAdapter

Namespace ManagerProcedureForms
Partial Public Class AssemblyController
    Inherits GridViewBase

    ''' <summary>
    ''' Shared Action instances for the meeting sections; each pairs an identifier with a Russian
    ''' caption and the same icon, all of the Checked action type.
    ''' </summary>
    Public Class SectionActions
        Public Shared Creditors As New Action("AssemblyCreditorSection", "Собрание кредиторов", "claim-list.png", ActionTypes.Checked)
        Public Shared CommitteeCreditors As New Action("AssemblyCommitteeCreditorSection", "Комитет кредиторов", "claim-list.png", ActionTypes.Checked)
        Public Shared Workers As New Action("AssemblyWorkerSection", "Собрание работников", "claim-list.png", ActionTypes.Checked)

        Public Shared Developers As New Action("AssemblyDevelopers", "Собрание дольщиков", "claim-list.png", ActionTypes.Checked)

        Public Shared ElectronicMeeting As New Action("«Перейти в раздел электронных собраний кредиторов»", "Электронное собрание", "claim-list.png", ActionTypes.Checked)
    End Class

    ''' <summary>
    ''' memberGroup and extended go to the factory untouched; the warnings at start and end only
    ''' bracket the database call in the log.
    ''' </summary>
    Public Function GetDefaultAddresses(memberGroup As String, extended As Boolean) As String
        Logger.WarnFormat("AssemblyController начали выполнение GetDefaultAddressesForAssembly")
        Dim result As String = JsonDBFactory.GetDefaultAddressesForAssembly(WorkspaceState.CurrentManagerId, AMAState.DebtorID, AMAState.ManProcId, Me.AssemblyType, memberGroup, extended)
        Logger.WarnFormat("AssemblyController закончили выполнение GetDefaultAddressesForAssembly")
        Return result
    End Function

    ''' <summary>
    ''' Two paths share the same fixed template id: with printDirectly the browser opens at once
    ''' with no member JSON; otherwise a document form runs first, and its callback opens the
    ''' browser with membersJson.
    ''' </summary>
    Public Sub PrintBulletins(membersJson As String, printDirectly As Boolean)
        If printDirectly Then
            OpenWebDocumentBrowser("000000d1-0000-0000-0000-000000000000", String.Empty)
        Else
            Try
                Dim assemblySource As AssemblyAdapter = CurrentState.AssemblySourceCache
                ' If the latest stored assembly date differs from the cached assembly's date, the
                ' cached date is written as current, so the form works against this assembly's
                ' date while it is open.
                Dim oldDate As DateTime = GetLatestAssemblyDate()
                If (oldDate <> assemblySource.AssemblyDate) Then
                    ManagerProcedureBO.SetCurrentAssemblyDate(WorkspaceState.CurrentManagerId, AMAState.ProcedureID, AMAState.DebtorID, assemblySource.AssemblyDate, False)
                End If

                ' 000000d1-0000-0000-0000-000000000000 -- Бюллетень для голосования, в печатной форме собрания кредиторов.
                Dim bulletinTemplateId As Guid = Util.ConvertLongToGuid(209L)
                ' The lambda ignores the document it receives and only opens the web browser with
                ' the members JSON, so bulletins are rendered after the form completes.
                Dim formDocument As New ActionDocumentForm(AMAState.ManProcId, New Guid(GetActionId(bulletinTemplateId.ToString())), bulletinTemplateId, DirectCast(View, Form), True, _
                                                       Nothing, Sub(doc) OpenWebDocumentBrowser("000000d1-0000-0000-0000-000000000000", membersJson), "")
                formDocument.ShowDialog(DirectCast(View, Form))

                ' Same comparison as before the dialog, so the stored date is put back only when
                ' it was switched; if ShowDialog throws, control goes to the Catch and this
                ' restore is not reached.
                If (oldDate <> assemblySource.AssemblyDate) Then
                    ManagerProcedureBO.SetCurrentAssemblyDate(WorkspaceState.CurrentManagerId, AMAState.ProcedureID, AMAState.DebtorID, oldDate, False)
                End If

            Catch ex As Exception
                ' Any failure on the form path is shown to the user as an alert and not rethrown.
                Alert.Error("Ошибка при печати пакета бюллетеней", ex)
            End Try
        End If
    End Sub

    Public Function GetBuildersObjects() As String
        Logger.WarnFormat("AssemblyController начали выполнение GetListBuildersObjects")
        Dim result As String = JsonDBFactory.GetBuildersObject(AMAState.ManProcId)
        Logger.WarnFormat("AssemblyController закончили выполнение GetListBuildersObjects")
        Return result
    End Function

    ''' <summary>
    ''' dateJson must be a JSON date readable with JsonDBFactory.JsonDateSettings; JsonConvert
    ''' throws on anything else, before the count is requested.
    ''' </summary>
    Public Function GetBuilderCreditorsCount(objectId As Guid, dateJson As String) As String
        Logger.WarnFormat("AssemblyController начали выполнение GetCountBuildersCreditors")
        Dim data As DateTime = JsonConvert.DeserializeObject(Of DateTime)(dateJson, JsonDBFactory.JsonDateSettings)
        Return JsonDBFactory.GetCountBuildersCreditors(AMAState.ManProcId, objectId, data)
    End Function

    ''' <summary>
    ''' Filtered by manager, assembly type and procedure, unlike GetProcedureAgendaFull, which takes
    ''' only the procedure id.
    ''' </summary>
    Public Function GetProceduresAgenda() As String
        Logger.WarnFormat("AssemblyController - начали выполнение GetProceduresAgenda")
        Return JsonDBFactory.GetProceduresAgenda(WorkspaceState.CurrentManagerId, Me.AssemblyType, AMAState.ManProcId)
    End Function

    Public Function GetProcedureAgendaFull() As String
        Logger.WarnFormat("AssemblyController - Начали выполнение GetProcedureAgendaFull")
        Return JsonDBFactory.GetProcedureAgendaFull(AMAState.ManProcId)
    End Function

    ''' <summary>
    ''' Parses a JSON array of member objects, maps each "статус" value through
    ''' GetMemberTypeByStatus and keeps the Guid from "Идентификатор" where the mapped type equals
    ''' memberType. Example: with memberType "кредитор", a member with status "Уполномоченный орган"
    ''' is kept and one with "СРО" is dropped. A missing key or a non-Guid id throws.
    ''' </summary>
    Private Function GetMemberIdsByStatus(json As String, memberType As String) As List(Of Guid)
        Logger.WarnFormat("AssemblyController - начали выполнение GetArrayByMemberStatus")
        Return (From x In DirectCast(New Web.Script.Serialization.JavaScriptSerializer().DeserializeObject(json), IEnumerable)
                Let member = CType(x, IDictionary(Of String, Object))
                Where GetMemberTypeByStatus(member("статус")) = memberType
                Select New Guid(member("Идентификатор").ToString())).ToList()
    End Function



    ''' <summary>
    ''' Collapses detailed member statuses into four groups: "кредитор", "представитель", "иной",
    ''' and "СРО", which is returned as is. Any other status, including an empty one, gives
    ''' String.Empty, so a memberType of "" would select exactly the unrecognized members.
    ''' </summary>
    Private Function GetMemberTypeByStatus(status As String) As String
        Logger.WarnFormat("AssemblyController - начали выполнение GetMemberTypeByStatus")
        Dim result As String

        Select Case status
            Case "Конкурсный кредитор", "Уполномоченный орган", "Участник строительства"
                Logger.WarnFormat("AssemblyController закончили выполнение GetMemberTypeByStatus")
                result = "кредитор"
            Case "СРО"
                Logger.WarnFormat("AssemblyController закончили выполнение GetMemberTypeByStatus")
                result = status
            Case "Представитель собственника имущества должника – унитарного предприятия", "Представитель учредителей (участников) должника", "Представитель работников должника", "Представитель собрания кредиторов"
                Logger.WarnFormat("AssemblyController закончили выполнение GetMemberTypeByStatus")
                result = "представитель"
            Case "Орган по контролю (надзору)", "Иной"
                Logger.WarnFormat("AssemblyController закончили выполнение GetMemberTypeByStatus")
                result = "иной"
            Case Else
                Logger.WarnFormat("AssemblyController закончили выполнение GetMemberTypeByStatus")
                result = String.Empty
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Opens a modal web-document browser for a fixed template, fed with the cached assembly's JSON
    ''' and given callbacks for converting HTML to Word, printing and opening Word documents.
    ''' </summary>
    Public Sub ShowWebDocuments()
        Dim assemblySource As AssemblyAdapter = CurrentState.AssemblySourceCache
        Dim templateId As String = "0000dddd-0000-dddd-0000-dddd0000dddd"
        Dim browser As New WebDocumentsBrowser(templateId, AMAState.ManProcId, assemblySource.Json, AddressOf HtmlToWord, AddressOf PrintHtmlWordDocument, AddressOf OpenWordDocument)
        browser.ShowDialog(DirectCast(View, Form))
    End Sub

    Public Function GetDefaultReceptionTimeJson() As String
        Logger.WarnFormat("AssemblyController начали выполнение GetDefaultReceptionTimeJson")
        Return JsonDBFactory.GetDefaultReceptionTimeJson(WorkspaceState.CurrentManagerId)
    End Function




    Public Function GetCountWorker() As String
        Logger.WarnFormat("AssemblyController начали выполнение GetCountWorker")
        Return JsonDBFactory.GetCountWorker(AMAState.DebtorID, AMAState.ManProcId)
    End Function

    ''' <summary>
    ''' Shown modally without an owner window, unlike the other dialogs here.
    ''' </summary>
    Public Sub ShowProcedureDialog()
        Dim workerForm As New Dismissal.WorkerListForm(AMAState.DebtorID, AMAState.ManProcId)
        workerForm.ShowDialog()
    End Sub


    Public Sub SendReportStatistic()
        ' If the base controller does not implement MainController, no statistic is sent and no
        ' error is raised.
        Dim baseController = TryCast(AMABaseController.Instance, MainController)
        If (baseController IsNot Nothing) Then
            baseController.DoSendStatisticToDatamart(DMStatisticSections.DMGetContactStatuses, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as SendReportStatistic, with a different Datamart section.
    ''' </summary>
    Public Sub SendSecondStatistic()
        Dim baseController = TryCast(AMABaseController.Instance, MainController)
        If (baseController IsNot Nothing) Then
            baseController.DoSendStatisticToDatamart(DMStatisticSections.DMGetAddressesForMap, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Same pattern again, for the mail-receipt section.
    ''' </summary>
    Public Sub SendThirdStatistic()
        Dim baseController = TryCast(AMABaseController.Instance, MainController)
        If (baseController IsNot Nothing) Then
            baseController.DoSendStatisticToDatamart(DMStatisticSections.DMReceiveMail, Nothing)
        End If
    End Sub



    ''' <summary>
    ''' Starts a separate Internet Explorer process with the URL as its argument; Process.Start
    ''' returns without waiting for it.
    ''' </summary>
    Public Sub OpenInBrowser(url As String)
        System.Diagnostics.Process.Start("iexplore.exe", url)
    End Sub





    ''' <summary>
    ''' Shows a creditor lookup and returns the chosen contacts as a JSON array of MeetingInitiator
    ''' objects.
    ''' </summary>
    Public Function SelectCreditors() As String
        Dim result As String

        Dim headSettings As New LookupSettings("Выбор кредитора", {LFilters.Creditors}, TypeLookup.Lookup)
        Dim lookupForm As New StandartLookup.FormLookup(headSettings)
        Dim dr As DialogResult = lookupForm.ShowDialog()
        If dr = DialogResult.OK Then
            ' Rows are cast to ContactDS.ContactRow, so the lookup is expected to return contact
            ' rows.
            Dim cont_row = lookupForm.MyState.SelectRows(True).Cast(Of ContactDS.ContactRow)()
            ' Every chosen contact becomes an initiator of type Manager (the arbitration manager), and its full
            ' address is stored in ShortName.
            result = JsonConvert.SerializeObject(cont_row.[Select](Function(x) New OBVEVO.Domain.CreditorMeetings.Initiator.MeetingInitiator With {.Id = x.contact_id.ToString(), .InitiatorType = InitiatorType.Manager, .FullName = x.name, .ShortName = x.fulladdress}).ToArray())
        Else
            ' Cancel or close gives an empty string, not an empty JSON array, so callers can tell
            ' "nothing chosen" from "dialog dismissed".
            result = ""
        End If
        Return result
    End Function

    ''' <summary>
    ''' Runs only for creditor and builder-creditor assemblies, and only while the user has not
    ''' hidden the notice and the procedure's Rosreestr id is null.
    ''' </summary>
    Public Sub CheckRosreestrNotFilled()
        If AssemblyType = BO.AssemblyType.Creditors OrElse AssemblyType = BO.AssemblyType.BuilderCreditors Then
            If Not Settings.Instance.DoNotShowNotFoundRosreestrForNewMeeting AndAlso ManagerProcedureBO.GetByManProcId(AMAState.ManProcId).ManagerProcedure.FirstOrDefault().Isrosreestr_idNull Then
                Dim infoIcon As Icon = WinAPIWrapper.GetSystemIcon(MessageBoxIcon.Information)
                Dim res As CustomMessageBox.CustomButtonResult
                ' Button1 is the first custom button, "Заполнить наименование Росреестра"; "ОК"
                ' only closes the message.
                Using msg = New CustomMessageBox.FormMessageCustomButtons( _
                   "В свойствах процедуры, на вкладке ""Дополнительно"", не заполнено поле" & vbNewLine &
                   """Росреестр""." & vbNewLine &
                   "В созданом собрании, Росреестр не попадет в список лиц, которым" & vbNewLine &
                   "будет направлено уведомление о собрании кредиторов." & vbNewLine &
                   "Если хотите, чтобы Росреестру было направлено уведомление о " & vbNewLine &
                   "собрании кредиторов, заполните поле ""Росреестр"" в свойствах" & vbNewLine &
                   "процедуры, на вкладке ""Дополнительно"".", Application.ProductName, _
                   "Заполнить наименование Росреестра", "ОК", "", infoIcon, 450, True)
                    msg.ShowDialog()
                    res = msg.CustomButtonResult
                    ' The "don't show again" choice is saved whichever button was pressed.
                    Settings.Instance.DoNotShowNotFoundRosreestrForNewMeeting = msg.DontShowAgain
                End Using
                If res = CustomMessageBox.CustomButtonResult.Button1 Then
                    ' Opens the procedure properties on the additional tab, owned by the main
                    ' form; the Rosreestr field is not checked again after it closes.
                    Using frm As New ManagerProcedureForm(AMAState.ManProcId, "AdditionalTab", CType(Nothing, ManagerProcedureForm.SettingFlagsState))
                        frm.ShowDialog(AMAState.MainForm)
                    End Using
                End If
            End If
        End If
    End Sub



End Class
End Namespace
