' These are the main controller's commands for publishing procedure messages to ЕФРСБ. Each public
' method first applies the same permission gate. It then does one of three things: loads the data
' it needs and hands it to a message routine, shows guidance text, or passes the current manager,
' procedure and debtor straight to an Elrolor routine. All inputs come from shared state:
' WorkspaceState supplies the current user and manager, and AMAState supplies the procedure,
' debtor, managing-procedure id and main form, so these must be set before any command runs.
' Meeting senders fetch the current assembly of one type and wrap it in an AssemblyAdapter, and
' result senders also require a finished meeting status. PrepareFedresursMessage stores the
' composed message as JSON and can loop to compose further messages.
Imports System.Windows.Forms
Imports System.Reflection
Imports OBVEVO.Data
Imports OBVEVO.UIBase
Imports OBVEVO.Common
Imports Common = OBVEVO.Common
Imports GARTARO.UserPermission
Imports OBVEVO.Interop
Imports Interop.Datamart
Imports OBVEVO.Data.BO
Imports GARTARO.Common.CS
Imports GARTARO.Data.CS
Imports GARTARO.Data.CS.FedresursMessages
Imports GARTARO.Data.CS.FedresursMessages.Forms
Imports GARTARO.Data.CS.FedresursMessages.Model
Imports GARTARO.Data.CS.CustomMessageBox.Forms
Imports Newtonsoft.Json

Namespace ManagerProcedureForms
Partial Public Class MainController
    Inherits AMABaseController
    Implements IDatamartSender

    ''' <summary>
    ''' Opens ЕФРСБ personal-account authorization for the current manager. Unlike the senders, it
    ''' nests its checks in Else branches instead of exiting early, and it records no statistic.
    ''' </summary>
    Public Sub AuthorizeElrolorAccount()
        ' The gate applies only when g_IsProPlus is set. In that case the current user must be
        ' allowed the CommonEmployer.Create operation in the project group, or a warning is shown
        ' instead of the action. Without g_IsProPlus no permission check happens at all. Every
        ' public command below starts with this same condition.
        If Common.g_IsProPlus AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
        Else
            ' An empty CurrentManagerId means the procedure is not registered. The user is told to
            ' register it, so ElrolorAuth is never called with Guid.Empty.
            If CreditorClaims.WorkspaceState.CurrentManagerId = Guid.Empty Then
                Alert.Info(Nothing, "Для работы с личным кабинетом ЕФРСБ необходимо зарегистрировать процедуру")
            Else
                OBVEVO.Interop.Elrolor.ElrolorAuth(CreditorClaims.WorkspaceState.CurrentManagerId)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Publishes the notice about the current creditors' meeting (or builder-creditors' meeting),
    ''' with no status requirement.
    ''' </summary>
    Public Sub SendCreditorMeetingMessage()

        If Common.g_IsProPlus AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If

        ' The debtor decides the assembly type: IsBuilder returning True selects BuilderCreditors,
        ' otherwise Creditors is used. IIf returns Object, and the chosen value is converted to
        ' the parameter type on the call.
        Dim documentDS = BO.AssemblyBO.GetCurrentAssemblyDS(Me.AMAState.ManProcId, IIf(BO.DeptorBO.IsBuilder(Me.AMAState.DebtorID, Nothing), BO.AssemblyType.BuilderCreditors, BO.AssemblyType.Creditors))

        ' A missing dataset and an empty Assembly table are treated the same way: the user is
        ' informed and the method ends before any statistic is recorded.
        If documentDS Is Nothing OrElse Not documentDS.Assembly.Any() Then
            Alert.Info(Me.AMAState.MainForm, "В систему не внесены данные о текущем собрании кредиторов")
            Exit Sub
        End If

        Dim meetingAdapter = New CreditorMeeting.AssemblyAdapter(documentDS)
        ' The adapter and the ids from shared state go to AssemblyMessage2 with no check on the
        ' meeting's status, unlike the result senders below.
        CreditorMeeting.ElrolorMeetingMessages.AssemblyMessage2(meetingAdapter, CreditorClaims.WorkspaceState.CurrentManagerId, Me.AMAState.ProcedureID, Me.AMAState.DebtorID, Me.AMAState.MainForm, Nothing)

        ' This is recorded once AssemblyMessage2 returns, whatever the user did inside that
        ' routine.
        Me.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.PublishElrolorMessage, Nothing)
    End Sub

    ''' <summary>
    ''' Подача сообщения на федресурс
    ''' </summary>
    Public Sub PrepareFedresursMessage(repeatCode As String, Optional manProcId As Guid = Nothing,
                                       Optional prepareSetting As FormFedresursMessagePrepare.FormFedresursMessagePrepareSetting = Nothing,
                                       Optional owner As IWin32Window = Nothing)

        If Common.g_IsProPlus AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If

        ' An Optional Guid defaulting to Nothing holds Guid.Empty, so this comparison detects an
        ' omitted argument and falls back to the current managing procedure. The repeat call below
        ' always passes the id explicitly.
        If manProcId = Nothing Then manProcId = Me.AMAState.ManProcId

        ' At least one ManagerProcedure row is expected; row 0 is used everywhere below, and an
        ' empty result would fail on indexing.
        Dim documentSD As ManagerProcedureDS = BO.ManagerProcedureBO.GetByManProcId(manProcId)
        ' The parent id from DefineParentId decides whether a court date is requested.
        ' SendElrolorMessage compares ProcedureID directly instead.
        Dim pprocedureId = BO.ManagerProcedureBO.DefineParentId(documentSD.ManagerProcedure(0).procedure_id)

        '1 Подготовка 
        Dim formPrepare As New PrepareBridge()
        ' Declared here but created only after the optional date prompt, so the composer receives
        ' any date entered.
        Dim form As FormFedresursMessagePrepare
        ' A court date is requested only when next_session_date is empty and the parent procedure
        ' is CompetitiveProceedingsNew or PropertyRealization. Every other case goes straight to
        ' composing.
        If documentSD.ManagerProcedure(0).Isnext_session_dateNull Then
            If pprocedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew) OrElse pprocedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization) Then
                ' The prompt is seeded with the procedure start date and the manproc id of the
                ' loaded row.
                Dim formED As New FormEntryData(documentSD.ManagerProcedure(0).procedure_start, documentSD.ManagerProcedure(0).manproc_id)
                formED.ShowDialog()
                ' Cancelling, or confirming with a default DateTimeCourt, leaves the row
                ' untouched. Composing continues in either case.
                If formED.DialogResult = System.Windows.Forms.DialogResult.OK AndAlso formED.DateTimeCourt <> Nothing Then
                    documentSD.ManagerProcedure(0).next_session_date = formED.DateTimeCourt
                    ' The date is written to the same documentSD instance later handed to the
                    ' composer, then saved. The Refresh command follows the save.
                    BO.ManagerProcedureBO.Update(documentSD, Nothing)
                    AMABaseController.Instance.DoCommand("Refresh")
                End If
                ' A form shown with ShowDialog is not disposed when it closes, so it is disposed
                ' explicitly here.
                formED.Dispose()
            End If
        End If

        '2. Генерация и показ формы создания сообщения
        If prepareSetting Is Nothing Then
            ' Callers may omit settings; a fresh default object is used in that case.
            prepareSetting = New FormFedresursMessagePrepare.FormFedresursMessagePrepareSetting()
        End If
        ' If any ManagerProcedureForm is open, the flag is set on the settings object, including a
        ' caller-supplied one, which is changed in place.
        If Application.OpenForms().OfType(Of ManagerProcedureForm).Any() Then
            prepareSetting.BlockOpenManagerProcedureAndShowAlert = True
        End If
        form = New FormFedresursMessagePrepare(documentSD, formPrepare, prepareSetting)
        ' The dialog owner falls back to the main form when none is given. Any result other than
        ' OK skips saving, posting, statistics and repeating, which also ends a repeat loop.
        If form.ShowDialog(If(owner, Me.AMAState.MainForm)) = System.Windows.Forms.DialogResult.OK Then
            ' Отправляем сообщение на сайт ТР ЕФРСБ

            Dim jNEW_JSON = JsonConvert.SerializeObject(New List(Of MessageData) From {form.MessageData})
            ' The message is wrapped in a one-element list before serializing, and the column is
            ' overwritten each time, so it holds only the latest message. It is saved before the
            ' post below is attempted.
            documentSD.ManagerProcedure(0).fedresurs_message_json = jNEW_JSON
            BO.ManagerProcedureBO.Update(documentSD, Nothing)

            ' Only the edited text is posted, keyed by manProcId. The owner is passed exactly as
            ' received, so it may be Nothing here even though the dialog used the main form.
            OBVEVO.Interop.Elrolor.PostFedresursMessage(manProcId, form.MessageData.Message.EditedText, owner)

            Me.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.PublishElrolorMessage, Nothing)

            ' A non-empty repeatCode reopens the whole flow for the same procedure. Because the
            ' same code is passed on, every OK opens another round until the user cancels. The
            ' repeated calls use default prepareSetting and owner. Each round adds one nested
            ' call, and the outer form is disposed only after the inner calls return.
            If Not String.IsNullOrEmpty(repeatCode) Then
                PrepareFedresursMessage(repeatCode, manProcId)
            End If
        End If
        ' Reached on both the OK and the cancel paths.
        form.Dispose()

    End Sub

    ''' <summary>
    ''' Publishes a message through PostElrolorMessage2. For two procedure types it first offers to
    ''' fill in a missing court date.
    ''' </summary>
    Public Sub SendElrolorMessage()

        If Common.g_IsProPlus AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If

        ' The current ProcedureID itself is compared with the two types, not a parent id.
        If Me.AMAState.ProcedureID = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization) OrElse Me.AMAState.ProcedureID = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew) Then
            Dim documentSD As ManagerProcedureDS
            ' The row is loaded by manager, procedure and debtor rather than by managing-procedure
            ' id, and row 0 must exist.
            documentSD = BO.ManagerProcedureBO.GetById(CreditorClaims.WorkspaceState.CurrentManagerId, Me.AMAState.ProcedureID, Me.AMAState.DebtorID)
            If documentSD.ManagerProcedure(0).Isnext_session_dateNull Then
                Dim formED As New FormEntryData(documentSD.ManagerProcedure(0).procedure_start, documentSD.ManagerProcedure(0).manproc_id)
                formED.ShowDialog()

                ' Same rule as in PrepareFedresursMessage: OK with a non-default date is saved. No
                ' Refresh command follows the save here.
                If formED.DialogResult = System.Windows.Forms.DialogResult.OK AndAlso formED.DateTimeCourt <> Nothing Then
                    documentSD.ManagerProcedure(0).next_session_date = formED.DateTimeCourt
                    BO.ManagerProcedureBO.Update(documentSD, Nothing)
                End If
                formED.Dispose()
            End If
        End If

        ' Posting happens whether or not the prompt appeared or a date was entered.
        OBVEVO.Interop.Elrolor.PostElrolorMessage2(CreditorClaims.WorkspaceState.CurrentManagerId, Me.AMAState.ProcedureID, Me.AMAState.DebtorID, Me.AMAState.MainForm)

        Me.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.PublishElrolorMessage, Nothing)

    End Sub

    ''' <summary>
    ''' Passes manager, debtor and procedure, in that order, to CreateNewDeptor. No statistic is
    ''' recorded.
    ''' </summary>
    Public Sub CreateNewDebtor()

        If Common.g_IsProPlus AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If

        OBVEVO.Interop.Elrolor.CreateNewDeptor(CreditorClaims.WorkspaceState.CurrentManagerId, Me.AMAState.DebtorID, Me.AMAState.ProcedureID)

    End Sub


    ''' <summary>
    ''' Shows instructions only. The main form is the owner here, while the two other help commands
    ''' pass Nothing.
    ''' </summary>
    Public Sub ShowTradesSubmissionHelp()
        If Common.g_IsProPlus AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If
        Alert.Info(Me.AMAState.MainForm, "Для подачи сообщения перейдите в раздел «Конкурсная масса», " & _
                                         "подраздел «Торги» или «Торги (старый вариант)»" & Environment.NewLine &
                                          Environment.NewLine & "- В подразделе «Торги»  откройте торги и перейдите на вкладку «Запуск торгов», Объявление на ЕФРСБ - кнопка «Подать»" &
                                          Environment.NewLine & Environment.NewLine & "- В подразделе «Торги (старый вариант)» откройте торги и нажмите на кнопку «На ЕФРСБ»")
    End Sub

    ''' <summary>
    ''' Shows instructions only: the notice is sent from the claim card, not from this command.
    ''' </summary>
    Public Sub ShowRequirementReceiptHelp()

        If Common.g_IsProPlus AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If

        Alert.Info(Nothing, "Для подачи сообщения перейдите в раздел Реестр кредиторов, подраздел Список по требованиям, " & _
                                          "откройте карточку требования и нажмите на ссылку " & _
                                          "«уведомление о получении требования».")

    End Sub

    ''' <summary>
    ''' Shows instructions only, pointing to the claim card's inclusion link. Nothing is sent and no
    ''' statistic is recorded.
    ''' </summary>
    Public Sub ShowClaimInclusionHelp()

        If Common.g_IsProPlus AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If
        Alert.Info(Nothing, "Для подачи сообщения перейдите в раздел Реестр кредиторов, подраздел Список по требованиям, " & _
                                          "откройте карточку требования и нажмите на ссылку " & _
                                          "«сообщение о включении требования».")
    End Sub

    ''' <summary>
    ''' Publishes the result of the current creditors' meeting, but only for a meeting that
    ''' finished.
    ''' </summary>
    Public Sub SendCreditorMeetingResult()

        If Common.g_IsProPlus AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If

        ' The assembly type is chosen the same way as in SendCreditorMeetingMessage, so notice and
        ' result refer to the same kind of meeting.
        Dim meeting = AssemblyBO.GetCurrentAssemblyDS(Me.AMAState.ManProcId, IIf(BO.DeptorBO.IsBuilder(Me.AMAState.DebtorID, Nothing), BO.AssemblyType.BuilderCreditors, BO.AssemblyType.Creditors))

        If meeting Is Nothing OrElse Not meeting.Assembly.Any Then
            Alert.Info(Me.AMAState.MainForm, "В систему не внесены данные о текущем собрании кредиторов")
            Exit Sub
        End If

        Dim meetingAdapter = New GARTARO.Data.CS.CreditorMeeting.AssemblyAdapter(meeting)
        ' The meeting must be Done or Incomplete. Done False with Incomplete False is blocked;
        ' Done False with Incomplete True goes on. And, unlike AndAlso, reads both properties
        ' every time.
        If Not meetingAdapter.Done And Not meetingAdapter.Incomplete Then
            Alert.Info(Me.AMAState.MainForm, "Для подачи данного сообщения на ЕФРСБ необходимо, чтобы текущее " & _
                                             "собрание имело статуc ""Проведено"" или ""Не состоялось""")
            Exit Sub
        End If

        ' AssemlbyResultMessage2 is called by that exact name. The statistic follows only on this
        ' path, because the earlier checks exit.
        CreditorMeeting.ElrolorMeetingMessages.AssemlbyResultMessage2(meetingAdapter, CreditorClaims.WorkspaceState.CurrentManagerId, Me.AMAState.ProcedureID, Me.AMAState.DebtorID, Me.AMAState.MainForm, Nothing)
        Me.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.PublishElrolorMessage, Nothing)

    End Sub
   
    ''' <summary>
    ''' Publishes the result of the current committee meeting. It uses nested branches rather than
    ''' early exits.
    ''' </summary>
    Public Sub SendCommitteeResult()

        If Common.g_IsProPlus AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If

        Dim meeting As AssemblyDS = AssemblyBO.GetCurrentAssemblyDS(Me.AMAState.ManProcId, BO.AssemblyType.Committee)

        ' Not binds looser than Is, so this reads as Not (meeting Is Nothing). A missing dataset
        ' or an empty table goes to the Else branch.
        If Not meeting Is Nothing AndAlso meeting.Assembly.Any Then
            Dim meetingAdapter = New CreditorMeeting.AssemblyAdapter(meeting)

            ' Same status rule as for the creditors' meeting result: Done or Incomplete is
            ' required.
            If Not meetingAdapter.Done And Not meetingAdapter.Incomplete Then
                Alert.Info(Me.AMAState.MainForm, "Для подачи данного сообщения на ЕФРСБ необходимо, чтобы текущее " & _
                                                 "заседание комитета кредиторов имело статуc ""Проведено"" или ""Не состоялось""")
            Else
                CreditorMeeting.ElrolorMeetingMessages.CommAssemblyResultMessage(meetingAdapter, CreditorClaims.WorkspaceState.CurrentManagerId, Me.AMAState.ProcedureID, Me.AMAState.DebtorID, Me.AMAState.MainForm, Nothing)
            End If

        Else
            Alert.Info(Me.AMAState.MainForm, "В систему не внесены данные о текущем заседании комитета кредиторов")
        End If
        ' Recorded after all three outcomes, including missing data and a wrong status, because it
        ' sits outside the If blocks.
        Me.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.PublishElrolorMessage, Nothing)

    End Sub


    ''' <summary>
    ''' Publishes the notice for the current committee meeting. It exits early when no committee
    ''' data exists.
    ''' </summary>
    Public Sub SendCommitteeMessage()

        If Common.g_IsProPlus AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If

        Dim documentDS As AssemblyDS = AssemblyBO.GetCurrentAssemblyDS(Me.AMAState.ManProcId, BO.AssemblyType.Committee)

        If documentDS Is Nothing OrElse Not documentDS.Assembly.Any() Then
            Alert.Info(Me.AMAState.MainForm, "В систему не внесены данные о текущем заседании комитета кредиторов")
            Exit Sub
        End If

        Dim meetingAdapter = New CreditorMeeting.AssemblyAdapter(documentDS)
        ' No status check is made; the notice is sent for any current committee record.
        CreditorMeeting.ElrolorMeetingMessages.CommAssemblyMessage(meetingAdapter, CreditorClaims.WorkspaceState.CurrentManagerId, Me.AMAState.ProcedureID, Me.AMAState.DebtorID, Me.AMAState.MainForm, Nothing)

        Me.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.PublishElrolorMessage, Nothing)
    End Sub

    ''' <summary>
    ''' Publishes the notice for the current workers' meeting, loaded with AssemblyType.Workers.
    ''' </summary>
    Public Sub SendWorkerAssemblyMessage()

        If Common.g_IsProPlus AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If

        Dim documentDS As AssemblyDS = AssemblyBO.GetCurrentAssemblyDS(Me.AMAState.ManProcId, BO.AssemblyType.Workers)

        If documentDS Is Nothing OrElse Not documentDS.Assembly.Any() Then
            Alert.Info(Me.AMAState.MainForm, "В систему не внесены данные о текущем собрании работников")
            Exit Sub
        End If

        Dim meetingAdapter = New CreditorMeeting.AssemblyAdapter(documentDS)
        ' As with the other notices, the meeting status is not checked before the call.
        CreditorMeeting.ElrolorMeetingMessages.WorkerAssemblyMessage(meetingAdapter, CreditorClaims.WorkspaceState.CurrentManagerId, Me.AMAState.ProcedureID, Me.AMAState.DebtorID, Me.AMAState.MainForm, Nothing)

        Me.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.PublishElrolorMessage, Nothing)

    End Sub

    ''' <summary>
    ''' Publishes the workers' meeting result. Like SendCommitteeResult, it nests its checks, so the
    ''' statistic below runs on every path past the gate.
    ''' </summary>
    Public Sub SendWorkerAssemblyResult()

        If Common.g_IsProPlus AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If

        Dim meeting As AssemblyDS = AssemblyBO.GetCurrentAssemblyDS(Me.AMAState.ManProcId, BO.AssemblyType.Workers)

        If Not meeting Is Nothing AndAlso meeting.Assembly.Any Then
            Dim meetingAdapter = New CreditorMeeting.AssemblyAdapter(meeting)

            ' Done or Incomplete is required; otherwise the user is told which statuses are
            ' needed.
            If Not meetingAdapter.Done And Not meetingAdapter.Incomplete Then
                Alert.Info(Me.AMAState.MainForm, "Для подачи данного сообщения на ЕФРСБ необходимо, чтобы текущее " & _
                                                 "собрание работников имело статуc ""Проведено"" или ""Не состоялось""")
            Else
                CreditorMeeting.ElrolorMeetingMessages.WorkerAssemblyResultMessage(meetingAdapter, CreditorClaims.WorkspaceState.CurrentManagerId, Me.AMAState.ProcedureID, Me.AMAState.DebtorID, Me.AMAState.MainForm, Nothing)
            End If

        Else
            Alert.Info(Me.AMAState.MainForm, "В систему не внесены данные о текущем собрании работников")
        End If
        ' Recorded even when the user only saw one of the two information messages.
        Me.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.PublishElrolorMessage, Nothing)

    End Sub

    ''' <summary>
    ''' Publishes the notice for the current meeting loaded with AssemblyType.Builders. This type is
    ''' fixed here, unlike the debtor-dependent choice in the creditors' senders.
    ''' </summary>
    Public Sub SendBuilderAssemblyMessage()

        If Common.g_IsProPlus AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If

        Dim documentDS As AssemblyDS = AssemblyBO.GetCurrentAssemblyDS(Me.AMAState.ManProcId, BO.AssemblyType.Builders)

        If documentDS Is Nothing OrElse Not documentDS.Assembly.Any() Then
            Alert.Info(Me.AMAState.MainForm, "В систему не внесены данные о текущем собрании участников строительства")
            Exit Sub
        End If

        Dim meetingAdapter = New CreditorMeeting.AssemblyAdapter(documentDS)
        ' The status is not checked, matching the other notice senders.
        CreditorMeeting.ElrolorMeetingMessages.BuilderAssemblyMessage(meetingAdapter, CreditorClaims.WorkspaceState.CurrentManagerId, Me.AMAState.ProcedureID, Me.AMAState.DebtorID, Me.AMAState.MainForm, Nothing)

        Me.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.PublishElrolorMessage, Nothing)

    End Sub

    ''' <summary>
    ''' Publishes the builders' meeting result under the same Done-or-Incomplete rule.
    ''' </summary>
    Public Sub SendBuilderAssemblyResult()

        If Common.g_IsProPlus AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If

        Dim meeting As AssemblyDS = AssemblyBO.GetCurrentAssemblyDS(Me.AMAState.ManProcId, BO.AssemblyType.Builders)

        If Not meeting Is Nothing AndAlso meeting.Assembly.Any Then
            Dim meetingAdapter = New CreditorMeeting.AssemblyAdapter(meeting)

            ' And evaluates both adapter properties; only a meeting with neither status is
            ' rejected.
            If Not meetingAdapter.Done And Not meetingAdapter.Incomplete Then
                Alert.Info(Me.AMAState.MainForm, "Для подачи данного сообщения на ЕФРСБ необходимо, чтобы текущее " & _
                                                 "собрание участников строительства имело статуc ""Проведено"" или ""Не состоялось""")
            Else
                CreditorMeeting.ElrolorMeetingMessages.BuilderAssemblyResultMessage(meetingAdapter, CreditorClaims.WorkspaceState.CurrentManagerId, Me.AMAState.ProcedureID, Me.AMAState.DebtorID, Me.AMAState.MainForm, Nothing)
            End If

        Else
            Alert.Info(Me.AMAState.MainForm, "В систему не внесены данные о текущем собрании участников строительства")
        End If
        ' Outside the If blocks, so it also runs when data is missing or the status is wrong.
        Me.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.PublishElrolorMessage, Nothing)

    End Sub



    ''' <summary>
    ''' This sender and those below do no local checks beyond the permission gate. They pass the
    ''' current manager, procedure and debtor to an Elrolor routine and record statistics once it
    ''' returns.
    ''' </summary>
    Public Sub SendProcedureExtensionMessage()

        If Common.g_IsProPlus AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If

        ' The main form is the owner for whatever dialogs the routine shows. The ids are read
        ' fresh from shared state on each call.
        OBVEVO.Interop.Elrolor.ElrolorProcedureExtensionMessage(CreditorClaims.WorkspaceState.CurrentManagerId, Me.AMAState.ProcedureID, Me.AMAState.DebtorID, Me.AMAState.MainForm)

        Me.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.PublishElrolorMessage, Nothing)

    End Sub

    Public Sub SendStatementMessage()

        If Common.g_IsProPlus AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If

        ' Same arguments as the procedure extension sender; only the Elrolor routine differs.
        OBVEVO.Interop.Elrolor.ElrolorStatementAUMessage(CreditorClaims.WorkspaceState.CurrentManagerId, Me.AMAState.ProcedureID, Me.AMAState.DebtorID, Me.AMAState.MainForm)

        Me.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.PublishElrolorMessage, Nothing)

    End Sub

    Public Sub SendAppraiserReport()

        If Common.g_IsProPlus AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If

        ' No report data is gathered here; only the three ids and the main form are passed on.
        OBVEVO.Interop.Elrolor.ElrolorAppraiserReportMessage(CreditorClaims.WorkspaceState.CurrentManagerId, Me.AMAState.ProcedureID, Me.AMAState.DebtorID, Me.AMAState.MainForm)

        Me.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.PublishElrolorMessage, Nothing)

    End Sub

    Public Sub SendDeliberateBankruptcyMessage()

        If Common.g_IsProPlus AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If

        ' The statistic below uses the same PublishElrolorMessage section as every other sender,
        ' so the kinds of message are not told apart in it.
        OBVEVO.Interop.Elrolor.ElrolorDeliberateBankruptcyMessage(CreditorClaims.WorkspaceState.CurrentManagerId, Me.AMAState.ProcedureID, Me.AMAState.DebtorID, Me.AMAState.MainForm)

        Me.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.PublishElrolorMessage, Nothing)

    End Sub

    Public Sub SendExemptionRulesFailure()

        If Common.g_IsProPlus AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If

        ' The arguments are passed in the order manager, procedure, debtor, owner, as in the
        ' neighbouring senders.
        OBVEVO.Interop.Elrolor.ElrolorFailureToApplyRulesOnExemptionMessage(CreditorClaims.WorkspaceState.CurrentManagerId, Me.AMAState.ProcedureID, Me.AMAState.DebtorID, Me.AMAState.MainForm)

        Me.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.PublishElrolorMessage, Nothing)

    End Sub

    Public Sub SendPersonSubsidiaryDeclaration()

        If Common.g_IsProPlus AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If

        ' ElrolorDeclarationPersonSusidiaryMessage is called by that exact name, with the shared
        ' ids.
        OBVEVO.Interop.Elrolor.ElrolorDeclarationPersonSusidiaryMessage(CreditorClaims.WorkspaceState.CurrentManagerId, Me.AMAState.ProcedureID, Me.AMAState.DebtorID, Me.AMAState.MainForm)

        Me.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.PublishElrolorMessage, Nothing)

    End Sub
    Public Sub SendCreditorChoiceRightChange()

        If Common.g_IsProPlus AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If

        ' The last sender follows the same pattern: gate, Elrolor routine, then one statistic once
        ' the routine returns.
        OBVEVO.Interop.Elrolor.ElrolorChangeCreditorChoiceRightSubsidiaryMessage(CreditorClaims.WorkspaceState.CurrentManagerId, Me.AMAState.ProcedureID, Me.AMAState.DebtorID, Me.AMAState.MainForm)

        Me.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.PublishElrolorMessage, Nothing)

    End Sub


End Class
End Namespace
