' Serves the task-front screen with JSON: it loads procedures from the case repository, has the
' scheduler plan tasks for them, and serializes the result with JavaScriptSerializer. The planned
' list is kept in _tasks, and the lookups, the done and skip actions and the EFRSB message query
' search only that list, so GetTaskFrontJson has to run before them. Marking a task done or
' skipped fills in comment and user, registers the decision through the repository and writes a
' case log entry. Loading EFRSB messages first runs a modal data transfer limited to message
' download for one procedure, then reads the stored messages for the debtor.
Imports System.Web.Script.Serialization
Imports GARTARO.Robot
Imports GARTARO.Robot.task
Imports GARTARO.Robot.mdb
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain
Imports OBVEVO.Domain.Efrsb
Imports OBVEVO.DataExchange


Namespace ManagerProcedureForms
Public Class TaskFrontService

    Dim _scheduler As Планировщик
    ''' <summary>
    ''' Tasks planned by the last GetTaskFrontJson call; each call replaces the list, and the lookup
    ''' and action methods search only this list.
    ''' </summary>
    Dim _tasks As New List(Of IЗадача)
    ''' <summary>
    ''' Procedure list last read from the repository by either GetTaskFrontJson or
    ''' GetProceduresJson.
    ''' </summary>
    Dim _procedures As List(Of Процедура)
    ''' <summary>
    ''' Репозиторий для работы с делом. 
    ''' </summary>
    ''' <remarks></remarks>
    Public _activeCases As IДела_в_работе

#Region "Логгирование"

    Private ReadOnly _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(TaskFrontService))

#End Region


    ''' <summary>
    ''' One mdb.Дело instance on the shared connection fills both repository arguments of the
    ''' scheduler, and repository and scheduler get the same time provider.
    ''' </summary>
    Sub New()
        Dim timeProvider As ITimeProvider = New ActualTimeProvider()
        Dim guidProvider As IGuidProvider = New ActualGuidProvider()

        _activeCases = New mdb.Дело(guidProvider, DB.g_Connection, timeProvider)

        Dim админ_дела As New task.Постановщик()

        _scheduler = New task.Планировщик(админ_дела, _activeCases, _activeCases, timeProvider)
    End Sub

    Function GetTaskFrontJson() As String
        Try

            ' Each call re-reads every procedure and plans a fresh task list, so tasks found by
            ' earlier lookups are no longer part of _tasks. On failure the error is shown and
            ' logged, and an empty string comes back instead of JSON.
            _procedures = _activeCases.ВсеПроцедуры()

            _tasks = New List(Of IЗадача)
            _scheduler.Запланировать_фронт_задач(_tasks, _procedures)

            Dim m As New JavaScriptSerializer()
            Return m.Serialize(_tasks)
        Catch oEx As Exception
            Alert.Error("Ошибка при получении задач", oEx, Nothing)
            _log.Error("Ошибка при получении задач " & oEx.Message)
            Return String.Empty
        End Try
    End Function

    Public Function GetProceduresJson() As String
        Try

            Dim userID As Guid = WorkspaceState.CurrentManagerId

            ' An empty string, not an empty JSON array, is returned when no manager is set or the
            ' manager has no procedures.
            If userID = Guid.Empty Then Return String.Empty
            Dim ManagerProcedureListDataTable = ManagerProcedureBO.GetByManagerId(userID, Nothing)
            If (ManagerProcedureListDataTable.ManagerProcedure.Count = 0) Then Return String.Empty
            Dim m As New JavaScriptSerializer()
            ' The manager's procedure table only gates the result; the JSON is built from every
            ' procedure the repository returns.
            _procedures = _activeCases.ВсеПроцедуры()

            Return m.Serialize(_procedures)
        Catch oEx As Exception
            Alert.Error("Ошибка при получении списка процедур", oEx, Nothing)
            _log.Error("Ошибка при получении списка процедур " & oEx.Message)
        End Try
        Return String.Empty

    End Function

    Function FindTaskById(taskId As String) As IЗадача
        Try
            ' Compares against the id string exactly as given; an unknown id yields Nothing.
            Return _tasks.Where(Function(t) t.ЗадачаID = taskId).FirstOrDefault()
        Catch oEx As Exception
            Alert.Error("Ошибка при получении информации о задаче ", oEx, Nothing)
            Return Nothing
        End Try
    End Function
    Function FindTaskByGuid(taskGuid As Guid) As IЗадача
        Try
            ' SingleOrDefault throws if two tasks share the id; that case is reported, logged and
            ' ends in Nothing, the same as a missing id.
            Dim found = _tasks.SingleOrDefault(Function(t) t.ЗадачаID = taskGuid.ToString())

            If Not IsNothing(found) Then Return found
        Catch oEx As Exception
            Alert.Error($"Ошибка при получении задачи: {taskGuid}", oEx, Nothing)
            _log.Error("Ошибка при получении задачи " & oEx.Message)
        End Try

        Return Nothing
    End Function

    Function MarkTaskDone(taskGuid As Guid, comment As String, userId As Guid) As String

        Try

            Dim m As New JavaScriptSerializer()

            ' The task must be in _tasks from the last GetTaskFrontJson call; otherwise
            ' FindTaskByGuid gives Nothing and the first assignment below ends in the Catch.
            Dim task = FindTaskByGuid(taskGuid)

            task.Комментарий = comment
            ' The status is set before LogTaskStatusChange runs, because that method picks its
            ' wording from it.
            task.Статус = Статус.Отмечена_выполненной
            ' The acting user becomes both the setter and the person responsible before the
            ' decision is registered.
            task.ПостановщикЗадачи = userId
            task.ОтветственныйЗаВыполнение = userId

            _activeCases.Зарегистрировать_решение(task, "2")

            LogTaskStatusChange(task)

            Return m.Serialize(task)
        Catch oEx As Exception
            Alert.Error($"Ошибка при указании отметки о выполнении задачи: {taskGuid}", oEx, Nothing)
            _log.Error("Ошибка при решении задачи " & oEx.Message)
            Return False
        End Try
    End Function

    Function IgnoreTask(taskGuid As Guid, comment As String, userId As Guid) As String
        Try

            Dim m As New JavaScriptSerializer()

            Dim task = FindTaskByGuid(taskGuid)

            task.Комментарий = comment
            task.ПостановщикЗадачи = userId
            task.ОтветственныйЗаВыполнение = userId

            _activeCases.Зарегистрировать_решение(task, "1")

            ' Unlike in MarkTaskDone, the skipped status is set only after the decision is
            ' registered, but it must still come before LogTaskStatusChange, which reads it to
            ' choose its wording.
            task.Статус = Статус.Отмечена_пропущенной
            LogTaskStatusChange(task)

            Return m.Serialize(task)
        Catch oEx As Exception
            Alert.Error("Задача не проигнорирована", oEx, Nothing)
            _log.Error("Ошибка при игнорировании задачи " & oEx.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the caller must not start an EFRSB load, checking in this order and
    ''' stopping at the first match: expired support or a trial shows the activation dialog,
    ''' local-database mode shows a warning, and a running background exchange that itself downloads
    ''' EFRSB messages is cancelled with a warning.
    ''' </summary>
    Public Function ShowBlockingMessageIfNeeded() As Boolean
        Dim parentForm As Form = НайтиРодительскуюФорму()
        If Launcher.Host.IsSupportExpired OrElse Launcher.Host.IsTrial Then
            Using supportForm As New SupportActivationForm()
                supportForm.ShowDialog(parentForm)
            End Using
            Return True
        ElseIf Settings.Instance.IsLocalDB Then
            Alert.Warning(parentForm, "Обновление данных и фоновое обновление данных недоступно в автономном режиме. Для обновления данных перейдите в основной режим.")
            Return True
        Else
            Dim exchange As BackgroundDataExchange = BackgroundDataExchange.Instance
            ' A running exchange that is not downloading EFRSB messages does not block here;
            ' ЗагрузитьДанные later waits for it to finish instead.
            If exchange.IsDataExchangeProcessing AndAlso exchange.CurrentSettings.DownloadEfrsbMessage Then
                BackgroundDataExchange.Instance.CancelDataTransfer()
                Alert.Warning(parentForm, "Загрузка сообщений ЕФРСБ не может быть запущена поскольку фоновое обновление запущено. Дождитесь завершения фонового обновления данных и повторите попытку.")
                Return True
            End If
        End If
        Return False
    End Function

    Public Function GetEfrsbMessagesJson(taskGuid As Guid, managerProcedureId As Guid, debtor As OBVEVO.Data.DeptorDS.DeptorRow) As String
        ' Only a task present in _tasks triggers loading; otherwise the literal "[]" is returned
        ' and no data transfer runs.
        Dim task = _tasks.FirstOrDefault(Function(t) t.ЗадачаID = taskGuid.ToString())
        If task IsNot Nothing Then
            Dim parentForm = НайтиРодительскуюФорму()
            ЗагрузитьДанные(managerProcedureId, parentForm)
            Dim taskSubtype As String = String.Empty
            ' A task without Тип leaves the subtype empty, which maps to an empty message type.
            If task.Тип IsNot Nothing Then taskSubtype = task.Тип.Второстепенный
            Dim messageType = ПеревестиТипЗадачиФронтаВТипСообщенияЕФРСБ(taskSubtype)
            Dim messages As List(Of FedresursMessageRecord)
            ' debtor must not be Nothing, since its deptor_id is read here.
            messages = ElrolorMessagesBO.GetAllElrolorMessagesByDebtorIdAndType(debtor.deptor_id, messageType)

            For Each item In messages
                ' MessageGuid is filled by parsing each stored body as EFRSB XML; an exception
                ' raised while parsing is not caught in this method.
                Dim messageData As Interop.Mimelio.efrsb.MessageData = Interop.Mimelio.efrsb.MessageData.ReadFromXmlText(item.Body)
                item.MessageGuid = messageData.MessageGUID
            Next
            Dim m As New JavaScriptSerializer()
            Dim returnTypeMess As String = m.Serialize(messages) 'Сериализуем найденные сообщения
            Return returnTypeMess
        End If
        Return "[]"
    End Function

    Private Function НайтиРодительскуюФорму() As Form
        For Each frm As Form In Application.OpenForms
            ' Matches only the exact MainForm2 type, so a subclass would not be found; Nothing is
            ' returned when no such form is open.
            If frm.GetType().Equals(GetType(MainForm2)) Then Return frm
        Next
        Return Nothing
    End Function

    Private Sub ЗагрузитьДанные(managerProcedureId As Guid, parentForm As Form)

        ' In local-database mode only the warning is shown and no transfer runs;
        ' GetEfrsbMessagesJson still goes on to read whatever messages are already stored.
        If Settings.Instance.IsLocalDB Then
            Alert.Warning(parentForm, "Обновление данных и фоновое обновление данных недоступно в автономном режиме. Для обновления данных перейдите в основной режим.")
            Exit Sub
        End If

        ' Cancels the background exchange, then spins on Application.DoEvents under a wait cursor
        ' until it reports it has stopped; the loop has no timeout.
        If BackgroundDataExchange.Instance.IsDataExchangeProcessing Then
            BackgroundDataExchange.Instance.CancelDataTransfer()
            Alert.Info(parentForm, "Загрузка сообщений ЕФРСБ будет запущена после того как фоновое обновление данных будет полностью завершено.")
            parentForm.Cursor = Cursors.WaitCursor
            While (BackgroundDataExchange.Instance.IsDataExchangeProcessing)
                Application.DoEvents()
            End While
            parentForm.Cursor = Cursors.Arrow
        End If

        Dim license_id As String = String.Empty
        ' The token stays empty when no license is loaded.
        If LicenseManager2.CurrentLicense IsNot Nothing Then
            license_id = LicenseManager2.CurrentLicense.license_id
        End If
        ' Only DownloadEfrsbMessage is switched on; every other transfer option is off, so the
        ' dialog fetches EFRSB messages for the single procedure built by СоздатьСписокПроцедур.
        Dim DataTransferSettings As New DataTransferSettings
        Dim procedures = СоздатьСписокПроцедур(managerProcedureId)
        DataTransferSettings.AMAVersion = Settings.Instance.PRODUCT_VERSION_FULL.ToString()
        DataTransferSettings.ManagerId = WorkspaceState.CurrentManagerId
        DataTransferSettings.UserId = WorkspaceState.CurrentUser.Id
        DataTransferSettings.SaveCourtDocs = False
        DataTransferSettings.GetCourtDates = False
        DataTransferSettings.AddElrolorOutcomes = False
        DataTransferSettings.DownloadEfrsbMessage = True
        DataTransferSettings.AutomationEfrsbMessageInManagerProcedureProps = False
        DataTransferSettings.AutomationEfrsbMessageInMeetingProps = False
        DataTransferSettings.ShouldSyncWithGoogleCalendar = False
        DataTransferSettings.ShouldSaveClaims = False
        DataTransferSettings.SkipClaimsWithoutContactData = False
        DataTransferSettings.DeleteContentAfterSync = False
        DataTransferSettings.ContentSyncPath = Nothing
        DataTransferSettings.Procedures = procedures
        DataTransferSettings.Token = license_id
        DataTransferSettings.ContractNumber = LicenseManager2.DefaultContractNumber
        DataTransferSettings.ProductEdition = WorkspaceState.ProductEdition
        DataTransferSettings.SendKmForBidding = False
        DataTransferSettings.IsSendDebtorsDebt = False
        DataTransferSettings.LoadControlPersons = False
        Dim dtf As New OBVEVO.DataExchange.DataTransferForm.DataTransferForm(DataTransferSettings)
        ' ShowDialog blocks until the transfer form closes, so the message query in
        ' GetEfrsbMessagesJson runs only after the transfer has ended.
        dtf.ShowDialog(parentForm)

    End Sub

    ''' <summary>
    ''' Maps a front task subtype to the EFRSB message type key used by the message query; null,
    ''' empty or unlisted names give an empty string. For example, О_собрании_кредиторов gives
    ''' Meeting, and both О_введении_процедуры and О_результах_процедуры give ArbitralDecree.
    ''' </summary>
    Private Function ПеревестиТипЗадачиФронтаВТипСообщенияЕФРСБ(taskType As String) As String
        If String.IsNullOrEmpty(taskType) Then Return String.Empty
        Select Case taskType
            Case "О_введении_процедуры"
                Return "ArbitralDecree"
            Case "О_собрании_кредиторов"
                Return "Meeting"
            Case "О_результатах_собрания_кредиторов"
                Return "MeetingResult"
            Case "О_получении_требования_кредитора"
                Return "ReceivingCreditorDemand"
            Case "Об_инвентаризации"
                Return "PropertyInventoryResult"
            Case "О_купле_продаже"
                Return "SaleContractResult"
            Case "Об_оценке"
                Return "PropertyEvaluationReport"
            Case "О_признаках_фиктивного_предумышленного_банкротства"
                Return "DeliberateBankruptcy"
            Case "О_плане_реструктуризации"
                Return "ViewDraftRestructuringPlan"
            Case "О_результах_процедуры"
                Return "ArbitralDecree"
            Case Else
                Return ""
        End Select
    End Function
    ''' <summary>
    ''' Builds a one-element list that carries only the procedure id; every permission and sending
    ''' flag is false, so none of those extras are requested for it.
    ''' </summary>
    Private Function СоздатьСписокПроцедур(managerProcedureId As Guid) As List(Of DataTransferProcedureInfoShort)
        Dim toReturn As New List(Of DataTransferProcedureInfoShort)
        Dim procedure As New DataTransferProcedureInfoShort
        procedure.AllowCTB = False
        procedure.AllowSendKmToDatamart = False
        procedure.AllowSendRegistryToDatamart = False
        procedure.AllowSendReportToDatamart = False
        procedure.AllowSendRttToDatamart = False
        procedure.IsDeptorPayer = False
        procedure.ManProcID = managerProcedureId
        procedure.SendKmForBidding = False
        toReturn.Add(procedure)
        Return toReturn
    End Function

    ''' <summary>
    ''' Записывает изменение статуса задачи в журнал дела
    ''' </summary>
    ''' <remarks></remarks>
    ''' <param name="task">Задача из ФронтЗадач</param>
    Public Sub LogTaskStatusChange(task As IЗадача)

        ' Any status other than Отмечена_выполненной gets the skipped wording, which follows
        ' Формулировка after a single space.
        Dim message As String = task.Формулировка & " " &
            IIf(task.Статус = Статус.Отмечена_выполненной, "отмечена как выполненная", "отмечена как пропущенная")
        Dim log As LogsController = New LogsController()
        ' Each entry gets a fresh GUID and the task comment, under the source name Фронт задач;
        ' ПроцедураID must hold a GUID string, or New Guid throws.
        log.AddLogsToRow(String.Empty, "Фронт задач", Guid.NewGuid(), task.Комментарий,
                         message, WorkspaceState.CurrentUser.Id, New Guid(task.ПроцедураID))
        log.SaveLogsToDB(Nothing)
    End Sub

End Class
End Namespace
