' Menu actions for the manager-procedure window. Bank-statement, special-account request and
' archive-upload commands hand the shared connection string, current procedure id and main form to
' external modules, wrapping each call in Datamart statistics, log lines, a progress window and a
' final "Refresh" command. A group of helpers installs or removes the Office add-in only after a
' WINWORD process is confirmed gone. An async export builds a procedure report as bytes and writes
' it to a user-chosen file, while a one-second timer ticks a status message.
Option Strict Off
Imports System.IO
Imports System.Text
Imports App.Analytics.CardIndex
Imports GARTARO.Domain
Imports GARTARO.PacketRequest.Core.RequestSettings
Imports GARTARO.PacketRequest.Factory
Imports GARTARO.PacketRequest.Forms
Imports valvinia.[mod].rmyf.binded
Imports Interop.Datamart
Imports DMStatisticSections = Interop.Datamart.DMStatisticSections
Imports log4net
Imports OBVEVO.Analytics
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports OBVEVO.Data
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms.Helpers

Namespace ManagerProcedureForms
Partial Public Class MainController
    Inherits AMABaseController
    Implements IDatamartSender

    Public Sub OpenBankStatementsDialog()
        DoSendStatisticToDatamart(DMStatisticSections.Совкомбанк)

        Dim bankStatementBridge = New ContactLookupBridge
        ' The error callback is set only when the module has none, so a handler already registered
        ' elsewhere is kept and repeat calls do not replace it.
        If valvinia.[mod].rmyf.binded.[Module].m_Зарегистрировать_Exception Is Nothing Then
            valvinia.[mod].rmyf.binded.[Module].m_Зарегистрировать_Exception = AddressOf OpenDocumentWithCode
        End If
        ' The form is modal, so "Refresh" runs only after the user closes it and picks up whatever
        ' the module changed.
        valvinia.[mod].rmyf.binded.[Module].Открыть_форму_работы_с_банковскими_выписками_модально(AMAState.MainForm, DB.g_Connection.ConnectionString, CreditorClaims.WorkspaceState.CurrentUser.Id, AMAState.ManProcId, bankStatementBridge)

        DoCommand("Refresh")
    End Sub

    Public Sub SendArchiveToBank()
        ' Once the support period has lapsed, only the activation form is shown; nothing is sent
        ' and no refresh follows.
        If CreditorClaims.WorkspaceState.MaxSupportDate < Date.Now Then
            Using form As New SupportActivationForm()
                form.ShowDialog(AMAState.MainForm)
            End Using

        Else
            _logger.Info($"Инициализация модуля ROSA - формирование заявки на открытие спецсчетов в ПАО ""Совкомбанк"". Выбранная процедура: {AMAState.DebtorShortName}, {DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(AMAState.ProcedureID))}")

            Using ofd As New OpenFileDialog()
                ofd.InitialDirectory = OBVEVO.Data.BO.FileStorageBO.GetAccountApplicationFolderPath()
                ofd.Title = "Выберите архив с заявкой для отправки в банк"
                ofd.Filter = "Архив с заявкой (*.zip)|*.zip|Все файлы (*.*)|*.*"
                ofd.FilterIndex = 1
                ofd.Multiselect = False

                ' If the dialog is cancelled, nothing is sent, but the completion log line and the
                ' refresh below still run.
                If ofd.ShowDialog() = DialogResult.OK Then
                    DoSendStatisticToDatamart(DMStatisticSections.MIRENORUtilOpenArchive)

                    Dim fileName = ofd.FileName

                    ' Answering No returns at once; leaving the Using block disposes the dialog,
                    ' and both the completion log line and "Refresh" are skipped.
                    If Not Alert.YesNo(AMAState.MainForm, $"Вы уверены, что хотите отправить архив {Path.GetFileName(fileName)} в банк?") Then Return

                    Progress.Start(AMAState.MainForm,
                                   "Протокол выполнения выбранной операции",
                                   $"Открываем выбранный архив {Path.GetFileName(fileName)}",
                                   False, False)
                    ' The adapter forwards every text message from the module into the already
                    ' open progress window.
                    Dim adapter = New AmaModuleBridge(AMAState.MainForm, Sub(x) Progress.ShowMessage(x))
                    Try
                        valvinia.[mod].obledor.binded.[Module].Прочитать_архив_и_отправить(DB.g_Connection.ConnectionString, fileName, adapter, AMAState.ManProcId, Common.g_IsPro, AMAState.MainForm)

                        Progress.CloseP()
                    Catch ex As FileNotFoundException
                        _logger.Error(ex)
                        Alert.Error(AMAState.MainForm, ex.Message)
                    Catch ex As Exception
                        _logger.Error("При работе модуля ROSA произошла ошибка", ex)
                        Throw New Exception("При работе модуля ROSA произошла ошибка", ex)
                    Finally
                        Progress.CloseP()
                    End Try
                End If

                _logger.Info("Модуль ROSA завершил выполнение операций")
            End Using

            DoCommand("Refresh")
        End If
    End Sub

    Public Sub FormAccountOpeningRequest()
        DoSendStatisticToDatamart(DMStatisticSections.FormCreateSpecialAccountApp)

        _logger.Info($"Инициализация модуля ROSA - формирование заявки на открытие спецсчетов в ПАО ""Совкомбанк"". Выбранная процедура: {AMAState.DebtorShortName}, {DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(AMAState.ProcedureID))}")

        ' The lambda below sets this flag, so the progress window opens lazily on the module's
        ' first message. If the module never reports, no window appears and none is closed.
        Dim progressStarted As Boolean = False
        Try

            ' показываем прогресс только если выполняется сбор информации. Если предложили выбрать архив - то прогресс не показываем
            Dim adapter = New AmaModuleBridge(AMAState.MainForm,
                                             Sub(x)
                                                 If Not progressStarted Then
                                                     progressStarted = True
                                                     Progress.Start(AMAState.MainForm, "Протокол выполнения выбранной операции",
                                                                    "Выполняем сбор необходимой информации",
                                                                    False, False)
                                                 End If
                                                 Progress.ShowMessage(x)
                                             End Sub)
            valvinia.[mod].obledor.binded.[Module].Сформировать_заявку_на_открытие_спецсчетов(DB.g_Connection.ConnectionString, adapter, AMAState.ManProcId, Common.g_IsPro, AMAState.MainForm)

            If progressStarted Then
                Progress.CloseP()
            End If

            _logger.Info("Модуль ROSA завершил выполнение операций")
        Catch e As Exception
            _logger.Error($"При работе модуля ROSA произошла ошибка: {e.Message}", e)
            ' The window is closed here as well, because the rethrow skips the close above.
            ' "Refresh" is not run when the module fails.
            If progressStarted Then Progress.CloseP()
            Throw New Exception($"При работе модуля ROSA произошла ошибка: {e.Message}", e)
        End Try

        DoCommand("Refresh")
    End Sub

    Public Sub ShowRequestSettings()
        ' The statistic section is passed as the string form of a literal id, not as a
        ' DMStatisticSections value.
        DataMartStatisticSender.SendStatisticBySection(CStr(483))
        Dim requestSettingsDao = PacketRequestFactory.DataFactory.GetRequestSettingsDAO(DB.g_Connection)
        Dim bridge As New MailOutSettingsBridge()
        ' The controller takes the settings DAO, a mail-out bridge and a fresh statistic sender;
        ' the form gets it together with the forms path, and it is disposed when the modal dialog
        ' closes.
        Dim controller As New RequestSettingsController(requestSettingsDao, bridge, New DataMartStatisticSender())
        Using form As New FormRequestSettings(controller, PathHelper.FormsPath)
            form.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' The bank-statement module (rmyf) reports its internal errors here: they go to the diagnostics
    ''' sender, as the RSEM module's do through its bridge.
    ''' </summary>
    Private Shared Sub OpenDocumentWithCode(className As String, message As String, stackTrace As String)
        ' The arguments go in by position, so the class name fills reportKind, the message fills
        ' procedureCode, the stack trace fills targetPath, and "rmyf" fills archiveFile.
        GenerateReport(className, message, stackTrace, "rmyf")
    End Sub

    Public Shared Sub GenerateReport(reportKind As String,
                                     procedureCode As String,
                                     targetPath As String,
                                     Optional archiveFile As String = Nothing)

        ' The message is queued on the shared scheduler every time; the busy check below only
        ' decides whether finished tasks are also cleared.
        Dim instance = CreditorClaims.TaskScheduler.Instance
        instance.QueueMessage(reportKind, procedureCode, targetPath, archiveFile)

        ' если фоновая задача уже запущена, что она будет читать наш таск
        If instance.IsBusy Then Return

        ' Finished tasks are pruned only while no background task is running.
        instance.RemoveFinishedTasks()
    End Sub


    ''' <summary>
    ''' Отправка статистики на сервер Datamart
    ''' </summary>
    ''' <param name="section">раздел статистики</param>
    ''' <param name="transaction">транзакция, если нужно отправить статистику на сервер Datamart в рамках транзакции</param>
    Public Sub DoSendStatisticToDatamart(section As Interop.Datamart.DMStatisticSections, Optional transaction As IDbTransaction = Nothing) Implements IDatamartSender.DoSendStatisticToDatamart
        ' With a known debtor, the statistic is tied to that debtor and may join the caller's
        ' transaction. Without one it goes out with three empty keys, and the transaction is
        ' ignored.
        If AMAState.DebtorID <> Guid.Empty Then
            DMStatisticSender.Instance.SendStatistic(DB.g_Connection, AMAState.DebtorID, section, transaction)
        Else
            SendDatamartStatistic(String.Empty, String.Empty, String.Empty, section)
        End If
    End Sub

    Public Sub SendDatamartStatistic(firstKey As String, secondKey As String, thirdKey As String, section As Interop.Datamart.DMStatisticSections)
        DMStatisticSender.Instance.SendStatistic(firstKey, secondKey, thirdKey, section)
    End Sub

    Public Sub SendProcedureAnalyticsAction(label As String, procedureId As Guid)
        Dim procedureType = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(procedureId))
        Dim instance = GoogleAnalytics.Instance()
        ' The category text is fixed. The caller's label and the procedure's short type name,
        ' looked up from procedureId, fill the other two fields.
        instance.SendAction("Подача сообщения о введении процедуры на ЕФРСБ", label, procedureType)
    End Sub

    Public Sub EnsureWordClosedForInstall()
        ' Install starts only once no WINWORD process remains or the user has cancelled; the
        ' toolbar is refreshed only when the installer reports success.
        If Not ConfirmWordClosed(GetInstallWordWarning()) Then
            Return
        End If

        If OfficeAddinInstaller.Install() Then

            AMAState.MainForm.RefreshToolbar()
        End If
    End Sub

    Public Sub EnsureWordClosedForUninstall()
        If Not ConfirmWordClosed(GetUninstallWordWarning()) Then
            Return
        End If
        ' The same sequence as install: confirm that Word is closed, uninstall, then refresh the
        ' toolbar only on success.
        If OfficeAddinInstaller.Uninstall() Then

            AMAState.MainForm.RefreshToolbar()
        End If
    End Sub

    Private Function IsWordRunning() As Boolean
        Dim processes() = Process.GetProcesses()
        ' The name match is exact and case-sensitive against the process name, which has no ".exe"
        ' suffix.
        Return processes.FirstOrDefault(Function(p) p.ProcessName.Equals("WINWORD")) IsNot Nothing
    End Function

    ''' <summary>
    ''' Показать окно с сообщением о том что необходимо закрыть ворд
    ''' </summary>
    ''' <returns></returns>
    Private Function ConfirmWordClosed(message As String) As Boolean
        ' With no WINWORD process, the user is never prompted.
        If Not IsWordRunning() Then Return True

        Dim result As Boolean
        ' Pressing OK while Word is still running shows the prompt again. Only Cancel ends the
        ' loop with False, and only OK with Word gone ends it with True.
        Do
            result = Alert.OkCancel(Nothing, message)
            If result AndAlso Not IsWordRunning() Then
                Exit Do
            End If
        Loop While result

        If Not result Then
            Return False
        End If

        Return True
    End Function

    Private Function GetInstallWordWarning() As String
        Dim sb As New StringBuilder()
        sb.AppendLine("Для установки надстройки требуется, чтобы на компьютере был закрыт Microsoft Word.")
        sb.AppendLine()
        sb.Append("Закройте все документы Microsoft Word и нажмите ""OK"" для продолжения операции.")
        Return sb.ToString()
    End Function

    Private Function GetUninstallWordWarning() As String
        Dim sb As New StringBuilder()
        sb.AppendLine("Для удаления надстройки требуется, чтобы на компьютере был закрыт Microsoft Word.")
        sb.AppendLine()
        sb.Append("Закройте все документы Microsoft Word и нажмите ""OK"" для продолжения операции.")
        Return sb.ToString()
    End Function

    Private Function IsCurrentProjectGroupUser(role As ProjectGroupUserRole) As Boolean
        ' Roles are matched by project group Id, not by object reference.
        Return role.ProjectGroup.Id = AMAState.ProjectGroup.Id
    End Function

    ''' <summary>
    ''' Because Handles is used, the field is a WithEvents field; each new Timer assigned to it
    ''' during export is wired to this handler automatically. At a 1000 ms interval, the operation
    ''' message is shown about once a second.
    ''' </summary>
    Private Sub OnActionRequested(sender As Object, e As EventArgs) Handles xTimer.Tick
        ShowOperationMessage()
    End Sub

    Private Function BuildAuditorReportInfo() As GARTARO.Data.CS.ManagerProcedure.Report.Информация_для_отчета_АУ
        Return PrepareCurrentReport()
    End Function

    Private Sub OnConnectivityChecked(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
        Dim propertiesForm As PropertiesForm
        Dim isOpen As Boolean
        ' The prompt appears only when the connectivity check returned False, and only if the user
        ' agrees to change the settings.
        If Not CBool(e.Result) AndAlso Alert.YesNo(AMAState.MainForm, "Используя ваши настройки прокси невозможно подключиться к интернету. Хотите изменить настройки?") Then
            propertiesForm = Nothing
            isOpen = False
            ' If several settings windows are open, the last one found is the one reused.
            For Each openForm As Form In Application.OpenForms
                If TypeOf openForm Is PropertiesForm Then
                    propertiesForm = CType(openForm, PropertiesForm)
                    isOpen = True
                End If
            Next

            If Not isOpen Then propertiesForm = New PropertiesForm
            propertiesForm.SelectTab("tabFileStorage")
            ' An already open window only has its tab switched, so it is not shown or disposed
            ' here. A new one is shown modally and disposed afterwards. The toolbar is refreshed
            ' in both cases.
            If Not isOpen Then
                propertiesForm.ShowDialog(AMAState.MainForm)
                propertiesForm.Dispose()
            End If
            AMAState.MainForm.RefreshToolbar()
        End If
    End Sub

#Region "ExportProcedureToXmlViaDialog"

    ''' <summary>
    ''' As an Async Sub, the caller resumes at the first Await and cannot observe completion or
    ''' errors, so every failure path below must clean up by itself.
    ''' </summary>
    Public Async Sub ExportProcedureToXmlViaDialog(Optional isShortened As Boolean = False)
        DoSendStatisticToDatamart(DMStatisticSections.Export_XML)
        Progress.Start(AMAState.MainForm, "Экспорт по процедуре в XML", "Выделяем место на дисковом пространстве", False, False)
        ' The physical-person check picks between two different report-info types, each with its
        ' own builder overload; the final flag of BuildProcedureCode follows the same choice.
        Dim isPhysical = DBCommon.ProcedureForPhysical(AMAState.ProcedureID)
        Progress.ShowMessage("Загружаем информацию")

        ' A new timer is created on every export and is stopped and disposed on each exit path
        ' below.
        xTimer = New Timer
        xTimer.Interval = 1000
        xTimer.Start()

        Dim zip As Byte()
        Dim defaultFileName As String

        Dim reportInfo As GARTARO.ReportPreviewPersonal.Report.Информация_для_отчета_АУ
        Dim managerReportInfo As GARTARO.Data.CS.ManagerProcedure.Report.Информация_для_отчета_АУ
        Try
        If isPhysical Then
            reportInfo = Await PrepareReportInfoAsync(AMAState.ManProcId)

            Progress.ShowMessage("Подготавливаем отчет")

            zip = Await BuildProcedureReportBytesAsync(reportInfo)
            defaultFileName = BuildProcedureCode(reportInfo.Должник.Наименование_без_предыдущего_ФИО, reportInfo.Тип_процедуры, True)

        Else
            managerReportInfo = Await PrepareProcedureReportAsync(AMAState.ManProcId)

            Progress.ShowMessage("Подготавливаем отчет")

            zip = Await BuildProcedureReportBytesAsync(managerReportInfo)
            defaultFileName = BuildProcedureCode(managerReportInfo.Должник.Наименование_без_предыдущего_ФИО, managerReportInfo.Тип_процедуры, False)
        End If
        Catch ex As Exception
            xTimer.Stop()
            xTimer.Dispose()
            Progress.CloseP()
            Alert.Error("Ошибка при подготовке данных для превью и отчета АУ", ex)
            Return
        End Try
        xTimer.Stop()

        ' The suggested file name comes from the debtor name and procedure type, so the user sees
        ' a ready-made name.
        Dim sfd = New SaveFileDialog With {.FileName = defaultFileName, .Filter = "Отчет в формате LORDATEC (*.xml)|*.xml|Все файлы (*.*)|*.*", .FilterIndex = 1, .RestoreDirectory = True}

        If sfd.ShowDialog() <> DialogResult.OK Then
            Progress.CloseP()
            xTimer.Dispose()
            sfd.Dispose()
            Return
        End If

        Dim fileStream = sfd.OpenFile()
        ' OpenFile can return Nothing; the method then returns silently after the same cleanup as
        ' a cancelled dialog.
        If fileStream Is Nothing Then
            Progress.CloseP()
            xTimer.Dispose()
            sfd.Dispose()
            Return
        End If

        xTimer.Start()
        Try
            Progress.ShowMessage("Сохрянаем отчет на диск")
            xTimer.Start()
            ' The whole byte array is written in one call, starting at offset 0.
            Await fileStream.WriteAsync(zip, 0, zip.Length)
        Catch ex As Exception
            ' A write failure is shown to the user. The stream is closed and the method stops
            ' here.
            Alert.Error("Ошибка при сохранении данных для превью и отчета АУ", ex)
            fileStream.Close()
            Progress.CloseP()
            xTimer.Stop()
            xTimer.Dispose()
            sfd.Dispose()
            Return
        End Try

        fileStream.Close()
        Progress.ShowMessage("Сохранено. Спасибо, что воспользовались Помощником")
        ' After a successful save, the folder containing the file is opened in the shell before
        ' the progress window closes.
        Process.Start(Path.GetDirectoryName(sfd.FileName))
        Progress.CloseP()
        xTimer.Stop()
        xTimer.Dispose()
        sfd.Dispose()
    End Sub

#End Region

End Class
End Namespace
