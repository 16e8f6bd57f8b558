Imports GARTARO.CreditorMeetings.Core
Imports GARTARO.CreditorMeetings.Core.Interfaces
Imports GARTARO.Data.CS.CreditorMeeting
Imports log4net
Imports Newtonsoft.Json
Imports OBVEVO.Analytics
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.CreditorMeetings
Imports OBVEVO.Domain.CreditorMeetings.Agenda
Imports OBVEVO.Domain.CreditorMeetings.Initiator
Imports OBVEVO.Domain.CreditorMeetings.Member
Imports OBVEVO.Model.Assembly
Imports OBVEVO.UIBase

Namespace CreditorClaims
Partial Public Class AssemblyController
    Inherits GridViewBase

    Private Shared ReadOnly Logger As ILog = OptimizationLog.Log
    Private Shared ReadOnly TypeLogger As ILog = LogManager.GetLogger(GetType(AssemblyController))

    Private _meetingController As CreditorMeetingController
    Private _loadedAt As Date
    Public Const NoCertificateLabel As String = "Без сертификата"
    Private _assemblyType As AssemblyType

    Public Sub New(ByVal ueInfoText As IView)
        MyBase.New(ueInfoText)

        _meetingController =
            New CreditorMeetingController(g_Connection, AMAState.IsBuilderDeptor, AMAState.ManProcId, Nothing)

        ' Each new controller replaces the shared Instance, so AssemblyControllerInstance returns
        ' the most recently constructed one.
        Instance = Me
    End Sub

    Private Shared Instance As AssemblyController = Nothing
    Public Shared Sub Show(ByVal ueInfoText As IView)


        Instance =
            New AssemblyController(ueInfoText)
    End Sub

    Public Property AssemblyType As AssemblyType
        Get
            Return _assemblyType
        End Get
        Set(value As AssemblyType)
            _assemblyType = value
        End Set
    End Property

    Public Shared Property AssemblyControllerInstance As AssemblyController
        Set(value As AssemblyController)
            Instance = value
        End Set
        Get
            Return Instance
        End Get
    End Property

    ''' <summary>
    ''' Проверка доступности команды
    ''' </summary>
    Public Overrides Function EnabledCommand(ByVal dificationId As String) As Boolean
        Return MyBase.EnabledCommand(dificationId)
    End Function
    ''' <summary>
    ''' Обработать команду
    ''' </summary>
    Public Overrides Sub DoCommand(ByVal dificationId As String)
        Logger.WarnFormat("AssemblyController - DoCommand({0})", dificationId)
        If EnabledCommand(dificationId) Then
            GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
            ' Errors are shown to the user and not rethrown. Finally restores the cursor either
            ' way.
            Try
                Select Case dificationId
                    Case "ServiceInstruction"
                        Dim url As String =
                                Interop.Instruction.InstructionUrlHelper.GetUrl(Interop.Instruction.InstructionUrlIds.Form65)
                        Process.Start(url)
                    Case Else
                        MyBase.DoCommand(dificationId)
                End Select


            Catch ex As Exception
                Alert.ShowErrorBox(ex)
            Finally
                GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Обработать команду
    ''' </summary>
    Public Overrides Sub DoCommand(ByVal dificationId As String, ByVal troller As Object)
        ' troller is only logged, and the base handler receives the id alone.
        Logger.WarnFormat("AssemblyController - DoCommand({0}) Params: {1}", dificationId, troller)
        If EnabledCommand(dificationId) Then
            GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
            Try
                MyBase.DoCommand(dificationId)
            Catch ex As Exception
                Alert.ShowErrorBox(ex)
            Finally
                GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try

        End If
    End Sub

    Public Overrides ReadOnly Property PopupActions() As Action()
        Get
            ' An upper bound of -1 gives a zero-length array, so there are no popup actions.
            Return New Action(-1) {}
        End Get
    End Property

    Public ReadOnly Property CurrentState As AssemblyAdapterProvider
        Get
            Return AMAState.ContentView.ContentViewState
        End Get
    End Property

    Public Function GetJsonAssemblyCurrent() As String

        Logger.WarnFormat("AssemblyController - начали выполнение GetJsonAssemblyCurrent")

        ' The check is for the exact type, so a subclass of AssemblyAdapterProvider also gets an
        ' empty string. Callers get String.Empty here but Nothing when the adapter has no JSON.
        If Not AMAState.ContentView.ContentViewState.GetType().Equals(GetType(AssemblyAdapterProvider)) Then
            Return String.Empty
        End If

        ' The cached adapter takes priority, and the provider's Adapter is used only when there is
        ' no cache.
        Dim assemblyAdapter As AssemblyAdapter = CurrentState.AssemblySourceCache

        If assemblyAdapter Is Nothing Then

            assemblyAdapter = CurrentState.Adapter

        End If

        If assemblyAdapter.Json Is Nothing Then

            Return Nothing

        End If

        Dim assembly As Meeting = JsonConvert.DeserializeObject(Of Meeting)(assemblyAdapter.Json)

        ' Both flags come from the adapter and override whatever the stored JSON holds.
        assembly.FirstMeeting = assemblyAdapter.IsFirsMeeting
        assembly.IsRepeatedMeeting = assemblyAdapter.IsRepeatedMeeting

        ' When absentee parameters are stored, they replace any ViewResult deserialized from the
        ' meeting JSON.
        If Not assemblyAdapter.JsonParametersForAbsenteeAssembly Is Nothing AndAlso Not assemblyAdapter.JsonParametersForAbsenteeAssembly.Equals(String.Empty) Then

            assembly.ViewResult = JsonConvert.DeserializeObject(Of AbsenteeMeetingResult)(assemblyAdapter.JsonParametersForAbsenteeAssembly)


            ' The merged JSON is assigned back to the adapter before initiators are attached, so
            ' this text carries ViewResult but no initiators.
            assemblyAdapter.Json = JsonConvert.SerializeObject(assembly, JsonDBFactory.JsonDateSettings)

        End If

        If Not String.IsNullOrEmpty(assemblyAdapter.InitiatorsJson) Then
            assembly.Initiators = JsonConvert.DeserializeObject(Of MeetingInitiator())(assemblyAdapter.InitiatorsJson)

        End If

        Logger.WarnFormat("AssemblyController - закончили выполнение GetJsonAssemblyCurrent")
        Logger.WarnFormat("AssemblyContentView - закончили выполнение GetJsonAssemblyCurrent")
        Return JsonConvert.SerializeObject(assembly, JsonDBFactory.JsonDateSettings)


    End Function

    Public Sub SaveJsonToDB(ByVal Sum As String)

        Logger.WarnFormat("AssemblyController - начали выполнение SaveJsonToDB")
        Dim assemblyAdapter As AssemblyAdapter

        If Not CurrentState.AssemblySourceCache.Json Is Nothing Then
            assemblyAdapter = CurrentState.AssemblySourceCache
        Else
            assemblyAdapter = CurrentState.Adapter
        End If
        ' The date is taken before the update so a rescheduled meeting can be detected. When it
        ' changes, the cache is reloaded and the current assembly for this type is set again.
        Dim oldAssemblyDate As Date = CurrentState.AssemblySourceCache.AssemblyDate
        Dim assembly As Meeting = JsonConvert.DeserializeObject(Of Meeting)(Sum)

        If Not assembly.ViewResult Is Nothing Then
            assemblyAdapter.JsonParametersForAbsenteeAssembly =
                               JsonConvert.SerializeObject(assembly.ViewResult, JsonDBFactory.JsonDateSettings)
            assemblyAdapter.IsAbsentee = True

        End If


        ' This block sets IsAbsentee in every branch. The result is true only for these four types
        ' when MeetingKind is "заочное" or "электронное", so it decides the value whatever was set
        ' above.
        If AssemblyType = AssemblyType.CheckingIntermediateDocument OrElse AssemblyType = AssemblyType.Assembly OrElse AssemblyType = AssemblyType.WindingUp OrElse AssemblyType = AssemblyType.CommitteeCreditors Then


            If assembly.MeetingKind = "заочное" OrElse assembly.MeetingKind = "электронное" Then
                assemblyAdapter.IsAbsentee = True
            Else
                assemblyAdapter.IsAbsentee = False
            End If

        Else
            assemblyAdapter.IsAbsentee = False
        End If


        ' An empty or missing initiator array clears InitiatorsJson to Nothing, not to an empty
        ' JSON array.
        If Not assembly.Initiators Is Nothing AndAlso assembly.Initiators.Length > 0 Then

            Dim json As String = JsonConvert.SerializeObject(assembly.Initiators)

            ' Statistics are sent only when the serialized initiator list differs from the stored
            ' one and contains an employee. Re-saving the same initiators sends nothing.
            If json <> assemblyAdapter.InitiatorsJson Then
                If assembly.Initiators.Any(Function(el) el.IsEmployee) Then

                    CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.ClaimCreditors2, Nothing)

                End If


            End If

            assemblyAdapter.InitiatorsJson = json

        Else

            assemblyAdapter.InitiatorsJson = Nothing
        End If

        ' Initiators are cleared before the meeting is serialized, so they are stored only in
        ' InitiatorsJson and never inside the meeting JSON. GetJsonAssemblyCurrent puts them back
        ' when reading.
        assembly.Initiators = Nothing
        assemblyAdapter.Json = JsonConvert.SerializeObject(assembly, JsonDBFactory.JsonDateSettings)
        Logger.WarnFormat("AssemblyController внутри SaveJsonToDB - начали обновление в БД")
        assemblyAdapter.UpdateToDB()
        Logger.WarnFormat("AssemblyController внутри SaveJsonToDB - закончили обновление в БД")

        If assemblyAdapter.AssemblyDate <> oldAssemblyDate Then


            Logger.WarnFormat("AssemblyController внутри SaveJsonToDB - запросили данные из кэша")
            GetAssemblyJsonAndSetCache(assemblyAdapter.AssemblyID.ToString())
            Logger.WarnFormat("AssemblyController внутри SaveJsonToDB - получили данные из кэша")

            Logger.WarnFormat("AssemblyController внутри SaveJsonToDB - начали установку текущего собрания")
            ManagerProcedureBO.SetCurrentAssemblyIdByType(WorkspaceState.CurrentManagerId, AMAState.ProcedureID, AMAState.DebtorID,
                                                          assemblyAdapter.AssemblyID, AssemblyType)
            Logger.WarnFormat("AssemblyController внутри SaveJsonToDB - закончили установку текущего собрания ")

        End If

        Logger.WarnFormat("AssemblyController закончили выполнение SaveJsonToDB")

    End Sub

    Public Sub UpdateMemberInfo(ByVal Sum As String)

        Logger.WarnFormat("AssemblyController начали выполнение UpdateMemberInfo")
        Dim member As CreditorMember = JsonConvert.DeserializeObject(Of CreditorMember)(Sum)
        ' A member without an Id, or whose contact is not found, is left unchanged without any
        ' message.
        If member.Id.HasValue Then

            Dim memberId As Guid = member.Id.Value
            Logger.WarnFormat("AssemblyController внутри UpdateMemberInfo - получаем данные контрагента")
            Dim contacds As ContactDS = ContactBO.GetById(memberId, Nothing)
            Logger.WarnFormat("AssemblyController внутри UpdateMemberInfo - получили данные контрагента")

            If contacds.Contact.Count > 0 Then

                Dim curRow As ContactDS.ContactRow = contacds.Contact(0)

                ' Passport fields are overwritten only when a passport is sent. Region, city and
                ' index are overwritten with whatever the address holds, including empty values.
                If Not member.Passport Is Nothing Then

                    curRow.passport_series = member.Passport.Serial
                    curRow.passport_number = member.Passport.Number
                    curRow.passport_given = member.Passport.GivenBy

                End If
                If Not member.Address Is Nothing Then

                    curRow.region1 = member.Address.Subject.Text
                    curRow.city = member.Address.City.Text
                    curRow.post_index = member.Address.Index

                    ' Non-empty parts are joined with ", ". For example, Street "Lenina", House
                    ' "5", Housing "2" gives "Lenina, 5, 2". With an empty street and House "5"
                    ' the result is ", 5".
                    Dim address As String = ""

                    If Not String.IsNullOrEmpty(member.Address.Street.Text) Then

                        address = address & member.Address.Street.Text

                    End If

                    If Not String.IsNullOrEmpty(member.Address.House) Then

                        address = address & ", " & member.Address.House

                    End If

                    If Not String.IsNullOrEmpty(member.Address.Building) Then

                        address = address & ", " & member.Address.Building

                    End If

                    If Not String.IsNullOrEmpty(member.Address.Housing) Then

                        address = address & ", " & member.Address.Housing

                    End If

                    curRow.a_address = address

                End If

                Logger.WarnFormat("AssemblyController внутри UpdateMemberInfo - начали обновлять данные контрагента")
                ContactBO.Update(contacds, curRow, Nothing, Nothing)
                ContactController.AddLogsForDataSet(contacds, "Изменена запись ", AMAState.ManProcId, Nothing)
                Logger.WarnFormat("AssemblyController внутри UpdateMemberInfo - закончили обновлять данные контрагента")

            End If

        End If

        Logger.WarnFormat("AssemblyController закончили выполнение UpdateMemberInfo")

    End Sub

    Public Function UpdateCreditorRepresentative(ByVal Sum As String) As Boolean

        ' The statistic is sent before parsing, so it is recorded even when the update fails or
        ' throws.
        CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.claim_reestr517, Nothing)

        Dim repController As New CreditorRepresentativeController(g_Connection)

        Dim rep As CreditorRepresentative = JsonConvert.DeserializeObject(Of CreditorRepresentative)(Sum)

        Return CType(repController, ICreditorRepresentativeController).UpdateRepresentative(rep)

    End Function


    Public Function CreateNewAssembly(ByVal Sum As String) As String
        Logger.WarnFormat("AssemblyController начали выполнение CreateNewAssembly")
        Dim assemblyAdapter As AssemblyAdapter = New AssemblyAdapter()
        assemblyAdapter.ManProcId = AMAState.ManProcId
        assemblyAdapter.Type = AssemblyType

        CheckRosreestrNotFilled()

        Dim assembly As Meeting = JsonConvert.DeserializeObject(Of Meeting)(Sum)

        If Not assembly.Initiators Is Nothing AndAlso assembly.Initiators.Length > 0 Then

            If assembly.Initiators.Any(Function(el) el.IsEmployee) Then

                CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.ClaimCreditors2, Nothing)

            End If

            assemblyAdapter.InitiatorsJson = JsonConvert.SerializeObject(assembly.Initiators)

        Else

            assemblyAdapter.InitiatorsJson = Nothing

        End If

        assembly.Initiators = Nothing

        If assembly.IsRepeatedMeeting Then

            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.Meeting_CommitteeCreditors4, Nothing)

        End If

        ' The flag is computed from the agenda's main questions before the meeting JSON is
        ' serialized and created.
        ApplyManagerReportFlag(assembly, assemblyAdapter)
        ' For a committee, members are taken from earlier assemblies of this procedure. Absentee
        ' parameters are not stored here; ViewResult only sets IsAbsentee.
        If AssemblyType = AssemblyType.CommitteeCreditors Then
            Logger.WarnFormat("AssemblyController внутри CreateNewAssembly - получаем данные о составе комитета кредиторов")

            assembly.CommCreditorMembers = GetCommCreditorsFromAssemblies(AMAState.ManProcId, assembly)
            Logger.WarnFormat("AssemblyController внутри CreateNewAssembly - получили данные о составе комитета кредиторов")

            If Not assembly.ViewResult Is Nothing Then

                assemblyAdapter.IsAbsentee = True

            End If

        Else

            If Not assembly.ViewResult Is Nothing Then
                assemblyAdapter.JsonParametersForAbsenteeAssembly =
                    JsonConvert.SerializeObject(assembly.ViewResult, JsonDBFactory.JsonDateSettings)
                assemblyAdapter.IsAbsentee = True

            End If

            ' Unlike SaveJsonToDB, creation treats only "заочное" as absentee, and only for these
            ' three types.
            If AssemblyType = AssemblyType.CheckingIntermediateDocument OrElse AssemblyType = AssemblyType.Assembly OrElse AssemblyType = AssemblyType.WindingUp Then


                If assembly.MeetingKind = "заочное" Then
                    assemblyAdapter.IsAbsentee = True
                Else
                    assemblyAdapter.IsAbsentee = False
                End If

            Else
                assemblyAdapter.IsAbsentee = False
            End If

            ' Notifications are copied only for these two types.
            If AssemblyType = AssemblyType.CheckingIntermediateDocument OrElse AssemblyType = AssemblyType.Election Then
                CopyNotificationsFromLastAssembly(AMAState.ManProcId, AssemblyType, assembly)

            End If

        End If

        assemblyAdapter.Json = JsonConvert.SerializeObject(assembly, JsonDBFactory.JsonDateSettings)
        Logger.WarnFormat("AssemblyController внутри CreateNewAssembly - начали создавать запись о собраниях в БД")
        ' Only the appointments depend on a returned row. The cache reload, the current-assembly
        ' update and the EfrsbDemand rows below run even when CreateToDB returns Nothing.
        Dim assemblyId As AssemblyDS.AssemblyRow = assemblyAdapter.CreateToDB()
        Logger.WarnFormat("AssemblyController внутри CreateNewAssembly - закончили создавать запись о собраниях в БД")
        If Not assemblyId Is Nothing Then
            Logger.WarnFormat("AssemblyController внутри CreateNewAssembly - начали создавать запись о задачах по собранию в БД")
            AssemblyAppointmentBO.CreateAppointmentForAssembly(assemblyId, WorkspaceState.CurrentUser)
            Logger.WarnFormat("AssemblyController внутри CreateNewAssembly - закончили создавать запись о задачах по собранию в БД")
        End If
        GetAssemblyJsonAndSetCache(assemblyAdapter.AssemblyID.ToString())


        Logger.WarnFormat("AssemblyController внутри CreateNewAssembly - начали установку текущего собрания в ManagerProcedure")
        ManagerProcedureBO.SetCurrentAssemblyIdByType(WorkspaceState.CurrentManagerId, AMAState.ProcedureID, AMAState.DebtorID, assemblyAdapter.AssemblyID, AssemblyType)
        Logger.WarnFormat("AssemblyController внутри CreateNewAssembly - закончили установку текущего собрания в ManagerProcedure")
        ' Any exception from the analytics block is swallowed, so a failure there never stops
        ' creating the meeting.
        Try

            Logger.WarnFormat("AssemblyController внутри CreateNewAssembly - начали отправку статистики")
            Dim ga As New GoogleAnalytics()
            Dim action As String = "Собрание кредиторов"
            If AssemblyType = AssemblyType.CommitteeCreditors Then
                action = "Комитет кредиторов"
            End If
            Dim event_name As String = "Click"
            Dim event_label As String = String.Empty
            ' Example labels for a regular assembly: "заочное-ФЛ" for a procedure for a natural
            ' person, "очное-ЮЛ" for an in-person one otherwise. Any MeetingKind other than
            ' "заочное" counts as "очное".
            If AssemblyType = AssemblyType.Assembly Then
                If assembly.MeetingKind = "заочное" Then
                    event_label = "заочное"

                    If DBCommon.ProcedureForPhysical(AMAState.ProcedureID) Then

                        event_label = event_label + "-ФЛ"
                    Else
                        event_label = event_label + "-ЮЛ"

                    End If
                Else


                    event_label = "очное"

                    If DBCommon.ProcedureForPhysical(AMAState.ProcedureID) Then

                        event_label = event_label + "-ФЛ"
                    Else
                        event_label = event_label + "-ЮЛ"

                    End If
                End If
                ga.SendAction(action, event_name, event_label)

                Logger.WarnFormat("AssemblyController внутри CreateNewAssembly - закончили отправку статистики")
            ElseIf AssemblyType = AssemblyType.CommitteeCreditors Then

                ' For a committee the label is the product release, and the event name depends on
                ' whether the kind is "электронное".
                event_label = AppInfo.ProductRelease

                If assembly.MeetingKind = "электронное" Then
                    event_name = "Cоздание электронного КК"
                Else
                    event_name = "Cоздание очного КК"
                End If

                ga.SendAction(action, event_name, event_label)

                Logger.WarnFormat("AssemblyController внутри CreateNewAssembly - закончили отправку статистики")

            End If

        Catch ex As Exception
        End Try

        Logger.WarnFormat("AssemblyController внутри CreateNewAssembly - начали создавать записи в таблице EfrsbDemand")
        ' Two EfrsbDemand rows are requested for every new meeting, one with False and one with
        ' True.
        GARTARO.AutomationEFRSB.Controllers.EfrsbDemandController.TryAddNewRowInDB(assemblyId, False, g_Connection, Nothing)
        GARTARO.AutomationEFRSB.Controllers.EfrsbDemandController.TryAddNewRowInDB(assemblyId, True, g_Connection, Nothing)
        Logger.WarnFormat("AssemblyController внутри CreateNewAssembly - закончили создавать записи в таблице EfrsbDemand")

        Logger.WarnFormat("AssemblyController закончили выполнение CreateNewAssembly")
        Logger.WarnFormat("AssemblyContentView - закончили IAssembly.CreateNewAssembly")

        If Not String.IsNullOrEmpty(assemblyAdapter.InitiatorsJson) Then

            assembly.Initiators = JsonConvert.DeserializeObject(Of MeetingInitiator())(assemblyAdapter.InitiatorsJson)

        End If

        ' Initiators are put back for the caller. Unlike the stored copy, this text is serialized
        ' with default settings, not JsonDateSettings.
        Return JsonConvert.SerializeObject(assembly)

    End Function

    ''' <summary>
    ''' Only a regular Assembly in an sam_extend, liquidation or imcomplite procedure can be
    ''' flagged. Everything else is forced to False.
    ''' </summary>
    Private Sub ApplyManagerReportFlag(eEfrsbSetting As Meeting, troller As AssemblyAdapter)
        Dim activeSamId = ProcedureBO.GetSystemProcedureIdById(AMAState.ProcedureID)

        If Not IsManagerReportProcedure(activeSamId) Then
            troller.ShowInManagerReport = False
            Return
        End If

        Dim extend As Guid = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)
        Dim liquidation As Guid = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)
        Dim imcomplete As Guid = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)

        Dim essentialQuestions As IEnumerable(Of String) =
            eEfrsbSetting.Questions.MainQuestions.Select(Function(el) el.Text)

        ' sam_extend uses restructuring questions, and the other two procedure types use
        ' property-sale questions.
        If activeSamId = extend Then
            Dim strings = GetRestructuringQuestions()
            troller.ShowInManagerReport = StartsWithAnyPrefix(essentialQuestions, strings)

        Else

            Dim strings = GetPropertySaleQuestions()
            troller.ShowInManagerReport = StartsWithAnyPrefix(essentialQuestions, strings)

        End If


    End Sub

    Private Function IsManagerReportProcedure(activeSamId As Guid) As Boolean
        If AssemblyType <> AssemblyType.Assembly Then
            Return False
        End If
        Dim extend As Guid = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)
        Dim liquidation As Guid = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)
        Dim imcomplite As Guid = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)

        Dim arrSam = New Guid() {extend, liquidation, imcomplite}
        If Not arrSam.Contains(activeSamId) Then
            Return False
        End If

        Return True
    End Function

    Private Function GetRestructuringQuestions() As String()
        Return New String() {
            "Заключение мирового соглашения", "Утверждение плана реструктуризации долгов",
            "Обращение в арбитражный суд с ходатайством о внесении изменений в план реструктуризации долгов"
        }
    End Function

    Private Function GetPropertySaleQuestions() As String()
        Return New String() {
            "Заключение мирового соглашения", "Результаты проведения оценки имущества",
            "Утверждение Положения о порядке, об условиях и о сроках реализации имущества"
        }
    End Function
    ''' <summary>
    ''' Returns True when any text starts with any prefix. For example, "Утверждение плана
    ''' реструктуризации долгов гражданина" matches. Empty input on either side gives False.
    ''' StartsWith(String) compares using the current culture.
    ''' </summary>
    Private Function StartsWithAnyPrefix(troller As IEnumerable(Of String), dificationId As String()) As Boolean

        For Each s As String In troller

            For Each ss As String In dificationId
                If s.StartsWith(ss) Then
                    Return True
                End If
            Next

        Next
        Return False
    End Function

    ''' <summary>
    ''' troller is a JSON array of agenda question texts and dificationId is the assembly id. The
    ''' flag is only ever switched on here, never off.
    ''' </summary>
    Public Sub ShowReportWarning(troller As String, dificationId As Guid)
        Dim eEfrsbSettings As String() = JsonConvert.DeserializeObject(Of String())(troller)

        Dim assemblyAdapter As AssemblyAdapter = New AssemblyAdapter(dificationId)
        ' A meeting already shown in the report needs no warning and no update.
        If assemblyAdapter Is Nothing OrElse assemblyAdapter.ShowInManagerReport Then
            Return
        End If


        Dim activeSamId = ProcedureBO.GetSystemProcedureIdById(AMAState.ProcedureID)

        If Not IsManagerReportProcedure(activeSamId) Then
            Return
        End If

        Dim extend As Guid = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)
        Dim liquidation As Guid = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)
        Dim imcomplite As Guid = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)

        Dim newValue As Boolean = False
        If (activeSamId = extend) Then
            Dim strings = GetRestructuringQuestions()
            newValue = StartsWithAnyPrefix(eEfrsbSettings, strings)

        Else

            Dim strings = GetPropertySaleQuestions()
            newValue = StartsWithAnyPrefix(eEfrsbSettings, strings)

        End If
        If newValue Then
            Dim sb = New Text.StringBuilder()
            sb.Append("В текущем собрании автоматически проставится галочка ""Отображать в отчете АУ"", ")
            sb.Append("т.к. в повестку собрания добавлен вопрос, являющийся обязательным для включения в отчет.")
            ' The user is told first, and then the stored flag is set directly by assembly id.
            Alert.Info(AMAState.MainForm, sb.ToString())
            AssemblyBO.UpdateShowInManagerReportValue(newValue, assemblyAdapter.AssemblyID)

        End If


    End Sub

    Public Sub DeleteAssembly()
        ' A False result is reported as lacking rights, and the list is not refreshed then.
        Dim success As Boolean = CurrentState.AssemblySourceCache.DeleteToDB()

        If Not success Then
            Alert.Info(AMAState.MainForm, "У Вас недостаточно прав для удаления собрания")
            Return
        End If

        Dim assembly As AssemblyAdapter = CurrentState.Adapter

        ' "Refresh" goes through EnabledCommand and the base handler.
        DoCommand("Refresh")

    End Sub

    ''' <summary>
    ''' Returns True only when the title parses and is strictly later than the date of the first row
    ''' from GetDone. An unparseable title leaves date_from at Date.MinValue, giving False. No done
    ''' assemblies also gives False.
    ''' </summary>
    Public Function IsBeforeLastDoneAssembly(ByVal cal_group_title As String) As Boolean
        Dim lastAssemblyDate = New Date()
        lastAssemblyDate = Nothing

        Dim date_from As New Date
        date_from = Nothing
        Date.TryParse(cal_group_title, date_from)

        Dim AssemblyDS As AssemblyDS = AssemblyBO.GetDone(AMAState.ManProcId)

        If AssemblyDS.Assembly.Count <> 0 Then
            lastAssemblyDate = AssemblyDS.Assembly(0).assembly_date
        End If
        Dim cmIsLess As Boolean

        If lastAssemblyDate <> Nothing AndAlso lastAssemblyDate < date_from Then

            cmIsLess = True


        Else
            cmIsLess = False

        End If


        Return cmIsLess
    End Function

End Class

End Namespace
