' Bridges the manager-procedure assembly (meeting) screen and the database by moving meeting data
' as JSON in both directions. Reads start from the content view's AssemblySourceProvider,
' preferring its cached AssemblyAdapter over its plain Adapter. The Meeting JSON is then merged
' with the columns kept outside it: initiators, absentee-result parameters and first/repeated
' flags. Writes split that data back out, set IsAbsentee from AssemblyType and MeetingKind,
' persist, and re-mark the current assembly for the procedure. The shared
' AssemblyControllerInstance and the AssemblyType property are state that callers set before any
' save, create or report-flag call.
Imports GARTARO.CreditorMeetings.Core
Imports GARTARO.CreditorMeetings.Core.Interfaces
Imports GARTARO.Data.CS.CreditorMeeting
Imports AssemblyAdapter = GARTARO.Data.CS.CreditorMeeting.AssemblyAdapter
Imports Interop.Instruction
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

Namespace ManagerProcedureForms
Partial Public Class AssemblyController
    Inherits GridViewBase

    ''' <summary>
    ''' Every trace message in this class goes through this logger at Warn level, so they appear
    ''' even when lower levels are filtered out.
    ''' </summary>
    Private Shared _log As ILog = OptimizationLog.Log
    Private Shared _logger As ILog = LogManager.GetLogger(GetType(AssemblyController))
    ''' <summary>
    ''' Backing field for AssemblyControllerInstance; it holds whichever controller was assigned
    ''' last.
    ''' </summary>
    Private Shared _currentInstance As AssemblyController = Nothing

    ''' <summary>
    ''' The constructor already stores itself as the shared instance, so this assignment stores the
    ''' same object a second time.
    ''' </summary>
    Public Shared Sub Create(view As OBVEVO.UIBase.IView)
        AssemblyControllerInstance = New AssemblyController(view)
    End Sub

    Public Sub New(view As OBVEVO.UIBase.IView)
        MyBase.New(view)
        ' The connection and the AMAState values are read once, here, so this controller keeps the
        ' debtor flag and procedure id that were current at construction.
        _creditorMeetingController = New CreditorMeetingController(DB.g_Connection, AMAState.IsBuilderDeptor, AMAState.ManProcId, Nothing)
        ' Each new controller replaces the shared instance, so code reading
        ' AssemblyControllerInstance always gets the most recently built one.
        AssemblyControllerInstance = Me
    End Sub

    ''' <summary>
    ''' Chooses the branches in SaveJsonToDB, CreateNewAssembly and IsManagerReportProcedure, so it
    ''' must be set before any of them runs; CreateNewAssembly also writes it into the new record's
    ''' Type.
    ''' </summary>
    Public Property AssemblyType As AssemblyType
        Get
            Return _assemblyType
        End Get
        Set(value As AssemblyType)
            _assemblyType = value
        End Set
    End Property

    Public Shared Property AssemblyControllerInstance As AssemblyController
        Get
            Return _currentInstance
        End Get
        Set(value As AssemblyController)
            _currentInstance = value
        End Set
    End Property

    Public Const NoCertificateLabel As String = "Без сертификата"

    Private _creditorMeetingController As CreditorMeetingController
    Private _assemblyDate As DateTime
    Private _assemblyType As AssemblyType

    ''' <summary>
    ''' No command is blocked locally; availability is entirely the base class's decision.
    ''' </summary>
    Public Overrides Function EnabledCommand(command As String) As Boolean
        Return MyBase.EnabledCommand(command)
    End Function

    ''' <summary>
    ''' Commands the base disables are ignored silently. The wait cursor is restored in Finally even
    ''' when the command throws, and any exception ends up in an error box instead of reaching the
    ''' caller.
    ''' </summary>
    Public Overrides Sub DoCommand(command As String)
        _log.WarnFormat("AssemblyController - DoCommand({0})", command)
        If EnabledCommand(command) Then
            GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
            Try
                Select Case command
                    Case "ServiceInstruction"
                        ' Process.Start hands the instruction URL to the system's default handler.
                        Diagnostics.Process.Start(InstructionUrlHelper.GetUrl(Interop.Instruction.InstructionUrlIds.ManagerReportInventory))
                    Case Else
                        MyBase.DoCommand(command)
                End Select
            Catch ex As Exception
                Alert.ShowErrorBox(ex, Nothing)
            Finally
                GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Same guard, cursor and error-box pattern as the one-argument overload, but with no local
    ''' commands; all of them go to the base.
    ''' </summary>
    Public Overrides Sub DoCommand(command As String, param As Object)
        _log.WarnFormat("AssemblyController - DoCommand({0}) Params: {1}", command, param)
        If EnabledCommand(command) Then
            GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
            Try
                MyBase.DoCommand(command, param)
            Catch ex As Exception
                Alert.ShowErrorBox(ex, Nothing)
            Finally
                GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    Public Overrides ReadOnly Property PopupActions As OBVEVO.UIBase.Action()
        Get
            ' An upper bound of -1 gives a zero-length array, so the grid offers no popup actions.
            Return New OBVEVO.UIBase.Action(-1) {}
        End Get
    End Property

    Public ReadOnly Property CurrentState() As AssemblySourceProvider
        Get
            ' DirectCast throws InvalidCastException when the view state is some other type; of
            ' the callers, only GetJsonAssemblyCurrent checks the type first.
            Return DirectCast(AMAState.ContentView.ContentViewState, AssemblySourceProvider)
        End Get
    End Property

    ''' <summary>
    ''' Returns an empty string when the view is not showing assemblies and Nothing when the source
    ''' has no JSON. Otherwise it returns the Meeting JSON rebuilt with the data that SaveJsonToDB
    ''' and CreateNewAssembly keep in separate columns.
    ''' </summary>
    Public Function GetJsonAssemblyCurrent() As String
        _log.WarnFormat("AssemblyController - начали выполнение GetJsonAssemblyCurrent")
        ' The comparison is on the exact runtime type, so a subclass of AssemblySourceProvider
        ' would also get an empty string here.
        If Not AMAState.ContentView.ContentViewState.GetType().Equals(GetType(AssemblySourceProvider)) Then
            Return String.Empty
        Else
            ' The cache is preferred, which matches how SaveJsonToDB picks its target, so reads
            ' and writes use the same adapter whenever the cache holds JSON.
            Dim _assemblySource As AssemblyAdapter = CurrentState.AssemblySourceCache
            If _assemblySource Is Nothing Then
                _assemblySource = DirectCast(CurrentState.Adapter, AssemblyAdapter)
            End If

            If _assemblySource.Json Is Nothing Then
                Return Nothing
            End If

            Dim result As Meeting = JsonConvert.DeserializeObject(Of Meeting)(_assemblySource.Json)

            ' The adapter's column values overwrite whatever FirstMeeting and IsRepeatedMeeting
            ' the stored JSON contains.
            result.FirstMeeting = _assemblySource.IsFirsMeeting
            result.IsRepeatedMeeting = _assemblySource.IsRepeatedMeeting

            ' Absentee results live in their own column; an empty string is treated like Nothing,
            ' so ViewResult then keeps the value from the main JSON.
            If ((_assemblySource.JsonParametersForAbsenteeAssembly IsNot Nothing) AndAlso (Not _assemblySource.JsonParametersForAbsenteeAssembly.Equals(String.Empty))) Then
                result.ViewResult = JsonConvert.DeserializeObject(Of AbsenteeMeetingResult)(_assemblySource.JsonParametersForAbsenteeAssembly)
                ' This only changes the adapter's Json in memory with ViewResult included; nothing
                ' is written to the database here.
                _assemblySource.Json = JsonConvert.SerializeObject(result, JsonDBFactory.JsonDateSettings)
            End If

            ' Initiators are removed from the main JSON before saving, so this puts them back for
            ' the caller.
            If Not String.IsNullOrEmpty(_assemblySource.InitiatorsJson) Then
                result.Initiators = JsonConvert.DeserializeObject(Of MeetingInitiator())(_assemblySource.InitiatorsJson)
            End If

            _log.WarnFormat("AssemblyController - закончили выполнение GetJsonAssemblyCurrent")
            _log.WarnFormat("AssemblyContentView - закончили выполнение GetJsonAssemblyCurrent")

            ' JsonDateSettings is used so dates leave in the same format the stored JSON is
            ' written with.
            Return JsonConvert.SerializeObject(result, JsonDBFactory.JsonDateSettings)
        End If
    End Function

    Public Sub SaveJsonToDB(json As String)
        _log.WarnFormat("AssemblyController - начали выполнение SaveJsonToDB")

        Dim currentAssembly As AssemblyAdapter
        ' A cache without JSON does not count, so in that case the write goes to the plain
        ' adapter.
        If CurrentState.AssemblySourceCache IsNot Nothing AndAlso CurrentState.AssemblySourceCache.Json IsNot Nothing Then
            currentAssembly = CurrentState.AssemblySourceCache
        Else
            currentAssembly = DirectCast(CurrentState.Adapter, AssemblyAdapter)
        End If

        ' The date is taken from the cache, or from the adapter when there is no cache, before the
        ' update, so the comparison after UpdateToDB can tell that the meeting date changed.
        Dim currentAssemblyDate As DateTime = If(CurrentState.AssemblySourceCache IsNot Nothing, CurrentState.AssemblySourceCache.AssemblyDate, currentAssembly.AssemblyDate)

        Dim assembly As Meeting = JsonConvert.DeserializeObject(Of Meeting)(json)
        ' ViewResult is copied to its own column here, but the type check below assigns IsAbsentee
        ' on every path, so the final flag comes from that block.
        If (assembly.ViewResult IsNot Nothing) Then
            currentAssembly.JsonParametersForAbsenteeAssembly = JsonConvert.SerializeObject(assembly.ViewResult, JsonDBFactory.JsonDateSettings)
            currentAssembly.IsAbsentee = True
        End If

        ' For the four listed types, "заочное" or "электронное" makes the meeting absentee. For
        ' example, Creditors with "очное" gives False, and any other type always gives False.
        If AssemblyType = AssemblyType.FarmAssembly _
           OrElse AssemblyType = AssemblyType.Creditors _
           OrElse AssemblyType = AssemblyType.SroAssembly _
           OrElse AssemblyType = AssemblyType.Committee Then
            If assembly.MeetingKind = "заочное" OrElse assembly.MeetingKind = "электронное" Then
                currentAssembly.IsAbsentee = True
            Else
                currentAssembly.IsAbsentee = False
            End If
        Else
            currentAssembly.IsAbsentee = False
        End If

        ' The statistic is sent only when the serialized initiators differ from the stored text
        ' and at least one initiator is a creditor; the new text is stored either way. An empty
        ' array is stored as Nothing, just like a missing one.
        If assembly.Initiators IsNot Nothing AndAlso assembly.Initiators.Length > 0 Then
            Dim initats As String = JsonConvert.SerializeObject(assembly.Initiators)
            If initats <> currentAssembly.InitiatorsJson Then
                If assembly.Initiators.Any(Function(i) i.IsCreditor) Then
                    DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.MeetingInitiators, Nothing)
                End If
            End If
            currentAssembly.InitiatorsJson = initats
        Else
            currentAssembly.InitiatorsJson = Nothing
        End If

        ' Initiators are cleared so they are not duplicated inside the main JSON;
        ' GetJsonAssemblyCurrent merges them back from InitiatorsJson.
        assembly.Initiators = Nothing

        currentAssembly.Json = JsonConvert.SerializeObject(assembly, JsonDBFactory.JsonDateSettings)

        _log.WarnFormat("AssemblyController внутри SaveJsonToDB - начали обновление в БД")
        currentAssembly.UpdateToDB()
        _log.WarnFormat("AssemblyController внутри SaveJsonToDB - закончили обновление в БД")
        ' Only a date that differs from the value captured before UpdateToDB triggers the reload
        ' and the reassignment of the current assembly for this AssemblyType; saves that keep the
        ' date skip both.
        If currentAssembly.AssemblyDate <> currentAssemblyDate Then
            _log.WarnFormat("AssemblyController внутри SaveJsonToDB - запросили данные из кэша")
            GetAssemblyJsonById(currentAssembly.AssemblyID.ToString())
            _log.WarnFormat("AssemblyController внутри SaveJsonToDB - получили данные из кэша")

            _log.WarnFormat("AssemblyController внутри SaveJsonToDB - начали установку текущего собрания")
            ManagerProcedureBO.SetCurrentAssemblyIdByType(CreditorClaims.WorkspaceState.CurrentManagerId, AMAState.ProcedureID, AMAState.DebtorID, currentAssembly.AssemblyID, AssemblyType)
            _log.WarnFormat("AssemblyController внутри SaveJsonToDB - закончили установку текущего собрания ")
        End If
        _log.WarnFormat("AssemblyController закончили выполнение SaveJsonToDB")
    End Sub

    ''' <summary>
    ''' Copies passport and address data from the posted member JSON onto the matching contact row.
    ''' It does nothing when the member has no Id or no contact row is found.
    ''' </summary>
    Public Sub UpdateMemberInfo(json As String)
        _log.WarnFormat("AssemblyController начали выполнение UpdateMemberInfo")

        Dim memberInfo As CreditorMember = JsonConvert.DeserializeObject(Of CreditorMember)(json)

        If memberInfo.Id.HasValue Then
            Dim id As Guid = memberInfo.Id.Value
            _log.WarnFormat("AssemblyController внутри UpdateMemberInfo - получаем данные контрагента")
            Dim contactData As ContactDS = ContactBO.GetById(id, Nothing, Nothing)
            _log.WarnFormat("AssemblyController внутри UpdateMemberInfo - получили данные контрагента")
            If contactData.Contact.Count > 0 Then
                Dim contactRow As ContactDS.ContactRow = contactData.Contact(0)
                ' Passport fields are copied as a group only when a passport object is present, so
                ' a member without one leaves the stored passport untouched.
                If memberInfo.Passport IsNot Nothing Then
                    contactRow.passport_series = memberInfo.Passport.Serial
                    contactRow.passport_number = memberInfo.Passport.Number
                    contactRow.passport_given = memberInfo.Passport.GivenBy
                End If
                If memberInfo.Address IsNot Nothing Then
                    ' Subject, City and Street must be non-null once Address is present, because
                    ' their Text is read without a check.
                    contactRow.region1 = memberInfo.Address.Subject.Text
                    contactRow.city = memberInfo.Address.City.Text
                    contactRow.post_index = memberInfo.Address.Index

                    ' Non-empty parts are joined with ", ". For example, street "A", house "5",
                    ' building empty and housing "2" give "A, 5, 2"; an empty street with house
                    ' "5" gives ", 5".
                    Dim line As String = ""

                    If (Not String.IsNullOrEmpty(memberInfo.Address.Street.Text)) Then
                        line = line & "" & memberInfo.Address.Street.Text
                    End If
                    If (Not String.IsNullOrEmpty(memberInfo.Address.House)) Then
                        line = line & ", " & memberInfo.Address.House
                    End If
                    If (Not String.IsNullOrEmpty(memberInfo.Address.Building)) Then
                        line = line & ", " & memberInfo.Address.Building
                    End If
                    If (Not String.IsNullOrEmpty(memberInfo.Address.Housing)) Then
                        line = line & ", " & memberInfo.Address.Housing
                    End If

                    contactRow.a_address = line
                End If
                _log.WarnFormat("AssemblyController внутри UpdateMemberInfo - начали обновлять данные контрагента")
                ' The contact update is written first, and then a log entry for the changed
                ' dataset is recorded under the current procedure id.
                ContactBO.Update(contactData, contactRow, Guid.Empty, Nothing)
                ContactController.AddLogsForDataSet(contactData, "Изменена запись ", AMAState.ManProcId, Nothing)
                _log.WarnFormat("AssemblyController внутри UpdateMemberInfo - закончили обновлять данные контрагента")
            End If
        End If

        _log.WarnFormat("AssemblyController закончили выполнение UpdateMemberInfo")
    End Sub

    ''' <summary>
    ''' The request statistic is sent before the JSON is parsed, so it is recorded even when parsing
    ''' or the update fails. The result is whatever UpdateRepresentative returns through the
    ''' interface.
    ''' </summary>
    Public Function SaveRepresentative(json As String) As Boolean
        DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.CreditorMeeting_UpdateRepresentativeHasBeenRequested, Nothing)
        Dim creditorRepresentativeController As New CreditorRepresentativeController(DB.g_Connection)
        Dim repr As CreditorRepresentative = JsonConvert.DeserializeObject(Of CreditorRepresentative)(json)
        Return DirectCast(creditorRepresentativeController, ICreditorRepresentativeController).UpdateRepresentative(repr)
    End Function

    ''' <summary>
    ''' Builds a new assembly record of the current AssemblyType from the posted JSON. It then
    ''' persists the record, creates its appointment tasks, marks it current, sends analytics and
    ''' demand rows, and returns the meeting JSON with initiators restored.
    ''' </summary>
    Public Function CreateNewAssembly(json As String) As String
        _log.WarnFormat("AssemblyController начали выполнение CreateNewAssembly")
        Dim newAssembly As New AssemblyAdapter()

        newAssembly.ManProcId = AMAState.ManProcId
        newAssembly.Type = AssemblyType

        CheckRosreestrField()

        Dim assembly As Meeting = JsonConvert.DeserializeObject(Of Meeting)(json)

        ' Initiators go to their own column as in SaveJsonToDB, but with no stored value to
        ' compare against, any creditor initiator sends the statistic.
        If assembly.Initiators IsNot Nothing AndAlso assembly.Initiators.Length > 0 Then
            If assembly.Initiators.Any(Function(i) i.IsCreditor) Then
                DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.MeetingInitiators, Nothing)
            End If
            newAssembly.InitiatorsJson = JsonConvert.SerializeObject(assembly.Initiators)
        Else
            newAssembly.InitiatorsJson = Nothing
        End If

        assembly.Initiators = Nothing

        If assembly.IsRepeatedMeeting Then
            DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.SetCheckboxRepeatedMeeting, Nothing)
        End If

        ' Must run while Questions is still in the meeting, because the flag is computed from the
        ' main question titles.
        SetShowInManagerReport(assembly, newAssembly)

        ' For a committee, ViewResult stays inside the main JSON and only sets IsAbsentee; the
        ' separate absentee column is left unset, and without a ViewResult the flag keeps the
        ' adapter's default.
        If AssemblyType = AssemblyType.Committee Then
            _log.WarnFormat("AssemblyController внутри CreateNewAssembly - получаем данные о составе комитета кредиторов")
            assembly.CommCreditorMembers = GetCommCreditorsFromAssemblies(AMAState.ManProcId, assembly)
            _log.WarnFormat("AssemblyController внутри CreateNewAssembly - получили данные о составе комитета кредиторов")
            If assembly.ViewResult IsNot Nothing Then
                newAssembly.IsAbsentee = True
            End If
        Else
            If assembly.ViewResult IsNot Nothing Then
                newAssembly.JsonParametersForAbsenteeAssembly = JsonConvert.SerializeObject(assembly.ViewResult, JsonDBFactory.JsonDateSettings)
                newAssembly.IsAbsentee = True
            End If

            ' Here only "заочное" marks the meeting absentee; Committee is handled in the branch
            ' above, so it is not listed.
            If AssemblyType = AssemblyType.FarmAssembly _
               OrElse AssemblyType = AssemblyType.Creditors _
               OrElse AssemblyType = AssemblyType.SroAssembly Then
                If assembly.MeetingKind = "заочное" Then
                    newAssembly.IsAbsentee = True
                Else
                    newAssembly.IsAbsentee = False
                End If
            Else
                newAssembly.IsAbsentee = False
            End If

            If AssemblyType = AssemblyType.FarmAssembly OrElse AssemblyType = AssemblyType.OutOfCourtAssembly Then
                SetNotificationFromLastAssembly(AMAState.ManProcId, AssemblyType, assembly)
            End If
        End If
        newAssembly.Json = JsonConvert.SerializeObject(assembly, JsonDBFactory.JsonDateSettings)

        _log.WarnFormat("AssemblyController внутри CreateNewAssembly - начали создавать запись о собраниях в БД")
        ' The appointment tasks below need the returned row, so they are skipped when CreateToDB
        ' returns Nothing.
        Dim assemblyRow As AssemblyDS.AssemblyRow = newAssembly.CreateToDB()
        _log.WarnFormat("AssemblyController внутри CreateNewAssembly - закончили создавать запись о собраниях в БД")

        If assemblyRow IsNot Nothing Then
            _log.WarnFormat("AssemblyController внутри CreateNewAssembly - начали создавать запись о задачах по собранию в БД")
            AssemblyAppointmentBO.CreateAppointmentForAssembly(assemblyRow, CreditorClaims.WorkspaceState.CurrentUser)
            _log.WarnFormat("AssemblyController внутри CreateNewAssembly - закончили создавать запись о задачах по собранию в БД")
        End If

        ' AssemblyID is read from the adapter after CreateToDB, so the record must already exist
        ' at this point.
        GetAssemblyJsonById(newAssembly.AssemblyID.ToString())

        _log.WarnFormat("AssemblyController внутри CreateNewAssembly - начали установку текущего собрания в ManagerProcedure")
        ManagerProcedureBO.SetCurrentAssemblyIdByType(CreditorClaims.WorkspaceState.CurrentManagerId, AMAState.ProcedureID, AMAState.DebtorID, newAssembly.AssemblyID, AssemblyType)
        _log.WarnFormat("AssemblyController внутри CreateNewAssembly - закончили установку текущего собрания в ManagerProcedure")

        ' All analytics work is wrapped so that a failure there is swallowed and cannot abort the
        ' creation after the database writes have already happened.
        Try
            _log.WarnFormat("AssemblyController внутри CreateNewAssembly - начали отправку статистики")
            Dim googleAnalytics As New GoogleAnalytics()
            Dim sectionName As String = "Собрание кредиторов"
            If AssemblyType = AssemblyType.Committee Then
                sectionName = "Комитет кредиторов"
            End If
            Dim actionName As String = "Click"
            Dim label As String = String.Empty
            ' For Creditors the label is the form plus the person type. For example, "заочное" in
            ' a procedure for an individual gives "заочное-ФЛ", and any other kind gives
            ' "очное-ФЛ" or "очное-ЮЛ". Types other than Creditors and Committee send nothing.
            If AssemblyType = AssemblyType.Creditors Then
                If assembly.MeetingKind = "заочное" Then
                    label = "заочное"
                    If DBCommon.ProcedureForPhysical(AMAState.ProcedureID) Then
                        label = label & "-ФЛ"
                    Else
                        label = label & "-ЮЛ"
                    End If
                Else
                    label = "очное"
                    If DBCommon.ProcedureForPhysical(AMAState.ProcedureID) Then
                        label = label & "-ФЛ"
                    Else
                        label = label & "-ЮЛ"
                    End If
                End If
                googleAnalytics.SendAction(sectionName, actionName, label)
                _log.WarnFormat("AssemblyController внутри CreateNewAssembly - закончили отправку статистики")
            Else
                If AssemblyType = AssemblyType.Committee Then
                    label = AppInfo.ProductRelease
                    If assembly.MeetingKind = "электронное" Then
                        actionName = "Cоздание электронного КК"
                    Else
                        actionName = "Cоздание очного КК"
                    End If
                    googleAnalytics.SendAction(sectionName, actionName, label)
                    _log.WarnFormat("AssemblyController внутри CreateNewAssembly - закончили отправку статистики")
                End If
            End If

        Catch ex As Exception
        End Try

        _log.WarnFormat("AssemblyController внутри CreateNewAssembly - начали создавать записи в таблице EfrsbDemand")
        ' Two demand rows are requested for the same assembly row, one with the flag False and one
        ' with True.
        GARTARO.AutomationEFRSB.Controllers.EfrsbDemandController.TryAddNewRowInDB(assemblyRow, False, DB.g_Connection, Nothing)
        GARTARO.AutomationEFRSB.Controllers.EfrsbDemandController.TryAddNewRowInDB(assemblyRow, True, DB.g_Connection, Nothing)
        _log.WarnFormat("AssemblyController внутри CreateNewAssembly - закончили создавать записи в таблице EfrsbDemand")

        _log.WarnFormat("AssemblyController закончили выполнение CreateNewAssembly")
        _log.WarnFormat("AssemblyContentView - закончили IAssembly.CreateNewAssembly")

        If Not String.IsNullOrEmpty(newAssembly.InitiatorsJson) Then
            assembly.Initiators = JsonConvert.DeserializeObject(Of MeetingInitiator())(newAssembly.InitiatorsJson)
        End If

        ' Default serializer settings are used here, unlike the JsonDateSettings used for the
        ' stored JSON.
        Return JsonConvert.SerializeObject(assembly)
    End Function

    ''' <summary>
    ''' Sets ShowInManagerReport to False unless the assembly is a Creditors one in a qualifying
    ''' procedure. When it qualifies, the flag is True if any main question title starts with one of
    ''' the variants chosen for the procedure.
    ''' </summary>
    Private Sub SetShowInManagerReport(meeting As Meeting, adapter As AssemblyAdapter)
        Dim procedureType As Guid = ProcedureBO.GetSystemProcedureIdById(AMAState.ProcedureID)
        If Not IsManagerReportProcedure(procedureType) Then
            adapter.ShowInManagerReport = False
            Exit Sub
        End If

        Dim arbitresProcedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)
        Dim repairProcedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)
        Dim realizeProcedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)

        ' Questions and MainQuestions are dereferenced without checks, so the meeting JSON must
        ' contain them.
        Dim questions As Question() = meeting.Questions.MainQuestions

        Dim questionTexts As IEnumerable(Of String) = questions.Select(Function(q) q.Title)

        ' The competitive-proceedings procedure is checked against GetRestructuringQuestions; the
        ' other two qualifying procedures fall through to GetAssetSaleQuestions.
        If procedureType = arbitresProcedureId Then
            Dim questionVariants As String() = GetRestructuringQuestions()
            adapter.ShowInManagerReport = StartsWithAny(questionTexts, questionVariants)
            Exit Sub
        End If
        Dim realizeQuestionVariants As String() = GetAssetSaleQuestions()
        adapter.ShowInManagerReport = StartsWithAny(questionTexts, realizeQuestionVariants)
    End Sub

    ''' <summary>
    ''' Returns True only for the Creditors type in one of the three listed procedure kinds; every
    ''' other assembly type returns False whatever the procedure.
    ''' </summary>
    Private Function IsManagerReportProcedure(procedureType As System.Guid) As Boolean
        If AssemblyType <> AssemblyType.Creditors Then Return False
        Dim arbitresProcedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)
        Dim repairProcedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)
        Dim realizeProcedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)

        Dim procIds = New Guid() {arbitresProcedureId, repairProcedureId, realizeProcedureId}
        Return procIds.Contains(procedureType)
    End Function

    Private Function GetRestructuringQuestions() As String()
        Return New String() {
         "Заключение мирового соглашения",
         "Утверждение плана реструктуризации долгов",
         "Обращение в арбитражный суд с ходатайством о внесении изменений в план реструктуризации долгов"
        }
    End Function

    Private Function GetAssetSaleQuestions() As String()
        Return New String() {
            "Заключение мирового соглашения",
            "Результаты проведения оценки имущества",
            "Утверждение Положения о порядке, об условиях и о сроках реализации имущества"
           }
    End Function

    ''' <summary>
    ''' Returns True on the first title that begins with any prefix. Empty inputs give False, and a
    ''' Nothing title throws. StartsWith with a single string argument is case-sensitive and uses
    ''' the current culture.
    ''' </summary>
    Private Function StartsWithAny(texts As IEnumerable(Of String), prefixes As String()) As Boolean
        For Each n As String In texts
            For Each c In prefixes
                If n.StartsWith(c) Then
                    Return True
                End If
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' Обновляем признак ShowInManagerReport по вопросам повестки собрания.
    ''' </summary>
    ''' <param name="questionsJson">JSON с текстами вопросов</param>
    ''' <param name="assemblyId">Ид собрания</param>
    Public Sub ShowReportWarning(questionsJson As String, assemblyId As Guid)
        ' Unlike SetShowInManagerReport, this works on plain question texts posted by the page for
        ' an existing assembly id, not on a Meeting.
        Dim questionTexts As String() = JsonConvert.DeserializeObject(Of String())(questionsJson)
        Dim adapter As New AssemblyAdapter(assemblyId)

        ' An assembly already flagged is left alone, so this method can only turn the flag on,
        ' never off.
        If adapter Is Nothing OrElse adapter.ShowInManagerReport Then
            Exit Sub
        End If
        Dim procedureType As Guid = ProcedureBO.GetSystemProcedureIdById(AMAState.ProcedureID)
        If Not IsManagerReportProcedure(procedureType) Then
            Exit Sub
        End If

        Dim arbitresProcedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)
        Dim repairProcedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)
        Dim realizeProcedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)

        Dim isOk As Boolean = False

        If procedureType = arbitresProcedureId Then
            Dim questionVariants As String() = GetRestructuringQuestions()
            isOk = StartsWithAny(questionTexts, questionVariants)
        Else
            Dim questionVariants As String() = GetAssetSaleQuestions()
            isOk = StartsWithAny(questionTexts, questionVariants)
        End If

        ' The user sees the notice before the flag is written, and the flag is stored straight
        ' through AssemblyBO rather than through the adapter.
        If isOk Then
            Dim sb As New System.Text.StringBuilder()
            sb.Append("В текущем собрании автоматически проставится галочка ""Отображать в отчете АУ"", ")
            sb.Append("т.к. в повестку собрания добавлен вопрос, являющийся обязательным для включения в отчет.")
            Alert.Info(AMAState.MainForm, sb.ToString())
            AssemblyBO.UpdateShowInManagerReportValue(isOk, adapter.AssemblyID)
        End If
    End Sub

    Public Sub DeleteAssembly()
        ' A False result from DeleteToDB is reported as missing rights; the cache must be
        ' non-null, since it is dereferenced without a check.
        If Not CurrentState.AssemblySourceCache.DeleteToDB() Then
            Alert.Info(AMAState.MainForm, "У Вас недостаточно прав для удаления собрания")
            Return
        End If
        Dim currentAssembly As AssemblyAdapter

        currentAssembly = DirectCast(CurrentState.Adapter, AssemblyAdapter)
        ' The refresh goes through DoCommand, so it gets the enabled-command check, the wait
        ' cursor and the error handling.
        DoCommand("Refresh")
    End Sub

    ''' <summary>
    ''' Returns True only when the first row from AssemblyBO.GetDone has a real date that is
    ''' strictly earlier than the parsed text. For example, a row date one day before the parsed
    ''' date gives True, and an equal date gives False.
    ''' </summary>
    Public Function IsBeforeAssemblyDate(dateText As String) As Boolean
        Dim lastAssemblyDate As DateTime = DateTime.MinValue
        Dim _filterDate As DateTime = Nothing
        ' Parsing uses the current culture. On failure, _filterDate stays at DateTime.MinValue, so
        ' the comparison below cannot be True.
        DateTime.TryParse(dateText, _filterDate)

        Dim _MaxDateOfAssemblies As AssemblyDS = AssemblyBO.GetDone(AMAState.ManProcId)
        If _MaxDateOfAssemblies.Assembly.Count <> 0 Then
            lastAssemblyDate = _MaxDateOfAssemblies.Assembly(0).assembly_date
        End If

        ' The MinValue check keeps a procedure with no rows, or a row holding the minimum date,
        ' from ever counting as before.
        If (Not DateTime.MinValue = lastAssemblyDate AndAlso lastAssemblyDate < _filterDate) Then
            Return True
        End If
        Return False
    End Function
End Class
End Namespace
