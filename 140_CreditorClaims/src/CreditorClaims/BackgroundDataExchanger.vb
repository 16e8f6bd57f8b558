' Runs data exchanges in a separate console process and plans automatic background exchanges for
' the current user. A scheduler thread (WatchForStart) applies settings read from the user's
' database row, sleeps until the computed moment, then starts DataTransfer_Console.exe via
' CreateDataTransferProcess, TransferData and RunProcess. The child gets its settings from a
' temporary JSON file, reports through standard output and error, and is cancelled by a "cancel"
' line on standard input. On exit OnDataExchangeCompleted updates the last-exchange dates, plans
' the next exchange and signals the idle event that on-demand starts wait for.
Imports System.IO
Imports System.Text
Imports System.Threading
Imports OBVEVO.Common
Imports OBVEVO.Data

Namespace CreditorClaims
    ''' <summary>
    ''' Callers start, cancel and observe exchanges through IAutoDataTransfer, while all scheduling
    ''' members stay private; Dispose asks a running exchange to cancel.
    ''' </summary>
    Public Class BackgroundDataExchanger
        Implements OBVEVO.DataExchange.IAutoDataTransfer, System.IDisposable

#Region "Константы"

        Private Shared logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(BackgroundDataExchanger))

        Private Const SECONDSINDAY As Integer = 24 * 60 * 60
        ' не забываем, что нужно ещё и перегружать LORDATEC вместе с сервером, это - наибольшее 
        ' время на это
        Private Const MIN_WITHOUTCONFLICT_DELTA_BY_SEC As Integer = 20
#End Region

#Region "SingletonImp | Реализация шаблона ОДИНОЧКА"
        Private Shared _instance As BackgroundDataExchanger
        ''' <summary>
        ''' Guards only the creation of the instance; the exchange state is coordinated through
        ''' LockObject, LockObject2 and the idle event.
        ''' </summary>
        Private Shared ReadOnly lock As Object = New Object()
        ''' <summary>
        ''' Creates the single instance lazily with double-checked locking: the outer test skips the
        ''' lock once the instance exists, and the inner test stops two threads that both saw
        ''' Nothing from each constructing one. The constructor reads the database, so the first
        ''' access can be slow.
        ''' </summary>
        Public Shared ReadOnly Property Instance() As BackgroundDataExchanger
            Get
                If _instance Is Nothing Then
                    SyncLock lock
                        If _instance Is Nothing Then
                            _instance = New BackgroundDataExchanger()
                        End If
                    End SyncLock
                End If

                Return _instance
            End Get
        End Property
#End Region

#Region "Свойства"
        ''' <summary>
        ''' Настройки, определяющие работу фонового обмена в настоящий момент (т.е. взятые из БД или настройки по-умолчанию)
        ''' </summary>
        Private CurrentDataExchangeSettings As GARTARO.Domain.UserDataExchangeSettings = Nothing

        ''' <summary>
        ''' Новые настройки, прочитанные из БД
        ''' </summary>
        ''' <remarks>
        ''' Применяются при планировании следующего фонового обмена
        ''' </remarks>
        Private NextDayDataExchangeSettings As GARTARO.Domain.UserDataExchangeSettings = Nothing

        ''' <summary>
        ''' Настройки по-умолчанию
        ''' </summary>
        Private ReadOnly DefaultDataExchangeSettings As GARTARO.Domain.UserDataExchangeSettings = Nothing

        ''' <summary>
        ''' Процесс обмена данных
        ''' </summary>
        Private autoDataTransferProcess As Process = Nothing

        ''' <summary>
        ''' Настройки текущего обмена данных
        ''' </summary>
        ''' <remarks>
        ''' Если значение равно Nothing, обмен данных не запущен
        ''' </remarks>
        Private DataTransferSettings As OBVEVO.DataExchange.DataTransferSettings = Nothing

        ''' <summary>
        ''' Путь к временному файлу для передачи настроек
        ''' </summary>
        Private TempSettingsFilePath As String = Nothing

        ''' <summary>
        ''' Код выполнения обмена данных
        ''' </summary>
        Private m_ProcessExitCode As Integer = 0

        ''' <summary>
        ''' Признак того, что текущий автоматический обмен данных выполняется в режиме без конфликтов
        ''' </summary>
        Private IsTakeOnlyDataExchange As Boolean = False

        ''' <summary>
        ''' Признак, того, что планирование фонового обмена данных отключено
        ''' </summary>
        Private IsSwitchOffPlanningBackDataExchange As Boolean = False

        ''' <summary>
        ''' Объект для блокирования
        ''' </summary>
        Private ReadOnly LockObject As Object = New Object()

        ''' <summary>
        ''' Serialises calls to BeginScheduleTasks, while LockObject serialises the runs of
        ''' WatchForStart.
        ''' </summary>
        Private ReadOnly LockObject2 As Object = New Object()

        ''' <summary>
        ''' Событие, сигнализирующее, что обмен данных не выполняется
        ''' </summary>
        ''' <remarks>
        ''' Сбрасывается при начале обмена данных любого типа
        ''' </remarks>
        Private _dataExchangeStartedSigmund As ManualResetEvent

        ''' <summary>
        ''' Поток планировщика фоновых обменов
        ''' </summary>
        Private DETaskThread As Thread

        ''' <summary>
        ''' Признак того, что ресурсы были освобождены
        ''' </summary>
        Private bDisposed As Boolean = False

        ''' <summary>
        ''' Дата завершения последнего обмена данных
        ''' </summary>
        Private BackDataEx As DateTime = DateTime.MinValue

        ''' <summary>
        ''' Дата начала текущей серии полных фоновых обменов
        ''' </summary>
        Private StartBackData As DateTime

#End Region

        ''' <summary>
        ''' Private, so Instance is the only way to get an object. Both settings fields point at the
        ''' defaults until LoadUserSettings reads the user's row. Nothing is planned here; planning
        ''' begins with LoadUserSettings or after an exchange ends.
        ''' </summary>
        Private Sub New()
            DefaultDataExchangeSettings = New GARTARO.Domain.UserDataExchangeSettings()
            'Настройки, пока не считали
            CurrentDataExchangeSettings = DefaultDataExchangeSettings
            NextDayDataExchangeSettings = DefaultDataExchangeSettings

            AddHandler Application.ApplicationExit, AddressOf Application_ApplicationExit

            ' The event is signalled while no exchange runs. Creating it unsignalled and setting
            ' it at once leaves it in the idle state, which StopAndAwaitCurrentDataTransfer waits
            ' for.
            _dataExchangeStartedSigmund = New ManualResetEvent(False)
            _dataExchangeStartedSigmund.Set()

            If CanRunBackground() Then
                Try
                    ' BackDataEx and StartBackData must be known before the first plan, because
                    ' CalculateMillisecondsToNextExchange counts from them; a user with no
                    ' recorded finish keeps DateTime.MinValue.
                    BackDataEx = GetLastDataExchangeFinish()
                    InitStartBackData()
                Catch ex As BOException
                    logger.Error("Произошла ошибка при загрузке настроек фонового обмена данных", ex)
                    ' On a database failure background exchange is switched off for this run;
                    ' StartDataTransfer does not check this flag, so on-demand exchanges still
                    ' start.
                    DisableAutomaticExchange()
                End Try
            Else
                DisableAutomaticExchange()
            End If
        End Sub

        ''' <summary>
        ''' Если пользователь соответствует требованиям, чтобы реально был проведён фоновый обмен данных
        ''' </summary>
        ''' <returns></returns>
        Public Function CanRunBackground() As Boolean
            ' False when there is no launcher host. Otherwise all three conditions must hold:
            ' support not expired, not a trial, and not a local database. Example: a trial host on
            ' a server database gives False.
            Return If(Launcher.Host Is Nothing, False, Not Launcher.Host.IsSupportExpired AndAlso Not Launcher.Host.IsTrial AndAlso Not Settings.Instance.IsLocalDB)
        End Function

        Private Sub InitStartBackData()

            ' DateDiff counts whole days from DateTime.MinValue, so a result of at least 1 means a
            ' real finish time was loaded. The series is then taken to have started one day
            ' earlier, keeping the time of day: a finish at 15:20 on day D gives StartBackData at
            ' 15:20 on day D-1, and the next full series is planned from 15:20 on day D. With no
            ' history StartBackData gets MinValue's date, which
            ' CalculateMillisecondsToNextExchange treats as starting today at 00:00.
            If DateDiff(DateInterval.Day, DateTime.MinValue, BackDataEx) >= 1 Then
                StartBackData = BackDataEx.AddDays(-1)
            Else
                StartBackData = BackDataEx.Date
            End If

        End Sub

        ''' <summary>
        ''' Raised from OnDataExchangeStarted on the thread that called TransferData; unlike
        ''' DataExchangeFinished it is not part of the interface.
        ''' </summary>
        Public Event DataExchangeStarted As Action

        Public Event DataExchangeFinished As Action Implements OBVEVO.DataExchange.IAutoDataTransfer.DataExchangeFinished

        ''' <summary>
        ''' Идёт ли в настоящий момент обмен данных (неважно какого типа)
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property IsDataExchangeProcessing As Boolean
            Get
                ' True from the moment TransferData stores the process until
                ' OnDataExchangeCompleted clears it, including the time before the pool thread
                ' actually starts the process.
                Return autoDataTransferProcess IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Текущие настройки обмена данных
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property CurrentSettings As OBVEVO.DataExchange.DataTransferSettings Implements OBVEVO.DataExchange.IAutoDataTransfer.CurrentSettings
            Get
                ' Nothing whenever no exchange is running, since TransferData sets this value and
                ' OnDataExchangeCompleted clears it.
                Return DataTransferSettings
            End Get
        End Property

        ''' <summary>
        ''' Перечитывает настройки обмена данных из БД
        ''' </summary>
        ''' <remarks>
        ''' Новые настройки применяются при планировании следующего фонового обмена
        ''' </remarks>
        Public Sub LoadUserSettings()

            ' The same check as at construction: for users who cannot run background exchanges the
            ' settings are neither read nor planned.
            If CanRunBackground() = False Then
                Exit Sub
            End If

            Try

                Dim ds = BO.UserBO.GetById(WorkspaceState.CurrentUser.Id)
                ' A missing user row is raised as an error so the Catch below warns the user and
                ' disables background exchange.
                If ds.User.Count = 0 Then
                    Throw New InvalidOperationException("Пользователь не был найден в базе данных")
                End If

                Dim settingsText As String = String.Empty
                ' When the column is null the previously loaded NextDayDataExchangeSettings stay
                ' in place. Deserialized settings take effect only when WatchForStart copies them
                ' into CurrentDataExchangeSettings.
                If ds.User(0).Isdata_exchange_settingsNull = False Then
                    settingsText = ds.User(0).data_exchange_settings
                    NextDayDataExchangeSettings = OBVEVO.Model.DataExchange.DataExchangeSettingsSerializer.DeserializeSettings(settingsText)
                End If
                ' Clearing the flag undoes an earlier DisableAutomaticExchange, so a settings
                ' change turns planning back on as the user message states.
                IsSwitchOffPlanningBackDataExchange = False

                If Settings.Instance.IsLocalDB = False Then
                    ' Planning is queued to a pool thread because BeginScheduleTasks may wait on
                    ' LockObject2 and stops the current scheduler thread before starting a new
                    ' one.
                    ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf BeginScheduleTasks))
                End If
            Catch ex As Exception
                logger.Error("Произошла ошибка при обновлении настроек фонового обновления данных.", ex)
                Alert.Warning(Nothing, GetDisabledMessage("Произошла ошибка при обновлении настроек фонового обновления данных."))
                DisableAutomaticExchange()
            End Try

        End Sub

        ''' <summary>
        ''' Переводит все настройки к значениям, по-умолчанию, и отключает фоновый обмен
        ''' </summary>
        ''' <remarks>
        ''' Используется, чтобы при ошибках в процессе фонового обмена данных не обновлять настройки из БД          
        ''' </remarks>
        Public Sub DisableAutomaticExchange()
            logger.Debug("Принудительное отключение автоматического обмена данных")
            ' The flag makes OnDataExchangeCompleted skip planning once after the running exchange
            ' ends; LoadUserSettings and StartDataTransfer clear it again.
            IsSwitchOffPlanningBackDataExchange = True
            ' NextDayDataExchangeSettings now refers to the default settings and the three
            ' background switches are set to False, so a later WatchForStart sees IsUseBackground
            ' False and plans nothing.
            NextDayDataExchangeSettings = DefaultDataExchangeSettings
            NextDayDataExchangeSettings.IsUseBackground = False
            NextDayDataExchangeSettings.IsUseBackgroundFull = False
            NextDayDataExchangeSettings.IsUseBackgroundWithoutConflict = False
            'Отмена планирования
            SuspendTask()
            ' Applied at once rather than at the next plan, so GetAutomaticDataExchangeSettings
            ' and the interval checks also see the disabled settings.
            CurrentDataExchangeSettings = NextDayDataExchangeSettings
        End Sub

        ''' <summary>
        ''' Возвращает сообщение для пользователя об отключении фонового обмена данных
        ''' </summary>
        ''' <param name="reason">Причина отключения</param>
        ''' <returns></returns>
        Private Function GetDisabledMessage(Optional ByVal reason As String = "") As String
            ' Puts the optional reason on its own line above the fixed notice; with an empty or
            ' Nothing reason only the notice is returned.
            Dim messageBuilder As New StringBuilder
            If String.IsNullOrEmpty(reason) = False Then
                messageBuilder.AppendLine(reason)
            End If
            messageBuilder.Append("Фоновое обновление данных будет отключено, до следующего запуска LORDATEC либо следующего изменения настроек.")
            Return messageBuilder.ToString()
        End Function

        Public Event MessageSent As Action(Of String) Implements OBVEVO.DataExchange.IAutoDataTransfer.MessageSent

        Public Event ErrorSent As Action(Of String) Implements OBVEVO.DataExchange.IAutoDataTransfer.ErrorSent

        ''' <summary>
        ''' Начать обмен данных по требованию
        ''' </summary>
        ''' <param name="transferSettings"></param>
        Public Sub StartDataTransfer(ByVal transferSettings As OBVEVO.DataExchange.DataTransferSettings) Implements OBVEVO.DataExchange.IAutoDataTransfer.StartDataTransfer

            'Отменяем текущий обмен данных, если он существует
            StopAndAwaitCurrentDataTransfer()
            ' Cleared so OnDataExchangeCompleted judges an on-demand exchange only by the
            ' IsAutomatic value of its own settings.
            Me.IsTakeOnlyDataExchange = False

            StartProcess(transferSettings)
            ' Cleared only after StartProcess. StopAndAwaitCurrentDataTransfer sets the flag so a
            ' cancelled exchange does not plan on completion; if no exchange was running, the flag
            ' would still be True here, and this exchange's completion would stop planning instead
            ' of planning the next background exchange.
            Me.IsSwitchOffPlanningBackDataExchange = False
        End Sub

        ''' <summary>
        ''' Запуск обмена данных
        ''' </summary>
        ''' <param name="transferSettings"></param>
        Private Sub StartProcess(ByVal transferSettings As OBVEVO.DataExchange.DataTransferSettings)
            ' The process object is only created here; RunProcess starts it later on a pool
            ' thread.
            Dim dataTransferProcess = CreateDataTransferProcess(transferSettings)
            TransferData(dataTransferProcess, transferSettings)
        End Sub

        Private Sub StopAndAwaitCurrentDataTransfer()
            ' Repeats until the idle event is signalled, waiting up to 5000 ms per round. Each
            ' round stops the scheduler again and sends "cancel" again, covering an exchange the
            ' scheduler started in the meantime or a child process that has not reacted yet. The
            ' flag is set on every round because OnDataExchangeCompleted clears it when the
            ' cancelled exchange ends. With nothing running the event is already signalled and the
            ' loop runs once.
            Do
                Me.IsSwitchOffPlanningBackDataExchange = True
                logger.Debug("Попытка отменить планирование, при запуске обмена данных по требованию")
                SuspendTask()
                logger.Debug("Попытка прервать автоматический обмен данных, при запуске обмена данных по требованию")
                CancelAutomaticTransfer()
            Loop Until Me._dataExchangeStartedSigmund.WaitOne(5000)
        End Sub

        ''' <summary>
        ''' Отменяет обмен данных по требованию
        ''' </summary>
        Public Sub CancelDataTransfer() Implements OBVEVO.DataExchange.IAutoDataTransfer.CancelDataTransfer
            ' Cancels whichever exchange is running, automatic or on demand, with the same
            ' "cancel" request, and returns without waiting for the process to exit.
            Me.CancelAutomaticTransfer()
        End Sub

        ''' <summary>
        ''' Отменяет текущий обмен данных
        ''' </summary>
        Private Sub CancelAutomaticTransfer()
            ' Copied into a local because the completion code on another thread can set the field
            ' to Nothing while this method runs.
            Dim transferProcess As Process = Me.autoDataTransferProcess
            If transferProcess IsNot Nothing Then
                ' Refresh discards cached process information so HasExited and StartTime are read
                ' anew.
                transferProcess.Refresh()
                Try
                    ' Reading StartTime throws InvalidOperationException when the process has not
                    ' been started yet, for example while RunProcess is still queued; there is
                    ' then nothing to cancel and the method returns.
                    Dim startTime As DateTime = transferProcess.StartTime
                Catch ex As InvalidOperationException
                    Return
                End Try
                'Если процесс запущен
                If transferProcess.HasExited = False Then
                    ' Standard input is redirected in CreateDataTransferProcess, so this line
                    ' reaches the child process; once it exits, completion runs through RunProcess
                    ' and OnDataExchangeCompleted as usual.
                    transferProcess.StandardInput.WriteLine("cancel")
                End If
            End If
        End Sub

        ''' <summary>
        ''' Builds settings for a timer-started exchange from CurrentDataExchangeSettings, so it
        ''' must run after WatchForStart has applied the latest settings. Court dates and court
        ''' documents are always requested, the log path is stamped with the current minute, and the
        ''' procedure list comes from the database.
        ''' </summary>
        Private Function GetAutomaticDataExchangeSettings(ByVal isWithoutConflict As Boolean) As OBVEVO.DataExchange.DataTransferSettings
            Dim automaticSettings As New OBVEVO.DataExchange.DataTransferSettings
            automaticSettings.UserId = WorkspaceState.CurrentUser.Id
            automaticSettings.ManagerId = WorkspaceState.CurrentManagerId
            automaticSettings.AMAVersion = Settings.Instance.PRODUCT_VERSION_FULL
            automaticSettings.AddElrolorOutcomes = CurrentDataExchangeSettings.AddElrolorOutcomes
            automaticSettings.IsConfirmedOutcomes = CurrentDataExchangeSettings.IsConfirmedOutcomes
            automaticSettings.DownloadEfrsbMessage = CurrentDataExchangeSettings.DownloadEfrsbMessage
            automaticSettings.AutomationEfrsbMessageInManagerProcedureProps = CurrentDataExchangeSettings.AutomationEfrsbMessageInManagerProcedureProps
            automaticSettings.AutomationEfrsbMessageInMeetingProps = CurrentDataExchangeSettings.AutomationEfrsbMessageInMeetingProps
            automaticSettings.AutomationEfrsbMessageInCreditorClaimAboutReceiving = CurrentDataExchangeSettings.AutomationEfrsbMessageInCreditorClaimAboutReceiving
            automaticSettings.AutomationEfrsbMessageInCreditorClaimAboutInclusion = CurrentDataExchangeSettings.AutomationEfrsbMessageInCreditorClaimAboutInclusion

            automaticSettings.GetCourtDates = True
            automaticSettings.SaveCourtDocs = True
            automaticSettings.ShouldSyncWithGoogleCalendar = CurrentDataExchangeSettings.SendCourtDatesToGoogleCalendar
            automaticSettings.ShouldSaveClaims = CurrentDataExchangeSettings.ShouldSaveClaims

            automaticSettings.SkipClaimsWithoutContactData = CurrentDataExchangeSettings.SkipClaimsWithoutContactData
            automaticSettings.IsAutomatic = True
            automaticSettings.LogFilePath = GetNewAutomaticDataExchangeLogFilePath(DateTime.Now)
            automaticSettings.Procedures = LoadDataTransferProceduresForAutomaticTransfer(isWithoutConflict)
            automaticSettings.Token = LicenseManager2.CurrentLicense.license_id
            automaticSettings.ContractNumber = LicenseManager2.DefaultContractNumber
            automaticSettings.ProductEdition = WorkspaceState.ProductEdition
            automaticSettings.ContentSyncPath = CurrentDataExchangeSettings.ContentSyncPath
            automaticSettings.SendKmForBidding = CurrentDataExchangeSettings.SendKmForBidding

            'Обновлять только в полной версии, при наличии лицензии
            automaticSettings.IsSendDebtorsDebt = (
                Not Launcher.Host.IsTrial AndAlso
                Not Launcher.Host.IsSupportExpired AndAlso
                IsMimeLioLicenseObtained()
            )
            'Обновлять только в полной версии, при наличии лицензии
            automaticSettings.LoadControlPersons = CurrentDataExchangeSettings.LoadControlPersons AndAlso IsMimeLioLicenseObtained()

            ' A take-only run switches these four options off even if the user enabled them.
            ' Example: with ShouldSaveClaims True in the settings, a run between full windows
            ' sends False, while a run inside the full window keeps True.
            If isWithoutConflict Then
                automaticSettings.AddElrolorOutcomes = False
                automaticSettings.ShouldSaveClaims = False
                automaticSettings.LoadControlPersons = False
                automaticSettings.IsSendDebtorsDebt = False
            End If

            Return automaticSettings
        End Function

        Private Function IsMimeLioLicenseObtained() As Boolean

            ' True only when a licence is loaded, its MimeLio end date is present, parses with the
            ' current culture, and is not yet past. A date without a time parses as midnight, so
            ' an end date of day D counts until 00:00 on day D.
            If LicenseManager2.CurrentLicense IsNot Nothing AndAlso Not String.IsNullOrEmpty(LicenseManager2.CurrentLicense.mimelio_date_end) Then
                Dim pBiliEndDate As Date = Date.MinValue
                If Date.TryParse(LicenseManager2.CurrentLicense.mimelio_date_end, pBiliEndDate) Then
                    Return pBiliEndDate >= DateTime.Now
                End If
            End If
            Return False

        End Function

        ''' <summary>
        ''' Загрузка процедур для обмена данных
        ''' </summary>
        Private Function LoadDataTransferProceduresForAutomaticTransfer(ByVal isWithoutConflict As Boolean) As List(Of OBVEVO.DataExchange.DataTransferProcedureInfoShort)
            ' Declared outside the Using so the Finally can close it if loading throws. After a
            ' normal exit from the Using it is set to Nothing so the Finally skips it; if
            ' OpenConnection itself throws, it stays Nothing.
            Dim connection As IDbConnection = Nothing
            Try
                Dim exchangeDs As DataExchangeDS = Nothing
                connection = OpenConnection()
                Using connection
                    exchangeDs = BO.DataExchangeBO.GetProcedureListByManagerId(WorkspaceState.CurrentManagerId, connection)
                    connection.Close()
                End Using
                connection = Nothing

                Dim procedures As New List(Of OBVEVO.DataExchange.DataTransferProcedureInfoShort)
                For Each row As DataExchangeDS.DataExchangeRow In exchangeDs.DataExchange
                    ' Rows with no recorded finish are never skipped by the take-only filter, so a
                    ' procedure that has never been exchanged is included unless it is read-only.
                    If row.Isdate_exchange_finishNull = False Then
                        'При обмене без конфликтов пропускаем недавно обновлённые процедуры
                        If isWithoutConflict Then
                            Dim secondsSinceFinish As Long = DateDiff(DateInterval.Second, row.date_exchange_finish, DateTime.Now)
                            ' A finish time in the future is treated as zero seconds ago, so such
                            ' a procedure is skipped whenever the interval exceeds 20 seconds.
                            If secondsSinceFinish < 0 Then
                                secondsSinceFinish = 0
                            End If
                            ' A procedure is left out of a take-only run when it finished less
                            ' than the interval minus MIN_WITHOUTCONFLICT_DELTA_BY_SEC seconds
                            ' ago. Example with an interval of 3600: a finish 3590 s ago is kept,
                            ' since 3590 is not below 3580, while a finish 3500 s ago is skipped.
                            If secondsSinceFinish < CurrentDataExchangeSettings.BackgroundWithoutConflictInterval - MIN_WITHOUTCONFLICT_DELTA_BY_SEC Then
                                Continue For
                            End If
                        End If
                    End If

                    'Если находится в режиме только для чтения, то пропускать
                    If LicenseManager.GetProcedureState(row.manproc_id) = ItemState.ReadOnlyState Then
                        Continue For
                    End If

                    Dim procedureInfo = MakeInfoAboutDataTransferProcedure(row)
                    procedures.Add(procedureInfo)
                Next
                Return procedures
            Catch ex As Exception
                ' Any failure yields an empty list, which StartAutomaticTransfer handles the same
                ' way as having no procedures to exchange.
                logger.Error(ex.Message, ex)
                Return New List(Of OBVEVO.DataExchange.DataTransferProcedureInfoShort)
            Finally
                If connection IsNot Nothing Then
                    connection.Close()
                    connection.Dispose()
                End If

            End Try
        End Function

        ''' <summary>
        ''' Copies the per-procedure switches from the row; IsDeptorPayer is True only for
        ''' outcome_source_type 1, and null columns leave the DataTransferProcedureInfoShort
        ''' defaults in place.
        ''' </summary>
        Private Function MakeInfoAboutDataTransferProcedure(ByVal info As DataExchangeDS.DataExchangeRow) As OBVEVO.DataExchange.DataTransferProcedureInfoShort
            Dim procedureInfo As New OBVEVO.DataExchange.DataTransferProcedureInfoShort
            procedureInfo.AllowCTB = info.is_use_access_available
            procedureInfo.AllowSendKmToDatamart = info.is_use_data_mart_km
            procedureInfo.AllowSendRegistryToDatamart = info.is_use_data_mart
            procedureInfo.AllowSendRttToDatamart = info.is_use_data_mart_rtt
            procedureInfo.AllowSendReportToDatamart = info.is_use_data_mart_report
            If info.Isoutcome_source_typeNull = False Then
                procedureInfo.IsDeptorPayer = (info.outcome_source_type = 1)
            End If
            If info.Ismanproc_idNull = False Then
                procedureInfo.ManProcID = info.manproc_id
            End If
            Return procedureInfo
        End Function

        ''' <summary>
        ''' Дата последнего обмена данных
        ''' </summary>
        ''' <returns></returns>
        Private Function GetLastDataExchangeFinish() As Date
            ' DateTime.MinValue is the "never exchanged" value that InitStartBackData and
            ' CalculateMillisecondsToNextExchange test for; it is also returned when the user row
            ' is missing.
            Dim lastFinish As Date = DateTime.MinValue
            Dim userDs As UserDS = Nothing
            Using connection As IDbConnection = OpenConnection()
                userDs = BO.UserBO.GetById(WorkspaceState.CurrentUser.Id, connection)
                connection.Close()
            End Using
            If userDs.User.Count > 0 Then
                Dim userRow As UserDS.UserRow = userDs.User(0)
                If userRow.Isdata_exchange_finishNull = False Then
                    lastFinish = userRow.data_exchange_finish
                End If
            End If
            Return lastFinish
        End Function


#Region "Получение БД"
        Private Function OpenConnection() As IDbConnection

            Dim serverType As String = Settings.Instance.DBConnectionType

            Dim connection As IDbConnection = Nothing

            ' Only the exact string "PG" selects a PostgreSQL connection built from the PG
            ' settings; any other value, including Nothing, uses GetMSAccessConnection with the
            ' path in AConnectedDBPath.
            If serverType = "PG" Then
                Dim server As String = Settings.Instance.PGDBServer
                Dim port As String = Settings.Instance.PGDBPort
                Dim user As String = Settings.Instance.PGDBUser
                Dim password As String = Settings.Instance.PGDBPassword
                Dim db As String = Settings.Instance.PGDBName
                Dim ssl As Boolean = Settings.Instance.PGSSL
                connection = OBVEVO.Data.DB.GetPostgresqlConnection(server, port, db, user, password, ssl)
            Else
                connection = OBVEVO.Data.DB.GetMSAccessConnection(Settings.Instance.AConnectedDBPath)
            End If

            ' The connection is returned open; callers own it and dispose it with Using or in a
            ' Finally.
            OBVEVO.Data.DB.OpenDbConnection(connection)

            Return connection

        End Function
#End Region


        Private Function GetNewAutomaticDataExchangeLogFilePath(ByVal moment As Date) As String
            Dim dateText As String = moment.ToString("yyyy-MM-dd")
            Dim timeText As String = moment.ToString("HH-mm")
            Dim login As String = WorkspaceState.CurrentUser.Login
            ' Returns a relative path made of a date folder and a file named by date, hour-minute
            ' and login; for example, at 14:05 for login user1 it gives
            ' yyyy-MM-dd\yyyy-MM-dd_14-05_user1.txt with that day's date filled in. Two calls in
            ' the same minute for the same user give the same path.
            Return Path.Combine(dateText, String.Format("{0}_{1}_{2}.txt", dateText, timeText, login))
        End Function

        ''' <summary>
        ''' Prepares but does not start the console process. Settings are passed as JSON in a new
        ''' temporary file whose path is kept in TempSettingsFilePath until OnDataExchangeCompleted
        ''' deletes it; only that path, the data-mart address and the file root go on the command
        ''' line.
        ''' </summary>
        Private Function CreateDataTransferProcess(ByVal transferSettings As OBVEVO.DataExchange.DataTransferSettings) As Process
            Dim startInfo As New ProcessStartInfo
            Dim workingDirectory As String = Nothing
            Dim exePath As String = Nothing
            Dim settingsJson As String = Nothing
            Dim arguments As String
            Dim outputEncoding As System.Text.Encoding

            If CurrentDataExchangeSettings Is Nothing Then
                Throw New ArgumentNullException("Настройки должны быть заданы")
            End If

            ' The console executable must lie beside this assembly, and it runs with that folder
            ' as its working directory.
            workingDirectory = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
            exePath = Path.Combine(workingDirectory, "DataTransfer_Console.exe")

            Dim serializer As System.Web.Script.Serialization.JavaScriptSerializer = New System.Web.Script.Serialization.JavaScriptSerializer()
            settingsJson = serializer.Serialize(transferSettings)

            ' GetTempFileName creates an empty file with a unique name; Encoding.UTF8.GetBytes
            ' adds no byte-order mark, so the file holds only the JSON text.
            Me.TempSettingsFilePath = IO.Path.GetTempFileName()
            IO.File.WriteAllBytes(Me.TempSettingsFilePath, System.Text.Encoding.UTF8.GetBytes(settingsJson))

            Dim dataMartUrl As String = Settings.Instance.DataMartLink

            Dim fmRoot As String = Settings.Instance.AConnectedFMRoot
            ' A trailing backslash is trimmed because the value is wrapped in quotes, and in the
            ' usual Windows argument parsing a backslash before the closing quote escapes that
            ' quote, so the argument would not end where expected.
            fmRoot = fmRoot.TrimEnd(New Char() {"\"c})
            Dim argumentsBuilder As New StringBuilder
            argumentsBuilder.AppendFormat("""dtsettingspath={0}""", Me.TempSettingsFilePath)
            argumentsBuilder.AppendFormat(" ""datamarturl={0}""", dataMartUrl)
            argumentsBuilder.AppendFormat(" ""fmpath={0}""", fmRoot)
            arguments = argumentsBuilder.ToString()

            ' The child's console output and errors are decoded with the OEM code page of the
            ' current culture, matching text written by a console program in that code page.
            outputEncoding = System.Text.Encoding.GetEncoding(System.Globalization.CultureInfo.CurrentCulture.TextInfo.OEMCodePage)
            startInfo.WorkingDirectory = workingDirectory
            startInfo.FileName = exePath
            startInfo.CreateNoWindow = True
            startInfo.UseShellExecute = False
            startInfo.Arguments = arguments
            startInfo.StandardOutputEncoding = outputEncoding
            startInfo.StandardErrorEncoding = outputEncoding
            startInfo.RedirectStandardOutput = True
            startInfo.RedirectStandardError = True
            ' Standard input is redirected so CancelAutomaticTransfer can send "cancel";
            ' UseShellExecute must be False for any stream redirection.
            startInfo.RedirectStandardInput = True
            Dim dataTransferProcess As New Process()
            dataTransferProcess.StartInfo = startInfo
            dataTransferProcess.EnableRaisingEvents = True
            Return dataTransferProcess
        End Function

        ''' <summary>
        ''' Assumes no exchange is running, because it overwrites autoDataTransferProcess and
        ''' DataTransferSettings. State is stored and the idle event reset before the process
        ''' starts, so IsDataExchangeProcessing and StopAndAwaitCurrentDataTransfer see the exchange
        ''' at once.
        ''' </summary>
        Private Sub TransferData(ByVal dataTransferProcess As Process, ByVal transferSettings As OBVEVO.DataExchange.DataTransferSettings)
            If dataTransferProcess Is Nothing Then
                Throw New ArgumentNullException("Процесс не может быть пустым")
            End If

            'Сохраняем процесс
            Me.autoDataTransferProcess = dataTransferProcess
            Me.DataTransferSettings = transferSettings
            'Начальный код ошибки
            m_ProcessExitCode = 0
            'Запрещаем планирование
            _dataExchangeStartedSigmund.Reset()
            ' DataExchangeStarted fires on the calling thread before the child process exists.
            OnDataExchangeStarted()
            'Запускаем процесс в отдельном потоке
            ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf RunProcess), dataTransferProcess)
        End Sub

        ''' <summary>
        ''' Runs on a pool thread and blocks it for the whole exchange. The Finally always ends with
        ''' OnDataExchangeCompleted, so the idle event is set and the state cleared even when Start
        ''' throws; a start failure also switches background exchange off and sets the exit code to
        ''' -1, so completion takes the error branch.
        ''' </summary>
        Private Sub RunProcess(ByVal dataTransferProcess As Process)
            Try
                'Разрешаем генерацию событий
                dataTransferProcess.EnableRaisingEvents = True
                'Мониторим ошибки и вывод
                AddHandler dataTransferProcess.ErrorDataReceived, AddressOf HandleErrorsProcess
                ' Handlers are attached before Start, and lines arrive in HandleMessagesProcess
                ' and HandleErrorsProcess on reader threads, not on the UI thread.
                AddHandler dataTransferProcess.OutputDataReceived, AddressOf HandleMessagesProcess
                'Чистим память после закрытия процесса
                Using dataTransferProcess
                    'Запускаем процесс
                    dataTransferProcess.Start()
                    ' Читаем выходной поток в асинхронном режиме
                    dataTransferProcess.BeginOutputReadLine()
                    ' Both streams are read asynchronously; reading only one while waiting for
                    ' exit could let the other pipe fill up and stall the child.
                    dataTransferProcess.BeginErrorReadLine()
                    'Устанавливаем код ошибки, если процесс существует
                    If dataTransferProcess IsNot Nothing Then
                        'Ждём момент закрытия приложения
                        dataTransferProcess.WaitForExit()
                        'Получаем код выполнения
                        m_ProcessExitCode = dataTransferProcess.ExitCode
                    End If
                End Using
            Catch ex As Exception
                logger.Error("Произошла ошибка при запуске процесса обмена данных", ex)
                Alert.Warning(Nothing, GetDisabledMessage("Произошла ошибка при попытке запустить обмен данных."))
                DisableAutomaticExchange()
                'Для последующих проверок на ошибки
                m_ProcessExitCode = -1
            Finally

                ' Runs after the Using has disposed the process; an error while detaching is only
                ' logged, so OnDataExchangeCompleted still runs.
                DisconnectAllEventsOnCurrentProcess(dataTransferProcess)

                OnDataExchangeCompleted()

            End Try
        End Sub

        Private Sub DisconnectAllEventsOnCurrentProcess(ByVal dataTransferProcess As Process)
            Try
                'Отсоединяем события
                RemoveHandler dataTransferProcess.ErrorDataReceived, AddressOf HandleErrorsProcess
                RemoveHandler dataTransferProcess.OutputDataReceived, AddressOf HandleMessagesProcess

            Catch ex As Exception
                logger.Error("Ошибка при попытке отвязаться от событий фонового обмена данных", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Called from WatchForStart on the scheduler thread while it holds LockObject; database
        ''' errors raised here reach WatchForStart's handler, which disables background exchange.
        ''' </summary>
        Private Sub StartAutomaticTransfer(ByVal isWithoutConflict As Boolean)
            Dim transferSettings = GetAutomaticDataExchangeSettings(isWithoutConflict)
            'Если нет процедур, то не запускаем обмен данных 
            If transferSettings.Procedures Is Nothing Or transferSettings.Procedures.Count = 0 Then
                logger.Debug("Автоматический обмен данных не будет запущен, т.к. нет процедур на обмен")
                ' Recording a finish here moves BackDataEx to now, so the next take-only interval
                ' counts from this check; an older BackDataEx would give a start time in the past
                ' and an immediate retry.
                WriteNoUpdateRequiredLogEntry()
                ' Planning is queued to a pool thread because this code runs on the scheduler
                ' thread itself, and the SuspendTask call inside BeginScheduleTasks would abort
                ' the thread that called it.
                ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf BeginScheduleTasks))
                Return
            End If

            ' A process started in the meantime, for example on demand, takes precedence; this run
            ' is dropped, and planning resumes when that exchange completes unless the flag stops
            ' it.
            If Me.autoDataTransferProcess Is Nothing Then
                ' Recorded before the start so OnDataExchangeCompleted knows whether to move
                ' StartBackData.
                IsTakeOnlyDataExchange = isWithoutConflict
                StartProcess(transferSettings)
            Else
                logger.Debug("Автоматический обмен данных не будет запущен, поскольку обмен данных уже запущен")
            End If
        End Sub

        ''' <summary>
        ''' Записать тот факт, что обмен данных происходил, в лог обменов данными
        ''' </summary>
        Private Sub WriteNoUpdateRequiredLogEntry()
            ' Writes a log row with equal start and finish times marked as timer-started, and
            ' stores the same moment as the user's last finish, all on one connection.
            Using connection As IDbConnection = OpenConnection()
                Dim logDs As DataExchangeLogDS = New DataExchangeLogDS()
                Dim logRow As DataExchangeLogDS.DataExchangeLogRow = logDs.DataExchangeLog.NewDataExchangeLogRow()
                logRow.data_exchange_log_id = Guid.NewGuid()
                logRow.description = "Все данные актуальны. Обновление не требуется."
                Dim moment As DateTime = DateTime.Now
                logRow.start_date = moment
                logRow.finish_date = moment
                logRow.filepath = GetNewAutomaticDataExchangeLogFilePath(moment)
                logRow.user_id = WorkspaceState.CurrentUser.Id
                logRow.is_started_by_timer = True

                logDs.DataExchangeLog.AddDataExchangeLogRow(logRow)
                BO.DataExchangeLogBO.Insert(logDs, connection)

                BO.UserBO.UpdateDataExchangeFinish(logRow.finish_date, logRow.user_id, connection)

                BackDataEx = moment
            End Using
        End Sub

        ''' <summary>
        ''' Запуск планирования фоновых обменов
        ''' </summary>
        Private Sub BeginScheduleTasks()
            'Не будет запуска, если обмен запущен
            If Me.autoDataTransferProcess IsNot Nothing Then
                ' A quick exit before taking the lock; OnDataExchangeCompleted plans again after
                ' the running exchange ends.
                Return
            End If

            Try
                ' Two concurrent callers cannot both start a scheduler thread; the
                ' running-exchange check is repeated inside because an exchange may have started
                ' while this call waited for the lock.
                SyncLock LockObject2
                    logger.Debug("Попытка отменить существующий процесс планирования, при планировании нового")
                    'Приостановка планирования обмена
                    SuspendTask()

                    'Не будет запуска, если обмен запущен
                    If Me.autoDataTransferProcess IsNot Nothing Then
                        Return
                    End If

                    'Стартуем поток, для определения и запуска обмена
                    Me.DETaskThread = New Thread(AddressOf WatchForStart)
                    ' A background thread does not keep the application alive while it sleeps
                    ' until the next exchange.
                    Me.DETaskThread.IsBackground = True
                    Try
                        ' A ThreadStartException is ignored, leaving no scheduler thread until
                        ' BeginScheduleTasks is called again.
                        Me.DETaskThread.Start()
                    Catch ex As ThreadStartException
                    End Try

                End SyncLock

            Catch ex As Exception
                logger.Error("Произошла ошибка при подготовке к запуску фонового обновления данных.", ex)
                Alert.Warning(Nothing, GetDisabledMessage("Произошла ошибка при подготовке к запуску фонового обновления данных."))
                DisableAutomaticExchange()
            End Try
        End Sub

        ''' <summary>
        ''' Прерывание выполнения планировщика фоновых обменов
        ''' </summary>
        Private Sub SuspendTask()
            ' Stops the scheduler thread with Thread.Abort, which raises ThreadAbortException
            ' inside WatchForStart; a thread that has already finished is only forgotten.
            If Me.DETaskThread IsNot Nothing Then
                'Если всё ещё запущен, то прерываем
                If Me.DETaskThread.IsAlive Then
                    Me.DETaskThread.Abort()
                End If
                Me.DETaskThread = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Планировщик фоновых обменов данных
        ''' </summary>
        ''' <remarks>
        ''' Выполняется в отдельном потоке
        ''' </remarks>
        Private Sub WatchForStart()
            ' Only one WatchForStart plans and starts at a time because the whole plan, including
            ' the sleep, runs under LockObject; an aborted thread leaves the SyncLock block, which
            ' releases the lock.
            Try

                'Для потокобезопасности (чтобы не было двух обменов данных одновременно)
                SyncLock Me.LockObject
                    logger.Debug("Начало планирования следующего фонового обмена данных")
                    'Применяем настройки, прочитанные из БД
                    CurrentDataExchangeSettings = NextDayDataExchangeSettings
                    'Определяем по настройкам, нужно ли запускать обмен
                    If CurrentDataExchangeSettings.IsUseBackground = False OrElse (CurrentDataExchangeSettings.IsUseBackgroundFull = False AndAlso CurrentDataExchangeSettings.IsUseBackgroundWithoutConflict = False) Then
                        ' Nothing is planned when background exchange is off, or when both the
                        ' full and the take-only modes are off; planning resumes only when
                        ' BeginScheduleTasks is called again.
                        logger.Debug("Автоматический обмен данных не будет запланирован из-за настроек пользователя")
                        Exit Sub
                    End If

                    Dim delay As Integer = CalculateMillisecondsToNextExchange()

                    ' The mode is decided for the planned moment, not for now: with a delay of two
                    ' hours, the time two hours ahead is tested against the full window.
                    Dim isWithoutConflict As Boolean = IsWithoutConflictExchange(DateTime.Now.AddMilliseconds(delay))

                    'Ждём наступления времени следующего обмена
                    If delay > 0 Then
                        ' The scheduler waits by sleeping; SuspendTask interrupts the sleep by
                        ' aborting the thread, which ends in the silent ThreadAbortException
                        ' handler.
                        Thread.Sleep(delay)
                    End If

                    StartAutomaticTransfer(isWithoutConflict)
                End SyncLock

            Catch ex As ThreadAbortException

            Catch ex As Exception
                ' Any other error, including a database error from StartAutomaticTransfer, turns
                ' background exchange off and warns the user.
                logger.Error("Произошла ошибка при подготовке к запуску фонового обновления данных.", ex)
                Alert.Warning(Nothing, GetDisabledMessage("Произошла ошибка при подготовке к запуску фонового обновления данных"))
                DisableAutomaticExchange()
            End Try
        End Sub

        ''' <summary>
        ''' Определяем, будет ли следующий обмен выполнен в режиме без конфликтов
        ''' </summary>
        ''' <param name="nextStart">Дата следующего фонового обмена данных</param>
        ''' <returns></returns>
        Private Function IsWithoutConflictExchange(ByVal nextStart As DateTime) As Boolean
            ' True means a take-only run. With take-only on and full off, every run is take-only;
            ' with take-only off, every run is full. With both on, a run is full only inside the
            ' full window. Example: StartBackData 00:00 on day D, now 12:00 on D+1, window
            ' 22:00-06:00; D+1 00:00 has passed, so now's date is used, giving 22:00 on D+1 to
            ' 06:00 on D+2, so a run at 23:00 is full and one at 14:00 is take-only.
            Dim result As Boolean = True

            If CurrentDataExchangeSettings.IsUseBackgroundWithoutConflict = True Then
                If CurrentDataExchangeSettings.IsUseBackgroundFull = True Then
                    'Определяем дату начала следующей серии полных обменов
                    Dim nextFullDay As DateTime = StartBackData.AddDays(1)

                    'Если эта дата уже прошла, берём текущий момент
                    If nextFullDay < DateTime.Now Then
                        nextFullDay = DateTime.Now
                    End If
                    Dim fullStart As DateTime = GetFullExchangeStart(nextFullDay)
                    Dim fullFinish As DateTime = GetFullExchangeFinish(nextFullDay)
                    'Если интервал переходит через полночь, конец переносим на следующий день
                    If fullStart > fullFinish Then
                        fullFinish = fullFinish.AddDays(1)
                    End If

                    If nextStart >= fullStart AndAlso nextStart <= fullFinish Then
                        'Обмен попадает в интервал полного обмена
                        result = False
                    Else
                        result = True
                    End If
                End If
            Else
                'Обмен без конфликтов не используется
                result = False
            End If

            Return result

        End Function

        ''' <summary>
        ''' Вычисление времени в миллисекундах до следующего обмена данных
        ''' </summary>
        ''' <returns></returns>
        Private Function CalculateMillisecondsToNextExchange() As Integer
            ' DateTime.MaxValue is only a starting value; both branches below replace it.
            Dim beginAt As DateTime = DateTime.MaxValue

            ' With take-only enabled and a positive interval, the next run is the last finish plus
            ' the interval, for example 10:00 with 3600 s gives 11:00; IsWithoutConflictExchange
            ' then decides whether that run is full. Otherwise only the daily full window counts.
            If CurrentDataExchangeSettings.IsUseBackgroundWithoutConflict = True AndAlso CurrentDataExchangeSettings.BackgroundWithoutConflictInterval > 0 Then
                If BackDataEx > DateTime.MinValue Then
                    'Отсчитываем интервал от момента последнего обмена данных
                    beginAt = GetWithoutConflictStart(BackDataEx, CurrentDataExchangeSettings.BackgroundWithoutConflictInterval)
                Else
                    ' With no recorded finish, the first take-only run comes one interval from
                    ' now.
                    beginAt = GetWithoutConflictStart(DateTime.Now, CurrentDataExchangeSettings.BackgroundWithoutConflictInterval)
                End If
            Else
                'Определяем дату начала следующей серии обменов
                If StartBackData > DateTime.MinValue Then
                    'Следующий день после начала текущей серии
                    beginAt = StartBackData.AddDays(1)
                Else
                    'Иначе, первый обмен будет запущен в 00:00 текущего дня
                    beginAt = DateTime.Now.Date
                End If

                ' Example with a 22:00-06:00 window and StartBackData 00:00 on day D: beginAt is
                ' 00:00 on D+1, fullStart is 22:00 on D+1, fullFinish becomes 06:00 on D+2 after
                ' the midnight shift, and since beginAt is before fullStart the run is planned for
                ' 22:00 on D+1.
                Dim fullStart As DateTime = GetFullExchangeStart(beginAt)
                Dim fullFinish As DateTime = GetFullExchangeFinish(beginAt)

                'Если интервал переходит через полночь, конец переносим на следующий день
                If fullStart > fullFinish Then
                    fullFinish = fullFinish.AddDays(1)
                End If

                If beginAt < fullStart Then
                    'Следующий обмен запускается в начале интервала
                    beginAt = fullStart
                ElseIf beginAt >= fullStart AndAlso beginAt <= fullFinish Then
                    'Обмен уже попадает в интервал
                Else
                    'Переносим интервал на следующие дни, пока его начало не окажется не раньше даты обмена
                    Do While beginAt > fullStart
                        fullStart = fullStart.AddDays(1)
                        fullFinish = fullFinish.AddDays(1)
                    Loop
                    ' Example with a 01:00-03:00 window and beginAt 14:30 on day D: the window on
                    ' D has already closed, one step moves it to 01:00-03:00 on D+1, and the run
                    ' is planned for 01:00 on D+1.
                    beginAt = fullStart
                End If

            End If

            'Если дата уже прошла, то запускаем сразу
            If beginAt < DateTime.Now Then
                beginAt = DateTime.Now
            End If

            'Определяем интервал до даты обмена, если она прошла, то обмен запускаем немедленно
            Dim secondsToStart As Integer = CInt(DateDiff(DateInterval.Second, DateTime.Now, beginAt))
            ' DateTime.Now is read again for the difference, so time that passed since the clamp
            ' above can make it slightly negative; it is then clamped to zero seconds.
            If secondsToStart < 0 Then
                beginAt = DateTime.Now
                secondsToStart = 0
            End If

            logger.DebugFormat("Следующий обмен данных запланирован на: {0}", beginAt.ToString("dd.MM.yyyy HH:mm:ss"))

            ' Whole seconds are converted to the milliseconds Thread.Sleep expects; any fraction
            ' of a second is dropped.
            Return secondsToStart * 1000
        End Function

        ''' <summary>
        ''' Вычисляем время начала полного обмена данных в заданную дату
        ''' </summary>
        ''' <param name="day"></param>
        ''' <returns></returns>
        Private Function GetFullExchangeStart(ByVal day As DateTime) As DateTime
            Dim startTime As New TimeSpan(0, 0, 0)
            ' The default string is parsed first and the current setting is parsed over it.
            ' TimeSpan.TryParse sets its result to zero when parsing fails, so the outcome is the
            ' current setting's time, or 00:00 if that does not parse. The time is added to the
            ' day's midnight: "22:00" on day D gives 22:00 on D.
            TimeSpan.TryParse(DefaultDataExchangeSettings.BackgroundFullStartTime, startTime)
            TimeSpan.TryParse(CurrentDataExchangeSettings.BackgroundFullStartTime, startTime)
            Dim result As DateTime = day.Date
            result = result.Add(startTime)
            Return result
        End Function

        ''' <summary>
        ''' Вычисляем время конца полного обмена в заданную дату
        ''' </summary>
        ''' <param name="day"></param>
        ''' <returns></returns>
        Private Function GetFullExchangeFinish(ByVal day As DateTime) As DateTime
            Dim finishTime As New TimeSpan(0, 0, 0)
            ' Same parsing rules as GetFullExchangeStart; a finish earlier than the start marks a
            ' window that crosses midnight, and callers move it to the next day.
            TimeSpan.TryParse(DefaultDataExchangeSettings.BackgroundFullFinishTime, finishTime)
            TimeSpan.TryParse(CurrentDataExchangeSettings.BackgroundFullFinishTime, finishTime)
            Dim result As DateTime = day.Date
            result = result.Add(finishTime)
            Return result
        End Function

        ''' <summary>
        ''' Вычисляем время начала обмена без конфликтов с помощью интервала
        ''' </summary>
        ''' <param name="fromDate"></param>
        ''' <param name="intervalSeconds"></param>
        ''' <returns></returns>
        Private Function GetWithoutConflictStart(ByVal fromDate As DateTime, ByVal intervalSeconds As Integer) As DateTime
            ' DateTime.MaxValue stands for "no take-only run"; in this class the method is reached
            ' only with take-only enabled.
            If CurrentDataExchangeSettings.IsUseBackgroundWithoutConflict = False Then
                Return DateTime.MaxValue
            End If
            Return fromDate.AddSeconds(intervalSeconds)
        End Function

        ''' <summary>
        ''' Private, so it can be reached only through the IDisposable interface.
        ''' </summary>
        Private Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
        End Sub

        ''' <summary>
        ''' Протокол освобождения ресурсов
        ''' </summary>
        ''' <param name="disposing"></param>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' Repeated calls do nothing; the first call asks a running exchange to cancel without
            ' waiting for it to exit.
            If Me.bDisposed Then
                Return
            End If

            'Отменяем текущий обмен
            If Me.autoDataTransferProcess IsNot Nothing Then
                CancelAutomaticTransfer()
            End If

            System.GC.SuppressFinalize(Me)
            Me.bDisposed = True
        End Sub

        ''' <summary>
        ''' Выход из приложения
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        Private Sub Application_ApplicationExit(ByVal sender As Object, ByVal e As EventArgs)
            'Отменяем текущий обмен
            If Me.autoDataTransferProcess IsNot Nothing Then
                ' Sends "cancel" so the console exchange is asked to stop when the application
                ' closes; the handler then unsubscribes itself.
                CancelAutomaticTransfer()
            End If
            'Отписываемся от события
            RemoveHandler Application.ApplicationExit, AddressOf Application_ApplicationExit
        End Sub

#Region "Функции проверок"

        ''' <summary>
        ''' Проверяет, попадает ли значение в заданный интервал
        ''' </summary>
        ''' <param name="value"></param>
        ''' <param name="minValue"></param>
        ''' <param name="maxValue"></param>
        ''' <returns></returns>
        Private Function IsBetween(ByVal value As Integer, ByVal minValue As Integer, ByVal maxValue As Integer) As Boolean
            ' Inclusive at both ends: IsBetween(5, 5, 10) is True.
            Return value >= minValue AndAlso value <= maxValue
        End Function

#End Region

#Region "Обработчики событий"
        ''' <summary>
        ''' Перехватывает сообщения от процесса обмена данных
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        Private Sub HandleMessagesProcess(ByVal sender As Object, ByVal e As DataReceivedEventArgs)
            ' e.Data is Nothing when the stream closes; that signal and empty lines are not
            ' forwarded.
            If e IsNot Nothing Then
                If String.IsNullOrEmpty(e.Data) = False Then
                    HandleMessageFromProcess(e.Data)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Перехватывает сообщения об ошибке от процесса обмена данных
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        Private Sub HandleErrorsProcess(ByVal sender As Object, ByVal e As DataReceivedEventArgs)
            ' Same filtering as HandleMessagesProcess, applied to the standard error stream.
            If e IsNot Nothing Then
                If String.IsNullOrEmpty(e.Data) = False Then
                    HandleErrorFromProcess(e.Data)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Вызывается при завершении обмена данных
        ''' </summary>
        Private Sub OnDataExchangeCompleted()
            ' Cleared first so IsDataExchangeProcessing turns False and BeginScheduleTasks, called
            ' below, passes its running-exchange check.
            autoDataTransferProcess = Nothing

            'Удаление временного файла с настройками
            If IO.File.Exists(Me.TempSettingsFilePath) Then
                IO.File.Delete(Me.TempSettingsFilePath)
            End If
            Me.TempSettingsFilePath = Nothing

            'Обмен прошел успешно
            If m_ProcessExitCode = 0 Then
                Try
                    ' On success the finish time is read back from the user's row, and the next
                    ' take-only interval counts from it; if the read fails, the current time is
                    ' used.
                    BackDataEx = GetLastDataExchangeFinish()
                Catch ex As Exception
                    logger.Warn("Произошла ошибка при получении времени завершения последнего обмена данных, поэтому следующий обмен данных будет запущен, отсчитывая от этого момента.")
                    BackDataEx = DateTime.Now
                End Try

                'Если обмен был автоматическим и не в режиме без конфликтов, то серия начинается с дня этого обмена
                If DataTransferSettings.IsAutomatic AndAlso Not IsTakeOnlyDataExchange Then
                    ' A successful automatic full run starts a new series at midnight of its
                    ' finish day, so the full-window branch of CalculateMillisecondsToNextExchange
                    ' plans the next full run from the following day.
                    StartBackData = BackDataEx.Date
                End If

                'Если дата начала серии не определена, вычисляем её
                If StartBackData = Nothing Then
                    ' Comparing a Date with Nothing compares it with DateTime.MinValue, so
                    ' InitStartBackData runs only while no series has been recorded.
                    InitStartBackData()
                End If
            Else
                'ошибка при обмене данными
                Try
                    ' A failed exchange is logged and also stored as the last finish, so the next
                    ' take-only run waits a whole interval instead of retrying at once.
                    Me.WriteLogErrorOccurredDuringDataExchange(DataTransferSettings.IsAutomatic)
                Catch ex As Exception
                    logger.Error("Произошла ошибка при записи журнала обмена данных", ex)
                End Try
            End If

            ' Cleared only after both branches have read IsAutomatic and LogFilePath from it.
            Me.DataTransferSettings = Nothing
            OnDataExchangeFinished()
            'Запускаем планирование фоновых обменов
            If IsSwitchOffPlanningBackDataExchange = False Then
                ' Runs on this pool thread and starts a new scheduler thread for the next
                ' exchange.
                BeginScheduleTasks()
            Else
                ' The flag skips planning for one completion only and is cleared for the next.
                IsSwitchOffPlanningBackDataExchange = False
                'Выключаем планирование
                SuspendTask()
            End If
            ' The idle event is set last, after the planning decision, so
            ' StopAndAwaitCurrentDataTransfer returns only once this completion has fully run.
            _dataExchangeStartedSigmund.Set()
            logger.Debug("Закончился обмен")

        End Sub

        ''' <summary>
        ''' Записать в лог обмена данными тот факт, что в процессе обмена произошла ошибка
        ''' </summary>
        ''' <param name="isAutomatic">Показывает, был ли обмен данных автоматическим</param>
        Private Sub WriteLogErrorOccurredDuringDataExchange(ByVal isAutomatic As Boolean)
            ' Reads DataTransferSettings, so it must run before OnDataExchangeCompleted clears it;
            ' database errors are caught and logged by the caller.
            Using connection As IDbConnection = OpenConnection()
                Dim logDs As DataExchangeLogDS = New DataExchangeLogDS()
                Dim logRow As DataExchangeLogDS.DataExchangeLogRow = logDs.DataExchangeLog.NewDataExchangeLogRow()
                logRow.user_id = WorkspaceState.CurrentUser.Id
                logRow.description = "Ошибка при обновлении данных."
                Dim moment As DateTime = DateTime.Now
                ' Keeps the log file path of the failed run when it has one; otherwise a new
                ' automatic path for the current time is used.
                logRow.filepath = If(String.IsNullOrEmpty(DataTransferSettings.LogFilePath), GetNewAutomaticDataExchangeLogFilePath(moment), DataTransferSettings.LogFilePath)
                logRow.start_date = moment
                logRow.finish_date = moment
                logRow.is_started_by_timer = isAutomatic
                logRow.data_exchange_log_id = Guid.NewGuid()

                logDs.DataExchangeLog.AddDataExchangeLogRow(logRow)
                BO.DataExchangeLogBO.Insert(logDs, connection)

                BO.UserBO.UpdateDataExchangeFinish(moment, logRow.user_id, connection)

                'Запоминаем момент последнего обмена данных
                BackDataEx = moment
            End Using

        End Sub

        ''' <summary>
        ''' Вызывается при начале обмена данных
        ''' </summary>
        Private Sub OnDataExchangeStarted()
            logger.Debug("Начался обмен")
            If DataExchangeStartedEvent IsNot Nothing Then
                RaiseEvent DataExchangeStarted()
            End If
        End Sub

        ''' <summary>
        ''' Вызывается при завершении обмена данных
        ''' </summary>
        Private Sub OnDataExchangeFinished()
            'Вызываем событие
            If DataExchangeFinishedEvent IsNot Nothing Then
                ' Raised on the pool thread that ran the exchange, after the state is cleared but
                ' before the next exchange is planned.
                RaiseEvent DataExchangeFinished()
            End If
        End Sub

        ''' <summary>
        ''' Обработка приходов сообщений от процесса
        ''' </summary>
        ''' <param name="message"></param>
        Private Sub HandleMessageFromProcess(ByVal message As String)
            If MessageSentEvent IsNot Nothing Then
                Try
                    ' Exceptions thrown by subscribers are logged and swallowed so they do not
                    ' escape on the process's output reader thread.
                    RaiseEvent MessageSent(message)
                Catch ex As Exception
                    logger.Error("Ошибка при получении сообщения от обмена данных", ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Обработка приходов сообщений от процесса о возникших ошибках
        ''' </summary>
        ''' <param name="message"></param>
        Private Sub HandleErrorFromProcess(ByVal message As String)
            If ErrorSentEvent IsNot Nothing Then
                Try
                    ' Same protection as in HandleMessageFromProcess, for lines from the error
                    ' stream.
                    RaiseEvent ErrorSent(message)
                Catch ex As Exception
                    logger.Error("Ошибка при получении сообщения об ошибке от обмена данных", ex)
                End Try
            End If
        End Sub

#End Region

    End Class

End Namespace
