' Runs the data exchange as a separate console process, either on demand or on a timer worked out
' from the user's settings. LoadUserSettings puts new settings into pendingSettings. A background
' planning thread then copies them into activeSettings, works out the delay and whether the run is
' full or partial, sleeps, and starts the process. The process gets its parameters through a
' temporary JSON file and runs on a thread-pool thread, and its output lines are forwarded as
' events. When it exits, OnExchangeFinished updates the exchange times or writes an error log row,
' then either schedules the next run or, if postponeNextExchange is set, cancels scheduling.
' exchangeIdleEvent is reset while a process runs and set after the finish handling, so an
' on-demand start can wait for an automatic run to end.
Imports System.Threading
Imports System.Text
Imports System.Globalization
Imports System.Reflection
Imports System.IO

Imports OBVEVO.Data.DB
Imports OBVEVO.Data.BO
Imports OBVEVO.Data
Imports OBVEVO.DataExchange
Imports GARTARO.Domain

Namespace ManagerProcedureForms
    ''' <summary>
    ''' Lazily created single instance that runs exchanges through IAutoDataTransfer: callers start
    ''' or cancel a transfer and receive output and error lines as events, while the class also runs
    ''' its own timed automatic exchanges.
    ''' </summary>
    Public Class BackgroundDataExchange
        Implements IAutoDataTransfer, IDisposable

        ''' <summary>
        ''' Set once by Instance, and by nothing else in this class, because the constructor is
        ''' private.
        ''' </summary>
        Private Shared _instance As BackgroundDataExchange

        Private Shared ReadOnly instanceLock As Object = New Object()
        Private Shared log As log4net.ILog = log4net.LogManager.GetLogger(GetType(BackgroundDataExchange))

        ''' <summary>
        ''' Double-checked creation. The outer test skips the lock once the instance exists, and the
        ''' inner test stops two threads that both passed the outer test from each building an
        ''' instance.
        ''' </summary>
        Public Shared ReadOnly Property Instance As BackgroundDataExchange
            Get
                If _instance Is Nothing Then
                    SyncLock instanceLock
                        If _instance Is Nothing Then
                            _instance = New BackgroundDataExchange()
                        End If
                    End SyncLock
                End If
                Return _instance
            End Get
        End Property

        ''' <summary>
        ''' Секунды в сутках
        ''' </summary>
        Private Const dayInSec As Integer = 86400 '60 * 60 * 24

        ''' <summary>
        ''' Поправка в секундах для интервала обмена без конфликтов
        ''' </summary>
        Private Const correctionSec As Integer = 20

        ''' <summary>
        ''' Текущие настройки обмена данными, которые применяются для последующего обмена данных.
        ''' </summary>
        Private activeSettings As UserDataExchangeSettings = Nothing

        ''' <summary>
        ''' Новые настройки обмена данными, которые вступят в силу при следующем планировании
        ''' </summary>
        Private pendingSettings As UserDataExchangeSettings = Nothing
        ''' <summary>
        ''' Настройки обмена данными по умолчанию
        ''' </summary>
        Private ReadOnly defaultSettings As UserDataExchangeSettings = Nothing

        ''' <summary>
        ''' Текущий запущенный процесс обмена данными
        ''' </summary>
        Private exchangeProcess As Process = Nothing

        ''' <summary>
        ''' Настройки текущего запущенного обмена данных
        ''' </summary>
        Private runningSettings As DataTransferSettings = Nothing

        ''' <summary>
        ''' Путь до файла настроек обмена данных в формате json
        ''' </summary>
        Private settingsFilePath As String = Nothing

        ''' <summary>
        ''' Код завершения последнего сеанса обмена данными
        ''' </summary>
        Private lastExitCode As Integer = 0

        ''' <summary>
        ''' Признак частичного обмена данных (без конфликтов)
        ''' </summary>
        Private isPartialExchange As Boolean = False

        ''' <summary>
        ''' Нужно ли отложить последующий автоматический обмен данных
        ''' </summary>
        Private postponeNextExchange As Boolean = False

        ''' <summary>
        ''' Блокировка для многопоточной работы обмена данных
        ''' </summary>
        Private ReadOnly exchangeLock As Object = New Object()

        ''' <summary>
        ''' Блокировка для многопоточной работы с планировщиком следующего обмена данных
        ''' </summary>
        Private ReadOnly scheduleLock As Object = New Object()

        ''' <summary>
        ''' Событие устанавливается, если в данный момент не запущен обмен
        ''' </summary>
        Private exchangeIdleEvent As ManualResetEvent

        ''' <summary>
        ''' Поток для планирования следующего обмена данных
        ''' </summary>
        Private scheduleThread As Thread

        ''' <summary>
        ''' Признак того, что объект уже освобожден
        ''' </summary>
        Private disposed As Boolean = False

        ''' <summary>
        ''' Время, когда последний раз выполнялся обмен (в том числе и при запуске по требованию и при запуске по расписанию)
        ''' </summary>
        Private lastExchangeTime As DateTime = DateTime.MinValue

        ''' <summary>
        ''' Дата последнего полного обмена данными
        ''' </summary>
        Private lastFullExchangeDate As DateTime

        ''' <summary>
        ''' Инстанциализация объекта
        ''' </summary>
        Private Sub New()
            ' Both settings references start at the defaults, so BuildSettings and the planning
            ' code have non-null settings before LoadUserSettings runs.
            defaultSettings = New UserDataExchangeSettings()
            activeSettings = defaultSettings
            pendingSettings = defaultSettings
            ' ApplicationExit is a shared event, so it holds a reference to this instance until
            ' OnApplicationExit removes the handler.
            AddHandler Application.ApplicationExit, AddressOf OnApplicationExit

            ' The event starts signalled because no exchange is running yet. CancelAllExchanges
            ' waits on it, and an unsignalled start would make its loop spin with nothing to wait
            ' for.
            exchangeIdleEvent = New ManualResetEvent(False)
            exchangeIdleEvent.Set()

            ' The last exchange time is read from the database only when background exchange is
            ' allowed; otherwise, or if that read fails with a BOException, automatic exchange is
            ' switched off for this session.
            If IsBackgroundAllowed() Then

                Try
                    lastExchangeTime = GetLastExchangeTime()
                    ' Must follow the line above, because CalculateFullExchangeDate derives the
                    ' full-exchange date from lastExchangeTime.
                    CalculateFullExchangeDate()
                Catch ex As BOException
                    log.[Error]("Произошла ошибка при загрузке настроек фонового обмена данных", ex)
                    DisableAutomaticExchange()
                End Try
            Else
                DisableAutomaticExchange()
            End If
        End Sub

        Public Function IsBackgroundAllowed() As Boolean
            If Launcher.Host Is Nothing Then
                Return False
            End If

            ' Background exchange needs a host that is neither a trial nor past its support
            ' period, and a database that is not local. Without a host the answer is False.
            Return (Not Launcher.Host.IsSupportExpired) AndAlso (Not Launcher.Host.IsTrial) AndAlso (Not OBVEVO.Common.Settings.Instance.IsLocalDB)
        End Function

        ''' <summary>
        ''' Derives lastFullExchangeDate from the last exchange time. A real time is moved back one
        ''' day with its time of day kept, so that GetDelayUntilNextExchange, which adds a day,
        ''' lands back on the day of the last exchange. Example: last exchange on day D at 10:00
        ''' gives D-1 10:00, and the next full run is then looked for from D 10:00. When no time was
        ''' loaded (MinValue), the else branch leaves the date at MinValue.
        ''' </summary>
        Private Sub CalculateFullExchangeDate()
            If DateDiff(DateInterval.Day, DateTime.MinValue, lastExchangeTime) >= 1 Then
                lastFullExchangeDate = lastExchangeTime.AddDays(-1)
            Else
                lastFullExchangeDate = lastExchangeTime.Date
            End If
        End Sub

        Public Event DataExchangeStarted As Action

        Public Event DataExchangeFinished As Action Implements IAutoDataTransfer.DataExchangeFinished

        Public ReadOnly Property IsDataExchangeProcessing As Boolean
            Get
                ' True from BeginExchange until OnExchangeFinished clears the field, so it also
                ' covers the short gap before the process has actually started.
                Return exchangeProcess IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property CurrentSettings As DataTransferSettings Implements IAutoDataTransfer.CurrentSettings
            Get
                ' Holds the settings of the running exchange and is Nothing while idle.
                Return runningSettings
            End Get
        End Property


        ''' <summary>
        ''' Обновляет настройки фонового обновления данных
        ''' </summary>
        Public Sub LoadUserSettings()
            ' New settings only go into pendingSettings here; they take effect when the planning
            ' thread promotes them in PlanNextExchange.
            If IsBackgroundAllowed() Then

                Try

                    Dim currentUser As UserDS = UserBO.GetById(WorkspaceState.CurrentUser.Id)

                    ' Thrown so that a missing user goes through the same catch as any other
                    ' failure: log, warn, and disable.
                    If currentUser.User.Count = 0 Then
                        Throw New InvalidOperationException("Пользователь не был найден в базе данных")
                    End If

                    Dim settingsJson As String = String.Empty

                    ' When the user has no stored JSON, pendingSettings keeps whatever it held
                    ' before, which is the defaults on first load.
                    If Not currentUser.User(0).Isdata_exchange_settingsNull() Then
                        settingsJson = currentUser.User(0).data_exchange_settings
                        pendingSettings = OBVEVO.Model.DataExchange.DataExchangeSettingsSerializer.DeserializeSettings(settingsJson)
                    End If

                    ' Clears any postponement left by an earlier cancel, so the schedule queued
                    ' below and later finishes reschedule normally.
                    postponeNextExchange = False

                    If Not OBVEVO.Common.Settings.Instance.IsLocalDB Then

                        ' Scheduling runs on a pool thread so the caller does not block on the
                        ' scheduling lock.
                        ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf ScheduleNextExchange))
                    End If
                Catch ex As Exception
                    log.[Error]("Произошла ошибка при обновлении настроек фонового обновления данных.", ex)
                    OBVEVO.Common.Alert.Warning(Nothing, BuildDisableMessage("Произошла ошибка при обновлении настроек фонового обновления данных."))
                    DisableAutomaticExchange()
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Отключает фоновое обновление данных
        ''' </summary>
        Public Sub DisableAutomaticExchange()
            log.Debug("Принудительное отключение автоматического обмена данных")
            ' Set first so that the finish of an exchange already running does not schedule a new
            ' one.
            postponeNextExchange = True
            pendingSettings = defaultSettings
            pendingSettings.IsUseBackground = False
            pendingSettings.IsUseBackgroundFull = False
            pendingSettings.IsUseBackgroundWithoutConflict = False
            ' Any sleeping planning thread is aborted before activeSettings is replaced, because
            ' that thread would otherwise copy pendingSettings into activeSettings itself and
            ' could start a run.
            CancelScheduling()
            activeSettings = pendingSettings
        End Sub

        Private Function BuildDisableMessage(Optional ByVal prefix As String = "") As String
            Dim message As StringBuilder = New StringBuilder()

            If (Not String.IsNullOrEmpty(prefix)) Then
                message.AppendLine(prefix)
            End If

            message.Append("Фоновое обновление данных будет отключено, до следующего запуска LORDATEC либо следующего изменения настроек.")
            Return message.ToString()
        End Function

        Public Event MessageSent As Action(Of String) Implements IAutoDataTransfer.MessageSent
        Public Event ErrorSent As Action(Of String) Implements IAutoDataTransfer.ErrorSent

        ''' <summary>
        ''' On-demand start. Every automatic activity is stopped first, the run is marked as not
        ''' partial, and postponeNextExchange is cleared afterwards, so that when this run finishes
        ''' the automatic schedule resumes.
        ''' </summary>
        Public Sub StartDataTransfer(ByVal settings As DataTransferSettings) Implements IAutoDataTransfer.StartDataTransfer
            CancelAllExchanges()
            isPartialExchange = False
            RunDataTransfer(settings)
            postponeNextExchange = False
        End Sub

        Private Sub RunDataTransfer(ByVal settings As DataTransferSettings)
            Dim pc As Process = CreateExchangeProcess(settings)
            BeginExchange(pc, settings)
        End Sub

        ''' <summary>
        ''' Repeats until no exchange is running. Each pass re-marks the next exchange as postponed,
        ''' aborts the planning thread, asks the running process to cancel, and waits up to 5
        ''' seconds for the idle event. The postponed flag is set again on every pass because
        ''' OnExchangeFinished clears it. If nothing is running, the event is already set and one
        ''' pass is enough.
        ''' </summary>
        Private Sub CancelAllExchanges()

            Do
                postponeNextExchange = True
                log.Debug("Попытка отменить планирование, при запуске обмена данных по требованию")
                CancelScheduling()
                log.Debug("Попытка прервать автоматический обмен данных, при запуске обмена данных по требованию")
                RequestCancel()
            Loop While Not exchangeIdleEvent.WaitOne(5000)

        End Sub

        Public Sub CancelDataTransfer() Implements IAutoDataTransfer.CancelDataTransfer
            RequestCancel()
        End Sub

        Private Sub RequestCancel()
            ' Copied to a local because OnExchangeFinished can set the field to Nothing on another
            ' thread at any moment.
            Dim proc As Process = exchangeProcess
            If proc IsNot Nothing Then
                proc.Refresh()
                Try
                    ' StartTime throws InvalidOperationException for a process that has not been
                    ' started yet. In that case there is nothing to cancel and standard input
                    ' cannot be written, so the method returns.
                    Dim started = proc.StartTime
                Catch e As InvalidOperationException
                    Return
                End Try

                If Not proc.HasExited Then
                    ' Sends the line "cancel" to the child's standard input, which
                    ' CreateExchangeProcess redirects for this purpose.
                    proc.StandardInput.WriteLine("cancel")
                End If
            End If
        End Sub

        ''' <summary>
        ''' Builds the parameters for an automatic run by copying the user's activeSettings and
        ''' adding the identity, license and log-file values. The procedure list depends on
        ''' isPartial, and a partial run also switches off the four heavier options set at the end.
        ''' </summary>
        Private Function BuildSettings(isPartial As Boolean) As DataTransferSettings

            Dim settings As New DataTransferSettings
            settings.UserId = WorkspaceState.CurrentUser.Id
            settings.ManagerId = WorkspaceState.CurrentManagerId
            settings.AMAVersion = OBVEVO.Common.Settings.Instance.PRODUCT_VERSION_FULL
            settings.AddElrolorOutcomes = activeSettings.AddElrolorOutcomes
            settings.IsConfirmedOutcomes = activeSettings.IsConfirmedOutcomes
            settings.DownloadEfrsbMessage = activeSettings.DownloadEfrsbMessage
            settings.AutomationEfrsbMessageInManagerProcedureProps = activeSettings.AutomationEfrsbMessageInManagerProcedureProps
            settings.AutomationEfrsbMessageInMeetingProps = activeSettings.AutomationEfrsbMessageInMeetingProps
            settings.AutomationEfrsbMessageInCreditorClaimAboutReceiving = activeSettings.AutomationEfrsbMessageInCreditorClaimAboutReceiving
            settings.AutomationEfrsbMessageInCreditorClaimAboutInclusion = activeSettings.AutomationEfrsbMessageInCreditorClaimAboutInclusion

            'при автоматическом обмене даты подтягиваются всегда
            settings.GetCourtDates = True
            settings.SaveCourtDocs = True

            With settings
                ' Calendar sync is never requested under a license for a single debtor, whatever
                ' the user set.
                .ShouldSyncWithGoogleCalendar = activeSettings.SendCourtDatesToGoogleCalendar AndAlso (Not IsSingleDebtorLicense())
                .ShouldSaveClaims = activeSettings.ShouldSaveClaims
                .SkipClaimsWithoutContactData = activeSettings.SkipClaimsWithoutContactData
                .IsAutomatic = True
                .LogFilePath = GetLogFilePath(DateTime.Now)
                .Procedures = GetProcedures(isPartial)
                .Token = LicenseManager2.CurrentLicense.license_id
                .ContractNumber = LicenseManager2.DefaultContractNumber
                .ProductEdition = WorkspaceState.ProductEdition
                .ContentSyncPath = activeSettings.ContentSyncPath
                .SendKmForBidding = activeSettings.SendKmForBidding
                ' Sending debtors' debt needs a host that is neither a trial nor past its support
                ' period, and also an unexpired date from HasClientSupport.
                .IsSendDebtorsDebt = Not Launcher.Host.IsTrial AndAlso Not Launcher.Host.IsSupportExpired AndAlso HasClientSupport()
                .LoadControlPersons = activeSettings.LoadControlPersons AndAlso HasClientSupport()
                .BackgroundTasksSettings = activeSettings.BackgroundTasksSettings
            End With

            ' A partial run switches off these four options, even when the user enabled them, and
            ' keeps only the other transfers.
            If isPartial Then
                settings.AddElrolorOutcomes = False
                settings.ShouldSaveClaims = False
                settings.LoadControlPersons = False
                settings.IsSendDebtorsDebt = False
            End If

            Return settings

        End Function

        Private Function IsSingleDebtorLicense() As Boolean
            ' Nothing counts as not single-debtor, so the license check above does not block
            ' calendar sync when no license is loaded.
            Return LicenseManager2.CurrentLicense IsNot Nothing AndAlso LicenseManager2.CurrentLicense.debtors_count = 1
        End Function

        ''' <summary>
        ''' Проверяет наличие клиентов на сопровождении
        ''' </summary>
        Private Function HasClientSupport() As Boolean
            ' Parses the license end date with the current culture and compares it with the
            ' present moment. An empty value, a value that does not parse, or a missing license
            ' all give False. A date without a time parses as midnight, so on the end day itself
            ' any later moment already counts as expired.
            If LicenseManager2.CurrentLicense IsNot Nothing AndAlso Not String.IsNullOrEmpty(LicenseManager2.CurrentLicense.mimelio_date_end) Then
                Dim clientAccDateEndValue As DateTime = DateTime.MinValue
                If DateTime.TryParse(LicenseManager2.CurrentLicense.mimelio_date_end, clientAccDateEndValue) Then
                    Return DateTime.Compare(clientAccDateEndValue, DateTime.Now) >= 0
                End If
            End If

            Return False
        End Function

        ''' <summary>
        ''' Returns the manager's procedures to send, leaving out read-only ones and, for a partial
        ''' run, those exchanged too recently. Any error is logged and gives an empty list rather
        ''' than an exception, so the run goes ahead with no procedures.
        ''' </summary>
        Private Function GetProcedures(isPartial As Boolean) As List(Of DataTransferProcedureInfoShort)
            Dim connection As IDbConnection = Nothing
            Try

                Dim dataExchNotes As DataExchangeDS = Nothing

                connection = CreateConnection()
                Using connection
                    dataExchNotes = DataExchangeBO.GetProcedureListByManagerId(WorkspaceState.CurrentManagerId, connection)
                    connection.Close()
                End Using
                ' Cleared after the Using block has disposed the connection, so the Finally below
                ' only closes a connection left open by an exception.
                connection = Nothing

                Dim procedures = New List(Of DataTransferProcedureInfoShort)()

                For Each row As DataExchangeDS.DataExchangeRow In dataExchNotes.DataExchange
                    If Not row.Isdate_exchange_finishNull() AndAlso (isPartial) Then

                        ' Seconds since this procedure's last exchange finished. A finish time in
                        ' the future is clamped to 0 and so counts as just finished.
                        Dim value As Long = DateDiff(DateInterval.Second, row.date_exchange_finish, DateTime.Now)
                        If value < 0 Then
                            value = 0
                        End If

                        ' Если обмен по процедуре закончился меньше чем BackgroundWithoutConflictInterval - 20 секунд назад, то процедура пропускается.
                        If value < activeSettings.BackgroundWithoutConflictInterval - correctionSec Then
                            Continue For
                        End If
                    End If

                    ' Procedures in the read-only state are never sent, whether the run is full or
                    ' partial.
                    If LicenseManager3.GetProcedureState(row.manproc_id) <> ValidationState.ReadOnlyState Then
                        Dim procedure As DataTransferProcedureInfoShort = CreateProcedureInfo(row)
                        procedures.Add(procedure)
                    End If
                Next

                Return procedures
            Catch ex As Exception
                log.[Error](ex.Message, ex)
                Return New List(Of DataTransferProcedureInfoShort)()
            Finally
                If connection IsNot Nothing Then
                    connection.Close()
                    connection.Dispose()
                End If
            End Try
        End Function

        ''' <summary>
        ''' Copies the per-procedure permission flags from the row. Null columns leave the defaults
        ''' of DataTransferProcedureInfoShort in place.
        ''' </summary>
        Private Function CreateProcedureInfo(row As DataExchangeDS.DataExchangeRow) As DataTransferProcedureInfoShort
            Dim procedure As New DataTransferProcedureInfoShort

            procedure.AllowCTB = row.is_use_access_available
            procedure.AllowSendKmToDatamart = row.is_use_data_mart_km
            procedure.AllowSendRegistryToDatamart = row.is_use_data_mart
            procedure.AllowSendRttToDatamart = row.is_use_data_mart_rtt
            procedure.AllowSendReportToDatamart = row.is_use_data_mart_report

            If Not row.Isoutcome_source_typeNull() Then
                ' Only the value 1 sets IsDeptorPayer; any other non-null value clears it.
                procedure.IsDeptorPayer = (row.outcome_source_type = 1)
            End If

            If Not row.Ismanproc_idNull() Then
                procedure.ManProcID = row.manproc_id
            End If

            Return procedure
        End Function


        ''' <summary>
        ''' Выбирает время последней синхронизации данных
        ''' </summary>
        Private Function GetLastExchangeTime() As DateTime
            ' Returns DateTime.MinValue when the user row is missing or has no finish time.
            ' Database errors propagate to the caller: the constructor catches BOException and
            ' OnExchangeFinished catches everything.
            Dim lastTime As DateTime = DateTime.MinValue
            Dim userData As UserDS = Nothing
            Using connection As IDbConnection = CreateConnection()
                userData = UserBO.GetById(WorkspaceState.CurrentUser.Id, connection)
                connection.Close()
            End Using

            If userData.User.Count > 0 Then
                Dim userRow As UserDS.UserRow = userData.User(0)
                If Not userRow.Isdata_exchange_finishNull() Then
                    lastTime = userRow.data_exchange_finish
                End If
            End If

            Return lastTime
        End Function

        ''' <summary>
        ''' Returns an already opened connection, and the caller must dispose it. Only the value
        ''' "PG" selects PostgreSQL; any other setting opens the Access file at AConnectedDBPath.
        ''' </summary>
        Private Function CreateConnection() As IDbConnection
            Dim dbType As String = OBVEVO.Common.Settings.Instance.DBConnectionType

            Dim connection As IDbConnection = Nothing

            If dbType = "PG" Then
                Dim host As String = OBVEVO.Common.Settings.Instance.PGDBServer
                Dim port As String = OBVEVO.Common.Settings.Instance.PGDBPort
                Dim user As String = OBVEVO.Common.Settings.Instance.PGDBUser
                Dim pgDBPassword As String = OBVEVO.Common.Settings.Instance.PGDBPassword
                Dim pgDbName As String = OBVEVO.Common.Settings.Instance.PGDBName
                Dim pgDbSSL As Boolean = OBVEVO.Common.Settings.Instance.PGSSL
                connection = GetPostgresqlConnection(host, port, pgDbName, user, pgDBPassword, pgDbSSL)
            Else
                connection = GetMSAccessConnection(OBVEVO.Common.Settings.Instance.AConnectedDBPath)
            End If
            OpenDbConnection(connection)
            Return connection
        End Function

        ''' <summary>
        ''' Выборка пути до лог-файла
        ''' </summary>
        Private Function GetLogFilePath(ByVal moment As DateTime) As String
            ' Builds a relative path of a date folder and a file named by date, time and login. At
            ' 09:05 the file is <date>_09-05_<login>.txt inside the <date> folder. Two runs
            ' started in the same minute by the same user get the same path.
            Dim datePart As String = moment.ToString("yyyy-MM-dd")
            Dim timePart As String = moment.ToString("HH-mm")

            Dim userLogin As String = WorkspaceState.CurrentUser.Login

            Return Path.Combine(datePart, $"{datePart}_{timePart}_{userLogin}.txt")
        End Function

        ''' <summary>
        ''' Формирует информацию для запуска процесса обмена данными
        ''' </summary>
        ''' <param name="settings">Параметры обмена, которые нужно передать в процесс обмена данными</param>
        ''' <returns>Процесс обмена данными</returns>
        Private Function CreateExchangeProcess(ByVal settings As DataTransferSettings) As Process
            If activeSettings Is Nothing Then
                Throw New ArgumentNullException("Настройки должны быть заданы")
            End If

            Dim startInfo = New ProcessStartInfo()

            Dim appDirectory As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)

            Dim consolePath As String = System.IO.Path.Combine(appDirectory, "DataTransfer_Console.exe")

            Dim serializer = New System.Web.Script.Serialization.JavaScriptSerializer()

            ' The settings go to a temporary file instead of the command line. Its path is kept in
            ' settingsFilePath so that OnExchangeFinished can delete it; that field holds one
            ' path, so it assumes one process at a time.
            Dim jsonOption = serializer.[Serialize](settings)
            settingsFilePath = Path.GetTempFileName()
            File.WriteAllBytes(settingsFilePath, Encoding.UTF8.GetBytes(jsonOption))

            Dim dataMartUrl As String = OBVEVO.Common.Settings.Instance.DataMartLink
            Dim fmRoot As String = OBVEVO.Common.Settings.Instance.AConnectedFMRoot

            ' A trailing backslash is removed because the value is placed right before a closing
            ' quote, and in Windows command-line parsing a backslash there would escape the quote.
            fmRoot = fmRoot.TrimEnd("\"c)

            Dim arguments = New StringBuilder()
            ' Each key=value pair is quoted as a whole, so spaces in the paths do not split the
            ' argument.
            arguments.AppendFormat("""dtsettingspath={0}""", settingsFilePath)
            arguments.AppendFormat(" ""datamarturl={0}""", dataMartUrl)
            arguments.AppendFormat(" ""fmpath={0}""", fmRoot)

            ' The child's output is decoded with the OEM code page of the current culture, the
            ' code page that console programs write in by default.
            Dim consoleEncoding As Encoding = System.Text.Encoding.GetEncoding(CultureInfo.CurrentCulture.TextInfo.OEMCodePage)

            startInfo.WorkingDirectory = appDirectory
            startInfo.FileName = consolePath
            startInfo.CreateNoWindow = True
            ' Shell execution must be off for the standard streams to be redirected. Output and
            ' error are redirected for the line events, and input for the "cancel" command in
            ' RequestCancel.
            startInfo.UseShellExecute = False
            startInfo.Arguments = arguments.ToString()
            startInfo.StandardOutputEncoding = consoleEncoding
            startInfo.StandardErrorEncoding = consoleEncoding
            startInfo.RedirectStandardOutput = True
            startInfo.RedirectStandardError = True
            startInfo.RedirectStandardInput = True

            ' The process is only configured here; RunProcess starts it on a pool thread.
            Dim pc = New Process() With {
                .StartInfo = startInfo,
                .EnableRaisingEvents = True
            }
            Return pc
        End Function

        Private Sub BeginExchange(ByVal exchangeProc As Process, ByVal settings As DataTransferSettings)
            If exchangeProc Is Nothing Then
                Throw New ArgumentNullException("Процесс не может быть пустым")
            End If
            ' The fields are set before the work item is queued, so IsDataExchangeProcessing turns
            ' true right away and schedulers on other threads see a running exchange.
            exchangeProcess = exchangeProc
            runningSettings = settings

            lastExitCode = 0

            ' Reset before the process is queued, so a waiter in CancelAllExchanges cannot see
            ' idle between the start and the run.
            exchangeIdleEvent.Reset()

            ' DataExchangeStarted is raised on the caller's thread, before the process has
            ' started.
            OnDataExchangeStarted()


            ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf RunProcess), exchangeProc)
        End Sub

        ''' <summary>
        ''' Runs on a thread-pool thread and blocks until the child exits. The Finally block always
        ''' runs OnExchangeFinished, even when Start fails, so the idle event is always set again.
        ''' </summary>
        Private Sub RunProcess(ByVal exchangeProc As Process)
            Try
                exchangeProc.EnableRaisingEvents = True
                ' Handlers are attached before Start, and the asynchronous reads below can only
                ' begin after Start.
                AddHandler exchangeProc.ErrorDataReceived, AddressOf OnErrorDataReceived
                AddHandler exchangeProc.OutputDataReceived, AddressOf OnOutputDataReceived

                Using exchangeProc
                    exchangeProc.Start()
                    exchangeProc.BeginOutputReadLine()
                    exchangeProc.BeginErrorReadLine()

                    If exchangeProc IsNot Nothing Then
                        ' WaitForExit without a timeout also waits for the redirected output and
                        ' error streams to reach their end, so every line has been delivered
                        ' before the finish handling runs.
                        exchangeProc.WaitForExit()
                        lastExitCode = exchangeProc.ExitCode
                    End If
                End Using
            Catch ex As Exception
                log.[Error]("Произошла ошибка при запуске процесса обмена данных", ex)
                OBVEVO.Common.Alert.Warning(Nothing, BuildDisableMessage("Произошла ошибка при попытке запустить обмен данных."))
                DisableAutomaticExchange()
                ' A failed start is recorded as a non-zero exit code, so OnExchangeFinished writes
                ' an error log row instead of updating the success times.
                lastExitCode = -1
            Finally
                DetachProcessEvents(exchangeProc)
                OnExchangeFinished()
            End Try
        End Sub

        Private Sub DetachProcessEvents(ByVal exchangeProc As Process)
            Try
                ' Runs after the Using block has disposed the process; failures here are only
                ' logged.
                RemoveHandler exchangeProc.ErrorDataReceived, AddressOf OnErrorDataReceived
                RemoveHandler exchangeProc.OutputDataReceived, AddressOf OnOutputDataReceived
            Catch ex As Exception
                log.[Error]("Ошибка при попытке отвязаться от событий фонового обмена данных", ex)
            End Try
        End Sub

        Private Sub RunAutomaticExchange(ByVal isPartial As Boolean)
            ' Settings are built even when the run is then skipped. isPartialExchange is set only
            ' when a run really starts, so a skipped run does not change the flag of the exchange
            ' already running.
            Dim settings As DataTransferSettings = BuildSettings(isPartial)

            If exchangeProcess Is Nothing Then
                isPartialExchange = isPartial
                RunDataTransfer(settings)
            Else
                log.Debug("Автоматический обмен данных не будет запущен, поскольку обмен данных уже запущен")
            End If
        End Sub

        ''' <summary>
        ''' Records a successful run that needed no transfer: one log row started by the timer with
        ''' equal start and finish times, the user's finish time, and lastExchangeTime, all set to
        ''' the same moment.
        ''' </summary>
        Private Sub WriteUpToDateLog()
            Using connection As IDbConnection = CreateConnection()

                Dim dataSet = New DataExchangeLogDS()
                Dim logRow As DataExchangeLogDS.DataExchangeLogRow = dataSet.DataExchangeLog.NewDataExchangeLogRow()

                logRow.data_exchange_log_id = Guid.NewGuid()
                logRow.description = "Все данные актуальны. Обновление не требуется."
                Dim moment As DateTime = DateTime.Now
                logRow.start_date = moment
                logRow.finish_date = moment
                logRow.filepath = GetLogFilePath(moment)
                logRow.user_id = WorkspaceState.CurrentUser.Id
                logRow.is_started_by_timer = True

                dataSet.DataExchangeLog.AddDataExchangeLogRow(logRow)
                DataExchangeLogBO.Insert(dataSet, connection)

                UserBO.UpdateDataExchangeFinish(logRow.finish_date, logRow.user_id, connection)

                lastExchangeTime = moment
            End Using
        End Sub

        ''' <summary>
        ''' Does nothing while an exchange is running, because that exchange's OnExchangeFinished
        ''' schedules the next one.
        ''' </summary>
        Private Sub ScheduleNextExchange()
            If exchangeProcess Is Nothing Then
                Try
                    SyncLock scheduleLock
                        log.Debug("Попытка отменить существующий процесс планирования, при планировании нового")
                        ' Only one planning thread may exist, so any previous one is aborted
                        ' before a new one is created.
                        CancelScheduling()

                        ' Checked again inside the lock because an exchange may have started after
                        ' the first check.
                        If exchangeProcess IsNot Nothing Then
                            Return
                        End If

                        scheduleThread = New Thread(AddressOf PlanNextExchange)
                        ' A background thread, so a sleeping planner does not keep the application
                        ' alive at exit.
                        scheduleThread.IsBackground = True

                        Try
                            scheduleThread.Start()
                        Catch e As ThreadStartException
                        End Try
                    End SyncLock
                Catch ex As Exception
                    log.[Error]("Произошла ошибка при подготовке к запуску фонового обновления данных.", ex)
                    OBVEVO.Common.Alert.Warning(Nothing, BuildDisableMessage("Произошла ошибка при подготовке к запуску фонового обновления данных."))
                    DisableAutomaticExchange()
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Aborts the planning thread, which is usually sleeping until the next run time.
        ''' PlanNextExchange catches the ThreadAbortException without logging, and setting the field
        ''' to Nothing lets the next ScheduleNextExchange create a fresh thread.
        ''' </summary>
        Private Sub CancelScheduling()
            If scheduleThread IsNot Nothing Then
                If scheduleThread.IsAlive Then
                    scheduleThread.Abort()
                End If

                scheduleThread = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Планирование следующего обмена данными
        ''' </summary>
        Private Sub PlanNextExchange()
            ' The body of one planning thread, holding exchangeLock so that only one planner at a
            ' time applies settings and starts a run.
            Try
                SyncLock exchangeLock

                    log.Debug("Начало планирования следующего фонового обмена данных")

                    ' This is where settings loaded by LoadUserSettings take effect.
                    activeSettings = pendingSettings

                    ' Nothing is planned when background exchange is off, or when neither the full
                    ' mode nor the partial (conflict-free) mode is enabled.
                    If (Not activeSettings.IsUseBackground) OrElse (Not activeSettings.IsUseBackgroundFull AndAlso Not activeSettings.IsUseBackgroundWithoutConflict) Then
                        log.Debug("Автоматический обмен данных не будет запланирован из-за настроек пользователя")
                        Return
                    End If

                    Dim delayMs As Integer = GetDelayUntilNextExchange()
                    ' Full or partial is decided for the moment the run will start, before
                    ' sleeping, because the settings and state cannot change under this lock
                    ' without aborting the thread.
                    Dim isPartial As Boolean = IsPartialExchangeAt(DateTime.Now.AddMilliseconds(delayMs))

                    If delayMs > 0 Then
                        Thread.Sleep(delayMs)
                    End If

                    RunAutomaticExchange(isPartial)
                End SyncLock
            Catch ex As ThreadAbortException
            Catch ex As Exception
                log.[Error]("Произошла ошибка при подготовке к запуску фонового обновления данных.", ex)
                OBVEVO.Common.Alert.Warning(Nothing, BuildDisableMessage("Произошла ошибка при подготовке к запуску фонового обновления данных"))
                DisableAutomaticExchange()
            End Try
        End Sub

        ''' <summary>
        ''' With only partial mode on, every run is partial; with only full mode on, none is. With
        ''' both on, the run is full when startTime falls inside the full window of the day after
        ''' the last full exchange, or of today if that day has already passed; otherwise it is
        ''' partial.
        ''' </summary>
        Private Function IsPartialExchangeAt(ByVal startTime As DateTime) As Boolean
            Dim isPartial As Boolean = True

            If activeSettings.IsUseBackgroundWithoutConflict Then

                If activeSettings.IsUseBackgroundFull Then
                    Dim dateTimeStart As DateTime = lastFullExchangeDate.AddDays(1)

                    If DateTime.Compare(dateTimeStart, DateTime.Now) < 0 Then
                        dateTimeStart = DateTime.Now
                    End If

                    Dim timeStart As DateTime = GetFullStartTime(dateTimeStart)
                    Dim timeEnd As DateTime = GetFullFinishTime(dateTimeStart)

                    ' A window that crosses midnight has its finish moved to the next day. For a
                    ' window of 23:00 to 02:00 on day D the finish becomes D+1 02:00, so a start
                    ' at D 23:30 is full.
                    If DateTime.Compare(timeStart, timeEnd) > 0 Then
                        timeEnd = timeEnd.AddDays(1)
                    End If

                    If DateTime.Compare(startTime, timeStart) >= 0 AndAlso DateTime.Compare(startTime, timeEnd) <= 0 Then
                        isPartial = False
                    Else
                        isPartial = True
                    End If
                End If
            Else
                isPartial = False
            End If

            Return isPartial
        End Function

        ''' <summary>
        ''' Returns the wait in milliseconds until the next run. In partial mode with a positive
        ''' interval, the next run is the interval after the last exchange, or after now if there
        ''' has never been one. Otherwise the next run is the start of the first full window that
        ''' does not begin before the day after the last full exchange. A time already in the past
        ''' becomes now, giving 0.
        ''' </summary>
        Private Function GetDelayUntilNextExchange() As Integer
            Dim nextDateTimeUpdate As DateTime = DateTime.MaxValue
            Dim nextSecondsUpdate As Integer

            If activeSettings.IsUseBackgroundWithoutConflict AndAlso activeSettings.BackgroundWithoutConflictInterval > 0 Then
                If (DateTime.Compare(lastExchangeTime, DateTime.MinValue) > 0) Then
                    nextDateTimeUpdate = GetNextConflictFreeTime(lastExchangeTime, activeSettings.BackgroundWithoutConflictInterval)
                Else
                    nextDateTimeUpdate = GetNextConflictFreeTime(DateTime.Now, activeSettings.BackgroundWithoutConflictInterval)
                End If
            Else

                ' Example: last exchange on day D at 10:00 gives lastFullExchangeDate D-1 10:00,
                ' and adding one day makes D 10:00 the candidate.
                If (DateTime.Compare(lastFullExchangeDate, DateTime.MinValue) > 0) Then
                    nextDateTimeUpdate = lastFullExchangeDate.AddDays(1)
                Else
                    nextDateTimeUpdate = DateTime.Now.Date
                End If

                Dim nextTimeStart As DateTime = GetFullStartTime(nextDateTimeUpdate)
                Dim nextTimeFinish As DateTime = GetFullFinishTime(nextDateTimeUpdate)

                If DateTime.Compare(nextTimeStart, nextTimeFinish) > 0 Then
                    nextTimeFinish = nextTimeFinish.AddDays(1)
                End If

                If DateTime.Compare(nextDateTimeUpdate, nextTimeStart) < 0 Then
                    nextDateTimeUpdate = nextTimeStart
                ElseIf DateTime.Compare(nextDateTimeUpdate, nextTimeStart) >= 0 AndAlso DateTime.Compare(nextDateTimeUpdate, nextTimeFinish) <= 0 Then
                    ' Время попадает в интервал полного обмена
                Else
                    ' With a window of 02:00 to 05:00 and the candidate D 10:00, which is after
                    ' that day's window, the start moves to D+1 02:00, the first start not earlier
                    ' than the candidate.
                    Do While DateTime.Compare(nextDateTimeUpdate, nextTimeStart) > 0
                        ' Шаг на следующий день
                        nextTimeStart = nextTimeStart.AddDays(1)
                        nextTimeFinish = nextTimeFinish.AddDays(1)
                    Loop
                    nextDateTimeUpdate = nextTimeStart
                End If
            End If

            ' Запланированное время уже прошло, значит обмен нужно запустить сейчас
            If DateTime.Compare(nextDateTimeUpdate, DateTime.Now) < 0 Then
                nextDateTimeUpdate = DateTime.Now
            End If

            ' After the clamp above, the difference is normally 0 or positive. The check below
            ' also covers a clock that moves on between the two readings of DateTime.Now.
            nextSecondsUpdate = CInt(DateDiff(DateInterval.Second, DateTime.Now, nextDateTimeUpdate))

            If nextSecondsUpdate < 0 Then
                nextDateTimeUpdate = DateTime.Now
                nextSecondsUpdate = 0
            End If


            log.DebugFormat("Следующий обмен данных запланирован на: {0}", nextDateTimeUpdate.ToString("dd.MM.yyyy HH:mm:ss"))

            Return nextSecondsUpdate * 1000
        End Function

        ''' <summary>
        ''' Adds a time-of-day span parsed from the settings string to midnight of the given day.
        ''' TryParse always writes its out value, so the second parse, of activeSettings, decides
        ''' the span. With "02:30" and a day of D 15:00, the result is D 02:30.
        ''' </summary>
        Private Function GetFullStartTime(ByVal day As DateTime) As DateTime
            Dim timeStartSpan As TimeSpan = New TimeSpan(0, 0, 0)
            TimeSpan.TryParse(defaultSettings.BackgroundFullStartTime, timeStartSpan)
            TimeSpan.TryParse(activeSettings.BackgroundFullStartTime, timeStartSpan)

            Dim timeStart As DateTime = day.Date
            timeStart = timeStart.Add(timeStartSpan)

            Return timeStart
        End Function

        Private Function GetFullFinishTime(ByVal day As DateTime) As DateTime
            Dim timeFinishSpan As TimeSpan = New TimeSpan(0, 0, 0)
            TimeSpan.TryParse(defaultSettings.BackgroundFullFinishTime, timeFinishSpan)
            TimeSpan.TryParse(activeSettings.BackgroundFullFinishTime, timeFinishSpan)

            Dim timeFinish As DateTime = day.Date
            timeFinish = timeFinish.Add(timeFinishSpan)

            Return timeFinish
        End Function

        ''' <summary>
        ''' Returns DateTime.MaxValue to mean no partial run when partial mode is off. Otherwise it
        ''' returns fromTime plus the interval, so 10:00 with 900 seconds gives 10:15.
        ''' </summary>
        Private Function GetNextConflictFreeTime(ByVal fromTime As DateTime, ByVal intervalSec As Integer) As DateTime
            If (Not activeSettings.IsUseBackgroundWithoutConflict) Then
                Return DateTime.MaxValue
            End If

            Return fromTime.AddSeconds(intervalSec)
        End Function

        Private Overloads Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
        End Sub
        ''' <summary>
        ''' Only asks a running child to cancel and does not wait for it to exit. The disposed flag
        ''' makes repeated calls do nothing.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            If (Not disposed) Then
                If exchangeProcess IsNot Nothing Then
                    RequestCancel()
                End If
                System.GC.SuppressFinalize(Me)
                disposed = True
            End If
        End Sub

        ''' <summary>
        ''' Asks the child process to stop when the application closes, and removes the handler so
        ''' the shared event no longer refers to this instance.
        ''' </summary>
        Private Sub OnApplicationExit(ByVal sender As Object, ByVal e As EventArgs)
            If exchangeProcess IsNot Nothing Then
                RequestCancel()
            End If
            RemoveHandler Application.ApplicationExit, AddressOf OnApplicationExit
        End Sub

        Private Function IsInRange(ByVal value As Integer, ByVal minValue As Integer, ByVal maxValue As Integer) As Boolean

            Return value >= minValue AndAlso value <= maxValue
        End Function

        ''' <summary>
        ''' Called on a reader thread. A null Data marks the end of the stream, and empty lines are
        ''' dropped as well.
        ''' </summary>
        Private Sub OnOutputDataReceived(ByVal sender As Object, ByVal e As DataReceivedEventArgs)
            If e IsNot Nothing Then
                If (Not String.IsNullOrEmpty(e.Data)) Then
                    OnMessageReceived(e.Data)
                End If
            End If
        End Sub
        Private Sub OnErrorDataReceived(ByVal sender As Object, ByVal e As DataReceivedEventArgs)
            If e IsNot Nothing Then
                If (Not String.IsNullOrEmpty(e.Data)) Then
                    OnErrorReceived(e.Data)
                End If
            End If
        End Sub

        Private Sub OnExchangeFinished()
            ' Cleared first, so that the ScheduleNextExchange call further down sees that no
            ' exchange is running.
            exchangeProcess = Nothing

            If File.Exists(settingsFilePath) Then
                File.Delete(settingsFilePath)
            End If
            settingsFilePath = Nothing

            If lastExitCode = 0 Then

                Try
                    ' On success the finish time is re-read from the database, so that the next
                    ' partial interval counts from the time recorded in the database; if that read
                    ' fails, it counts from now.
                    lastExchangeTime = GetLastExchangeTime()
                Catch ex As Exception
                    log.Warn("Произошла ошибка при получении времени завершения последнего обмена данных, поэтому следующий обмен данных будет запущен, отсчитывая от этого момента.")
                    lastExchangeTime = DateTime.Now
                End Try

                ' Only an automatic full run moves the full-exchange date. It keeps only the date,
                ' so the next full window is looked for from the following midnight.
                If runningSettings.IsAutomatic AndAlso Not isPartialExchange Then
                    lastFullExchangeDate = lastExchangeTime.Date
                End If

                If DateTime.Compare(lastFullExchangeDate, DateTime.MinValue) = 0 Then
                    CalculateFullExchangeDate()
                End If
            Else
                Try
                    ' A failed run writes an error row, which also sets lastExchangeTime to now,
                    ' so the next timed run counts from the failure.
                    WriteErrorLog(runningSettings.IsAutomatic)
                Catch ex As Exception
                    log.[Error]("Произошла ошибка при записи журнала обмена данных", ex)
                End Try
            End If

            ' Cleared only after WriteErrorLog, which reads the log path from it.
            runningSettings = Nothing

            OnDataExchangeFinished()


            ' A postponed finish consumes the flag and cancels planning instead of rescheduling,
            ' which leaves the next step to whoever set it: CancelAllExchanges or
            ' DisableAutomaticExchange.
            If Not postponeNextExchange Then
                ScheduleNextExchange()
            Else
                postponeNextExchange = False
                CancelScheduling()
            End If

            ' Set last, so that a waiter in CancelAllExchanges continues only after the
            ' rescheduling decision has been made.
            exchangeIdleEvent.Set()
            log.Debug("Закончился обмен")
        End Sub

        Private Sub WriteErrorLog(ByVal isStartedByTimer As Boolean)
            Using connection As IDbConnection = CreateConnection()

                Dim dataSet = New DataExchangeLogDS()
                Dim logRow As DataExchangeLogDS.DataExchangeLogRow = dataSet.DataExchangeLog.NewDataExchangeLogRow()

                logRow.user_id = WorkspaceState.CurrentUser.Id
                logRow.description = "Ошибка при обновлении данных."
                Dim moment As DateTime = DateTime.Now
                ' Reuses the log path given to the process when there is one, so the error row
                ' points to the same file the run was writing.
                logRow.filepath = If(String.IsNullOrEmpty(runningSettings.LogFilePath), GetLogFilePath(moment), runningSettings.LogFilePath)
                logRow.start_date = moment
                logRow.finish_date = moment
                logRow.is_started_by_timer = isStartedByTimer
                logRow.data_exchange_log_id = Guid.NewGuid()

                dataSet.DataExchangeLog.AddDataExchangeLogRow(logRow)
                DataExchangeLogBO.Insert(dataSet, connection)

                ' The user's finish time is updated even on failure, so GetLastExchangeTime
                ' returns the failure moment as well.
                UserBO.UpdateDataExchangeFinish(moment, logRow.user_id, connection)
                lastExchangeTime = moment
            End Using
        End Sub

        Private Sub OnDataExchangeStarted()
            log.Debug("Начался обмен")

            ' DataExchangeStarted handlers are not wrapped in a Try, so an exception from a
            ' subscriber reaches the caller of BeginExchange.
            If DataExchangeStartedEvent IsNot Nothing Then
                RaiseEvent DataExchangeStarted()
            End If
        End Sub

        Private Sub OnDataExchangeFinished()
            If DataExchangeFinishedEvent IsNot Nothing Then
                RaiseEvent DataExchangeFinished()
            End If
        End Sub

        ''' <summary>
        ''' Runs on the output reader thread. A subscriber's exception is logged and swallowed so
        ''' that later lines are still delivered.
        ''' </summary>
        Private Sub OnMessageReceived(ByVal message As String)
            If MessageSentEvent IsNot Nothing Then
                Try
                    RaiseEvent MessageSent(message)
                Catch ex As Exception
                    log.[Error]("Ошибка при получении сообщения от обмена данных", ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Same as for output lines: error lines from the child reach subscribers, and their
        ''' exceptions are only logged.
        ''' </summary>
        Private Sub OnErrorReceived(ByVal message As String)
            If ErrorSentEvent IsNot Nothing Then
                Try
                    RaiseEvent ErrorSent(message)
                Catch ex As Exception
                    log.[Error]("Ошибка при получении сообщения об ошибке от обмена данных", ex)
                End Try
            End If
        End Sub
    End Class
End Namespace
