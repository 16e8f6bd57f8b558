' Implements the bridge interface through which the mass-report core reaches this application's
' dialogs, data and file storage. The core first calls PreparePersonal or
' PreparePersonalWithValidation for a report. That call loads the manager procedure row into
' _managerProcedure and, through PrepareFileData, fills per-procedure caches keyed by the
' procedure id: the output file name, the manager's signature image and the procedure folder path.
' Later calls such as GenerationWithConfirm, CreateBackup and ChangeDocumentEditability read those
' caches, and fall back to a database lookup for a procedure that was never prepared. Report
' generation turns HTML into a Word file in the temp folder and copies it into the procedure's
' report folder, under the lock object the core hands in. The other members open forms, show
' messages, drive the shared progress window and send usage statistics.
Imports GARTARO.ReportPreviewPersonal.Models.ValidationReport
Imports GARTARO.ReportPreviewPersonal.Forms.FormValidationReportInfo
Namespace ManagerProcedureForms
''' <summary>
''' Мост для связи Core (массовая печать) и АУ (старая печать)
''' </summary>
Public Class ReportPreviewBridge
    Implements GARTARO.MassReport.Interfaces.IReportPreviewBridge

    ''' <summary>
    ''' GenerationWithConfirm shows this text before regenerating a report that the core flags with
    ''' NeedToConfirm.
    ''' </summary>
    Private Const ReportSentConfirmMessage = "Данный отчет был помечен как отправленный. Продолжить и утвердить текущей датой?"
    Private Const SomeReportsSentConfirmMessage = "Некоторые из выбранных отчетов были помечены как отправленные. Продолжить и утвердить их текущей датой?"

    Private Const ReportsSentConfirmMessage = "Данные отчеты были помечены как отправленные. Продолжить и утвердить текущей датой?"

    Private Const UnknownStatusCode = -1
    ''' <summary>
    ''' GeneratePetition uses this template id twice: to load the template document row and to set
    ''' up the document generator and its parameters.
    ''' </summary>
    Private PetitionTemplateId As Guid = Guid.Parse("0000299C-0000-0000-0000-000000000000")
    ''' <summary>
    ''' Сведения, направляемые для публикации на сайте ЕФРСБ, и копия резолютивной части: граждан
    ''' </summary>
    Private CitizenDictionaryId As Guid = Guid.Parse("00000553-0000-0000-0000-000000000000")
    ''' <summary>
    ''' Сведения, направляемые для публикации на сайте ЕФРСБ, и копия резолютивной части: ЮЛ
    ''' </summary>
    Private LegalDictionaryId As Guid = Guid.Parse("00000554-0000-0000-0000-000000000000")

    ''' <summary>
    ''' Сохраненная информация по менеджерской процедуре
    ''' </summary>
    Private _managerProcedure As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow

    ''' <summary>
    ''' Блокировка потока
    ''' </summary>
    Private _lockObject As Object
    ''' <summary>
    ''' Supplies the "now" that PreparePersonal and PreparePersonalWithValidation pass to the report
    ''' data collection, so callers can control the reporting moment.
    ''' </summary>
    Private ReadOnly timeProvider As OBVEVO.Common.CS.ITimeProvider

    ''' <summary>
    ''' Signature image bytes keyed by manager procedure id. PrepareFileData fills it through
    ''' FillSignImageCacheData, and PrepareImages reads it when writing the signature file. The
    ''' first image stored for a procedure is kept for the life of this bridge.
    ''' </summary>
    Private imageSignCache As Dictionary(Of Guid, Byte()) = New Dictionary(Of Guid, Byte())

    ''' <summary>
    ''' Формируемые имена файла
    ''' </summary>
    Private fileNamesReg As Dictionary(Of System.Guid, String) = New Dictionary(Of Guid, String)

    ''' <summary>
    ''' The logger is named after this class, so every message written by the bridge shares one
    ''' logger name.
    ''' </summary>
    Private ReadOnly Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(ReportPreviewBridge))

    ''' <summary>
    ''' The time provider is the only dependency taken from the caller. All other collaborators are
    ''' reached through static business objects or created inside each method.
    ''' </summary>
    Sub New(ByVal provider As OBVEVO.Common.CS.ITimeProvider)
        timeProvider = provider
    End Sub

    ''' <summary>
    ''' Shows the single-report preview dialog unless one is already open. It looks for an open
    ''' window by its exact caption, so a preview window with any other caption text is not
    ''' detected.
    ''' </summary>
    Public Sub ShowPersonalPreviewReportAU(ByVal manProcId As Guid, ByVal reportId As Guid, Optional ByVal owner As IWin32Window = Nothing) Implements GARTARO.MassReport.Interfaces.IReportPreviewBridge.ShowPersonalPreviewReportAU
        Dim findForm = False
        ' Every open form is checked, not only the ones owned by owner, so a preview opened from
        ' anywhere blocks a second one.
        For Each openForm As Form In Application.OpenForms
            If openForm.Text = "Просмотр предварительного отчёта" Then
                findForm = True
            End If
        Next
        If findForm Then
            OBVEVO.Common.Alert.Info(owner, "Окно отчета уже октрыто")
        Else
            ' The final True argument is passed to the report launcher for this bridge's personal
            ' preview; the launcher's handling of it is outside this class.
            ReportLauncher.ShowMassReportDialog(manProcId, reportId, owner, True)
        End If
    End Sub

    ''' <summary>
    ''' This is a plain pass-through to the application's standard yes/no alert, so the core gets
    ''' the same dialog look as the rest of the program.
    ''' </summary>
    Public Function AlertYesNo(message As String, owner As IWin32Window) As Boolean Implements GARTARO.MassReport.Interfaces.IReportPreviewBridge.AlertYesNo
        Return OBVEVO.Common.Alert.YesNo(owner, message)
    End Function


    ''' <summary>
    ''' Maps the three-button dialog onto a nullable result. Button1 ("Да") gives True and Button2
    ''' ("Нет") gives False. Button3 ("Отмена"), or a window closed with no button pressed (None),
    ''' gives Nothing, which callers treat as cancel.
    ''' </summary>
    Public Function AlertYesNoCancel(message As String, owner As IWin32Window) As Boolean? Implements GARTARO.MassReport.Interfaces.IReportPreviewBridge.AlertYesNoCancel
        ' The custom box is used instead of the standard alert so that the buttons carry Russian
        ' captions. The empty caption string and the width of 350 match ShowMessage.
        Using form As New GARTARO.Data.CS.CustomMessageBox.FormMessageCustomButtons(message, String.Empty, "Да", "Нет", "Отмена", System.Drawing.SystemIcons.Question, 350, False)
            form.ShowDialog(owner)
            If form.CustomButtonResult = GARTARO.Data.CS.CustomMessageBox.CustomButtonResult.Button3 OrElse form.CustomButtonResult = GARTARO.Data.CS.CustomMessageBox.CustomButtonResult.None Then
                Return Nothing
            Else
                Return form.CustomButtonResult = GARTARO.Data.CS.CustomMessageBox.CustomButtonResult.Button1
            End If
        End Using
    End Function

    Public Sub ShowMessage(message As String, owner As IWin32Window) Implements GARTARO.MassReport.Interfaces.IReportPreviewBridge.ShowMessage
        ' Passing empty strings for the second and third button captions leaves only the "ОК"
        ' button in use.
        Using form As New GARTARO.Data.CS.CustomMessageBox.FormMessageCustomButtons(message, String.Empty, "ОК", String.Empty, String.Empty, System.Drawing.SystemIcons.Information, 350, False)
            form.ShowDialog(owner)
        End Using
    End Sub

    ''' <summary>
    ''' Returns the manager's signature image as Base64 for the core, or an empty string. It gives
    ''' an empty string when no procedure has been prepared yet, when the manager has no image, or
    ''' when the conversion fails; a conversion failure is logged.
    ''' </summary>
    Public Function GetManagerSign() As String Implements GARTARO.MassReport.Interfaces.IReportPreviewBridge.GetManagerSign
        Dim sign = String.Empty
        ' _managerProcedure is set only by the two Prepare methods, so this returns empty when
        ' called before either of them.
        If _managerProcedure Is Nothing Then Return sign
        ' The manager row is looked up again each time instead of using imageSignCache, so this
        ' reflects the current database image.
        Dim manager = OBVEVO.Data.BO.ManagerBO.GetById(_managerProcedure.manager_id).Manager(0)
        If Not manager.Issign_imageNull Then
            Try
                sign = Convert.ToBase64String(manager.sign_image)
            Catch ex As Exception
                Log.ErrorFormat("Ошибка при получении подписи АУ: {0}", ex)
            End Try
        End If
        Return sign
    End Function

    ''' <summary>
    ''' Получение настроек разделов
    ''' </summary>
    Public Function GetSectionSettings() As String Implements GARTARO.MassReport.Interfaces.IReportPreviewBridge.GetSectionSettings
        ' Returns the procedure's saved personal section settings as raw text, or an empty string
        ' when no procedure is loaded or the column is null.
        Dim sectionSettings = String.Empty
        If _managerProcedure Is Nothing Then Return sectionSettings
        sectionSettings = If(_managerProcedure.Ismanager_report_personal_settingsNull, String.Empty, _managerProcedure.manager_report_personal_settings)
        Return sectionSettings
    End Function

    ''' <summary>
    ''' Получение настроек печати отчета
    ''' </summary>
    Public Function GetReportPreviewOptions() As String Implements GARTARO.MassReport.Interfaces.IReportPreviewBridge.GetReportPreviewOptions
        ' The settings object is built from the procedure row loaded by the last Prepare call and
        ' is sent to the core as JSON.
        Dim preview = GARTARO.ReportPreviewPersonal.Report.Helpers.ManagerReportSettingHelper.GetManagerReportSettings(_managerProcedure)
        Return Newtonsoft.Json.JsonConvert.SerializeObject(preview)
    End Function

    ''' <summary>
    ''' Collects the report data for one procedure and returns a copy of the report carrying that
    ''' data. The copy is made first, so a missing procedure row or a swallowed error still yields a
    ''' GenerationReport whose ReportModel is unset. A successful run also caches the file name,
    ''' signature and folder for the later file steps.
    ''' </summary>
    Public Function PreparePersonal(report As OBVEVO.Domain.MassReport.Report) As OBVEVO.Domain.MassReport.GenerationReport Implements GARTARO.MassReport.Interfaces.IReportPreviewBridge.PreparePersonal
        Dim newReportGeneration = CreateGenerationReport(report)
        ' The loaded row becomes shared bridge state that GetManagerSign, GetSectionSettings,
        ' GetReportPreviewOptions and PrepareFileData read afterwards.
        _managerProcedure = Linq.Enumerable.FirstOrDefault(Of OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow)(OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(report.ManProcId).ManagerProcedure)
        If _managerProcedure Is Nothing Then Return newReportGeneration
        Try
            Dim managerReportData As GARTARO.ReportPreviewPersonal.Report.Информация_для_отчета_АУ
            ' Collection for one report object runs under that object's lock, so two threads
            ' preparing the same report never collect its data at the same time.
            SyncLock report
                managerReportData = GARTARO.ReportPreviewPersonal.Report.ManagerReportData.PreparePersonal(_managerProcedure, timeProvider.Now)
            End SyncLock
            Dim attachedDocs As New List(Of OBVEVO.Domain.MassReport.Attachment)
            ' The attachment list from the collected data replaces the JSON copied from the
            ' incoming report. Each document becomes one Attachment in the order the list gives.
            FillAttachments(managerReportData.Приложения_к_отчету.ToList, attachedDocs)
            newReportGeneration.AttachmentsJson = Newtonsoft.Json.JsonConvert.SerializeObject(attachedDocs)
            ' This must run after the collection step. It reads the procedure type and debtor name
            ' from the collected data to build and cache the file name.
            PrepareFileData(report.ManProcId, managerReportData)
            newReportGeneration.ReportModel = managerReportData
        Catch ex As IO.IOException
            Log.Error("Произошел разрыв подключения к сетевому файловому хранилищу.", ex)
            Me.ProgressFormShowMessage("Произошел разрыв подключения к сетевому файловому хранилищу.")
            'POK5310 не скрываем ошибки, так как не сможем узнать, какому должнику ошибка
            Throw ex
        Catch ex As UnauthorizedAccessException
            Log.Error("У пользователя не хватает прав для доступа к файловому хранилищу.", ex)
            Me.ProgressFormShowMessage("У пользователя не хватает прав для доступа к файловому хранилищу.")
            'POK5310 не скрываем ошибки, так как не сможем узнать, какому должнику ошибка
            Throw ex
        Catch ex As Exception
            Log.Error($"Произошла ошибка при сборе данных по отчету {report.DebtorName} ({report.ProcedureShortName})", ex)
            Me.ProgressFormShowMessage($"Произошла ошибка при сборе данных по отчету {report.DebtorName} ({report.ProcedureShortName})")

        End Try
        Return newReportGeneration
    End Function

    ''' <summary>
    ''' Prepares the first report in the action and, when the collected data has unverified items,
    ''' asks the user how to proceed. It returns Nothing when the user cancels or chooses not to
    ''' save. Otherwise it returns the copy with ReportModel set, and AttachmentsJson stays as
    ''' copied from the report.
    ''' </summary>
    Public Function PreparePersonalWithValidation(massReportAction As OBVEVO.Domain.MassReport.MassReportAction, Optional owner As IWin32Window = Nothing) As OBVEVO.Domain.MassReport.GenerationReport Implements GARTARO.MassReport.Interfaces.IReportPreviewBridge.PreparePersonalWithValidation
        ' The validation dialog is configured without the "cancel saving" button and without the
        ' "remember choice" box.
        Dim settingsForm As New FormValidationReportInfoSetting With {.HideBtnCancelReportSavingProcess = True, .HideRememberChoice = True}
        Dim action = ValidationReportAction.None
        ' Only the first report in ReportList is prepared here. An empty list gives Nothing, and
        ' the next line then fails when it reads from it.
        Dim finReports = massReportAction.ReportList.FirstOrDefault
        Dim newReportGeneration = CreateGenerationReport(finReports)
        _managerProcedure = Linq.Enumerable.FirstOrDefault(Of OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow)(OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(finReports.ManProcId).ManagerProcedure)
        If _managerProcedure Is Nothing Then Return newReportGeneration
        If action = ValidationReportAction.DontSavingReport Then
            ProgressFormShowMessage(String.Format("Пропускаем подготовку данных по процедуре {0}, {1}", finReports.DebtorName, finReports.ProcedureShortName))
            Return Nothing
        End If
        ProgressFormShowMessage(String.Format("Подготовка данных по процедуре {0}, {1}.", finReports.DebtorName, finReports.ProcedureShortName))
        ' This overload collects the data by procedure id, whereas PreparePersonal passes the
        ' loaded row. No lock is taken around it.
        Dim managerReportData = GARTARO.ReportPreviewPersonal.Report.ManagerReportData.PreparePersonal(finReports.ManProcId, timeProvider.Now)
        PrepareFileData(finReports.ManProcId, managerReportData)
        ProgressFormShowMessage("Закончили подготавливать данные по процедуре.")
        ' The validation step runs only while the action is still None.
        If action = ValidationReportAction.None Then
            'Начинаем проверку сведений
            ProgressFormShowMessage("Проверка данных для отчёта.")
            ' The procedure row is read again after the data collection, so the validation
            ' settings come from the row as stored at this point.
            _managerProcedure = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(finReports.ManProcId).ManagerProcedure(0)

            Dim managerReportSettings = GARTARO.ReportPreviewPersonal.Report.Helpers.ManagerReportSettingHelper.GetManagerReportSettings(_managerProcedure)
            ' The validation model lists the data items that could not be verified, judged against
            ' the procedure's report settings.
            Dim validationReportModel = GARTARO.ReportPreviewPersonal.Controllers.ValidationReportController.GetValidationReportModel(managerReportData, managerReportSettings)
            'проверяем есть ли ошибки
            If validationReportModel.UnverifiedData.Any() Then
                'показываем форму
                Dim ownerForm As Form = DirectCast(owner, Form)
                ' owner must be a Form. Invoke runs the dialog on the thread that owns that form
                ' and blocks this thread until the dialog returns its updated model.
                validationReportModel = DirectCast(ownerForm.Invoke(Function() GARTARO.ReportPreviewPersonal.Controllers.ValidationReportController.OpenFormValidationReportInfo(validationReportModel, settingsForm, owner)), ValidationReportModel)

                ' The remembered choice is stored only in a local variable, so it does not carry
                ' over to the next call.
                If validationReportModel.RememberСhoice Then
                    action = validationReportModel.ValidationReportAction
                End If
                ' Both refusals return Nothing. Only the cancel case writes a message to the
                ' progress window.
                If validationReportModel.ValidationReportAction = ValidationReportAction.CancelReportSavingProcess Then
                    ProgressFormShowMessage("Отмена генерации отчёта.")
                    Return Nothing
                ElseIf validationReportModel.ValidationReportAction = ValidationReportAction.DontSavingReport Then
                    Return Nothing
                End If
            End If
            ProgressFormShowMessage("Закончили проверку данных для отчёта.")
        End If
        newReportGeneration.ReportModel = managerReportData
        Return newReportGeneration
    End Function

    ''' <summary>
    ''' Формирование имени файла и заполнение кэша данных по процедуре
    ''' </summary>
    Private Sub PrepareFileData(manProcId As Guid, managerReportData As GARTARO.ReportPreviewPersonal.Report.Информация_для_отчета_АУ)
        ' The procedure type comes from which section of the collected procedure data is present.
        ' "РД" is tested before "УД", and "РИ" is used when neither is present.
        Dim procedure As String
        If managerReportData.Сведения_о_процедуре.Процедура_РД IsNot Nothing Then
            procedure = "РД"
        ElseIf managerReportData.Сведения_о_процедуре.Процедура_УД IsNot Nothing Then
            procedure = "УД"
        Else
            procedure = "РИ"
        End If

        ' The period is the helper's quarter value plus one. For example, a helper value of 2
        ' gives "3кв" in the name.
        Dim period = OBVEVO.SharpUtils.QuarterHelper.GetQuarterPart(DateTime.Now) + 1
        Dim nameParts = managerReportData.Должник.Наименование.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        ' Repeated spaces are skipped. The first word is kept whole and the second, when there is
        ' one, gives one letter. A middle initial is added only when there are exactly three words.
        ' For example, "Иванов Петр Сергеевич" gives "Иванов_ПС", and "Иванов Петр" gives
        ' "Иванов_П".
        Dim shortName = nameParts(0) & If(nameParts.Length > 1, "_" & nameParts(1).ElementAt(0), "") & If(nameParts.Length = 3 AndAlso Not String.IsNullOrWhiteSpace(nameParts(2)), CStr(nameParts(2).ElementAt(0)), "")
        ' The parts are joined by underscores. For example, the debtor "Иванов Петр Сергеевич" in
        ' a "РД" procedure with quarter part "3кв" gives "<year>_3кв_Иванов_ПС_РД".
        Dim fileName = String.Format("{0}_{1}_{2}_{3}", DateTime.Now.Year, String.Concat(period.ToString(), "кв"), shortName, procedure)

        ' Only the first name registered for a procedure is kept. A later preparation in another
        ' quarter does not change the name that SetFileName returns.
        If Not fileNamesReg.ContainsKey(manProcId) Then
            fileNamesReg.Add(manProcId, fileName)
        End If
        ' This relies on _managerProcedure being the row for manProcId, which both Prepare methods
        ' ensure before calling here.
        FillSignImageCacheData(manProcId, _managerProcedure.manager_id)
        Dim manProcFullPath = OBVEVO.Data.BO.FileStorageBO.GetProcedureFolderPath(manProcId)

        ' The folder path is resolved once per procedure. GetProcedureFolderPath then serves it
        ' from this store for every later file operation.
        If Not folderReportSentStore.ContainsKey(manProcId) Then
            folderReportSentStore.Add(manProcId, manProcFullPath)
        End If
    End Sub

    ''' <summary>
    ''' Caches the manager's signature bytes for a procedure. Nothing is cached when the manager row
    ''' or its image is missing, or when an image is already cached for that procedure. Without an
    ''' entry, PrepareImages writes no signature file.
    ''' </summary>
    Private Sub FillSignImageCacheData(manProcId As Guid, managerId As Guid) Implements GARTARO.MassReport.Interfaces.IReportPreviewBridge.FillSignImageCacheData
        Dim manager = Linq.Enumerable.FirstOrDefault(Of OBVEVO.Data.ManagerDS.ManagerRow)(OBVEVO.Data.BO.ManagerBO.GetById(managerId).Manager)
        If manager Is Nothing OrElse manager.Issign_imageNull Then Return
        If imageSignCache.ContainsKey(manProcId) Then Return
        imageSignCache.Add(manProcId, manager.sign_image)
    End Sub

    ''' <summary>
    ''' Copies every listed field of the core report into a new GenerationReport. ReportModel is
    ''' left unset, and the Prepare methods fill it in.
    ''' </summary>
    Private Function CreateGenerationReport(report As OBVEVO.Domain.MassReport.Report) As OBVEVO.Domain.MassReport.GenerationReport
        Dim reportGeneration As New OBVEVO.Domain.MassReport.GenerationReport With {
            .ApproveDate = report.ApproveDate,
            .AttachmentsJson = report.AttachmentsJson,
            .Author = report.Author,
            .DebtorName = report.DebtorName,
            .FileName = report.FileName,
            .INN = report.INN,
            .IsTooEarly = report.IsTooEarly,
            .LastChangeDate = report.LastChangeDate,
            .ManagerId = report.ManagerId,
            .ManProcId = report.ManProcId,
            .PeriodEndDate = report.PeriodEndDate,
            .PeriodStartDate = report.PeriodStartDate,
            .ProcedureId = report.ProcedureId,
            .ProcedureShortName = report.ProcedureShortName,
            .ReadyDate = report.ReadyDate,
            .ReportDate = report.ReportDate,
            .ReportId = report.ReportId,
            .SentDate = report.SentDate,
            .Status = report.Status,
            .StoredDate = report.StoredDate
        }
        Return reportGeneration
    End Function

    ''' <summary>
    ''' Regenerates the report file, first asking for OK/Cancel when the core sets NeedToConfirm. It
    ''' returns False only when the user cancels the prompt. A failed generation is logged inside
    ''' GenerateReportFile and still returns True.
    ''' </summary>
    Public Function GenerationWithConfirm(printParams As OBVEVO.Domain.MassReport.PrintParams, lockObject As Object) As Boolean Implements GARTARO.MassReport.Interfaces.IReportPreviewBridge.GenerationWithConfirm
        ' The lock object must be stored before generation. CreateWordFile locks on it, and this
        ' method is the only path that leads to CreateWordFile.
        _lockObject = lockObject
        Dim needToConfirmAction As Boolean = False
        Dim doAction As Boolean = True
        If printParams.NeedToConfirm Then
            needToConfirmAction = True
        End If
        If needToConfirmAction Then
            Dim question As String = ReportSentConfirmMessage
            ' The prompt has no owner window, so it is not tied to any open form.
            Dim confirm = OBVEVO.Common.Alert.OkCancelInfo(Nothing, question)
            If Not confirm Then
                doAction = False
            Else
                GenerateReportFile(printParams)
            End If
        Else
            GenerateReportFile(printParams)
        End If
        Return doAction
    End Function

    ''' <summary>
    ''' Копирование шаблона отчета в папку процедуры
    ''' </summary>
    ''' <param name="printParams">Объект отчета</param>
    Private Sub GenerateReportFile(printParams As OBVEVO.Domain.MassReport.PrintParams)
        'Получаем сгенерированный отчет
        Dim identity = If(fileNamesReg IsNot Nothing AndAlso fileNamesReg.ContainsKey(printParams.ManProcId), fileNamesReg(printParams.ManProcId), printParams.ManProcId.ToString())
        ' Errors are logged with the readable file name when one is cached, otherwise with the
        ' procedure id, and they are not rethrown.
        Try
            Log.Debug(String.Format("Начали генерировать отчет - {0}", identity))
            ' Builds the Word file in the temp folder from the HTML held in Template. It returns
            ' an empty path when the folders cannot be made or the conversion fails.
            Dim file = CreateWordFile(printParams.Template, printParams.ManProcId)

            'Полный путь отчета
            Dim newPath = IO.Path.Combine(IO.Path.Combine(GetProcedureFolderPath(printParams.ManProcId), OBVEVO.Domain.FileStorage.AMAFileStorageExtension.GetFolderName(OBVEVO.Domain.FileStorage.AMAFileStorage.Report)), SetFileName(printParams.ManProcId) & ".doc")
            'Удаляем существующий, если потребуется
            If IO.File.Exists(newPath) AndAlso IO.File.Exists(file) Then
                ' The old report is deleted only when a new file exists to replace it, so a failed
                ' build does not remove the existing report before the copy.
                IO.File.Delete(newPath)
            End If
            'Копируем файл
            IO.File.Copy(file, newPath, True)
            ' The target path is the procedure folder, its report subfolder, the SetFileName name
            ' and ".doc", so it matches the path that CreateBackup and ChangeDocumentEditability
            ' use when report.FileName holds that same name.
            Log.Info(String.Format("Закончили генерировать отчет - {0}", identity))
        Catch ex As Exception
            Log.Error(String.Format("Произошла ошибка при генерации отчета - {0}", identity), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the cached file name for a procedure, or builds one from the debtor record in the
    ''' same "&lt;year&gt;_&lt;quarter&gt;кв_&lt;surname&gt;_&lt;initials&gt;_&lt;procedure&gt;"
    ''' pattern. The built name is not cached.
    ''' </summary>
    Public Function SetFileName(manProcId As Guid) As String Implements GARTARO.MassReport.Interfaces.IReportPreviewBridge.SetFileName
        Dim fileName As String
        If fileNamesReg IsNot Nothing AndAlso fileNamesReg.ContainsKey(manProcId) Then
            fileName = fileNamesReg(manProcId)
        Else
            ' The fallback expects at least one procedure row and one debtor row for the id.
            Dim managerProcedure = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure(0)
            Dim deptor = OBVEVO.Data.BO.DeptorBO.GetByManprocId(manProcId, Nothing).Deptor(0)
            ' Here the procedure part comes from the procedure type's short name in the database,
            ' unlike PrepareFileData, which picks one of three fixed codes.
            Dim proced = OBVEVO.Data.DBCommon.GetShortCurrentProcedureName(OBVEVO.Data.DBCommon.GetProcedureType(managerProcedure.procedure_id, Nothing))
            Dim middleInitial = String.Empty
            If Not deptor.Ismiddle_nameNull AndAlso Not String.IsNullOrWhiteSpace(deptor.middle_name) Then
                middleInitial = deptor.middle_name(0)
            End If
            ' For example, last name "Иванов", first name "Петр" and a blank middle name give
            ' "Иванов_П".
            Dim shortName = deptor.last_name & "_" & deptor.first_name(0) & middleInitial
            Dim period = OBVEVO.SharpUtils.QuarterHelper.GetQuarterPart(DateTime.Now) + 1
            fileName = String.Format("{0}_{1}_{2}_{3}", DateTime.Now.Year, period.ToString() & "кв", shortName, proced)
        End If
        Return fileName
    End Function

    ''' <summary>
    ''' Moves the existing report file aside as a timestamped backup and returns True. It returns
    ''' False when there is no file, and also when Word holds the file open, in which case the user
    ''' is told to close it.
    ''' </summary>
    Public Function CreateBackup(report As OBVEVO.Domain.MassReport.Report) As Boolean Implements GARTARO.MassReport.Interfaces.IReportPreviewBridge.CreateBackup
        Dim reportFolderPath = IO.Path.Combine(GetProcedureFolderPath(report.ManProcId), OBVEVO.Domain.FileStorage.AMAFileStorageExtension.GetFolderName(OBVEVO.Domain.FileStorage.AMAFileStorage.Report))

        Dim reportPath = IO.Path.Combine(reportFolderPath, String.Concat(report.FileName, ".doc"))
        Dim backupCreated = False

        If IO.File.Exists(reportPath) Then
            Try
                ' The read-only attribute is cleared first because ChangeDocumentEditability may
                ' have set it to lock the report.
                IO.File.SetAttributes(reportPath, IO.FileAttributes.Normal)
                Dim today = DateTime.Now
                ' For example, FileName "Отчет" at 14:05:09 on a given day gives
                ' "Отчет.bak_<yyyyMMdd>_140509.doc" in the same report folder.
                Dim backupPath = String.Format("{0}.bak_{1:yyyyMMdd}_{2:HHmmss}.doc", String.Concat(IO.Path.Combine(reportFolderPath, report.FileName)), today, today)
                IO.File.Move(reportPath, backupPath)
                backupCreated = True
            Catch ex As IO.IOException
                Dim message = "Действие не может быть выполнено, так как отчет открыт в Word. Закройте файл с отчетом и повторите попытку."
                OBVEVO.Common.Alert.Info(DirectCast(OBVEVO.UIBase.AMABaseController.Instance, MainController).AMAState.MainForm, message)
                backupCreated = False
            End Try
        Else
            ' With no file on disk, the report's status is reset to 0 on the passed object, which
            ' the caller sees.
            report.Status = 0
        End If
        Return backupCreated
    End Function

    ''' <summary>
    ''' Locks or unlocks the report file on disk by setting its attributes to ReadOnly or Normal. A
    ''' missing file is ignored, and failures are logged and not rethrown.
    ''' </summary>
    Public Sub ChangeDocumentEditability(report As OBVEVO.Domain.MassReport.Report, isEditable As Boolean) Implements GARTARO.MassReport.Interfaces.IReportPreviewBridge.ChangeDocumentEditability
        Dim reportFolderPath = IO.Path.Combine(GetProcedureFolderPath(report.ManProcId), OBVEVO.Domain.FileStorage.AMAFileStorageExtension.GetFolderName(OBVEVO.Domain.FileStorage.AMAFileStorage.Report))
        Dim reportPath = IO.Path.Combine(reportFolderPath, report.FileName & ".doc")
        Try
            If IO.File.Exists(reportPath) Then
                If isEditable Then
                    IO.File.SetAttributes(reportPath, IO.FileAttributes.Normal)
                Else
                    IO.File.SetAttributes(reportPath, IO.FileAttributes.ReadOnly)
                End If
            End If
        Catch ex As Exception
            Log.Error("Произошла ошибка при смене атрибутов отчета", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Procedure folder paths keyed by procedure id. PrepareFileData fills it and
    ''' GetProcedureFolderPath reads it, so storage is asked only once per prepared procedure.
    ''' </summary>
    Private folderReportSentStore As Dictionary(Of System.Guid, String) = New Dictionary(Of Guid, String)

    ''' <summary>
    ''' Путь до папки процедуры
    ''' </summary>
    Public Function GetProcedureFolderPath(manProcId As Guid) As String Implements GARTARO.MassReport.Interfaces.IReportPreviewBridge.GetProcedureFolderPath
        ' An unprepared procedure id is resolved through file storage on every call, and that
        ' result is not cached.
        Return If(folderReportSentStore.ContainsKey(manProcId), folderReportSentStore(manProcId), OBVEVO.Data.BO.FileStorageBO.GetProcedureFolderPath(manProcId))
    End Function

    ''' <summary>
    ''' Отправка статистики по событиям в Datamart
    ''' </summary>
    Public Sub SendStatusChangeStatistic(status As OBVEVO.Domain.MassReport.ReportStatus) Implements GARTARO.MassReport.Interfaces.IReportPreviewBridge.SendStatusChangeStatistic
        ' Maps a status change to one statistics section. A status not listed below sends nothing.
        Dim controller = TryCast(OBVEVO.UIBase.AMABaseController.Instance, MainController)
        Select Case status
            Case OBVEVO.Domain.MassReport.ReportStatus.Approved
                controller.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.РазделМайПроцедура_Отчеты_Утвердить_Один, Nothing)
            Case OBVEVO.Domain.MassReport.ReportStatus.CreditorSent
                controller.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.РазделМайПроцедура_Отчеты_ОтправкаКредиторам, Nothing)
            Case OBVEVO.Domain.MassReport.ReportStatus.Stored
                controller.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.РазделМайПроцедура_Отчеты_ПометитьСохраненным_Один, Nothing)
            Case OBVEVO.Domain.MassReport.ReportStatus.Sent
                controller.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.РазделМайПроцедура_Отчеты_передан_АУ, Nothing)
            Case OBVEVO.Domain.MassReport.ReportStatus.Unsentable
                controller.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.РазделМайПроцедура_Отчеты_УчесьРапорт, Nothing)
        End Select
    End Sub

    ''' <summary>
    ''' Collects the attached documents for a new report and converts them to Attachment entries. It
    ''' uses the loaded procedure row when one exists, and otherwise collects by id.
    ''' </summary>
    Public Function GetAttachmentsForNewReport(manProcId As Guid) As List(Of OBVEVO.Domain.MassReport.Attachment) Implements GARTARO.MassReport.Interfaces.IReportPreviewBridge.GetAttachmentsForNewReport
        Dim res As New List(Of OBVEVO.Domain.MassReport.Attachment)
        Dim managerProcedure = Linq.Enumerable.FirstOrDefault(Of OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow)(OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure)
        Dim list As List(Of GARTARO.ReportPreviewPersonal.Report.Models.ПриложенныйДокумент)
        If managerProcedure IsNot Nothing Then
            list = GARTARO.ReportPreviewPersonal.Report.ManagerReportData.AttachedDocsCollect(managerProcedure, DateTime.Now).ToList
        Else
            list = GARTARO.ReportPreviewPersonal.Report.ManagerReportData.AttachedDocsCollect(manProcId, DateTime.Now)
        End If
        FillAttachments(list, res)
        Return res
    End Function

    ''' <summary>
    ''' Converts each document into an Attachment with its list number. A document with additions
    ''' gets a multi-line name. For example, "Договор" with additions "А" and "Б" becomes "Договор",
    ''' "-А" and "-Б", each followed by a line break.
    ''' </summary>
    Private Sub FillAttachments(documents As List(Of GARTARO.ReportPreviewPersonal.Report.Models.ПриложенныйДокумент), ByRef attachments As List(Of OBVEVO.Domain.MassReport.Attachment))
        For Each doc In documents
            Dim attachment = New OBVEVO.Domain.MassReport.Attachment()
            attachment.NumberInList = doc.Номер_по_порядку
            If doc.Дополнения_к_документу IsNot Nothing AndAlso doc.Дополнения_к_документу.Count > 0 Then
                Dim builder = New Text.StringBuilder()
                builder.AppendLine(doc.Наименование)
                For Each addition In doc.Дополнения_к_документу
                    builder.AppendLine(String.Format("-{0}", addition.Наименование))
                Next
                attachment.DocumentName = builder.ToString
            Else
                attachment.DocumentName = doc.Наименование
            End If
            attachments.Add(attachment)
        Next
    End Sub

    ''' <summary>
    ''' The license data is reloaded before the check. Support counts as active through the whole of
    ''' its last day, because only the date parts are compared.
    ''' </summary>
    Public Function GetSupportIsActive() As Boolean Implements GARTARO.MassReport.Interfaces.IReportPreviewBridge.GetSupportIsActive
        WorkspaceState.InitializeLicense()
        Return WorkspaceState.MaxSupportDate.Date >= DateTime.Now.Date
    End Function

    Public Sub ShowInactiveSupportWarning(owner As IWin32Window) Implements GARTARO.MassReport.Interfaces.IReportPreviewBridge.ShowInactiveSupportWarning
        ' The dialog is not disposed after closing, and its result is ignored.
        Dim form = New SupportActivationForm()
        form.ShowDialog(owner)
    End Sub


    ''' <summary>
    ''' Opens the attachments dialog for a report and returns True only when the user confirms with
    ''' OK. This bridge is passed to the controller so the dialog can call back into it, and errors
    ''' are logged and rethrown.
    ''' </summary>
    Public Function OpenAttachedDocsForm(report As OBVEVO.Domain.MassReport.Report, owner As IWin32Window) As Boolean Implements GARTARO.MassReport.Interfaces.IReportPreviewBridge.OpenAttachedDocsForm
        Try
            Dim dao = New GARTARO.MassReport.Data.MassReportDAO(OBVEVO.Data.DB.g_Connection)
            ' Attachments live in the attachment subfolder of the same procedure folder that
            ' GetProcedureFolderPath resolves for reports.
            Dim folderPath = IO.Path.Combine(GetProcedureFolderPath(report.ManProcId), OBVEVO.Domain.FileStorage.AMAFileStorageExtension.GetFolderName(OBVEVO.Domain.FileStorage.AMAFileStorage.Attachment))
            Dim controller = New GARTARO.MassReport.Core.Controllers.AttachedDocsArbitrController(Me, dao, WorkspaceState.CurrentUser.Id, folderPath)
            Dim factory = New GARTARO.MassReport.Forms.FormAttachedDocsArbitrFactory(controller)
            Using form = factory.Create(report)
                Return form.ShowDialog(owner) = DialogResult.OK
            End Using
        Catch ex As Exception
            Log.Error("Произошла ошибка при открытии формы добавления приложений к отчету", ex)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the split settings the user entered, or Nothing for any result other than OK.
    ''' </summary>
    Public Function OpenSplitGenerationSettingsForm(reportCount As Integer, owner As IWin32Window) As OBVEVO.Domain.MassReport.Settings.SplitGenerationModel Implements GARTARO.MassReport.Interfaces.IReportPreviewBridge.OpenSplitGenerationSettingsForm
        Using form = New GARTARO.MassReport.Forms.Forms.FormSplitGenerationSettings(reportCount)
            If form.ShowDialog(owner) <> DialogResult.OK Then Return Nothing
            Return form.Model
        End Using
    End Function

    ''' <summary>
    ''' Generates the court petition document and converts it to PDF. It returns the PDF path, or an
    ''' empty string when the procedure or template is missing or the conversion reports failure.
    ''' Generation errors are logged and rethrown.
    ''' </summary>
    Public Function GeneratePetition(manProcId As Guid) As String Implements GARTARO.MassReport.Interfaces.IReportPreviewBridge.GeneratePetition
        Dim managerProcedure = Linq.Enumerable.FirstOrDefault(Of OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow)(OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure)
        Dim template = Linq.Enumerable.FirstOrDefault(Of OBVEVO.Data.DocumentDS.DocumentRow)(OBVEVO.Data.BO.DocumentBO.GetById(PetitionTemplateId).Document)
        Dim docPath = String.Empty

        If managerProcedure IsNot Nothing AndAlso template IsNot Nothing Then
            Try
                ' For procedure types other than the two matched in GetDictionaryId, the generator
                ' receives Guid.Empty as the dictionary id.
                Dim dictionaryId = GetDictionaryId(managerProcedure.procedure_id)
                ' The current user's id goes to the generator separately from the procedure's own
                ' manager id.
                Dim managerId = WorkspaceState.CurrentUser.Id
                Dim generator As OBVEVO.Reports.BaseGenerator = New OBVEVO.Reports.DocumentGenerator(PetitionTemplateId, manProcId, managerProcedure.manager_id, managerProcedure.procedure_id, managerProcedure.deptor_id, dictionaryId, managerId, False, False)
                generator.PrepareParameters(PetitionTemplateId)

                Dim deptor = Linq.Enumerable.FirstOrDefault(Of OBVEVO.Data.DeptorDS.DeptorRow)(OBVEVO.Data.BO.DeptorBO.GetByManprocId(manProcId, Nothing).Deptor)
                Dim proced = OBVEVO.Data.DBCommon.GetShortCurrentProcedureName(OBVEVO.Data.DBCommon.GetProcedureType(managerProcedure.procedure_id, Nothing))
                Dim middleInitial = String.Empty
                ' As in SetFileName, a blank middle name adds no initial. This code expects a
                ' debtor row to be found.
                If Not deptor.Ismiddle_nameNull AndAlso Not String.IsNullOrWhiteSpace(deptor.middle_name) Then
                    middleInitial = deptor.middle_name(0)
                End If
                Dim shortName = deptor.last_name & "_" & deptor.first_name(0) & middleInitial

                ' For example, procedure "РИ" and debtor "Иванов_ПС" give
                ' "Ходатайство_в_суд_о_приобщении_Отчета_РИ_Иванов_ПС_" followed by today's date
                ' as ddMMyyyy.
                Dim petitionFileName = String.Format("Ходатайство_в_суд_о_приобщении_Отчета_{0}_{1}_{2:ddMMyyyy}", proced, shortName, Now)

                Dim wordPath = OBVEVO.Reports.BO.GenerationBO.GenerateDocument2(template, generator, generator.Params, String.Empty, petitionFileName, Nothing)
                ' The PDF is written next to the generated Word file, with the same base name.
                Dim pdf = IO.Path.Combine(IO.Path.GetDirectoryName(wordPath), IO.Path.GetFileNameWithoutExtension(wordPath) & ".pdf")
                Dim res = OBVEVO.Reports.BO.ComBO.TryConvertDocToPdf(wordPath, pdf)
                If res Then
                    docPath = pdf
                End If
            Catch ex As Exception
                Log.Error("Произошла ошибка при генерации ходатайства в суд о приобщении отчета", ex)
                Throw
            End Try
        End If
        Return docPath
    End Function

    ''' <summary>
    ''' Открытие утилиты подписи документов
    ''' </summary>
    Public Sub OpenDocSignForm(documentPath As String) Implements GARTARO.MassReport.Interfaces.IReportPreviewBridge.OpenDocSignForm
        ' Starts the signing utility on the document and waits until it exits. Any error,
        ' including a missing installation path, is logged and rethrown.
        Try
            ' The utility's folder is read from the "InstallRoot" value under the machine-wide
            ' registry key.
            Dim tmp = Microsoft.Win32.Registry.GetValue(String.Format("HKEY_LOCAL_MACHINE\SOFTWARE\{0}\Утилита подписи документов ЭП\", "ООО_LORDATEC"), "InstallRoot", String.Empty).ToString()
            tmp = IO.Path.Combine(tmp, "DigitalSignatureManager.exe")
            ' The document path is wrapped in quotes so that spaces survive, and the utility
            ' receives the extra argument "true".
            Dim arguments = String.Format("""{0}"" true", documentPath)
            Using signProcess As Process = Process.Start(New ProcessStartInfo(tmp, arguments))
            signProcess.WaitForExit()
            ' An exit code of -1 sends statistics section 415 through SendStatisticToDatamart.
            If signProcess.ExitCode = -1 Then SendStatisticToDatamart(415)
            End Using
        Catch ex As Exception
            Log.Error("Произошла ошибки, при попытке открытия утилиты подписания документов Мой Арбитр", ex)
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Открытие формы пакетного сохранения
    ''' </summary>
    ''' <param name="owner">Ссылка на родительскую форму для рамещения по центру</param>
    Public Sub OpenPacketReportsForm(owner As IWin32Window) Implements GARTARO.MassReport.Interfaces.IReportPreviewBridge.OpenPacketReportsForm
        ' Opens the batch-save dialog. Unlike most dialogs here, errors are logged and not
        ' rethrown.
        Try
            Dim daoP = New GARTARO.MassReport.Data.PacketReportsDAO()
            Dim bridge = New ReportsBridge
            'В ProPlus появилось объединение отчётов по базам, поэтому Ид должен быть пустым
            Dim id = If(OBVEVO.Common.Common.g_IsProPlus, Guid.Empty, WorkspaceState.CurrentManagerId)
            Dim controller = New GARTARO.MassReport.Core.Controllers.PacketReportsController(daoP, bridge, id)

            Dim factory = New GARTARO.MassReport.Forms.PacketReportsFormFactory(controller)
            Using form = factory.Create
                form.ShowDialog(owner)
            End Using
        Catch ex As Exception
            Log.Error("Произошла ошибка при открытии формы пакетного сохранения отчетов", ex)
        End Try
    End Sub


    ''' <summary>
    ''' Открытие формы сохраненных отчётов в таблице Delivery. Файл - Отправка отчетов кредиторам по e-mail
    ''' </summary>
    ''' <param name="reports">Отчеты для отправки</param>
    ''' <param name="owner">Ссылка на родительскую форму для рамещения по центру</param>
    Public Sub OpenReportSentCreditorsForm(reports As List(Of OBVEVO.Domain.MassReport.Report), massReportController As GARTARO.MassReport.Interfaces.IMassReportController, owner As IWin32Window) Implements GARTARO.MassReport.Interfaces.IReportPreviewBridge.OpenReportSentCreditorsForm
        ' Opens the dialog that emails reports to creditors. After it closes, any sending errors
        ' it collected are shown in the progress window, and errors opening it are logged and
        ' rethrown.
        Try
            ' The name decliner reads declension data through the shared database connection.
            Dim decliner = GARTARO.NameDeclension.Core.DeclinerFactory.CreateForString(GARTARO.NameDeclension.Data.DeclensionDAOFactory.CreateForPerson(OBVEVO.Data.DB.g_Connection))
            Dim controller = New GARTARO.MassReport.Core.Controllers.ReportSentCreditorsController(reports, New ReportSentCreditorsBridge(), New GARTARO.MassReport.Data.ReportSentCreditorsDAO(OBVEVO.Data.DB.g_Connection), decliner)
            Using form = New GARTARO.MassReport.Forms.Forms.FormReportSentCreditors(controller)
                form.ShowDialog(owner)
                If String.IsNullOrEmpty(form.SendingErrors) Then
                    Return
                End If

                ' The progress window is reused to display the error list, with the bar shown and
                ' the owner form as parent.
                ProgressFormStart("Список ошибок при отправке отчетов АУ кредиторам по e-mail", form.SendingErrors, True, owner)
            End Using
        Catch ex As Exception
            Log.Error("Произошла ошибка при открытии формы отправки отчетов кредиторам через эл. почту", ex)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Отправляет статистику в Датамарт
    ''' </summary>
    ''' <param name="section">значение enum из DMStatisticSections</param>
    Public Sub SendStatisticToDatamart(section As Integer) Implements GARTARO.MassReport.Interfaces.IReportPreviewBridge.SendStatisticToDatamart
        ' Sends a statistics section given as an integer, which lets callers outside this assembly
        ' avoid the enum type.
        Dim parcedEnumValue As Interop.Datamart.DMStatisticSections
        ' The number is converted to text and parsed as the enum. Enum.TryParse accepts any
        ' numeric string within range, so a number that is not a named member still passes.
        If [Enum].TryParse(CStr(section), parcedEnumValue) Then
            Dim controller = DirectCast(OBVEVO.UIBase.AMABaseController.Instance, MainController)
            controller.DoSendStatisticToDatamart(parcedEnumValue, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Получение гуида по ИД процедуры
    ''' </summary>
    ''' <param name="procedureId">ИД процедуры</param>
    ''' <returns></returns>
    Private Function GetDictionaryId(procedureId As Guid) As Guid
        ' Returns the dictionary id for two procedure types: property realization maps to the
        ' citizen dictionary and the new competitive proceedings maps to the legal-entity one. Any
        ' other procedure gives Guid.Empty.
        Dim dictionaryId As Guid = Guid.Empty
        Select Case procedureId
            Case OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.PropertyRealization)
                'ИД для справочника по процедуре РИ:
                dictionaryId = CitizenDictionaryId
            Case OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)
                'ИД для справочника по процедуре РЮЛ:
                dictionaryId = LegalDictionaryId
        End Select
        Return dictionaryId
    End Function

    ''' <summary>
    ''' Открытие формы прогресс бара
    ''' </summary>
    ''' <param name="caption">Заголовок</param>
    ''' <param name="message">Сообщение для отображения</param>
    ''' <param name="showProgressBar">Признак отображения статус-бара при открытии</param>
    ''' <param name="owner">Ссылка на родительскую форму для размещения по центру</param>
    Public Sub ProgressFormStart(caption As String, message As String, Optional showProgressBar As Boolean = True, Optional owner As IWin32Window = Nothing) Implements GARTARO.MassReport.Interfaces.IReportPreviewBridge.ProgressFormStart
        ' These progress methods are thin wrappers over one shared progress window, so start,
        ' message, close and instance all act on the same window.
        OBVEVO.Common.CS.Progress.Start(owner, caption, message, showProgressBar, False)
    End Sub

    ''' <summary>
    ''' Закрытие формы прогресс бара
    ''' </summary>
    Public Sub ProgressFormClose() Implements GARTARO.MassReport.Interfaces.IReportPreviewBridge.ProgressFormClose
        ' Closes whatever shared progress window is currently open.
        OBVEVO.Common.CS.Progress.CloseP()
    End Sub

    ''' <summary>
    ''' Изменение сообщения прогресс бара
    ''' </summary>
    ''' <param name="message">Новое сообщение</param>
    Public Sub ProgressFormShowMessage(message As String) Implements GARTARO.MassReport.Interfaces.IReportPreviewBridge.ProgressFormShowMessage
        ' Replaces the text of the open progress window. The Prepare methods use it to report each
        ' step and each failure.
        OBVEVO.Common.CS.Progress.ShowMessage(message)
    End Sub

    ''' <summary>
    ''' Форма прогресс бара
    ''' </summary>
    ''' <returns>Нулл, если форма не открыта</returns>
    Public Function GetProgressForm() As IWin32Window Implements GARTARO.MassReport.Interfaces.IReportPreviewBridge.GetProgressForm
        ' Returns the shared instance, which the existing summary says is null when no window is
        ' open.
        Return OBVEVO.Common.CS.Progress.Instance
    End Function

    ''' <summary>
    ''' Создание файла word
    ''' </summary>
    ''' <param name="html">Текст отчета в html формате</param>
    ''' <param name="manProcId">Идентификатор менеджерской процедуры</param>
    Private Function CreateWordFile(html As String, manProcId As Guid) As String
        ' Converts report HTML into a Word file and returns its path, or an empty string when a
        ' folder cannot be created or any step throws. Work happens in a temp report folder named
        ' after the procedure id, and the procedure's report folder is only ensured to exist.
        Dim wordFilePath As String = String.Empty
        Try
            'Путь до папки AMTempFiles
            Dim tmpPath = IO.Path.Combine(IO.Path.GetTempPath(), OBVEVO.Domain.FileStorage.AMAFileStorageExtension.GetFolderName(OBVEVO.Domain.FileStorage.AMAFileStorage.Report))
            ' Each folder is created when missing and then checked again. When creation fails, an
            ' empty path is returned.
            If Not IO.Directory.Exists(tmpPath) Then
                IO.Directory.CreateDirectory(tmpPath)
            End If
            If Not IO.Directory.Exists(tmpPath) Then
                Return String.Empty
            End If

            'Путь до папки процедуры
            Dim procedureFolder = IO.Path.Combine(GetProcedureFolderPath(manProcId), OBVEVO.Domain.FileStorage.AMAFileStorageExtension.GetFolderName(OBVEVO.Domain.FileStorage.AMAFileStorage.Report))

            If Not IO.Directory.Exists(procedureFolder) Then
                IO.Directory.CreateDirectory(procedureFolder)
            End If
            If Not IO.Directory.Exists(procedureFolder) Then
                Return String.Empty
            End If

            'файл создается рядом с AMTempFiles, потом перемещается в procedureFolder!!
            'Имя файла word
            Dim fileNameWithoutExt = manProcId.ToString()

            'Удаляем имеющийся файл
            If IO.File.Exists(IO.Path.Combine(tmpPath, fileNameWithoutExt & ".doc")) Then
                ' A leftover temp document for the same procedure is removed so the converter does
                ' not meet a stale file.
                IO.File.Delete(IO.Path.Combine(tmpPath, fileNameWithoutExt & ".doc"))
            End If

            'Подготавливаем папку для промежуточных файлов
            Dim tmpFilesFolder = IO.Path.Combine(tmpPath, String.Format("{0}_files", fileNameWithoutExt))
            If Not IO.Directory.Exists(tmpFilesFolder) Then
                IO.Directory.CreateDirectory(tmpFilesFolder)
            End If

            'Подготавливаем изображения
            Dim imageSize As New Drawing.Size
            ' The signature image must be saved and sized before the tags are rewritten, because
            ' ReplaceImageTags uses imageSize for the shape dimensions.
            PrepareImages(html, tmpFilesFolder, manProcId, imageSize)

            'Закрываем теги
            'Также заменяем пути к изображениям на локальные
            html = ReplaceImageTags(html,
                             IO.Path.Combine(tmpPath, fileNameWithoutExt),
                             tmpFilesFolder,
                             imageSize,
                             False)
            'Добавляем namespace
            html = System.Text.RegularExpressions.Regex.Replace(html, "<html", "<html xmlns:v=""urn:schemas-microsoft-com:vml"" xmlns:o=""urn:schemas-microsoft-com:office:office""")

            ' The file-list and edit-data links are added once, before every "<style>" tag, and
            ' only when the HTML does not already link a file list.
            If Not html.Contains("filelist.xml") AndAlso html.Contains("<style>") Then
                Dim styleList = "<link rel=""file-list"" href=""" & tmpFilesFolder & "\filelist.xml"">"
                styleList = styleList & "<link rel=""edit-time-data"" href=""" & tmpFilesFolder & "\editdata.mso"">"
                styleList = styleList & "<!--[if !mso]><style>v\:* {behavior:url(#default#vml);}</style><![endif]-->"
                html = System.Text.RegularExpressions.Regex.Replace(html, "<style>", styleList & "<style>")
            End If

            'Путь до html файла
            Dim htmlFile = IO.Path.Combine(tmpPath, fileNameWithoutExt & ".html")
            'Сохраняем html файл
            Using buff As New IO.StreamWriter(htmlFile)
                ' The HTML is written to disk because the converter takes a file path rather than
                ' a string.
                buff.Write(html)
            End Using

            ' Conversion is serialized through the lock object supplied by the core, so one
            ' conversion runs at a time across every thread that shares that lock.
            SyncLock _lockObject

                ' The conversion time is recorded as a Word-generation subprocess for the timing
                ' statistics.
                Dim processId = OBVEVO.SharpUtils.Statistic.ProcessTimeHelper.Instance.StartSubprocess(OBVEVO.Domain.ProcessTimeHelper.ProcessType.WordGeneration)
                wordFilePath = OBVEVO.Reports.BO.ComBO.HtmlToWordTransitive(htmlFile, _lockObject, False, False)
                OBVEVO.SharpUtils.Statistic.ProcessTimeHelper.Instance.EndSubprocess(processId)
            End SyncLock

        Catch ex As Exception
            Log.ErrorFormat("Ошибка при переводе html в word: {0}", ex)
        End Try
        Return wordFilePath
    End Function

    ''' <summary>
    ''' Подготовка изображений к шаблону
    ''' </summary>
    ''' <param name="html">Текст отчета в html формате</param>
    ''' <param name="imagesFolder">Временная папка для хранения картинок</param>
    ''' <param name="manProcId">Идентификатор менеджерской процедуры</param>
    Private Sub PrepareImages(ByVal html As String,
                          ByVal imagesFolder As String,
                          manProcId As Guid,
                          Optional ByRef imageSize As Drawing.Size = Nothing)
        ' Saves the signature image used by the HTML into the images folder and returns its scaled
        ' display size through imageSize. Nothing is saved when the HTML has no signature
        ' placeholder or no image is cached, and errors are logged.
        Try
            ' Only the manager signature placeholder is handled, and the loop body is written for
            ' that single name.
            Dim imageNames As New List(Of String) From {"manager_sign.png"}
            'Максимальная ширина подписи
            Dim maxWidth As Integer = 110
            'Максимальная высота подписи
            Dim maxHeight As Integer = 110
            Dim image As Image = Nothing
            Dim imageStream As IO.MemoryStream = Nothing

            For Each imageName As String In imageNames
                ' The placeholder is an img tag whose data-src is exactly the image name in single
                ' quotes, closed with " />".
                Dim pattern As String = "<img data-src='" & imageName & "'(.*?) />"
                Dim imageRegex As New Text.RegularExpressions.Regex(pattern)
                If imageRegex.Match(html).Success Then
                    If imageName = "manager_sign.png" AndAlso imageSignCache.ContainsKey(manProcId) Then
                        imageStream = New IO.MemoryStream(imageSignCache(manProcId))
                        image = Image.FromStream(imageStream)
                    End If

                    'Сохраняем изображение
                    If Not IsNothing(image) Then
                        Dim imagePath As String = IO.Path.Combine(imagesFolder, imageName)

                        'Изменяем размер
                        If Not IsNothing(imageSize) Then
                            ' The returned size becomes the width and height that ReplaceImageTags
                            ' gives the shape.
                            imageSize = OBVEVO.Reports.GeneratorUtil.ProportionalScaleImage(image, maxWidth, maxHeight, 0)
                        End If
                        ' The file takes the placeholder's own name, so the shape tag built later
                        ' from that name finds it in the folder.
                        image.Save(imagePath, Drawing.Imaging.ImageFormat.Png)
                        image.Dispose()
                        image = Nothing
                        imageStream.Dispose()
                    End If
                End If
            Next
        Catch ex As Exception
            Log.ErrorFormat("Ошибка при сохранении изображений во временную папку: {0}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Закрытие тегов и добавление изображений
    ''' </summary>
    ''' <param name="html">Текст отчета в html формате</param>
    ''' <param name="newFileName">Новое имя файла</param>
    ''' <param name="imagesFolder">Временная папка для хранения картинок</param>
    ''' <param name="imageSize">Размер изображения</param>
    Private Function ReplaceImageTags(html As String,
                             newFileName As String, imagesFolder As String, imageSize As Drawing.Size, Optional removeTitle As Boolean = False) As String

        ' Line breaks are removed first so that ".*?" can reach across what were separate lines,
        ' because "." does not match a newline even with Multiline set.
        Dim result As String = RemoveLineBreaks(html)
        Try
            ' Replaces signature markup with VML shape tags that point at the saved image. Any
            ' error is logged, and the text processed so far is returned.
            Dim imageNames = New List(Of String) From {"manager_sign.png"}
            Dim num = 0
            For Each imageName In imageNames

                If imageName = "manager_sign.png" Then
                    ' The match runs from the container's opening tag to the first closing div
                    ' after it.
                    Dim containerRegex As New Text.RegularExpressions.Regex("(<div class=" & ChrW(34) & "manager-sign-img-container" & ChrW(34) & ")(.*?)(</div>)",
                                                          System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Multiline)
                    If containerRegex.IsMatch(result) Then
                        'заменяем на актуальную картинку
                        For Each match As Text.RegularExpressions.Match In containerRegex.Matches(result)
                            ' Each container gets a shape with its own running number, so the
                            ' shape ids within the document stay distinct.
                            Dim shapeTag = OBVEVO.Reports.GeneratorUtil.CreateShapeTagById(imageName, imageSize.Width, imageSize.Height, num, newFileName & "_files")
                            num += 1

                            ' The only caller passes False, so this title stripping does not run
                            ' in the current flow.
                            If removeTitle Then
                                Dim titlePattern As String = "o:title=" & ChrW(34) & "(.*?)" & ChrW(34)
                                Dim titleRegex As New Text.RegularExpressions.Regex(titlePattern)
                                shapeTag = titleRegex.Replace(shapeTag, String.Empty)
                            End If
                            ' String.Replace swaps every identical copy of the matched container
                            ' text at once.
                            result = result.Replace(match.Value, shapeTag)
                        Next
                    End If

                    Dim imagePattern As String = "<img data-src='" & imageName & "'(.*?) />"
                    Dim imageRegex As New Text.RegularExpressions.Regex(imagePattern)
                    ' The check runs on the original html, while the replacement below runs on the
                    ' already rewritten result.
                    If imageRegex.Match(html).Success Then
                        'последняя строка - подпись АУ
                        Dim signTag = "<br/>" & OBVEVO.Reports.GeneratorUtil.CreateShapeTagById(imageName, imageSize.Width, imageSize.Height, num, newFileName & "_files")
                        num += 1
                        If removeTitle Then
                            Dim titlePattern As String = "o:title=" & ChrW(34) & "(.*?)" & ChrW(34)
                            Dim titleRegex As New Text.RegularExpressions.Regex(titlePattern)
                            signTag = titleRegex.Replace(signTag, String.Empty)
                        End If
                        ' Every remaining placeholder receives the same tag, placed on a new line
                        ' and sharing one shape number.
                        result = System.Text.RegularExpressions.Regex.Replace(result, imagePattern, signTag)
                    End If
                End If
            Next
        Catch ex As Exception
            Log.ErrorFormat("Ошибка при замене тегов: {0}", ex)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Убираем переносы строк
    ''' </summary>
    ''' <param name="html">Текст отчета в html формате</param>
    Private Function RemoveLineBreaks(html As String) As String
        ' Only CRLF pairs are replaced with spaces. A lone line feed or carriage return stays, and
        ' leading and trailing whitespace is trimmed.
        Return html.Replace(vbCrLf, " ").Trim()
    End Function

    ''' <summary>
    ''' Вернем Гуиды менеджерской процедуры таблицы Ответство АУ отчета
    ''' </summary>
    ''' <returns></returns>
    Public Function GetGuidsWithRecordInReportTable(sentToAU As DateTime) As IEnumerable(Of Guid) Implements GARTARO.MassReport.Interfaces.IReportPreviewBridge.GetGuidsWithRecordInReportTable
        ' Returns the procedure ids that have a report record relative to the given send date,
        ' read through a new report DAO on the shared connection.
        Dim doc = New GARTARO.MassReport.Data.MassReportDAO(OBVEVO.Data.DB.g_Connection)
        Return doc.GetGuidsWithRecordInReportTable(sentToAU)
    End Function

    ''' <summary>
    ''' Открытие формы фоновых задач
    ''' </summary>
    Public Sub OpenFormBackgroundTasks(Optional owner As IWin32Window = Nothing) Implements GARTARO.MassReport.Interfaces.IReportPreviewBridge.OpenFormBackgroundTasks
        ' The background tasks window is owned by the main controller, and this only asks it to
        ' show the window.
        Dim controller = DirectCast(OBVEVO.UIBase.AMABaseController.Instance, MainController)
        controller.ShowBackgroundTasks(owner)
    End Sub

    ''' <summary>
    ''' Проверяем, есть ли фоновые задачи
    ''' </summary>
    Public Function HaveBackgroundTasks() As Boolean Implements GARTARO.MassReport.Interfaces.IReportPreviewBridge.HaveBackgroundTasks
        Dim res As Boolean
        ' A separate connection is opened from configuration and disposed after the query, instead
        ' of using the shared connection.
        Using connect As IDbConnection = GARTARO.DBHelpers.DbConnectionUtils.GetAndOpenConnectionByConfig()
            ' Only tasks that are executing or waiting count. Tasks in any other status are
            ' ignored.
            res = GARTARO.BackgroundTasks.DAO.BackgroundTasksDAO.HaveBackgroundTasks(connect, {OBVEVO.Domain.BackgroundTasks.TaskCurrentStatusType.Executing, OBVEVO.Domain.BackgroundTasks.TaskCurrentStatusType.Waiting})
        End Using
        Return res
    End Function
End Class
End Namespace
