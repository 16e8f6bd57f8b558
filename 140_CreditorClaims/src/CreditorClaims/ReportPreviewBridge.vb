' Bridges the mass-report preview to the host application: it shows dialogs and progress, gathers
' and validates report data for one manager procedure, turns the previewed HTML into a Word file
' in the procedure's report folder, and manages backups, read-only flags, attachments, petitions
' and statistics. PreparePersonal or PreparePersonalWithValidation must run first, because they
' set _sectionInfo and, through SavePreparedReportModel, fill the three caches keyed by manProcId.
' Later calls read those caches: SetFileName, GetProcedureFolderPath and the signature lookup.
' Generation runs GenerationWithConfirm, GenerateReport, ConvertHtmlToWord, then the signature
' save and tag replacement, the HTML write and conversion, and the final copy.
Imports GARTARO.MassReport.Data
Imports GARTARO.MassReport.Interfaces
Imports GARTARO.ReportPreviewPersonal.Controllers
Imports GARTARO.ReportPreviewPersonal.Forms.FormValidationReportInfo
Imports GARTARO.ReportPreviewPersonal.Models.ValidationReport
Imports GARTARO.ReportPreviewPersonal.Report
Imports GARTARO.ReportPreviewPersonal.Report.Helpers
Imports GARTARO.ReportPreviewPersonal.Report.Models
Imports Microsoft.Win32
Imports Newtonsoft.Json
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain
Imports OBVEVO.Domain.FileStorage
Imports OBVEVO.Domain.MassReport
Imports OBVEVO.Domain.MassReport.Settings
Imports OBVEVO.Reports
Imports OBVEVO.Reports.BO
Imports OBVEVO.SharpUtils
Imports System.Drawing.Imaging
Imports log4net
Imports OBVEVO.Common.CS
Imports System.Text
Imports System.Text.RegularExpressions

Namespace CreditorClaims
    ''' <summary>
    ''' Each cache only grows: an entry is added only when its key is absent, so the first value
    ''' stored for a manProcId stays for the life of the instance, even if a later preparation
    ''' computes a different one.
    ''' </summary>
    Public Class ReportPreviewBridge
        Implements IReportPreviewBridge

        ''' <summary>
        ''' Shown by GenerationWithConfirm as an OK/Cancel prompt when the print parameters ask for
        ''' confirmation; Cancel stops generation and makes the method return False.
        ''' </summary>
        Const ОтчетПометенОтправленный = "Данный отчет был помечен как отправленный. Продолжить и утвердить текущей датой?"
        Const НекоторыеОтчетыПометеныОтправленные = "Некоторые из выбранных отчетов были помечены как отправленные. Продолжить и утвердить их текущей датой?"
        Const ОтчетыПометеныОтправленные = "Данные отчеты были помечены как отправленные. Продолжить и утвердить текущей датой?"
        Const DefaultId = -1

        ''' <summary>
        ''' Used twice in GeneratePetition: as the id of the document record that must exist before
        ''' anything is generated, and as the document id given to the generator and its
        ''' PrepareParameters call.
        ''' </summary>
        Private InfoPocedureRISuspendJsonParam As Guid = Guid.Parse("0000299C-0000-0000-0000-000000000000")
        ''' <summary>
        ''' Template ids returned by GetTemplateIdByProcedureIdArbitr for the restructuring and
        ''' deceased-debtor procedure types; every other type gets Guid.Empty.
        ''' </summary>
        Private Document_ReportApproveRD As Guid = Guid.Parse("00000553-0000-0000-0000-000000000000")
        Private Document_ReportApproveUD As Guid = Guid.Parse("00000554-0000-0000-0000-000000000000")


        ''' <summary>
        ''' Procedure row of the most recently prepared report, replaced on every PreparePersonal or
        ''' PreparePersonalWithValidation call. While it is Nothing, GetManagerSign and
        ''' GetSectionSettings return an empty string. SavePreparedReportModel reads its manager_id,
        ''' so a row must be set before that call.
        ''' </summary>
        Private _sectionInfo As ManagerProcedureDS.ManagerProcedureRow

        ''' <summary>
        ''' Set from the bitmap argument of GenerationWithConfirm and handed unchanged to the
        ''' HTML-to-Word conversion; it keeps the last value between calls.
        ''' </summary>
        Private _viewModel As Object

        ''' <summary>
        ''' хэшмап для кеширования имен файлов отчетов
        ''' </summary>
        Private _reportNameCache As Dictionary(Of Guid, String) = New Dictionary(Of Guid, String)

        ''' <summary>
        ''' хэшмап для кеширования пути к папке процедуры
        ''' </summary>
        Private _folderProcedurePathCache As Dictionary(Of Guid, String) = New Dictionary(Of Guid, String)

        ''' <summary>
        ''' хэшмеп для кеширования изображения подписи менеджера
        ''' </summary>
        Private _signImageCacheData As Dictionary(Of Guid, Byte()) = New Dictionary(Of Guid, Byte())

        Private ReadOnly _log As ILog = LogManager.GetLogger(GetType(ReportPreviewBridge))

        ''' <summary>
        ''' Refuses to open a second preview: if any open form has exactly the preview caption, the
        ''' user is told and nothing is launched. The text match is exact, so a form with a
        ''' different caption does not block the launch.
        ''' </summary>
        Public Sub ShowPersonalPreviewReportAU(manProcId As Guid, needattachmententity As Guid, Optional owner As IWin32Window = Nothing) Implements IReportPreviewBridge.ShowPersonalPreviewReportAU
            Dim isOpen As Boolean = False
            For Each form As Form In Application.OpenForms
                If form.Text = "Просмотр предварительного отчёта" Then
                    isOpen = True
                End If
            Next
            If isOpen Then
                OBVEVO.Common.Alert.Info(owner, "Окно отчета уже октрыто")
                Return
            End If
            ReportPreviewLauncher.PreviewMassReport(manProcId, needattachmententity, owner, True)
        End Sub

        Public Function AlertYesNo(message As String, owner As IWin32Window) As Boolean Implements IReportPreviewBridge.AlertYesNo
            Return OBVEVO.Common.Alert.YesNo(owner, message)
        End Function

        Public Sub ShowMessage(message As String, owner As IWin32Window) Implements IReportPreviewBridge.ShowMessage
            OBVEVO.Common.Alert.Info(owner, message)
        End Sub

        ''' <summary>
        ''' Loads the manager of the current section row and returns the signature image bytes as
        ''' Base64. It returns an empty string when no section is prepared, when the image column is
        ''' null, or when the conversion throws; the error is logged, not raised.
        ''' </summary>
        Public Function GetManagerSign() As String Implements IReportPreviewBridge.GetManagerSign
            Dim ManagerSign As String = String.Empty
            'Вытягиваем подпись АУ
            If _sectionInfo IsNot Nothing Then
                ' Takes the first row of the manager table loaded by the section's manager_id.
                Dim manager = ManagerBO.GetById(_sectionInfo.manager_id).Manager(0)
                If Not manager.Issign_imageNull Then
                    Try
                        ManagerSign = Convert.ToBase64String(manager.sign_image)
                    Catch ex As Exception
                        _log.ErrorFormat("Ошибка при получении подписи АУ: {0}", ex)
                    End Try
                End If
            End If
            Return ManagerSign
        End Function

        Public Function GetSectionSettings() As String Implements IReportPreviewBridge.GetSectionSettings
            Dim sectionSettings As String = String.Empty

            If _sectionInfo IsNot Nothing Then
                ' A null settings column becomes an empty string, so callers never get Nothing
                ' from this method.
                sectionSettings = If(_sectionInfo.Ismanager_report_personal_settingsNull, String.Empty, _sectionInfo.manager_report_personal_settings)
            End If

            Return sectionSettings
        End Function

        ''' <summary>
        ''' Serializes to JSON the settings derived from whatever _sectionInfo currently holds, so
        ''' the result depends on which report was prepared last.
        ''' </summary>
        Public Function GetReportPreviewOptions() As String Implements IReportPreviewBridge.GetReportPreviewOptions
            Dim settings = ManagerReportSettingHelper.GetManagerReportSettings(_sectionInfo)
            Return JsonConvert.SerializeObject(settings)
        End Function

        ''' <summary>
        ''' Copies the mass report into a GenerationReport, loads its procedure row into
        ''' _sectionInfo, builds the report data as of now, and attaches the data and an attachments
        ''' JSON. If no procedure row is found, the copy is returned with its original
        ''' AttachmentsJson and no ReportModel. If building fails, the error is logged and shown on
        ''' the progress form, and the partly filled copy is still returned.
        ''' </summary>
        Public Function PreparePersonal(report As OBVEVO.Domain.MassReport.Report) As GenerationReport Implements IReportPreviewBridge.PreparePersonal
            Dim reportGen = ToGenerationReport(report)
            _sectionInfo = ManagerProcedureBO.GetByManProcId(report.ManProcId).ManagerProcedure.FirstOrDefault
            If _sectionInfo IsNot Nothing Then
                Dim lockObject As New Object()
                Try
                    Dim info As Информация_для_отчета_АУ
                    Dim attachments As List(Of Attachment)
                    SyncLock lockObject
                        info = ManagerReportData.PreparePersonal(_sectionInfo, DateTime.Now)
                    End SyncLock
                    attachments = New List(Of Attachment)
                    ' The attachment list is rebuilt from the freshly prepared data and replaces
                    ' the AttachmentsJson that ToGenerationReport copied from the source report.
                    AttachedDocsArbitrToAttachment(info.Приложения_к_отчету.ToList(), attachments)
                    reportGen.AttachmentsJson = JsonConvert.SerializeObject(attachments)

                    ' Fills the report-name, signature and folder caches that GenerateReport,
                    ' SetFileName and the signature save read later.
                    SavePreparedReportModel(report.ManProcId, info)

                    reportGen.ReportModel = info
                Catch ex As Exception
                    _log.Error(String.Format("Произошла ошибка при сборе данных по отчету {0} ({1})", report.DebtorName, report.ProcedureShortName), ex)
                    ProgressFormShowMessage(String.Format("Произошла ошибка при сборе данных по отчету {0} ({1})", report.DebtorName, report.ProcedureShortName))
                End Try
            End If
            Return reportGen
        End Function

        ''' <summary>
        ''' Подготавливаем отчет на формирование с валидацией
        ''' </summary>
        ''' <param name="massReportAction"> Отчет из масс отчетов </param>
        ''' <param name="owner"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function PreparePersonalWithValidation(massReportAction As MassReportAction, Optional owner As IWin32Window = Nothing) As GenerationReport Implements IReportPreviewBridge.PreparePersonalWithValidation
            ' The validation dialog is shown without the cancel-saving button and without the
            ' remember-choice box.
            Dim validationSetting As New FormValidationReportInfoSetting()
            validationSetting.HideBtnCancelReportSavingProcess = True
            validationSetting.HideRememberChoice = True

            ' Declared without a value, so it holds the enum's default until a remembered choice
            ' is copied into it after the dialog.
            Dim validationResult As ValidationReportAction
            ' Only the first report in the action's list is prepared and returned; the rest of
            ' ReportList is not touched here.
            Dim report = massReportAction.ReportList.FirstOrDefault()
            Dim reportGen = ToGenerationReport(report)
            _sectionInfo = ManagerProcedureBO.GetByManProcId(report.ManProcId).ManagerProcedure.FirstOrDefault
            If _sectionInfo IsNot Nothing Then
                If validationResult = ValidationReportAction.DontSavingReport Then
                    ProgressFormShowMessage($"Пропускаем подготовку данных по процедуре {report.DebtorName}, {report.ProcedureShortName}")
                    Return Nothing
                End If

                ProgressFormShowMessage($"Подготовка данных по процедуре {report.DebtorName}, {report.ProcedureShortName}.")

                Dim info As Информация_для_отчета_АУ
                ' Unlike PreparePersonal, this overload is given the manProcId rather than the
                ' section row, and it is not wrapped in a Try, so its exceptions reach the caller.
                info = ManagerReportData.PreparePersonal(report.ManProcId, DateTime.Now)
                SavePreparedReportModel(report.ManProcId, info)

                ProgressFormShowMessage("Закончили подготавливать данные по процедуре.")

                If (validationResult = ValidationReportAction.None) Then
                    ProgressFormShowMessage("Проверка данных для отчёта.")
                    ' The procedure row is read again by index before the report settings are
                    ' computed for validation.
                    _sectionInfo = ManagerProcedureBO.GetByManProcId(report.ManProcId).ManagerProcedure(0)
                    Dim reportOptions = ManagerReportSettingHelper.GetManagerReportSettings(_sectionInfo)
                    Dim model = ValidationReportController.GetValidationReportModel(info, reportOptions)
                    ' The dialog opens only when validation leaves unverified data; otherwise the
                    ' prepared data is accepted without asking.
                    If model.UnverifiedData.Any() Then
                        ' owner is cast straight to Form, so it must be a Form here; Invoke runs
                        ' the dialog on the thread that owns that form's handle and returns the
                        ' edited model.
                        Dim ownerForm = CType(owner, Form)
                        model = CType(ownerForm.Invoke(Function() ValidationReportController.OpenFormValidationReportInfo(model, validationSetting, owner)),
                                      ValidationReportModel)
                        If model.RememberСhoice Then
                            validationResult = model.ValidationReportAction
                        End If

                        ' Both cancel and don't-save return Nothing, so the caller cannot tell
                        ' them apart by the result; only cancel writes a progress message.
                        If model.ValidationReportAction = ValidationReportAction.CancelReportSavingProcess Then
                            ProgressFormShowMessage("Отмена генерации отчёта.")
                            Return Nothing
                        ElseIf model.ValidationReportAction = ValidationReportAction.DontSavingReport Then
                            Return Nothing
                        End If
                    End If
                    ProgressFormShowMessage("Закончили проверку данных для отчёта.")
                End If

                ' ReportModel is attached only when validation found nothing or the user went on
                ' with saving.
                reportGen.ReportModel = info
            End If
            Return reportGen
        End Function

        ''' <summary>
        ''' Picks the type code from whichever procedure section the data holds (РД, then УД, else
        ''' РИ) and builds the cached file name as year_quarterкв_debtor_type. Example: debtor
        ''' "Ivanov Petr", a УД section and a quarter part of 1 give "&lt;year&gt;_2кв_Ivanov_P_УД".
        ''' It then caches the signature and the folder path for the same manProcId.
        ''' </summary>
        Private Sub SavePreparedReportModel(manProcId As Guid, info As Информация_для_отчета_АУ)
            Dim reportType As String
            If info.Сведения_о_процедуре.Процедура_РД IsNot Nothing Then
                reportType = "РД"
            ElseIf info.Сведения_о_процедуре.Процедура_УД IsNot Nothing Then
                reportType = "УД"
            Else
                reportType = "РИ"
            End If
            ' The quarter number shown in the name is the helper's value plus one.
            Dim quartr As Integer = QuarterHelper.GetQuarterPart(DateTime.Now) + 1
            ' The third word's initial is added only when there are exactly three words. For
            ' example, "Ab Cd Ef" gives "Ab_CE".
            Dim nameSplit() As String = info.Должник.Наименование.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            Dim deptName As String = nameSplit(0) & If(nameSplit.Length > 1, "_" & nameSplit(1).ElementAt(0), "") & If(nameSplit.Length = 3, nameSplit(2).ElementAt(0), "")
            Dim nameReport As String = $"{ DateTime.Now.Year }_{String.Concat(quartr.ToString, "кв")}_{deptName}_{reportType}"
            If Not _reportNameCache.ContainsKey(manProcId) Then
                _reportNameCache.Add(manProcId, nameReport)
            End If

            ' Uses the manager of _sectionInfo, so the caller must have set that row for the same
            ' procedure.
            FillSignImageCacheData(manProcId, _sectionInfo.manager_id)

            ' The folder path is looked up on every call, but only the first path per manProcId is
            ' kept in the cache.
            Dim pocedurePath = FileStorageBO.GetProcedureFolderPath(manProcId)
            If Not _folderProcedurePathCache.ContainsKey(manProcId) Then
                _folderProcedurePathCache.Add(manProcId, pocedurePath)
            End If
        End Sub

        ''' <summary>
        ''' Private, but reachable through the interface it implements. It caches the raw signature
        ''' bytes only when the manager row exists and has a non-null image, and never replaces an
        ''' existing entry.
        ''' </summary>
        Private Sub FillSignImageCacheData(manProcId As Guid, manId As Guid) Implements IReportPreviewBridge.FillSignImageCacheData
            Dim manager = ManagerBO.GetById(manId).Manager.FirstOrDefault
            If manager IsNot Nothing AndAlso Not manager.Issign_imageNull Then
                If Not _signImageCacheData.ContainsKey(manProcId) Then
                    _signImageCacheData.Add(manProcId, manager.sign_image)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Field-by-field copy of the mass report; ReportModel is not set here, and AttachmentsJson
        ''' keeps the source value until a preparation method replaces it.
        ''' </summary>
        Private Function ToGenerationReport(report As OBVEVO.Domain.MassReport.Report) As GenerationReport
            Return New GenerationReport() With {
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
        End Function

        ''' <summary>
        ''' Stores the bitmap for the converter, then either asks for confirmation (when
        ''' params.NeedToConfirm is set) or generates at once. Cancel returns False without touching
        ''' files; otherwise the result is whatever GenerateReport returns.
        ''' </summary>
        Public Function GenerationWithConfirm(params As PrintParams, bitmap As Object) As Boolean Implements IReportPreviewBridge.GenerationWithConfirm
            _viewModel = bitmap
            Dim needConfirm As Boolean = False
            Dim generate = True
            If params.NeedToConfirm Then
                needConfirm = True
            End If

            If needConfirm Then
                Dim messageDef As String = ОтчетПометенОтправленный
                Dim answer = OBVEVO.Common.Alert.OkCancelInfo(Nothing, messageDef)
                If answer = True Then
                    generate = GenerateReport(params)
                Else
                    generate = False
                End If
            Else
                generate = GenerateReport(params)
            End If
            Return generate
        End Function

        Private Function GenerateReport(params As PrintParams) As Boolean
            Dim generatedFilepath = String.Empty
            ' The log label is the cached report name when one exists, otherwise the manProcId
            ' text, so logging works even before any preparation.
            Dim reportName As String = If(_reportNameCache IsNot Nothing AndAlso _reportNameCache.ContainsKey(params.ManProcId),
                                          _reportNameCache(params.ManProcId),
                                          params.ManProcId.ToString)
            Try
                _log.Info($"Начали генерировать отчет - {reportName}")
                ' If the conversion fails, it returns an empty path. The copy then throws and
                ' lands in the catch below. Errors never leave this method; it then returns
                ' False, and so does GenerationWithConfirm.
                generatedFilepath = ConvertHtmlToWord(params.Template, params.ManProcId)
                ' The target is <procedure folder>\<report subfolder>\<SetFileName result>.doc, so
                ' the saved file takes the cached name when preparation ran, and otherwise a name
                ' built from the debtor record.
                Dim pathTosave = IO.Path.Combine(GetProcedureFolderPath(params.ManProcId), AMAFileStorage.Report.GetFolderName)
                pathTosave = IO.Path.Combine(pathTosave, $"{SetFileName(params.ManProcId)}.doc")
                ' The old report is deleted only when the new file exists, so an empty path from a
                ' failed conversion leaves the previous report on disk.
                If IO.File.Exists(pathTosave) AndAlso IO.File.Exists(generatedFilepath) Then
                    IO.File.Delete(pathTosave)
                End If
                IO.File.Copy(generatedFilepath, pathTosave, True)
                _log.Info($"Закончили генерировать отчет - {reportName}")
                Return True
            Catch ex As Exception
                _log.Error($"Произошла ошибка при генерации отчета - {reportName}", ex)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Returns the cached name when present. Otherwise it builds one from the debtor record:
        ''' last name, underscore, first initial, then the middle initial with no separator, plus
        ''' the procedure's short code. Example: Ivanov, Petr, Sergeevich with code РИ and quarter
        ''' part 1 give "&lt;year&gt;_2кв_Ivanov_PS_РИ". A name built this way is not cached.
        ''' </summary>
        Public Function SetFileName(manProcId As Guid) As String Implements IReportPreviewBridge.SetFileName
            If _reportNameCache IsNot Nothing AndAlso _reportNameCache.ContainsKey(manProcId) Then
                'Если имя файла отчета есть в кэше, то берем его из кэша
                Return _reportNameCache(manProcId)
            End If

            '11776 формируем имя отчета
            Dim procedure As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure(0)
            ' This path takes the debtor's separate name fields and the procedure's short name,
            ' while SavePreparedReportModel splits the full debtor name, so the two can produce
            ' different names for the same procedure.
            Dim deptor As DeptorDS.DeptorRow = DeptorBO.GetByManprocId(manProcId, Nothing).Deptor(0)
            Dim procCode As String = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(procedure.procedure_id, Nothing))
            Dim deptName As String = deptor.last_name & "_" & deptor.first_name(0) & If(deptor.Ismiddle_nameNull, String.Empty, CStr(deptor.middle_name(0)))
            Dim quartr As Integer = QuarterHelper.GetQuarterPart(DateTime.Now) + 1
            Dim nameReport As String = $"{DateTime.Now.Year}_{String.Concat(quartr.ToString, "кв")}_{deptName}_{procCode}"

            Return nameReport
        End Function

        ''' <summary>
        ''' Создание бэкап файла
        ''' </summary>
        ''' <param name="report"> Отчет в массовых отчетах Domain.MassReport.Report </param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function CreateBackup(report As OBVEVO.Domain.MassReport.Report) As Boolean Implements IReportPreviewBridge.CreateBackup
            ' Renames the current report file to a timestamped backup in the same folder and
            ' returns True only when the move succeeds. If the file is missing, it returns False
            ' and resets the passed report's status to Prepared.
            Dim pathReportFolder = IO.Path.Combine(GetProcedureFolderPath(report.ManProcId), AMAFileStorage.Report.GetFolderName)
            Dim pathReport = IO.Path.Combine(pathReportFolder, $"{report.FileName}.doc")
            Dim backupDone As Boolean = False

            If IO.File.Exists(pathReport) Then
                Try
                    ' Clears every attribute first, including the ReadOnly flag that
                    ' ChangeDocumentEditability may have set.
                    IO.File.SetAttributes(pathReport, IO.FileAttributes.Normal)
                    Dim dateTimeNow As Date = DateTime.Now
                    ' Example: FileName "R" becomes "R.bak_<yyyyMMdd>_<HHmmss>.doc"; the seconds
                    ' in the stamp keep two backups made a minute apart distinct.
                    Dim newFileName As String = $"{IO.Path.Combine(pathReportFolder, report.FileName)}.bak_{dateTimeNow:yyyyMMdd}_{dateTimeNow:HHmmss}.doc"

                    IO.File.Move(pathReport, newFileName)
                    backupDone = True
                Catch ex As IO.IOException
                    ' Only IOException is caught and shown as the file-open-in-Word message with
                    ' the main form as owner; other exception types reach the caller.
                    OBVEVO.Common.Alert.Info(CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).AMAState.MainForm, "Действие не может быть выполнено, так как отчет открыт в Word. Закройте файл с отчетом и повторите попытку.")
                    backupDone = False
                End Try
            Else
                'сброс статуса отчета из-за того, что его файла нет
                report.Status = ReportStatus.Prepared
            End If

            Return backupDone
        End Function

        ''' <summary>
        ''' Makes the saved report read-only or normal; SetAttributes replaces the whole attribute
        ''' set, so any other flags are cleared. A missing file is a no-op, and errors are logged,
        ''' not raised.
        ''' </summary>
        Public Sub ChangeDocumentEditability(report As OBVEVO.Domain.MassReport.Report, editable As Boolean) Implements IReportPreviewBridge.ChangeDocumentEditability
            Dim pathReport = IO.Path.Combine(IO.Path.Combine(GetProcedureFolderPath(report.ManProcId), AMAFileStorage.Report.GetFolderName), $"{report.FileName}.doc")
            Try
                If IO.File.Exists(pathReport) Then
                    If editable Then
                        IO.File.SetAttributes(pathReport, IO.FileAttributes.Normal)
                    Else
                        IO.File.SetAttributes(pathReport, IO.FileAttributes.ReadOnly)
                    End If
                End If
            Catch ex As Exception
                _log.Error("Произошла ошибка при смене атрибутов отчета", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Reads the cache but never fills it; only SavePreparedReportModel does, so uncached ids
        ''' hit the file storage on every call.
        ''' </summary>
        Public Function GetProcedureFolderPath(manProcId As Guid) As String Implements IReportPreviewBridge.GetProcedureFolderPath
            'Если путь доступен в кэше то берем его оттуда
            If _folderProcedurePathCache.ContainsKey(manProcId) Then
                Return _folderProcedurePathCache(manProcId)
            Else
                Return FileStorageBO.GetProcedureFolderPath(manProcId)
            End If
        End Function

        ''' <summary>
        ''' Sends one statistics section for each of the four handled statuses; any other status
        ''' sends nothing.
        ''' </summary>
        Public Sub SendStatusChangeStatistic(status As ReportStatus) Implements IReportPreviewBridge.SendStatusChangeStatistic
            Dim controller = CType(OBVEVO.UIBase.AMABaseController.Instance, MainController)
            Select Case status
                Case ReportStatus.Checked
                    controller.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.ПометилиОтчетАУОтредактированным, Nothing)
                Case ReportStatus.ConfirmedForSending
                    controller.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.ПометилиОтчетАУКОтправке, Nothing)
                Case ReportStatus.Send
                    controller.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.ПометилиОтчетАУОтправленным, Nothing)
                Case ReportStatus.Rejected
                    controller.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.ПометилиОтчетАУОтклоненным, Nothing)
            End Select
        End Sub

        ''' <summary>
        ''' Collects attached documents as of now, through the procedure row when one exists and
        ''' through the id otherwise, and converts them to Attachment items.
        ''' </summary>
        Public Function GetAttachmentsForNewReport(manProcId As Guid) As List(Of Attachment) Implements IReportPreviewBridge.GetAttachmentsForNewReport
            Dim result As List(Of Attachment) = New List(Of Attachment)
            'получаем данные по менеджерской процедуре
            Dim procedure As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure.FirstOrDefault
            Dim docs As List(Of ПриложенныйДокумент)
            If procedure IsNot Nothing Then
                docs = ManagerReportData.AttachedDocsCollect(procedure, DateTime.Now).ToList()
            Else
                docs = ManagerReportData.AttachedDocsCollect(manProcId, DateTime.Now)
            End If
            AttachedDocsArbitrToAttachment(docs, result)
            Return result
        End Function


        ''' <summary>
        ''' Appends one Attachment per document, keeping its sequence number; the passed list is
        ''' added to, not replaced. With additions, the name is built line by line: document "A"
        ''' with additions "B" and "C" gives "A", "-B", "-C", each followed by a line break,
        ''' including the last.
        ''' </summary>
        Private Sub AttachedDocsArbitrToAttachment(userAttachments As List(Of ПриложенныйДокумент), ByRef result As List(Of Attachment))
            For Each userAttach In userAttachments
                Dim attachment As New Attachment()
                attachment.NumberInList = userAttach.Номер_по_порядку
                If userAttach.Дополнения_к_документу IsNot Nothing AndAlso userAttach.Дополнения_к_документу.Count > 0 Then
                    Dim newStringBuilderDocumentName As StringBuilder = New StringBuilder()
                    newStringBuilderDocumentName.AppendLine(userAttach.Наименование)
                    For Each additionalDocumentInfo In userAttach.Дополнения_к_документу
                        newStringBuilderDocumentName.AppendLine($"-{additionalDocumentInfo.Наименование}")
                    Next
                    attachment.DocumentName = newStringBuilderDocumentName.ToString()
                Else
                    attachment.DocumentName = userAttach.Наименование
                End If
                result.Add(attachment)
            Next
        End Sub

        ''' <summary>
        ''' The license is reinitialized on every call, and only the date parts are compared, so
        ''' support that ends today still counts as active.
        ''' </summary>
        Public Function GetSupportIsActive() As Boolean Implements IReportPreviewBridge.GetSupportIsActive
            WorkspaceState.InitializeLicense()
            Return WorkspaceState.MaxSupportDate.Date >= Date.Now.Date
        End Function

        Public Sub ShowInactiveSupportWarning(owner As IWin32Window) Implements IReportPreviewBridge.ShowInactiveSupportWarning
            Dim frmInactiveSupportWarning As SupportActivationForm = New SupportActivationForm()
            frmInactiveSupportWarning.ShowDialog(owner)
        End Sub

        ''' <summary>
        ''' Builds the attachment controller with this bridge, a DAO on the shared connection, the
        ''' current user and the procedure's attachment folder. It returns True only when the dialog
        ''' closes with OK; errors are logged and rethrown.
        ''' </summary>
        Public Function OpenAttachedDocsForm(report As OBVEVO.Domain.MassReport.Report, owner As IWin32Window) As Boolean Implements IReportPreviewBridge.OpenAttachedDocsForm
            Try
                Dim dao As New MassReportDAO(OBVEVO.Data.DB.g_Connection)
                Dim pathAttachmentFolder = String.Empty
                pathAttachmentFolder = IO.Path.Combine(GetProcedureFolderPath(report.ManProcId), AMAFileStorage.Attachment.GetFolderName)
                Dim controller As New GARTARO.MassReport.Core.Controllers.AttachedDocsArbitrController(Me, dao, WorkspaceState.CurrentUser.Id, pathAttachmentFolder)
                Using form As GARTARO.MassReport.Forms.Forms.FormAttachedDocsArbitr = CType((New GARTARO.MassReport.Forms.FormAttachedDocsArbitrFactory(controller)).Create(report), GARTARO.MassReport.Forms.Forms.FormAttachedDocsArbitr)
                    Return form.ShowDialog(owner) = DialogResult.OK
                End Using
            Catch ex As Exception
                _log.Error("Произошла ошибка при открытии формы добавления приложений к отчету", ex)
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' Returns the form's model only when the user confirms with OK; closing any other way
        ''' gives Nothing.
        ''' </summary>
        Public Function OpenSplitGenerationSettingsForm(fullCount As Integer, owner As IWin32Window) As SplitGenerationModel Implements IReportPreviewBridge.OpenSplitGenerationSettingsForm
            Using form As New GARTARO.MassReport.Forms.Forms.FormSplitGenerationSettings(fullCount)
                If form.ShowDialog(owner) <> DialogResult.OK Then
                    Return Nothing
                End If
                Return form.Model
            End Using
        End Function


        ''' <summary>
        ''' Needs both the procedure row and the petition document record; otherwise it returns an
        ''' empty string without generating. It builds the generator with the template chosen by
        ''' procedure type, generates the document under a petition file name, and converts it to
        ''' PDF beside it. It returns the PDF path only when conversion reports success; generation
        ''' errors are logged and rethrown.
        ''' </summary>
        Public Function GeneratePetition(manProcId As Guid) As String Implements IReportPreviewBridge.GeneratePetition
            'Получаем данные процедуры менеджера, чтобы знать тип процедуры для подстановки нужного шаблона
            Dim procedure As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure.FirstOrDefault()
            Dim document As DocumentDS.DocumentRow = DocumentBO.GetById(InfoPocedureRISuspendJsonParam).Document.FirstOrDefault()
            Dim resultFilePath As String = String.Empty

            If (procedure IsNot Nothing AndAlso document IsNot Nothing) Then
                Try
                    Dim temlId As Guid = GetTemplateIdByProcedureIdArbitr(procedure.procedure_id)
                    Dim docGenerator As BaseGenerator = New DocumentGenerator(InfoPocedureRISuspendJsonParam, manProcId, procedure.manager_id, procedure.procedure_id, procedure.deptor_id, temlId, WorkspaceState.CurrentUser.Id, False, False)
                    docGenerator.PrepareParameters(InfoPocedureRISuspendJsonParam)

                    Dim deptor = DeptorBO.GetByManprocId(manProcId, Nothing).Deptor.FirstOrDefault
                    Dim procCode As String = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(procedure.procedure_id, Nothing))
                    Dim deptName As String = deptor.last_name & "_" & deptor.first_name(0) & If(deptor.Ismiddle_nameNull, String.Empty, CStr(deptor.middle_name(0)))
                    ' Example: code РД and debtor part "Ivanov_PS" give
                    ' "Ходатайство_в_суд_о_приобщении_Отчета_РД_Ivanov_PS_<ddMMyyyy>".
                    Dim reportfileName As String = $"Ходатайство_в_суд_о_приобщении_Отчета_{procCode}_{deptName}_{Now():ddMMyyyy}"

                    Dim resultFiles As String = GenerationBO.GenerateDocument2(document, docGenerator, docGenerator.Params, "", reportfileName)
                    ' The PDF goes in the same folder with the same base name: "dir\a.doc" maps to
                    ' "dir\a.pdf".
                    Dim pdfFile As String = IO.Path.Combine(IO.Path.GetDirectoryName(resultFiles), $"{IO.Path.GetFileNameWithoutExtension(resultFiles)}.pdf")
                    If OBVEVO.Reports.BO.ComBO.TryConvertDocToPdf(resultFiles, pdfFile) Then
                        resultFilePath = pdfFile
                    End If
                Catch ex As Exception
                    _log.Error("Произошла ошибка при генерации ходатайства в суд о приобщении отчета", ex)
                    Throw
                End Try
            End If

            Return resultFilePath
        End Function

        ''' <summary>
        ''' Finds the signing tool's install folder in a local-machine registry value, starts its
        ''' executable with the setting in quotes plus "true", and blocks until the tool exits. The
        ''' quotes keep a setting with spaces as one argument.
        ''' </summary>
        Public Sub OpenDocSignForm(eEfrsbSetting As String) Implements IReportPreviewBridge.OpenDocSignForm
            Try
                Dim path As String = Registry.GetValue($"HKEY_LOCAL_MACHINE\SOFTWARE\ООО_LORDATEC\Утилита подписи документов ЭП\", "InstallRoot", String.Empty).ToString()
                path = IO.Path.Combine(path, "DigitalSignatureManager.exe")
                Dim arguments As String = $"""{eEfrsbSetting}"" true"
                Dim par As ProcessStartInfo = New ProcessStartInfo(path, arguments)
                Using pr As System.Diagnostics.Process = Process.Start(par)
                    pr.WaitForExit()
                    ' В случае падения утилиты возвращает -1 (в С++ 0xFFFFFFFF).
                    ' Проверяем и отправляем статистику.
                    If (pr.ExitCode = -1) Then
                        ' Passed as an integer; SendStatisticToDatamart parses it back into the
                        ' enum before sending.
                        SendStatisticToDatamart(CInt(Interop.Datamart.DMStatisticSections.ПадениеУтилитыПодписи))
                    End If
                End Using
            Catch ex As Exception
                _log.Error("Произошла ошибки, при попытке открытия утилиты подписания документов Мой Арбитр", ex)
                Throw
            End Try
        End Sub

        Public Sub OpenPacketReportsForm(owner As IWin32Window) Implements IReportPreviewBridge.OpenPacketReportsForm
            Try
                Dim packetReportsDao As New PacketReportsDAO()
                Dim bridge As New PacketReportsBridge()
                ' In enterprise mode the forms use Guid.Empty as the organization unit; otherwise
                ' they use the current manager's id.
                Dim orgUnitId As Guid =
                        If(OBVEVO.Common.Common.g_IsEnterprise,
                           Guid.Empty,
                           WorkspaceState.CurrentManagerId)

                Dim controller As New GARTARO.MassReport.Core.Controllers.PacketReportsController(packetReportsDao, bridge, orgUnitId)
                Using form As GARTARO.MassReport.Forms.Forms.FormPacketReports = CType((New GARTARO.MassReport.Forms.PacketReportsFormFactory(controller)).Create(), GARTARO.MassReport.Forms.Forms.FormPacketReports)
                    form.ShowDialog(owner)
                End Using
            Catch ex As Exception
                ' Errors opening or running the packet form are logged and not passed on.
                _log.Error("Произошла ошибка при открытии формы пакетного сохранения отчетов", ex)
            End Try
        End Sub

        ''' <summary>
        ''' The integer is turned into text and parsed with Enum.TryParse; a numeric string parses
        ''' even when the number is not a defined member, so any integer value is forwarded.
        ''' </summary>
        Public Sub SendStatisticToDatamart(statusId As Integer) Implements IReportPreviewBridge.SendStatisticToDatamart
            Dim dmss As Interop.Datamart.DMStatisticSections
            If [Enum].TryParse(CStr(statusId), dmss) Then
                Dim controller = CType(OBVEVO.UIBase.AMABaseController.Instance, MainController)
                controller.DoSendStatisticToDatamart(dmss, Nothing)
            End If
        End Sub

        ''' <summary>
        ''' Select Case compares the Guid with the id of each procedure type; a type other than
        ''' restructuring or deceased debtor yields Guid.Empty.
        ''' </summary>
        Private Function GetTemplateIdByProcedureIdArbitr(procedureId As Guid) As Guid
            Dim result As Guid = Guid.Empty
            Select Case procedureId
                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)
                    result = Document_ReportApproveRD
                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor)
                    result = Document_ReportApproveUD
            End Select
            Return result
        End Function

        ''' <summary>
        ''' Запуск окна прогресса
        ''' </summary>
        ''' <param name="message"></param>
        ''' <param name="formText"></param>
        ''' <param name="owner"></param>
        ''' <remarks></remarks>
        Public Sub ProgressFormStart(message As String, formText As String, Optional isProgressBar As Boolean = True, Optional owner As IWin32Window = Nothing) Implements IReportPreviewBridge.ProgressFormStart
            ' All progress methods work on the shared Progress window, so only one progress
            ' display exists at a time; owner may be Nothing.
            Progress.Start(owner, message, formText, isProgressBar, False)
        End Sub

        Public Sub ProgressFormClose() Implements IReportPreviewBridge.ProgressFormClose
            Progress.CloseP()
        End Sub

        ''' <summary>
        ''' Used by the preparation methods to write step-by-step status lines into the open
        ''' progress window.
        ''' </summary>
        Public Sub ProgressFormShowMessage(messageText As String) Implements IReportPreviewBridge.ProgressFormShowMessage
            Progress.ShowMessage(messageText)
        End Sub

        ''' <summary>
        ''' Exposes the shared progress window so callers can use it as the owner of dialogs they
        ''' open.
        ''' </summary>
        Public Function GetProgressForm() As IWin32Window Implements IReportPreviewBridge.GetProgressForm
            Return Progress.Instance
        End Function

        ''' <summary>
        ''' Конвертация HTML в Word
        ''' </summary>
        ''' <param name="html"></param>
        ''' <param name="manProcId"></param>
        ''' <returns>путь до word</returns>
        ''' <remarks></remarks>
        Private Function ConvertHtmlToWord(html As String, manProcId As Guid) As String

            ' Converts the preview HTML into a Word file and returns its path, or an empty string
            ' when a folder cannot be made or any step throws (the error is logged). The work
            ' files live in a temp folder named after the report subfolder and are keyed by
            ' manProcId: <id>.html, <id>.doc and <id>_files.
            Dim resultPath As String = String.Empty
            ' Starts as an empty Size and is filled by reference when the signature is saved; with
            ' no cached signature the shapes get zero width and height.
            Dim size As Size ' размер подписи и печати
            Try
                'Подготовка к конвертированию
                Dim cachePreviewFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), AMAFileStorage.Report.GetFolderName)
                ' The folder is checked again after creation, and the method returns early if it
                ' still does not exist.
                If Not IO.Directory.Exists(cachePreviewFolder) Then
                    IO.Directory.CreateDirectory(cachePreviewFolder)
                End If
                If Not IO.Directory.Exists(cachePreviewFolder) Then
                    Return String.Empty
                End If


                ' The procedure's report folder is made here as well, because GenerateReport later
                ' copies the result into it.
                Dim generatedFilePath = IO.Path.Combine(GetProcedureFolderPath(manProcId), AMAFileStorage.Report.GetFolderName)
                If Not IO.Directory.Exists(generatedFilePath) Then
                    IO.Directory.CreateDirectory(generatedFilePath)
                End If
                If Not IO.Directory.Exists(generatedFilePath) Then
                    Return String.Empty
                End If

                ' Because names come from the manProcId, a repeat conversion for the same
                ' procedure reuses and overwrites the same temp files; the stale .doc is removed
                ' first.
                Dim calculateGroupTitle As String = manProcId.ToString()
                If IO.File.Exists(IO.Path.Combine(cachePreviewFolder, $"{calculateGroupTitle}.doc")) Then
                    IO.File.Delete(IO.Path.Combine(cachePreviewFolder, $"{calculateGroupTitle}.doc"))
                End If

                'Директория для сохранения временной html
                Dim htmlFlDir As String = IO.Path.Combine(cachePreviewFolder, $"{calculateGroupTitle}_files")
                ' The _files folder holds the signature PNG that the inserted shapes point to.
                If Not IO.Directory.Exists(htmlFlDir) Then
                    IO.Directory.CreateDirectory(htmlFlDir)
                End If

                ' Сохраняем подпись менеджера во временную папку (29353)
                SaveManagerSignInTempFolder(html, htmlFlDir, manProcId, size)
                ' Меняем тег изображения в html на ссылку до подписи в другую папку

                html = ReplaceImageTagInHtml(html, IO.Path.Combine(cachePreviewFolder, $"{calculateGroupTitle}"), htmlFlDir, size)

                ' Adds the VML and Office namespaces to every "<html" occurrence so the v: and o:
                ' markup in the inserted shapes is read by Word.
                html = Regex.Replace(html, "<html", $"<html xmlns:v=""urn:schemas-microsoft-com:vml"" xmlns:o=""urn:schemas-microsoft-com:office:office""")
                ' The file-list and edit-data links are added only when the HTML does not mention
                ' filelist.xml yet and has a plain "<style>" tag; they are inserted before every
                ' such tag. The doubled braces produce literal braces in the VML style rule.
                If Not html.Contains("filelist.xml") AndAlso html.Contains("<style>") Then
                    Dim xmlConfig As String = $"<link rel=""file-list"" href=""{htmlFlDir}\filelist.xml"">"
                    xmlConfig &= $"<link rel=""edit-time-data"" href=""{htmlFlDir}\editdata.mso"">"
                    xmlConfig &= $"<!--[if !mso]><style>v\:* {{behavior:url(#default#vml);}}</style><![endif]-->"
                    html = Regex.Replace(html, "<style>", $"{xmlConfig}<style>")
                End If

                'Сохранение полученного html
                Dim htmlPath As String = IO.Path.Combine(cachePreviewFolder, $"{calculateGroupTitle}.html")
                ' A failure while writing is ignored, and the conversion below still runs on
                ' htmlPath.
                Dim sw As New IO.StreamWriter(htmlPath)
                Try
                    sw.Write(html)
                    sw.Dispose()
                Catch ex As Exception
                End Try

                ' В результат возвращаем путь к сконвертированному файлу
                resultPath = ComBO.HtmlToWordTransitive(htmlPath, _viewModel, False, False)
            Catch ex As Exception
                ' Any failure leaves resultPath as its last value, so the caller gets either the
                ' converter's path or an empty string.
                _log.ErrorFormat("Ошибка при переводе html в word: {0}", ex)
            End Try

            Return resultPath
        End Function

        ''' <summary>
        ''' saves manager sign image and stamp image to html folder
        ''' </summary>
        Private Sub SaveManagerSignInTempFolder(strHtml As String, cal_group_title As String, manProcId As Guid, Optional ByRef size As Size = Nothing)
            ' Saves the cached signature as manager_sign.png in the given folder (the caller
            ' passes the _files folder) and reports its scaled size. Nothing is saved when the
            ' HTML lacks the marker or no signature bytes are cached for the manProcId. Errors are
            ' logged, not raised.
            Try
                ' создаем список изображений которые нужно сохранить
                Dim imagesFilesList As New List(Of String) From {"manager_sign.png"}

                Dim width = 110
                Dim height = 110
                Dim image As Image = Nothing
                Dim signStream As IO.MemoryStream = Nothing

                For Each img In imagesFilesList
                    ' The marker must be written exactly as <img data-src='…' … /> with single
                    ' quotes and a space before "/>"; the name is not escaped, so its dot matches
                    ' any character.
                    Dim pattern As String = "<img data-src='" & img & "'(.*?) />"
                    Dim regex As New Regex(pattern)
                    If regex.Match(strHtml).Success Then

                        ' Only the signature entry has a data source: the bytes cached for this
                        ' manProcId.
                        If img = "manager_sign.png" AndAlso _signImageCacheData.ContainsKey(manProcId) Then
                            signStream = New IO.MemoryStream(_signImageCacheData.Item(manProcId))
                            image = Drawing.Image.FromStream(signStream)
                        End If

                        If Not IsNothing(image) Then
                            Try
                                Dim path As String = IO.Path.Combine(cal_group_title, img)
                                ' Size is a structure, so IsNothing is never true here and the
                                ' scaled size, fitting within 110×110, is always written back when
                                ' an image exists.
                                If Not IsNothing(size) Then
                                    size = GeneratorUtil.ProportionalScaleImage(image, width, height)
                                End If
                                image.Save(path, ImageFormat.Png)
                            Finally
                                ' The image and its stream are released even if saving fails, and
                                ' both are reset so the next loop item starts clean.
                                image.Dispose()
                                image = Nothing
                                signStream?.Dispose()
                                signStream = Nothing
                            End Try
                        End If
                    End If
                Next
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при сохранении изображений во временную папку: {0}", ex)
            End Try
        End Sub

        ''' <summary>
        ''' replace image tag with div tag
        ''' </summary>
        Private Function ReplaceImageTagInHtml(strHtml As String, cal_group_title As String, flIdbyType As String, size As Size, Optional ByVal isWordIntegration As Boolean = False) As String

            ' Newlines are flattened first because the patterns below use '.' without Singleline,
            ' which does not cross a line break.
            Dim resultHtml = RemoveSpacesFromStartEndOfHtml(strHtml)

            Try
                Dim imagesFilesList As New List(Of String) From {"manager_sign.png"}

                ' Counts inserted shapes so each one gets its own index when the shape tag is
                ' built.
                Dim n As Integer = 0
                For Each img In imagesFilesList
                    If img = "manager_sign.png" Then

                        'Замена тега, если подпись уже в тексте
                        Dim divPattern As New Regex("(<div class=""manager-sign-img-container"")(.*?)(</div>)", RegexOptions.IgnoreCase Or RegexOptions.Multiline)

                        ' Each existing signature container, matched non-greedily up to the first
                        ' closing div, is swapped for a VML shape pointing into
                        ' "<cal_group_title>_files", where the signature PNG was saved.
                        If divPattern.IsMatch(resultHtml) Then
                            Dim matchCollection As MatchCollection = divPattern.Matches(resultHtml)
                            For Each match As Match In matchCollection
                                Dim vmlPattern As New Regex("(?<=(<div\sclass=)(.*?)(left:\s))(.*?)(?=;)", RegexOptions.IgnoreCase Or RegexOptions.Multiline)
                                Dim container As String = GeneratorUtil.CreateShapeTagById(img, size.Width, size.Height, n, cal_group_title & "_files")
                                n += 1
                                If isWordIntegration Then
                                    Dim regex As New Regex("o:title=""(.*?)""")
                                    container = regex.Replace(container, String.Empty)
                                End If
                                ' String.Replace swaps every identical copy of the matched text,
                                ' so identical containers all get the shape built on the first
                                ' pass.
                                resultHtml = resultHtml.Replace(match.Value, container)
                            Next
                        End If

                        'Замена тега, если подпись на новой строке
                        Dim brPattern As String = "<img data-src='" & img & "'(.*?) />"
                        ' Uses the same marker pattern as the signature save, so a shape is
                        ' inserted only where an image was written for that marker.
                        Dim regexBr As New Regex(brPattern)
                        ' The test runs on the original HTML, but the replacement runs on the
                        ' edited text; every matching marker gets the same "<br/>" plus shape,
                        ' with a single index.
                        If regexBr.Match(strHtml).Success Then
                            Dim container As String = "<br/>" & GeneratorUtil.CreateShapeTagById(img, size.Width, size.Height, n, cal_group_title & "_files")
                            n += 1
                            If isWordIntegration Then
                                Dim regex As New Regex("o:title=""(.*?)""")
                                container = regex.Replace(container, String.Empty)
                            End If
                            ' The shared Regex.Replace is used here because regexBr's name would
                            ' clash with the local regex variable inside the If block.
                            resultHtml = Regex.Replace(resultHtml, brPattern, container)
                        End If
                    End If
                Next

            Catch ex As Exception
                _log.ErrorFormat("Ошибка при замене тегов: {0}", ex)
            End Try

            Return resultHtml
        End Function

        Private Function RemoveSpacesFromStartEndOfHtml(html As String) As String
            ' Only CR+LF pairs become spaces; a lone LF or CR stays. Example: "a" CRLF "b "
            ' becomes "a b".
            Return html.Replace(ControlChars.NewLine, " ").Trim()
        End Function

    End Class
End Namespace
