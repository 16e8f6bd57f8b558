Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports GARTARO.Data.CS.AttachedFile
Imports GARTARO.Data.CS.CustomMessageBox.Controller
Imports GARTARO.Data.CS.CustomMessageBox.Forms
Imports GARTARO.Data.CS.FA.Controllers
Imports GARTARO.Data.CS.FA.Forms
Imports GARTARO.Data.CS.RegulationContacts.BO
Imports GARTARO.DBHelpers
Imports GARTARO.MassReport.Core
Imports GARTARO.MassReport.Forms
Imports GARTARO.MassReport.Interfaces
Imports GARTARO.ReportPreviewPersonal.Controllers
Imports GARTARO.ReportPreviewPersonal.Models
Imports GARTARO.ReportPreviewPersonal.Report
Imports GARTARO.ReportPreviewPersonal.Report.Controllers
Imports GARTARO.ReportPreviewPersonal.Report.Forms
Imports GARTARO.ReportPreviewPersonal.Report.Helpers
Imports GARTARO.ReportPreviewPersonal.Report.Models
Imports App.Analytics.Requests
Imports [Assembly].Views
Imports Exchange
Imports Interop.Datamart
Imports Interop.Instruction
Imports log4net
Imports Newtonsoft.Json
Imports OBVEVO.Analytics
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports WinAPIWrapper = OBVEVO.Common.CS.WinAPIWrapper
Imports OBVEVO.Common.CS.Providers
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.Declension
Imports OBVEVO.Domain.FA
Imports OBVEVO.Domain.FileStorage
Imports OBVEVO.Domain.ManagerReportPreview.RestructuringPlan
Imports OBVEVO.RecipientsSerialization
Imports OBVEVO.Reports
Imports OBVEVO.Reports.BO
Imports OBVEVO.UIBase
Imports OBVEVO.UIBase.Lookup
Imports OBVEVO.UIBase.Lookup.StandartLookup
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Interfaces
Imports OBVEVO.WebForms.Interfaces.ManagerReportPreview
Imports OBVEVO.WebForms.Model

Namespace ManagerProcedureForms
    <System.Runtime.InteropServices.ComVisible(True)>
    Partial Public Class ManagerReportPreviewForm
        Inherits Form
        Implements IManagerReportPreviewExternal
        Implements IGenerateReportInPDFExternal
        Implements IPreviewDataExternal

#Region "Fields и Properties"

        ''' <summary>
        ''' Url страницы Preview-отчета
        ''' </summary>
        Private Const PreviewHtmlName As String = "managerReportPreviewPersonal.index.html"

        ''' <summary>
        ''' Set by PrintWordReport, PrintPdfReport and EditReportDocument from their optional
        ''' argument. Only EditReportDocument passes it on, to the document generator.
        ''' </summary>
        Private _reportPath As String = Nothing
        ''' <summary>
        ''' Built for this procedure in the constructor. GetContentModel and GetSearchOptions read
        ''' recipient and search-settings JSON from it for the page.
        ''' </summary>
        Private ReadOnly _recipientsBuilder As RecipientsBuilder
        ''' <summary>
        ''' Created with this form as its owner. AddMailOut uses it to write the
        ''' outgoing-correspondence records for the recipients the page selected.
        ''' </summary>
        Private ReadOnly _mailOutCreator As MailOutCreator
        ''' <summary>
        ''' The procedure id that keys nearly every lookup, edit dialog, file path and statistic in
        ''' the form. It is fixed for the form's lifetime.
        ''' </summary>
        Private ReadOnly _manProcId As Guid
        ''' <summary>
        ''' Not ReadOnly because RecreateDataBuffer replaces it before each edit command. Every
        ''' section getter passes the current instance to DataReportRenderController together with
        ''' _reportDate.
        ''' </summary>
        Private _dataBuffer As ManagerReportPreviewDataBuffer
        Private ReadOnly _parentDocId As Guid
        ''' <summary>
        ''' Copied from PrintPdfReport's argument. An empty value makes the PDF go into the "Отчеты"
        ''' subfolder of the procedure's file-storage folder instead.
        ''' </summary>
        Private _pdfSavePath As String = String.Empty
        ''' <summary>
        ''' When True, PrintPdfReport opens the destination folder in the shell before it opens the
        ''' PDF itself.
        ''' </summary>
        Private _openFolderAfterCreate As Boolean = False
        ''' <summary>
        ''' Built from the global connection, an analytics link setting and the current license id.
        ''' GetKO looks up a contact by e-mail through it.
        ''' </summary>
        Private ReadOnly _regulationContacts As RegulationContactsBO
        ''' <summary>
        ''' Handles report records, report file paths, attached-document and signing dialogs, and
        ''' report actions. Every report-status and report-action call from the page is delegated
        ''' here.
        ''' </summary>
        Private ReadOnly _MReportController As IMassReportController
        Private _openMassReportVisibility As Boolean
        ''' <summary>
        ''' Holds the inverse of the constructor's showMassReport flag. GetOpenMassReportVisibility
        ''' returns it unchanged.
        ''' </summary>
        Private _IsNotWorkWithUs As Boolean
        Private ReadOnly _log As ILog = LogManager.GetLogger(GetType(ManagerReportPreviewForm))
        ''' <summary>
        ''' One source for the form's whole lifetime. Every RunFunc task is created with its token,
        ''' and FormClosing cancels it, so tasks that have not started yet are skipped.
        ''' </summary>
        Private ReadOnly _cancellationTokenSource As CancellationTokenSource = New CancellationTokenSource()

        ''' <summary>
        ''' Здесь кодируем команду, которую нужно выполнить после закрытия основной формы
        ''' </summary>
        Public _requestedSection As String = String.Empty

        ''' <summary>
        ''' Report date passed to every section renderer and to the collectors in DoWork. It starts
        ''' at construction time and changes through the date dialog, which receives the field
        ''' ByRef.
        ''' </summary>
        Public _reportDate As Date = Date.Now

        ''' <summary>
        ''' Отдельное выполнение команд в фоне
        ''' </summary>
        Private _backgroundWorker As BackgroundWorker

        ''' <summary>
        ''' Set by the print methods. Only EditReportDocument hands it on, to the document
        ''' generator.
        ''' </summary>
        Private _saveToDefault As Boolean = False

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Designer initialization only. The public constructor chains here first, so the browser
        ''' control exists before it is configured.
        ''' </summary>
        Private Sub New()
            InitializeComponent()
        End Sub

        ''' <summary>
        ''' Builds the per-procedure helpers and the contacts lookup. It then makes the form the
        ''' script object of the browser control, so the page loaded later in Load can call back
        ''' into it.
        ''' </summary>
        Public Sub New(manProcId As Guid, parentDocId As Guid, massReportController As MassReportController, showMassReport As Boolean)
            ' Must run before anything touches wbManagerReportPreview, because that control is
            ' created inside InitializeComponent.
            Me.New()

            ' Принудительное указание контроллера, тем самым для массовой и штучной подготовки контроллер один и тот же
            _MReportController = massReportController
            _recipientsBuilder = New RecipientsBuilder(manProcId)
            _mailOutCreator = New MailOutCreator(Me, manProcId)
            _manProcId = manProcId
            _dataBuffer = New ManagerReportPreviewDataBuffer(manProcId)
            _parentDocId = parentDocId
            _IsNotWorkWithUs = Not showMassReport
            ' The license id from the current license is needed by the regulation-contacts lookup
            ' constructed next.
            Dim license_id As String = LicenseManager2.CurrentLicense.license_id
            _regulationContacts = New RegulationContactsBO(DB.g_Connection, OBVEVO.Common.Settings.Instance.ALinkAnalytics, license_id)
            ' Registers the form as the object the page script calls. Navigation happens only in
            ' the Load handler, so this is in place before the page's scripts run.
            wbManagerReportPreview.ObjectForScriptng = Me
        End Sub

#End Region

        ''' <summary>
        ''' Interface member the personal preview does not serve: any call throws
        ''' NotSupportedException.
        ''' </summary>
        Public Function GetViewContent(Optional dateReportText As String = "") As String Implements IManagerReportPreviewExternal.GetViewContent
            Throw New NotSupportedException()
        End Function

#Region "Настройки отчета"

        ''' <summary>
        ''' Настраиваем видимость секций, отображаемой в Preview-отчете
        ''' </summary>
        Public Function GetReportPreviewOptions() As String Implements IManagerReportPreviewExternal.GetReportPreviewOptions
            ' Reads the procedure row (the first row, so the procedure must exist). It then
            ' returns, as JSON, the section visibility settings the helper derives from that row.
            Return JsonConvert.SerializeObject(ManagerReportSettingHelper.GetManagerReportSettings(ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)))
        End Function

        ''' <summary>
        ''' Достаем is_expanded из manager_report_personal_settings
        ''' </summary>
        Public Function GetSectionsSettings() As String Implements IManagerReportPreviewExternal.GetSectionsSettings
            ' Returns the stored settings string exactly as saved, without parsing it. The page
            ' gets an empty string when the column is null.
            Dim mpr = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)
            If Not mpr.Ismanager_report_personal_settingsNull Then
                Return mpr.manager_report_personal_settings
            End If
            Return String.Empty
        End Function

        ''' <summary>
        ''' Сохраняем is_expanded из manager_report_personal_settings в БД
        ''' </summary>
        Public Sub SaveSectionsSettingsInDB(settings As String) Implements IManagerReportPreviewExternal.SaveSectionsSettingsInDB
            ' On PostgreSQL a dedicated connection is opened for this save and disposed in
            ' Finally. Otherwise the shared global connection is used and left open.
            Dim PgCon As IDbConnection = Nothing
            Try
                If DbConnectionUtils.IsDbPg Then
                    PgCon = DbConnectionUtils.GetAndOpenConnectionByConfig
                Else
                    PgCon = DB.g_Connection
                End If
                Dim dsMp As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(_manProcId, PgCon)
                ' Only the settings column is changed on the loaded dataset before it is written
                ' back with Update. The page triggers this through its saveSectionsSettingsInDB
                ' script, which FormClosing invokes.
                dsMp.ManagerProcedure(0).manager_report_personal_settings = settings
                ManagerProcedureBO.Update(dsMp, Nothing)
            Finally
                ' Disposes only the connection opened above for PostgreSQL, never the shared
                ' global connection.
                If DbConnectionUtils.IsDbPg AndAlso Not PgCon Is Nothing Then
                    PgCon.Dispose()
                End If
            End Try
        End Sub

#End Region

        Public Function GetFoldersForReportDocs() As String Implements IManagerReportPreviewExternal.GetFoldersForReportDocs
            ' Resolves the procedure's current attached-files folder and creates it when absent,
            ' so the page receives a folder that exists on disk.
            Dim pathToCurrentFile = AttachedFileHelper.GetCurrentFilesPath(_manProcId, False)
            If Not Directory.Exists(pathToCurrentFile) Then
                Directory.CreateDirectory(pathToCurrentFile)
            End If

            If Not String.IsNullOrEmpty(pathToCurrentFile) Then
                Return pathToCurrentFile
            End If
            Return String.Empty
        End Function

        Public Function GetPathForArbitr(arbitrFolderName As String) As String Implements IManagerReportPreviewExternal.GetPathForArbitr
            ' The controller combines this procedure with the folder name the page passes to build
            ' the full report path.
            Return _MReportController.GetReportFullPath(_manProcId, arbitrFolderName)
        End Function

        Public Function GetOpenMassReportVisibility() As Boolean Implements IManagerReportPreviewExternal.GetOpenMassReportVisibility
            ' Returns True when the form was constructed with showMassReport = False, because the
            ' field stores the negated flag.
            Return _IsNotWorkWithUs
        End Function

        Public Function AlertYesNo(text As String) As String Implements IManagerReportPreviewExternal.AlertYesNo
            ' Runs through RunFunc, so the page gets a task id immediately. The user's answer,
            ' serialized as JSON, arrives later through window.externalObj.success with that id.
            Return RunFunc(Function() ToJson(_MReportController.AlertYesNo(Me, text)))
        End Function

        ''' <summary>
        ''' Получение текущего статуса отчета
        ''' </summary>
        Public Function GetReportStatus() As String Implements IManagerReportPreviewExternal.GetReportStatus
            ' Synchronous, unlike RunFunc-based calls. It fetches this procedure's mass-report
            ' record from the controller and returns it as JSON.
            Dim report = _MReportController.GetByManProcId(_manProcId)
            Dim JSeString = JsonConvert.SerializeObject(report)
            Return JsonConvert.SerializeObject(report)
        End Function

        Public Function IsAMALite() As String Implements IManagerReportPreviewExternal.IsAMALite
            ' Returns the global lite flag as the JSON literal true or false.
            Return JsonConvert.SerializeObject(OBVEVO.Common.Common.g_IsLite)
        End Function

        ''' <summary>
        ''' Дата окончания поддержки
        ''' </summary>
        Public Function GetSupportActive() As String Implements IManagerReportPreviewExternal.GetSupportActive
            ' The license is re-initialized first so MaxSupportDate reflects the current license.
            ' Only the date parts are compared, so support that ends today still counts as active.
            WorkspaceState.InitializeLicense()
            Return JsonConvert.SerializeObject(WorkspaceState.MaxSupportDate.Date >= Date.Now.Date)
        End Function

        ''' <summary>
        ''' Показывает предупреждение о неактивной поддержке
        ''' </summary>
        Public Function ShowShowInactiveSupportWarning() As String Implements IManagerReportPreviewExternal.ShowShowInactiveSupportWarning
            ' RunAction moves the call off the caller's thread. Invoke brings the dialog back onto
            ' the form's UI thread. The page receives only a task id and an empty success result,
            ' not the dialog outcome.
            Return RunAction(
                Sub()
                    Invoke(
                        Sub()
                            Using supportForm As New SupportActivationForm()
                                supportForm.ShowDialog(Me)
                            End Using
                        End Sub)
                End Sub)
        End Function

        ''' <summary>
        ''' Обновление даты утверждения отчета
        ''' </summary>
        Public Sub UpdateReportApproveDate(reportJson As String) Implements IManagerReportPreviewExternal.UpdateReportApproveDate
            ' The report comes from the page as JSON and is stamped with the current local time as
            ' its approve date. It is saved as a one-element list, and then the form is refreshed.
            Dim currReport As OBVEVO.Domain.MassReport.Report = JsonConvert.DeserializeObject(Of OBVEVO.Domain.MassReport.Report)(reportJson)
            currReport.ApproveDate = Date.Now

            _MReportController.UpdateReports(New List(Of OBVEVO.Domain.MassReport.Report) From {currReport})
            Refresh()
        End Sub

        Public Sub CatchReportAction(action As String) Implements IManagerReportPreviewExternal.CatchReportAction
            ' The action JSON is deserialized to a MassReportAction and handed to the controller
            ' with Nothing as the second argument, followed by Refresh.
            Dim reportAction As OBVEVO.Domain.MassReport.MassReportAction = JsonConvert.DeserializeObject(Of OBVEVO.Domain.MassReport.MassReportAction)(action)
            _MReportController.CatchAction(reportAction, Nothing)
            Refresh()
        End Sub

        ''' <summary>
        ''' Вызов справки с действиями на форме отчета
        ''' </summary>
        Public Sub OpenInstruction(auType As String) Implements IManagerReportPreviewExternal.OpenInstruction
            Dim url As String

            ' The comparison lower-cases the argument, so any casing of the restructuring phrase
            ' selects the restructuring-plan help page. Null, empty or any other value opens the
            ' general actions help.
            If Not String.IsNullOrEmpty(auType) AndAlso auType.ToLower = "реструктуризация долгов" Then
                url = InstructionUrlHelper.GetUrl(InstructionUrlIds.ПЛАН_РЕСТРУКТУРИЗАЦИИ)
            Else
                url = InstructionUrlHelper.GetUrl(InstructionUrlIds.ДЕЙСТВИЯ_ЗАДАЧА_1)
            End If
            ' Opening goes through OpenSite, which falls back to launching iexplore.exe when the
            ' shell call throws.
            OpenSite(url)
        End Sub

        Public Function OpenAttachedDocsArbitrForm(reportJson As String) As String Implements IManagerReportPreviewExternal.OpenAttachedDocsArbitrForm
            ' The background function blocks on Invoke until the dialog closes, so isSaved is set
            ' before it is serialized. The page receives the JSON boolean through the success
            ' callback.
            Return RunFunc(
                Function()
                    Dim isSaved As Boolean
                    Invoke(
                        Sub()
                            Dim report = JsonConvert.DeserializeObject(Of OBVEVO.Domain.MassReport.Report)(reportJson)
                            isSaved = _MReportController.OpenAttachedDocsForm(report, Me)
                        End Sub)
                    Return ToJson(isSaved)
                End Function)
        End Function

        Public Function OpenReportSentCreditorsForm(reportJson As String) As String Implements IManagerReportPreviewExternal.OpenReportSentCreditorsForm
            ' The sent-to-creditors dialog is owned by Owner, the form that opened the preview,
            ' not by the preview itself. The report is wrapped as a one-element list.
            Return RunAction(
                Sub()
                    Invoke(
                        Sub()
                            Dim report = JsonConvert.DeserializeObject(Of OBVEVO.Domain.MassReport.Report)(reportJson)
                            _MReportController.OpenReportSentCreditorsForm(New List(Of OBVEVO.Domain.MassReport.Report) From {report}, Owner)
                        End Sub)
                End Sub)
        End Function

#Region "Методы которые вызываются по кнопкам в нижней панели"

        ''' <summary>
        ''' Progress is shown before the controller prepares documents. On failure the progress
        ''' window is closed and a warning shown, and the exception is rethrown so the task faults
        ''' and the page receives a fail callback.
        ''' </summary>
        Public Function PrepareDocumentsForMyArbitr() As String Implements IManagerReportPreviewExternal.PrepareDocumentsForMyArbitr
            Return RunAction(
                Sub()
                    Try
                        StartProgress(Me, "Отчет арбитражного управляющего", "Готовим документы для отправки на Мой Арбитр...")
                        _MReportController.PrepareDocumentsForMyArbitr(_manProcId)
                    Catch ex As Exception
                        CloseProgress()
                        Alert.Warning(Me, ex.Message)
                        Throw ex
                    End Try
                End Sub)
        End Function

        ''' <summary>
        ''' The progress window is closed in Finally whether signing succeeds or fails. A rethrown
        ''' exception faults the task, which makes OnCommandCompleted log it and call the page's
        ''' fail handler.
        ''' </summary>
        Public Function OpenDocSignForm() As String Implements IManagerReportPreviewExternal.OpenDocSignForm
            Return RunAction(
                Sub()
                    Try
                        ShowProgressMessage("Подписываем документы...")
                        _MReportController.OpenDocSignForm(_manProcId)
                    Catch ex As Exception
                        Throw ex
                    Finally
                        CloseProgress()
                    End Try
                End Sub)
        End Function

#End Region

        ''' <summary>
        ''' Tries the shell first. If that throws, the URL and error message are logged and Internet
        ''' Explorer is started with the same URL.
        ''' </summary>
        Private Sub OpenSite(url As String)
            Try
                WinAPIWrapper.ShellExecute(url)
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при открытии сайта URL: {0}, Сообщение об ошибке: {1}", url, ex.Message)
                Process.Start("iexplore.exe", url)
            End Try
        End Sub

        ''' <summary>
        ''' Interface member not served by this form: any call throws NotSupportedException.
        ''' </summary>
        Public Function GetCreditorRegistyContent() As String Implements IManagerReportPreviewExternal.GetCreditorRegistyContent
            Throw New NotSupportedException()
        End Function

        ''' <summary>
        ''' Interface member not served by this form: any call throws NotSupportedException.
        ''' </summary>
        Public Function GetCurrentRegistryContent() As String Implements IManagerReportPreviewExternal.GetCurrentRegistryContent
            Throw New NotSupportedException()
        End Function

        Public Function GetHeaderInfo() As String Implements IManagerReportPreviewExternal.GetHeaderInfo
            ' Synchronous. It loads the procedure, debtor, manager and procedure-type rows with
            ' FirstOrDefault, builds the header model from them and returns it as JSON.
            Dim manProcData = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure.FirstOrDefault
            Dim deptorData = DeptorBO.GetById(manProcData.deptor_id).Deptor.FirstOrDefault
            Dim managerData = ManagerBO.GetById(manProcData.manager_id).Manager.FirstOrDefault
            Dim procedureData = ProcedureBO.GetById(manProcData.procedure_id, Nothing, Nothing).Procedure.FirstOrDefault

            ' The header source is the first document of this manager. Its id also selects the
            ' header document id used to fill the header fields.
            Dim proposalsId = HeaderDataProvider.GetFirstDocumentId(manProcData.manager_id)
            Dim documentId As DBCommon.HeaderDocumentId = HeaderDataProvider.GetHeaderDocumentId(proposalsId)

            Dim data As HeaderBO.GetManagerData = HeaderDataProvider.BuildManagerReport(manProcData, deptorData, managerData, procedureData)
            ' The table for that document, built from the manager data and procedure row, is
            ' converted into header info before serialization.
            Return JsonConvert.SerializeObject(HeaderDataProvider.FillHeaderInfoFromManagerData(HeaderBO.GetTableByDocumentId(proposalsId, data, manProcData), documentId))
        End Function

        Public Function OpenReportSettings() As String Implements IManagerReportPreviewExternal.OpenReportSettings
            ' Opens the properties dialog with hidden tabs removed and the report tab selected.
            ' Tab visibility is adjusted to the procedure type derived from this procedure's
            ' procedure_id.
            Return RunAction(
                Sub()
                    Using rs = New PropertiesForm
                        rs.RemoveHiddenTabs()
                        rs.SelectTab("TabReport")
                        Dim типОтчета = DBCommon.GetProcedureType(ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0).procedure_id, Nothing)
                        rs.ApplyProcedureTypeVisibility(типОтчета)
                        rs.ShowDialog(Me)
                    End Using
                End Sub)
        End Function

        ''' <summary>
        ''' Открытие отчёта
        ''' </summary>
        Public Sub OpenReport(reportJsonString As String) Implements IManagerReportPreviewExternal.OpenReport
            ' Synchronous. The controller opens the document of the report described by the page's
            ' JSON, with this form as owner.
            Dim report As OBVEVO.Domain.MassReport.Report = JsonConvert.DeserializeObject(Of OBVEVO.Domain.MassReport.Report)(reportJsonString)
            _MReportController.OpenReport(report, Me)
        End Sub

#Region "Массовая подготовка отчетов"

        ''' <summary>
        ''' Метод открывает список массовых отчётов
        ''' </summary>
        Public Function OpenMassReportForm() As String Implements IManagerReportPreviewExternal.OpenMassReportForm
            ' The scan of Application.OpenForms runs on the calling thread before the task is
            ' queued. The flag is only read later inside Invoke.
            Dim formMassReportIsOpened = False

            For Each frm As Form In Application.OpenForms
                If TypeOf frm Is FormMassReport Then
                    formMassReportIsOpened = True
                End If
            Next

            Return RunAction(
                Sub()
                    Invoke(
                        Sub()
                            ' If a FormMassReport is already open anywhere in the application,
                            ' only an info message appears, so a second list window is never
                            ' opened from here.
                            If Not formMassReportIsOpened Then
                                ' The list gets the same controller instance as this preview, so
                                ' single and mass operations share one controller.
                                Using massReportForm As New FormMassReport(_MReportController, Nothing)
                                    massReportForm.ShowDialog(Me)
                                End Using
                            Else
                                Alert.Info(Me, "Окно со списком отчетов уже открыто")
                            End If
                        End Sub)
                End Sub)
        End Function

#End Region

        Public Function GetManagerSign() As String Implements IManagerReportPreviewExternal.GetManagerSign
            ' Loads the row of the procedure's manager. Its signature image bytes go to the page
            ' as Base64, and the page gets an empty string when the image is null or encoding
            ' fails (the failure is logged).
            Dim managerSign = ManagerBO.GetById(ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0).manager_id).Manager(0)
            Dim base64String As String

            If managerSign.Issign_imageNull() Then
                Return String.Empty
            End If

            Try
                ' MemoryStream.ToArray returns a copy of the bytes, which are then encoded as
                ' Base64 text.
                Dim array = New MemoryStream(managerSign.sign_image).ToArray
                base64String = Convert.ToBase64String(array)
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при получении подписи АУ: {0}", ex)
                Return String.Empty
            End Try

            Return base64String
        End Function

        Public Sub SendStatistic(auType As String) Implements IManagerReportPreviewExternal.SendStatistic
            ' Requires the global controller to be a MainController, or DirectCast throws
            ' InvalidCastException.
            Dim controller = DirectCast(AMABaseController.Instance, MainController)
            ' Only the exact lower-case string "исключенияизкм" sends a statistic. Any other value
            ' does nothing.
            If auType = "исключенияизкм" Then
                controller.DoSendStatisticToDatamart(DMStatisticSections.ReasonExcludedFromKMInReportAU, Nothing)
            End If
        End Sub

        Public Sub SendStatisticToDatamart(sectionNumber As Integer) Implements IManagerReportPreviewExternal.SendStatisticToDatamart
            Dim statisticSection As DMStatisticSections

            ' Negative numbers are rejected first. The number is then parsed through its string
            ' form, so for example 7 maps to the enum value 7 and that section is sent.
            If sectionNumber >= 0 AndAlso [Enum].TryParse(Of DMStatisticSections)(CStr(sectionNumber), statisticSection) Then
                DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(statisticSection, Nothing)
            End If
        End Sub

        Private Sub FormMangerProps_Load(sender As Object, e As EventArgs) Handles Me.Load
            ' Shrinks the form to its owner's screen before navigation. The navigation then loads
            ' the page whose scripts call back into this form.
            FitToOwnerScreen()
            wbManagerReportPreview.Navigate(PathHelper.ManagerReportPreviewPersonalIndexPath)
        End Sub

        ''' <summary>
        ''' Clamps each dimension separately to the working area of the owner's screen and never
        ''' moves the form. For example, 1400x1000 on a 1366x728 working area becomes 1366x728,
        ''' while 800x600 stays unchanged.
        ''' </summary>
        Private Sub FitToOwnerScreen()
            If Owner Is Nothing Then
                ' Without an owner there is no screen to measure, so the size is left as designed.
                Return
            End If

            Dim visualBounds = Screen.FromControl(Owner).WorkingArea

            Dim formHeight = Size.Height
            Dim formWidth = Size.Width

            If formHeight > visualBounds.Height Then
                formHeight = visualBounds.Height
            End If

            If formWidth > visualBounds.Width Then
                formWidth = visualBounds.Width
            End If

            Size = New Size(formWidth, formHeight)
        End Sub

        ''' <summary>
        ''' Определяет сокращение типа процедуры и идентификаторы документов по идентификатору процедуры
        ''' </summary>
        Private Sub FillDebtorInfo(ByRef procedureId As Guid, ByRef shortName As String, ByRef documentId As Guid, ByRef headerDocumentId As Guid)
            ' Maps a procedure id to a short code plus a document id and a header document id, all
            ' fixed GUIDs. An id not listed leaves the ByRef outputs as the caller set them;
            ' AddMailOut sets them empty beforehand.
            Dim observationDocId As New Guid("00000032-0000-0000-0000-000000000000")
            Dim observationHeaderId As New Guid("000003f7-0000-0000-0000-000000000000")
            Dim competitionDocId As New Guid("000001cd-0000-0000-0000-000000000000")
            Dim competitionHeaderId As New Guid("00000464-0000-0000-0000-000000000000")
            Dim restructuringDocId As New Guid("000001b3-0000-0000-0000-000000000000")
            Dim restructuringHeaderId As New Guid("00000485-0000-0000-0000-000000000000")
            Dim realizationDocId As New Guid("000001b4-0000-0000-0000-000000000000")
            Dim realizationHeaderId As New Guid("00000495-0000-0000-0000-000000000000")
            Dim absentDebtorDocId As New Guid("000001cd-0000-0000-0000-000000000000")
            Dim absentDebtorHeaderId As New Guid("0000052d-0000-0000-0000-000000000000")

            ' Guid values are compared by value, so each Case matches one fixed procedure id.
            Select Case procedureId
                Case New Guid("00000005-0000-0000-0000-000000000000")
                    shortName = "Н"
                    documentId = observationDocId
                    headerDocumentId = observationHeaderId
                Case New Guid("00000006-0000-0000-0000-000000000000")
                    shortName = "КП"
                    documentId = competitionDocId
                    headerDocumentId = competitionHeaderId
                Case New Guid("00000009-0000-0000-0000-000000000000")
                    shortName = "РД"
                    documentId = restructuringDocId
                    headerDocumentId = restructuringHeaderId
                Case New Guid("0000000A-0000-0000-0000-000000000000")
                    shortName = "РИ"
                    documentId = realizationDocId
                    headerDocumentId = realizationHeaderId
                Case New Guid("0000000B-0000-0000-0000-000000000000")
                    shortName = "УД"
                    ' "УД" reuses the same document and header ids as "РИ".
                    documentId = realizationDocId
                    headerDocumentId = realizationHeaderId
                Case New Guid("00000008-0000-0000-0000-000000000000")
                    shortName = "ОД"
                    ' The document id given to "ОД" holds the same GUID value as the one given to
                    ' "КП"; only the header id differs.
                    documentId = absentDebtorDocId
                    headerDocumentId = absentDebtorHeaderId
            End Select
        End Sub

        ''' <summary>
        ''' A new worker is created for every command, and the field is overwritten to point at the
        ''' newest one. Earlier workers still finish and detach themselves in RunWorkerCompleted.
        ''' </summary>
        Private Sub RunFormCommand(args As BwFormArgs)
            _backgroundWorker = New BackgroundWorker()
            ' Handlers are attached before RunWorkerAsync so neither DoWork nor the completion
            ' event can be missed.
            AddHandler _backgroundWorker.DoWork, AddressOf BackgroundWorker_DoWork
            AddHandler _backgroundWorker.RunWorkerCompleted, AddressOf BackgroundWorker_RunWorkerCompleted
            _backgroundWorker.RunWorkerAsync(args)
        End Sub

        ''' <summary>
        ''' Открывает форму выбора даты формирования отчета
        ''' </summary>
        Private Shared Function OpenReportDateForm(managerProcedureData As ManagerProcedureDS.ManagerProcedureRow, ByRef reportDate As Date, Optional owner As IWin32Window = Nothing) As String
            ' Returns the chosen date as JSON, or an empty string when the row is null or the
            ' dialog is not confirmed with OK.
            If managerProcedureData Is Nothing Then
                Return String.Empty
            End If
            ' The date of the manager-assignment resolution is preferred. When that column is
            ' null, assigned_manager_date is used instead.
            Dim assignedManagerDate = If(managerProcedureData.Isassigned_manager_resoluteNull, managerProcedureData.assigned_manager_date, managerProcedureData.assigned_manager_resolute)
            Dim procedureStartDate = managerProcedureData.procedure_start
            Using mdb = New EditReportDateForm(assignedManagerDate, procedureStartDate)
                ' The dialog opens with the current report date preset, and its limits come from
                ' the assignment date and procedure start.
                mdb.SetReportDate(reportDate)

                If mdb.ShowDialog(owner) = System.Windows.Forms.DialogResult.OK Then
                    ' The dialog's text is parsed into the ByRef date. Because DoWork passes
                    ' _reportDate, this changes the report date used by all later section calls.
                    Date.TryParse(mdb.ReportDateText, reportDate)
                    DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, managerProcedureData.manproc_id, DMStatisticSections.PreviewReportAuOnDate, Nothing)

                    ' The warning appears only while the setting is on and the chosen date differs
                    ' from today. Ticking "don't show again" and pressing OK turns the setting
                    ' off.
                    If OBVEVO.Common.Settings.Instance.ShowWarningAboutCheckingDataReport Then
                        If reportDate.Date <> Date.Now.Date Then
                            Dim warningMbox = New GARTARO.Data.CS.CustomMessageBox.FormMessageWithCheckBox(
                                "Вы изменили дату формирования отчета АУ" & vbCrLf &
                                "Проверьте актуальность данных в выделенных цветом полях.",
                                Nothing,
                                MessageBoxIcon.Information,
                                MessageBoxButtons.OK,
                                450)

                            If warningMbox.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                                OBVEVO.Common.Settings.Instance.ShowWarningAboutCheckingDataReport = Not warningMbox.DontShowAgain
                            End If

                            ' This statistic is sent after the warning whatever button closed it,
                            ' but only when the warning was shown.
                            DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, managerProcedureData.manproc_id, DMStatisticSections.FormManagerReportPreviewChangeDateNotificationOkClick, Nothing)
                        End If
                    End If
                    Return JsonConvert.SerializeObject(reportDate)
                End If
            End Using
            Return String.Empty
        End Function

        ''' <summary>
        ''' Replaces the buffer with a new instance for the same procedure id, so section getters
        ''' called after an edit read through a fresh buffer rather than the old one.
        ''' </summary>
        Private Sub RecreateDataBuffer()
            _dataBuffer = New ManagerReportPreviewDataBuffer(_dataBuffer.ManProcId)
        End Sub

        ''' <summary>
        ''' The worker thread only loads the procedure row and then blocks. All dialog work runs
        ''' inside Invoke on the UI thread, because modal forms must be shown there.
        ''' </summary>
        Private Sub BackgroundWorker_DoWork(sender As Object, e As DoWorkEventArgs)
            Dim bwArgs = CType(e.Argument, BwFormArgs)
            ' The result keeps the callback id, form name and operation of the request. Data
            ' starts empty, stays empty when a dialog is cancelled or the form name is unknown,
            ' and otherwise holds the JSON sent to the page.
            Dim bwProcessedFormArgs As New BwFormArgs(bwArgs.CallbackId, bwArgs.FormName, bwArgs.FormOperation, String.Empty)
            Dim senderStr = String.Empty
            ' The row is read before any dialog. Branches whose dialog may change it read it again
            ' after OK.
            Dim managerProcedureData = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)
            DBCommon.ProcedureForPhysical(managerProcedureData.procedure_id)

            ' The buffer is renewed before the dialog, so section requests the page makes after
            ' the callback see the edited data.
            RecreateDataBuffer()
            Try
                Invoke(
                    Sub()
                        Select Case bwArgs.FormName
                            Case "OpenDateReport"
                                ' Passing the field ByRef lets the date dialog update the
                                ' form-wide report date directly.
                                senderStr = OpenReportDateForm(managerProcedureData, _reportDate, Me)
                            Case "OpenSubsidiaryForm"
                                ' No dialog here: subsidiary data is collected and returned
                                ' immediately.
                                senderStr = JsonConvert.SerializeObject(ManagerReportData.SubsidiaryDataCollect())
                            Case "OpenManagerProps"
                                ' The manager dialog opens for the current workspace manager, not
                                ' for the manager stored on the procedure row.
                                Dim mdb = New FormManagerProps(WorkspaceState.CurrentManagerId, False)

                                mdb.ShowEmailWarningText = Not String.IsNullOrEmpty(managerProcedureData.manager_email)

                                If mdb.ShowDialog = DialogResult.OK Then
                                    ' Re-read after OK so the serialized manager data reflects
                                    ' what the dialog saved.
                                    managerProcedureData = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)
                                    senderStr = JsonConvert.SerializeObject(ManagerReportData.ManagerDataCollect(managerProcedureData))
                                End If

                            Case "OpenManagerProcedureProps"
                                ' FormOperation names the tab the procedure dialog opens on, and
                                ' no setting-flags state is passed.
                                Dim mdb = New ManagerProcedureForm(_manProcId, bwArgs.FormOperation, CType(Nothing, ManagerProcedureForm.SettingFlagsState))

                                If mdb.ShowDialog(Me) = DialogResult.OK Then
                                    managerProcedureData = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)

                                    ' FormOperation chooses which section's data is collected
                                    ' after OK, and Data refines MainTab and OtherTab. An
                                    ' unrecognized value of either leaves senderStr empty.
                                    Select Case bwArgs.FormOperation
                                        Case "MainTab"
                                            Select Case bwArgs.Data
                                                Case String.Empty
                                                    senderStr = JsonConvert.SerializeObject(ManagerReportData.CourtCaseDataCollect(managerProcedureData, _reportDate))
                                                Case "Restructuring"
                                                    senderStr = JsonConvert.SerializeObject(ManagerReportData.RestructPlanCollect(managerProcedureData, _reportDate))
                                                Case Else
                                                    senderStr = String.Empty
                                            End Select

                                        Case "ManagerTeamTab"
                                            senderStr = JsonConvert.SerializeObject(ManagerReportData.ManagerTeamDataCollect(_manProcId, _reportDate))

                                        Case "AppealsTab"
                                            ' Appeals use JavaScriptSerializer instead of
                                            ' Json.NET, so any dates in them come out in that
                                            ' serializer's \/Date(...)\/ form rather than ISO
                                            ' text.
                                            senderStr = (New System.Web.Script.Serialization.JavaScriptSerializer).Serialize(ManagerReportData.AppealDataCollect(managerProcedureData, _reportDate))

                                        Case "MeasureTab"
                                            senderStr = JsonConvert.SerializeObject(ManagerReportData.MeasureDataCollect(managerProcedureData, _reportDate))

                                        Case "MemoTab"
                                            ' A null description still produces JSON: senderStr
                                            ' becomes the two-character text "" rather than an
                                            ' empty string.
                                            If Not managerProcedureData.IsdescriptionNull() Then
                                                senderStr = JsonConvert.SerializeObject(managerProcedureData.description)
                                            Else
                                                senderStr = JsonConvert.SerializeObject(String.Empty)
                                            End If

                                        Case "OtherTab"
                                            Select Case bwArgs.Data
                                                Case "Inventory"
                                                    ' Same rule for inventory: a null column is sent as
                                                    ' an empty JSON string literal.
                                                    If Not managerProcedureData.Isinventory_dataNull() Then
                                                        senderStr = JsonConvert.SerializeObject(managerProcedureData.inventory_data)
                                                    Else
                                                        senderStr = JsonConvert.SerializeObject(String.Empty)
                                                    End If
                                                Case "Estimate"
                                                    ' Same rule for estimate data: a null column is sent
                                                    ' as an empty JSON string literal.
                                                    If Not managerProcedureData.Isestimate_dataNull Then
                                                        senderStr = JsonConvert.SerializeObject(managerProcedureData.estimate_data)
                                                    Else
                                                        senderStr = JsonConvert.SerializeObject(String.Empty)
                                                    End If
                                                Case "RegistryHolder"
                                                    senderStr = JsonConvert.SerializeObject(ManagerReportData.RegistryHolderDataCollect(managerProcedureData))
                                                Case Else
                                                    senderStr = String.Empty
                                            End Select

                                        Case "PublishInfo"
                                            senderStr = JsonConvert.SerializeObject(ManagerReportData.RegistryInfoDataCollect(managerProcedureData))
                                    End Select
                                End If

                            Case "OpenDebtorProps"
                                ' The debtor dialog takes the manager, debtor and procedure ids
                                ' from the row. Debtor data is collected for the report date only
                                ' when it is confirmed.
                                Dim mdb = New DebtorForm(managerProcedureData.manager_id, managerProcedureData.deptor_id, managerProcedureData.procedure_id)

                                If mdb.ShowDialog() = DialogResult.OK Then
                                    senderStr = JsonConvert.SerializeObject(ManagerReportData.DebtorDataCollect(managerProcedureData, _reportDate))
                                End If

                            Case "OpenDebtorWorkersProps"
                                ' Worker data is collected for the report date only after the
                                ' worker list is confirmed with OK.
                                Dim mdb = New Dismissal.WorkerListForm(managerProcedureData.deptor_id, managerProcedureData.manproc_id)

                                If mdb.ShowDialog() = DialogResult.OK Then
                                    senderStr = JsonConvert.SerializeObject(ManagerReportData.WorkerDataCollect(managerProcedureData, _reportDate))
                                End If

                            Case "OpenDebtorPropsAccountsTab"
                                ' Delegates to OpenDebtorAccountsForm. That method returns account
                                ' data even when the debtor dialog is cancelled, and returns empty
                                ' only when the period dialog is closed by the user.
                                senderStr = OpenDebtorAccountsForm(managerProcedureData, _reportDate)

                            Case "OpenDebtorBankCards"
                                ' Показываем форму банковских карт должника
                                Dim mdb = New DebtorCardsForm(managerProcedureData.deptor_id, managerProcedureData.procedure_id, managerProcedureData.manproc_id)

                                ' Bank-card data for the report date is collected by debtor id
                                ' only after OK.
                                If mdb.ShowDialog() = DialogResult.OK Then
                                    senderStr = JsonConvert.SerializeObject(ManagerReportData.DebtorBankCardsDataCollect(managerProcedureData.deptor_id, _reportDate))
                                End If

                            Case "OpenDebtorPropsPhysicalTab"
                                ' This DebtorForm constructor takes the procedure id and the name
                                ' of the tab to show.
                                Dim mdb = New DebtorForm(managerProcedureData.manproc_id, "DebtorPhysicalProps")

                                If mdb.ShowDialog() = DialogResult.OK Then
                                    senderStr = JsonConvert.SerializeObject(ManagerReportData.DebtorDataCollect(managerProcedureData, _reportDate))
                                End If

                            Case "OpenRegistryDataForm"
                                ' The registry dialog receives the row's current registry report
                                ' data and procedure short name.
                                Dim mdb = New RegistryReportForm(_manProcId, managerProcedureData.registry_report_data, managerProcedureData.p_shortname, managerProcedureData)

                                If mdb.ShowDialog(Me) = DialogResult.OK Then
                                    ' Меняем параметры в объекте
                                    managerProcedureData.registry_report_data = mdb.ReportContent
                                    ' The edited content is placed on the in-memory row first, so
                                    ' the collected registry info includes it.
                                    senderStr = JsonConvert.SerializeObject(ManagerReportData.RegistryInfoDataCollect(managerProcedureData))
                                End If

                            Case "EditFAResults"
                                ' Fresh row, so the procedure name and debtor name given to the
                                ' dialog are current.
                                managerProcedureData = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)

                                Dim faResults = GARTARO.Data.CS.FA.BO.Storage.ReadForManProcId(DB.g_Connection, _manProcId)
                                ' The result type is looked up from the procedure name. The dialog
                                ' is owned by the application's main form rather than by this
                                ' preview.
                                Using fo As New FormResultsOfFA(Результаты.По_названию(managerProcedureData.p_name), managerProcedureData.d_name)
                                    fo.LoadFrom(faResults)
                                    If DialogResult.OK = fo.ShowDialog(DirectCast(AMABaseController.Instance, MainController).AMAState.MainForm) Then
                                        DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, _manProcId, DMStatisticSections.FormManagerReportSettingsOkPressed, Nothing)

                                        ' The dialog's edits are copied into faResults before
                                        ' anything else, so the report model and the stored data
                                        ' both come from the updated object.
                                        fo.SaveTo(faResults)

                                        ' Заполняем секцию ходатайство
                                        Dim res = New GARTARO.ReportPreviewPersonal.Report.Models.РезультатыФинанализа
                                        res.Ходатайствовать = New GARTARO.ReportPreviewPersonal.Report.Models.Ходатайствовать
                                        ' Copies the updated results into the report model whose
                                        ' Ходатайствовать part was created just above; that model
                                        ' is what the page receives.
                                        GARTARO.ReportPreviewPersonal.Report.Models.РезультатыФинанализа.CopyFromTo(faResults, res)
                                        senderStr = JsonConvert.SerializeObject(res)

                                        ' The results are stored after serialization. If storing
                                        ' throws, the exception passes through Invoke to the outer
                                        ' Catch and the page gets "error".
                                        GARTARO.Data.CS.FA.BO.Storage.StoreForManProcId(DB.g_Connection, _manProcId, faResults)
                                    End If
                                End Using

                            Case "OpenManagerReportAttachedDocsForm"
                                managerProcedureData = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)

                                ' The attached-documents dialog starts from the documents
                                ' collected for the report date. Its edited list is returned after
                                ' OK.
                                Using mdb = New FormManagerReportAttachedDocs(_manProcId, ManagerReportData.AttachedDocsCollect(managerProcedureData, _reportDate))
                                    If mdb.ShowDialog = DialogResult.OK Then
                                        senderStr = JsonConvert.SerializeObject(mdb.ПриложенныеДокументы)
                                    End If
                                End Using

                            Case "OpenFormInfoAboutFADebtorPhysical"
                                ' Loads saved info or defaults, and takes form settings from the
                                ' parent procedure id. The open call saves to the database and
                                ' returns Nothing when nothing was saved, which leaves senderStr
                                ' empty.
                                Dim info As InfoAboutFADebtorPhysicalModel = InfoAboutFADebtorPhysicalController.GetInfoByManProcOrDefault(managerProcedureData)
                                Dim formSet As FormInfoAboutFADebtorPhysical.FormInfoAboutFADebtorPhysicalSetting = InfoAboutFADebtorPhysicalController.GetSettingsForForm(ManagerProcedureBO.DefineParentId(managerProcedureData.procedure_id))
                                Dim res As InfoAboutFADebtorPhysicalModel = InfoAboutFADebtorPhysicalController.OpenFormWithSavingInDB(managerProcedureData.manproc_id, info, formSet, Me)
                                If res IsNot Nothing Then
                                    Dim rep As GARTARO.ReportPreviewPersonal.Report.Models.СведенияОФинансовомАнализе = ManagerReportData.ConvertToReportAUInfoFA(res)
                                    senderStr = JsonConvert.SerializeObject(rep)
                                End If

                            Case "OpenFormRestructuringPlanInfo"
                                managerProcedureData = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)

                                ' A null plan column starts an empty plan. Otherwise the stored
                                ' JSON is deserialized into RestructuringPlanContent.
                                Dim restructuringPlanContents As RestructuringPlanContent = If(managerProcedureData.Isrestructuring_plan_jsonNull(),
                                    New RestructuringPlanContent(),
                                    JsonConvert.DeserializeObject(Of RestructuringPlanContent)(managerProcedureData.restructuring_plan_json))
                                Dim rpController = New RestructuringPlanController(_manProcId, DB.g_Connection)

                                Using fo As New FormRestructuringPlanInfo(restructuringPlanContents, rpController)
                                    If fo.ShowDialog(Me) = DialogResult.OK Then
                                        ' The plan is sent only when its confirm date is unset or
                                        ' not after the report date. Example: a plan confirmed
                                        ' after the chosen report date produces an empty
                                        ' ПланРеструктуризации, so the section appears blank.
                                        If fo.GetRestructuringPlanContent.PlanConfirmDate = Nothing OrElse fo.GetRestructuringPlanContent.PlanConfirmDate <= _reportDate Then
                                            Dim rpModel As GARTARO.ReportPreviewPersonal.Report.Models.ПланРеструктуризации = ManagerReportData.ConvertToReportRestructuringPlan(fo.GetRestructuringPlanContent)
                                            Dim [contact] = ContactBO.GetById(managerProcedureData.contact_id, Nothing, Nothing).Contact.FirstOrDefault
                                            If Not [contact] Is Nothing Then
                                                ' The court name is put into the genitive case from
                                                ' the lastname field of the procedure's contact row,
                                                ' when that contact exists.
                                                rpModel.Суд_родительный = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh([contact].lastname, Padezh.Genitive)
                                            End If
                                            senderStr = JsonConvert.SerializeObject(rpModel)
                                        Else
                                            senderStr = JsonConvert.SerializeObject(New GARTARO.ReportPreviewPersonal.Report.Models.ПланРеструктуризации)
                                        End If
                                    End If
                                End Using
                        End Select
                        ' Assigned inside the invoked delegate, so the worker thread sees the
                        ' result once Invoke returns.
                        bwProcessedFormArgs.Data = senderStr
                        e.Result = bwProcessedFormArgs
                    End Sub)
            Catch ex As Exception
                ' Any exception, including one from a dialog rethrown by Invoke, still completes
                ' the worker. The page then receives the literal string "error" through its
                ' success callback.
                bwProcessedFormArgs.Data = "error"
                e.Result = bwProcessedFormArgs
            End Try
        End Sub

        ''' <summary>
        ''' Открывает выбор периода и свойства расчетных счетов должника
        ''' </summary>
        Private Shared Function OpenDebtorAccountsForm(managerProcedureData As ManagerProcedureDS.ManagerProcedureRow, Optional reportDate As Date? = Nothing) As String
            ' Sends a click statistic first, then resolves the accounts period before opening any
            ' form.
            Dim controller = DirectCast(AMABaseController.Instance, MainController)
            controller.DoSendStatisticToDatamart(DMStatisticSections.PreviewReportPersonalClickByDebtorAccountSection, Nothing)

            ' Date.MinValue stands for "no stored start". In that case the start falls back to the
            ' procedure-start resolution date, or to procedure_start when that column is null.
            Dim periodStart = If(managerProcedureData.Isaccounts_report_au_period_startNull, Date.MinValue, managerProcedureData.accounts_report_au_period_start)
            If periodStart = Date.MinValue Then
                periodStart = If(managerProcedureData.Isproc_start_resoluteNull, managerProcedureData.procedure_start, managerProcedureData.proc_start_resolute)
            End If
            ' A missing end date stays Date.MinValue and is passed to the period settings as such.
            Dim periodEnd = If(managerProcedureData.Isaccounts_report_au_period_endNull, Date.MinValue, managerProcedureData.accounts_report_au_period_end)

            Dim formSettings = PeriodSelectionController.GetSettingsForAccountsPreviewReportAU(periodStart, periodEnd)
            Using periodForm As New FormPeriodSelection(Guid.Empty, formSettings)
                If periodForm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    ' If either date is left unset, both columns are set to null, so a half-filled
                    ' period is never stored.
                    If periodForm.GetStartPeriodDate = Date.MinValue OrElse periodForm.GetEndPeriodDate = Date.MinValue Then
                        managerProcedureData.Setaccounts_report_au_period_startNull()
                        managerProcedureData.Setaccounts_report_au_period_endNull()
                    Else
                        managerProcedureData.accounts_report_au_period_start = periodForm.GetStartPeriodDate
                        managerProcedureData.accounts_report_au_period_end = periodForm.GetEndPeriodDate
                    End If
                    ' After OK the chosen period, or the nulls, are written to the database.
                    ManagerProcedureBO.UpdateAccountsPeriod(managerProcedureData)
                ElseIf periodForm.FormClosedByUserClosing Then
                    Return String.Empty
                End If

                ' This statistic is sent for every outcome except a user close of the period
                ' window.
                controller.DoSendStatisticToDatamart(DMStatisticSections.FormPeriodAnyButtonClick, Nothing)
            End Using

            ' The debtor accounts tab opens whatever the period outcome. Its result is ignored,
            ' and account data is collected afterwards for the given report date.
            Dim debtorForm = New DebtorForm(managerProcedureData.manproc_id, "DebtorAccountTab")
            debtorForm.ShowDialog()
            Return JsonConvert.SerializeObject(ManagerReportData.GetDebtorBankAccountsDataCollect(managerProcedureData, reportDate))
        End Function

#Region "Методы для генерации документов отчёта"

        ''' <summary>
        ''' Returns the path of the .doc made by ComBO.HtmlToWord, or an empty string when a folder
        ''' cannot be created. Errors are shown in the progress window, and the path set so far is
        ''' returned.
        ''' </summary>
        Private Function ConvertHtmlToWord(html As String, Optional preferredCreationPath As AMAFileStorage = AMAFileStorage.TempReportStore) As String
            Dim imgSize As Size
            Dim wordReportPath = String.Empty
            Try
                ' Добавляем для массового формирования, чтобы понять в какой части
                ' формирования возникают ошибки
                ShowProgressMessage("Получаем сведения о процедуре")
                Dim managerProcedureData = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)
                ShowProgressMessage("Получаем сведения о должнике")
                Dim debtor = DeptorBO.GetByManprocId(_manProcId, Nothing).Deptor(0)
                ' The short procedure code picks the report title. "РД" and "РИ" share one title,
                ' and unknown codes keep the default title.
                Dim shortTypeProc = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(managerProcedureData.procedure_id, Nothing))
                Dim reportName = "Отчет арбитражного управляющего"
                Select Case shortTypeProc
                    Case "Н"
                        reportName = "Отчет временного управляющего"
                    Case "КП"
                        reportName = "Отчет конкурсного управляющего"
                    Case "РД", "РИ"
                        reportName = "Отчет финансового управляющего"
                    Case Else
                        reportName = "Отчет арбитражного управляющего"
                End Select

                Dim reportFileName As String = String.Empty
                Dim targetDocumentPath As String = String.Empty
                Select Case preferredCreationPath
                    Case AMAFileStorage.TempReportStore
                        ' The temp-store name carries today's date as dd.MM.yyyy, for example
                        ' "<title> (КП) от 05.04.2024" for a "КП" procedure.
                        reportFileName = $"{reportName} ({shortTypeProc}) от {Date.Now.ToString("dd.MM.yyyy")}"
                        targetDocumentPath = Path.Combine(Path.GetTempPath, AMAFileStorageExtension.GetFolderName(preferredCreationPath))
                    Case AMAFileStorage.DefaultReportFolder
                        ' The default-report-folder name comes from the bridge, using the
                        ' configured report date-time as its time source.
                        Dim runtime = New ReportPreviewBridge(New AMATimeProvider(OBVEVO.Common.Settings.Instance.ManagerReportDateTime))
                        reportFileName = runtime.SetFileName(_manProcId)
                        ' Both storage options place the document under the system temp path in
                        ' the folder named for that storage. Any other storage value leaves the
                        ' name and folder empty.
                        targetDocumentPath = Path.Combine(Path.GetTempPath, AMAFileStorageExtension.GetFolderName(preferredCreationPath))
                End Select

                ' Создаем папку "Отчеты" во временной папке
                If Not Directory.Exists(targetDocumentPath) Then
                    ShowProgressMessage("Создаем временную папку для отчетов")
                    ShowProgressMessage($"...{targetDocumentPath}")
                    Directory.CreateDirectory(targetDocumentPath)
                End If

                ' Checked again after creation so the method stops with an empty result instead of
                ' writing into a missing folder.
                If Not Directory.Exists(targetDocumentPath) Then
                    Return String.Empty
                End If

                ShowProgressMessage("Создали временную папку для отчетов")

                ' Создаем папку файлового хранилища, если она отсутствует
                Dim procFolder = Path.Combine(FileStorageBO.GetProcedureFolderPath(_manProcId), AMAFileStorageExtension.GetFolderName(preferredCreationPath))
                If Not Directory.Exists(procFolder) Then
                    ShowProgressMessage("Создаем папку для отчетов в файловом хранилище")
                    ShowProgressMessage($"...{procFolder}")
                    Directory.CreateDirectory(procFolder)
                End If

                If Not Directory.Exists(procFolder) Then
                    Return String.Empty
                End If

                ShowProgressMessage("Создали папку для отчетов в файловом хранилище")

                Dim uniqueInfix = String.Empty
                ' Only the temp store gets a unique name, with " (n)" appended for the first n
                ' from 1 that is free. Example: if "R.doc" and "R (1).doc" exist, the infix
                ' becomes "R (2)". The default folder reuses the name as is.
                If preferredCreationPath = AMAFileStorage.TempReportStore Then
                    If File.Exists(Path.Combine(targetDocumentPath, reportFileName & ".doc")) Then
                        Dim index As Integer = 1
                        uniqueInfix = $"{reportFileName} ({index}).doc"
                        While File.Exists(Path.Combine(targetDocumentPath, uniqueInfix))
                            index += 1
                            uniqueInfix = $"{reportFileName} ({index}).doc"
                        End While
                        uniqueInfix = $"{reportFileName} ({index})"
                    Else
                        uniqueInfix = reportFileName
                    End If
                Else
                    uniqueInfix = reportFileName
                End If

                ' Папка "_files" для размещения изображений
                Dim folderForShapes As String = Path.Combine(targetDocumentPath, $"{uniqueInfix}_files")

                If Not Directory.Exists(folderForShapes) Then
                    Directory.CreateDirectory(folderForShapes)
                End If

                ShowProgressMessage("Сохраняем изображения")
                ' The first overload saves the manager signature PNG into that folder and returns
                ' its scaled size through imgSize. It must run before the second overload, which
                ' writes that size into the shape tags.
                ReplaceHtmlTagsByWordTags(html, folderForShapes, imgSize)

                ' The full path of the document without extension is passed, so fileName &
                ' "_files" inside the tags equals folderForShapes.
                html = ReplaceHtmlTagsByWordTags(html, Path.Combine(targetDocumentPath, uniqueInfix), folderForShapes, imgSize, False)

                ' Adds the VML and Office namespace declarations to the html element, so the shape
                ' tags inserted above are valid markup for the converter.
                html = Regex.Replace(html, "<html", "<html xmlns:v=""urn:schemas-microsoft-com:vml"" xmlns:o=""urn:schemas-microsoft-com:office:office""")

                ' File-list, edit-data and VML behavior markup are inserted before every literal
                ' "<style>" tag, and only when the HTML does not already reference filelist.xml.
                If Not html.Contains("filelist.xml") Then
                    If html.Contains("<style>") Then
                        Dim styleHead = "<link rel=""File-List"" href=""" & folderForShapes & "\filelist.xml"">"
                        styleHead &= "<link rel=""Edit-Time-Data"" href=""" & folderForShapes & "\editdata.mso"">"
                        styleHead &= "<!--[if !mso]><style>v\:* {behavior:url(#default#VML);}</style><![endif]-->"

                        html = Regex.Replace(html, "<style>", styleHead & "<style>")
                    End If
                End If

                ' Создаем временный файл
                Dim tmpHtmlPath = Path.Combine(targetDocumentPath, uniqueInfix & ".html")
                ShowProgressMessage($"Создаем временный файл{vbCrLf}{tmpHtmlPath}")
                ' The writer is disposed only after a successful write. A failed write is just
                ' logged at debug level, and conversion is still attempted.
                Dim sr = New StreamWriter(tmpHtmlPath)

                Try
                    ShowProgressMessage("Записываем на диск сформированный отчет")
                    sr.Write(html)
                    sr.Dispose()
                Catch exception As Exception
                    _log.DebugFormat("Не удалось записать данныe в файл {0} {1}", tmpHtmlPath, exception.Message)
                End Try
                ShowProgressMessage("Конвертируем в .doc")
                ' The converter reads the temporary HTML and produces the .doc whose path this
                ' method returns.
                wordReportPath = ComBO.HtmlToWord(tmpHtmlPath, False, True)

                ' The temporary HTML and the images folder are removed after conversion, so only
                ' the .doc remains in the target folder.
                If File.Exists(tmpHtmlPath) Then
                    ShowProgressMessage("Удаляем временные файлы...")
                    File.Delete(tmpHtmlPath)
                End If

                If Directory.Exists(folderForShapes) Then
                    ShowProgressMessage("Удаляем папку с изображениями...")
                    Directory.Delete(folderForShapes, True)
                End If

                DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.ReportPreviewOpenMSWord, Nothing)
            Catch ex As Exception
                ' Errors go to the progress window. wordReportPath keeps its value, which is empty
                ' if conversion never ran.
                ShowProgressError(Me, ex.Message, ex)
            End Try

            Return wordReportPath
        End Function

        Private Sub StartProgress(form As Form, text As String, message As String)
            ' Print methods run on thread-pool tasks, so progress calls re-enter themselves on the
            ' UI thread through Invoke.
            If InvokeRequired Then
                Invoke(Sub() StartProgress(form, text, message))
                Return
            End If
            Progress.Start(form, text, message, True, False)
        End Sub

        ''' <summary>
        ''' Marshals to the UI thread when needed and then shows the message in the running progress
        ''' window.
        ''' </summary>
        Private Sub ShowProgressMessage(message As String)
            If InvokeRequired Then
                Invoke(Sub() ShowProgressMessage(message))
                Return
            End If
            Progress.ShowMessage(message)
        End Sub

        ''' <summary>
        ''' Marshals to the UI thread when needed. The progress window receives the exception's own
        ''' message and the exception object.
        ''' </summary>
        Private Sub ShowProgressError(form As Form, text As String, exception As Exception)
            If InvokeRequired Then
                Invoke(Sub() ShowProgressError(form, text, exception))
                Return
            End If
            Progress.ShowError(form, exception.Message, exception)
        End Sub

        ''' <summary>
        ''' Closing also marshals to the UI thread. The invoked delegate calls Progress.CloseP
        ''' directly instead of re-entering this method.
        ''' </summary>
        Private Sub CloseProgress()
            If InvokeRequired Then
                Invoke(Sub() Progress.CloseP())
                Return
            End If
            Progress.CloseP()
        End Sub

#End Region

        ''' <summary>
        ''' Этот метод срабатывает, когда команда выполнена
        ''' </summary>
        Private Sub BackgroundWorker_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
            ' Runs on the UI thread, where the worker was started. It calls
            ' window.externalObj.success with the GUID callback id and the collected data, and
            ' only while the browser handle exists.
            Try
                Dim bwProcessedFormArgs = CType(e.Result, BwFormArgs)
                If wbManagerReportPreview.IsHandleCreated Then
                    wbManagerReportPreview.InvokeScriptClear("window.externalObj.success", bwProcessedFormArgs.CallbackId, bwProcessedFormArgs.Data)
                End If
            Catch ex As Exception
            End Try

            ' Чистим обработчики, чтобы больше этот bgw не выполнил ни одной команды
            Dim worker = CType(sender, BackgroundWorker)
            ' Detaching both handlers releases this worker's references to the form. The field is
            ' cleared only if it still points at this worker, so a newer worker started meanwhile
            ' keeps its reference.
            RemoveHandler worker.DoWork, AddressOf BackgroundWorker_DoWork
            RemoveHandler worker.RunWorkerCompleted, AddressOf BackgroundWorker_RunWorkerCompleted
            If _backgroundWorker Is worker Then _backgroundWorker = Nothing
        End Sub

#Region "Открытие форм редактирования"

        Public Function OpenManagerProps() As String Implements IManagerReportPreviewExternal.OpenManagerProps
            ' A fresh GUID is returned to the page immediately. The later success call carries the
            ' same GUID, which lets the page match the data to this request.
            Dim callbackId = Guid.NewGuid()
            Dim args = New BwFormArgs(callbackId, "OpenManagerProps", String.Empty, String.Empty)
            RunFormCommand(args)
            Return callbackId.ToString()
        End Function

        ''' <summary>
        ''' The callback id is returned even when starting the worker throws, because the exception
        ''' is caught here.
        ''' </summary>
        Public Function OpenManagerProcedurePropsMainTab() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsMainTab
            Dim callbackId = Guid.NewGuid()
            Try
                Dim args = New BwFormArgs(callbackId, "OpenManagerProcedureProps", "MainTab", String.Empty)
                RunFormCommand(args)
            Catch ex As Exception
            End Try
            Return callbackId.ToString()
        End Function

        Public Function OpenManagerProcedurePropsMainTabRestructuring() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsMainTabRestructuring
            Dim callbackId = Guid.NewGuid()
            Try
                ' Data "Restructuring" makes DoWork collect the restructuring plan instead of
                ' court-case data after the procedure dialog is confirmed.
                Dim args = New BwFormArgs(callbackId, "OpenManagerProcedureProps", "MainTab", "Restructuring")
                RunFormCommand(args)
            Catch ex As Exception
            End Try
            Return callbackId.ToString()
        End Function

        Public Function OpenManagerProcedurePropsInventoryInfo() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsInventoryInfo
            Dim callbackId = Guid.NewGuid()
            ' OtherTab with "Inventory" returns the stored inventory data as a JSON string
            ' literal.
            Dim args = New BwFormArgs(callbackId, "OpenManagerProcedureProps", "OtherTab", "Inventory")
            RunFormCommand(args)
            Return callbackId.ToString()
        End Function

        Public Function OpenManagerProcedurePropsEstimateInfo() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsEstimateInfo
            Dim callbackId = Guid.NewGuid()
            ' OtherTab with "Estimate" returns the stored estimate data as a JSON string literal.
            Dim args = New BwFormArgs(callbackId, "OpenManagerProcedureProps", "OtherTab", "Estimate")
            RunFormCommand(args)
            Return callbackId.ToString()
        End Function

        Public Function OpenManagerProcedurePropsRegistryOwner() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsRegistryOwner
            Dim callbackId = Guid.NewGuid()
            ' OtherTab with "RegistryHolder" returns the collected registry-holder data.
            Dim args = New BwFormArgs(callbackId, "OpenManagerProcedureProps", "OtherTab", "RegistryHolder")
            RunFormCommand(args)
            Return callbackId.ToString()
        End Function

        Public Function OpenManagerProcedurePropsRegistrySummary() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsRegistrySummary
            Dim callbackId = Guid.NewGuid()
            ' The procedure dialog opens on the PublishInfo tab, and the registry info is returned
            ' after OK.
            Dim args = New BwFormArgs(callbackId, "OpenManagerProcedureProps", "PublishInfo", String.Empty)
            RunFormCommand(args)
            Return callbackId.ToString()
        End Function

        Public Function OperCreditorRegistryDataAboutTK() As String Implements IManagerReportPreviewExternal.OperCreditorRegistryDataAboutTK
            Dim callbackId = Guid.NewGuid()
            ' Opens the registry data dialog; its content is applied to the in-memory row before
            ' the registry info is collected.
            Dim args = New BwFormArgs(callbackId, "OpenRegistryDataForm", String.Empty, String.Empty)
            RunFormCommand(args)
            Return callbackId.ToString()
        End Function

        Public Function OpenManagerProcedurePropsManagerTeamTab() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsManagerTeamTab
            Dim callbackId = Guid.NewGuid()
            ' ManagerTeamTab returns the team data collected for the current report date.
            Dim args = New BwFormArgs(callbackId, "OpenManagerProcedureProps", "ManagerTeamTab", String.Empty)
            RunFormCommand(args)
            Return callbackId.ToString()
        End Function

        Public Function EditFAResults() As String Implements IManagerReportPreviewExternal.EditFAResults
            Dim callbackId = Guid.NewGuid()
            ' Opens the financial-analysis results dialog. On OK the results are saved to storage
            ' and the page gets the report model built from them.
            Dim args = New BwFormArgs(callbackId, "EditFAResults", String.Empty, String.Empty)
            RunFormCommand(args)
            Return callbackId.ToString()
        End Function

        Public Function OpenManagerProcedurePropsAppealsTab() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsAppealsTab
            Dim callbackId = Guid.NewGuid()
            ' AppealsTab returns appeals serialized with JavaScriptSerializer.
            Dim args = New BwFormArgs(callbackId, "OpenManagerProcedureProps", "AppealsTab", String.Empty)
            RunFormCommand(args)
            Return callbackId.ToString()
        End Function

        Public Function OpenManagerProcedurePropsMeasureTab() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsMeasureTab
            Dim callbackId = Guid.NewGuid()
            ' MeasureTab returns the measures collected for the current report date.
            Dim args = New BwFormArgs(callbackId, "OpenManagerProcedureProps", "MeasureTab", String.Empty)
            RunFormCommand(args)
            Return callbackId.ToString()
        End Function

        Public Function OpenManagerProcedurePropsMemoTab() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsMemoTab
            Dim callbackId = Guid.NewGuid()
            ' MemoTab returns the procedure description as a JSON string literal, empty when null.
            Dim args = New BwFormArgs(callbackId, "OpenManagerProcedureProps", "MemoTab", String.Empty)
            RunFormCommand(args)
            Return callbackId.ToString()
        End Function

        Public Function OpenSubsidiaryForm() As String Implements IManagerReportPreviewExternal.OpenSubsidiaryForm
            Dim callbackId = Guid.NewGuid()
            Try
                ' As with the main tab, a failure to start the worker is swallowed and the
                ' callback id is still returned.
                Dim args = New BwFormArgs(callbackId, "OpenSubsidiaryForm", String.Empty, String.Empty)
                RunFormCommand(args)
            Catch ex As Exception
            End Try
            Return callbackId.ToString()
        End Function

        Public Function OpenDebtorWorkersProps() As String Implements IManagerReportPreviewExternal.OpenDebtorWorkersProps
            Dim callbackId = Guid.NewGuid()
            ' The worker list dialog is keyed by debtor and procedure ids.
            Dim args = New BwFormArgs(callbackId, "OpenDebtorWorkersProps", String.Empty, String.Empty)
            RunFormCommand(args)
            Return callbackId.ToString()
        End Function

        Public Function OpenDebtorBankCards() As String Implements IManagerReportPreviewExternal.OpenDebtorBankCards
            Dim callbackId = Guid.NewGuid()
            ' Bank-card data is returned only when the cards dialog is confirmed.
            Dim args = New BwFormArgs(callbackId, "OpenDebtorBankCards", String.Empty, String.Empty)
            RunFormCommand(args)
            Return callbackId.ToString()
        End Function

        Public Function OpenDateReport() As String Implements IManagerReportPreviewExternal.OpenDateReport
            Dim callbackId = Guid.NewGuid()
            ' The date dialog's result becomes the form's report date and is returned to the page
            ' as a JSON date.
            Dim args = New BwFormArgs(callbackId, "OpenDateReport", String.Empty, String.Empty)
            RunFormCommand(args)
            Return callbackId.ToString()
        End Function

        Public Function OpenManagerReportAttachedDocsForm() As String Implements IManagerReportPreviewExternal.OpenManagerReportAttachedDocsForm
            Dim callbackId = Guid.NewGuid()
            ' Returns the edited attached-documents list from the dialog after OK.
            Dim args = New BwFormArgs(callbackId, "OpenManagerReportAttachedDocsForm", String.Empty, String.Empty)
            RunFormCommand(args)
            Return callbackId.ToString()
        End Function

        Public Function OpenFormRestructuringPlanInfo() As String Implements IManagerReportPreviewExternal.OpenFormRestructuringPlanInfo
            Dim callbackId = Guid.NewGuid()
            ' Returns either the plan model, or an empty plan when the confirm date is after the
            ' report date.
            Dim args = New BwFormArgs(callbackId, "OpenFormRestructuringPlanInfo", String.Empty, String.Empty)
            RunFormCommand(args)
            Return callbackId.ToString()
        End Function

        Public Function OpenInfoAboutTheAnalysisOfTheFinancialStatusOfDebtor() As String Implements IManagerReportPreviewExternal.OpenInfoAboutTheAnalysisOfTheFinancialStatusOfDebtor
            ' Always throws. The message says this form opens only on the legal-entity report
            ' preview.
            Throw New Exception("Данная форма открывается только на форме первью отчёта АУ для ЮЛ")
        End Function

        Public Function OpenFormInfoAboutFADebtorPhysical() As String Implements IManagerReportPreviewExternal.OpenFormInfoAboutFADebtorPhysical
            Dim callbackId = Guid.NewGuid()
            ' The result is the converted financial-analysis info, or empty when nothing was
            ' saved.
            Dim args = New BwFormArgs(callbackId, "OpenFormInfoAboutFADebtorPhysical", String.Empty, String.Empty)
            RunFormCommand(args)
            Return callbackId.ToString()
        End Function

        Public Function OpenDebtorProps() As String Implements IManagerReportPreviewExternal.OpenDebtorProps
            Dim callbackId = Guid.NewGuid()
            ' Opens the general debtor dialog built from the manager, debtor and procedure ids.
            Dim args = New BwFormArgs(callbackId, "OpenDebtorProps", String.Empty, String.Empty)
            RunFormCommand(args)
            Return callbackId.ToString()
        End Function

        Public Function OpenDebtorPropsAccountsTab() As String Implements IManagerReportPreviewExternal.OpenDebtorPropsAccountsTab
            Dim callbackId = Guid.NewGuid()
            ' Goes through the period selection before the accounts tab; see
            ' OpenDebtorAccountsForm.
            Dim args = New BwFormArgs(callbackId, "OpenDebtorPropsAccountsTab", String.Empty, String.Empty)
            RunFormCommand(args)
            Return callbackId.ToString()
        End Function

        Public Function OpenDebtorPropsPhysicalTab() As String Implements IManagerReportPreviewExternal.OpenDebtorPropsPhysicalTab
            Dim callbackId = Guid.NewGuid()
            ' Opens the debtor dialog on its physical-person properties tab.
            Dim args = New BwFormArgs(callbackId, "OpenDebtorPropsPhysicalTab", String.Empty, String.Empty)
            RunFormCommand(args)
            Return callbackId.ToString()
        End Function

#End Region

#Region "Переход к разделам главной формы"

        Public Sub OpenAccountingSummarySection() Implements IManagerReportPreviewExternal.OpenAccountingSummarySection
            ' Setting DialogResult closes the modal form. The command name stays in the public
            ' field for the code that showed the dialog.
            _requestedSection = "OpenAccountingSummarySection"
            Me.DialogResult = DialogResult.OK
        End Sub

        Public Sub OpenCreditorRegistrySection() Implements IManagerReportPreviewExternal.OpenCreditorRegistrySection
            ' Same close-with-command pattern, here naming the creditor registry section.
            _requestedSection = "OpenCreditorRegistrySection"
            Me.DialogResult = DialogResult.OK
        End Sub

        Public Sub OpenBankruptEstateSection() Implements IManagerReportPreviewExternal.OpenBankruptEstateSection
            ' Same pattern for the bankruptcy estate section.
            _requestedSection = "OpenBankruptEstateSection"
            Me.DialogResult = DialogResult.OK
        End Sub

        Public Sub OpenBankruptEstatePersonalSection() Implements IManagerReportPreviewExternal.OpenBankruptEstatePersonalSection
            ' Same pattern for the personal variant of the estate section.
            _requestedSection = "OpenBankruptEstatePersonalSection"
            Me.DialogResult = DialogResult.OK
        End Sub

        Public Sub OpenCurrentClaimsSection() Implements IManagerReportPreviewExternal.OpenCurrentClaimsSection
            ' Same pattern for the current claims section.
            _requestedSection = "OpenCurrentClaimsSection"
            Me.DialogResult = DialogResult.OK
        End Sub

        Public Sub OpenCreditorMeetingSection() Implements IManagerReportPreviewExternal.OpenCreditorMeetingSection
            ' Same pattern for the creditor meeting section.
            _requestedSection = "OpenCreditorMeetingSection"
            Me.DialogResult = DialogResult.OK
        End Sub

        Public Sub OpenDebtorDebtsSection() Implements IManagerReportPreviewExternal.OpenDebtorDebtsSection
            ' Same pattern for the debtor debts section.
            _requestedSection = "OpenDebtorDebtsSection"
            Me.DialogResult = DialogResult.OK
        End Sub

        Public Sub OpenActionsSection() Implements IManagerReportPreviewExternal.OpenActionsSection
            ' Same pattern for the actions section.
            _requestedSection = "OpenActionsSection"
            Me.DialogResult = DialogResult.OK
        End Sub

        Public Sub OpenMailsSection() Implements IManagerReportPreviewExternal.OpenMailsSection
            ' Same pattern for the mails section.
            _requestedSection = "OpenMailsSection"
            Me.DialogResult = DialogResult.OK
        End Sub

#End Region

#Region "Инструменты на вкладке Арбитраж"

        Public Function OpenFolderDialog(auType As String) As String Implements IGenerateReportInPDFExternal.OpenFolderDialog
            Return RunFunc(
                Function()
                    Dim folderPath = String.Empty
                    Invoke(
                        Sub()
                            ' The folder dialog starts at the configured root folder only when
                            ' that folder exists.
                            Using dialog = New FolderBrowserDialog
                                If Directory.Exists(OBVEVO.Common.Settings.Instance.AFMRoot) Then dialog.SelectedPath = OBVEVO.Common.Settings.Instance.AFMRoot

                                If dialog.ShowDialog(Me) = DialogResult.OK AndAlso Not String.IsNullOrEmpty(dialog.SelectedPath) Then
                                    folderPath = dialog.SelectedPath
                                End If
                            End Using
                        End Sub)
                    ' A cancelled dialog leaves the path empty, and ToJson turns that into an
                    ' empty string rather than a quoted "".
                    Return ToJson(folderPath)
                End Function)
        End Function

        Public Function OpenFolder(auType As String) As String Implements IGenerateReportInPDFExternal.OpenFolder
            Return RunFunc(
                Function()
                    Dim filePath As String = String.Empty
                    Invoke(
                        Sub()
                            Using dialog = New OpenFileDialog
                                ' Here the argument is used as the dialog's initial directory, and
                                ' the selected file name is returned as JSON.
                                dialog.InitialDirectory = auType
                                If dialog.ShowDialog(Me) = DialogResult.OK Then
                                    filePath = dialog.FileName
                                End If
                            End Using
                        End Sub)
                    Return ToJson(filePath)
                End Function)
        End Function

        Public Function AskAndCreateDirectory(auType As String) As String Implements IGenerateReportInPDFExternal.AskAndCreateDirectory
            Return RunFunc(
                Function()
                    Dim IsCreated As Boolean
                    Invoke(
                        Sub()
                            ' The argument is a folder path, and its last segment is shown in the
                            ' question. Declining leaves IsCreated False, so the page gets
                            ' "false".
                            If Alert.OkCancel(Me, $"Папки с названием {Path.GetFileName(auType)} не существует. Создать и продолжить?") Then
                                Try
                                    Directory.CreateDirectory(auType)
                                Catch ex As Exception
                                    Dim message = $"Не удалось создать путь {auType}"
                                    Alert.ErrorMessage(Me, ex)
                                    _log.Error(message, ex)
                                End Try
                                ' The result is whether the folder exists after the attempt. A
                                ' failed creation shows and logs the error and then yields
                                ' "false".
                                IsCreated = Directory.Exists(auType)
                            End If
                        End Sub)
                    Return ToJson(IsCreated)
                End Function)
        End Function

        ''' <summary>
        ''' Метод проверяет существование папки по пути auType, если он пуст, то возвращается True, т.к. это является признаком того, что файловое хранилище ещё не создано
        ''' </summary>
        ''' <param name="auType">путь до папки с файловым хранилищем</param>
        ''' <returns>Если папка существует или строка - пустая, то возвращается True, иначе False</returns>
        Public Function ValidatePath(auType As String) As Boolean Implements IGenerateReportInPDFExternal.ValidatePath
            ' Empty means the file storage has not been set up yet, which counts as valid. In VB,
            ' Nothing compares equal to String.Empty, so a null path also returns True.
            If auType = String.Empty Then Return True
            Return Directory.Exists(auType)
        End Function

        ''' <summary>
        ''' Действия на нажатие кнопки в окне выбора адресата
        ''' </summary>
        Public Sub OnClickSelectDocumentRecipient() Implements IManagerReportPreviewExternal.OnClickSelectDocumentRecipient
            ' Only records a statistic, and requires the global controller to be a MainController.
            DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.ReportPreviewRecipients, Nothing)
        End Sub

        ''' <summary>
        ''' Для тестового аккаунта в пробной версии накладывает водяной знак на PDF-отчет
        ''' </summary>
        Private Shared Sub ApplyTrialWatermark(managerProcedureId As Guid, pdfFileName As String)
            ' The manager's name is compared with one fixed test-account name. The comparison runs
            ' whatever the trial state.
            Dim isTestAU As Boolean = CBool(IIf(ManagerBO.GetManagerName(ManagerProcedureBO.GetByManProcId(managerProcedureId).ManagerProcedure.FirstOrDefault.manager_id, False, Nothing, False, Nothing).Equals("Тестов Тест Тестович"), True, False))

            ' The watermark is applied only in a trial host for that test account. The watermarked
            ' copy overwrites the given PDF, and deleting the intermediate file ignores errors.
            If Launcher.Host.IsTrial Then
                If isTestAU Then
                    Dim watermarkedPdfPath = ComBO.GeneratePdfWithWatermark(pdfFileName)
                    File.Copy(watermarkedPdfPath, pdfFileName, True)
                    Try
                        File.Delete(watermarkedPdfPath)
                    Catch
                    End Try
                End If
            End If
        End Sub

        Public Sub AlertInfo(text As String) Implements IManagerReportPreviewExternal.AlertInfo
            ' Returns at once. The info box is shown from a thread-pool task, so the caller never
            ' waits for the user.
            Task.Run(
                Sub()
                    Alert.Info(Me, text)
                End Sub)
        End Sub

        ''' <summary>
        ''' Обработка подстановки данных в verticaltable вынесена в отдельный метод.
        ''' Метод добавлен, чтобы подставлять печать АУ в word-формат отчета.
        ''' </summary>
        ''' <param name="html">html представление отчета</param>
        ''' <param name="htmlFolderPath">путь для хранения изображений через которые заменяем img-тэги</param>
        ''' <param name="img">размер изображения</param>
        Private Overloads Sub ReplaceHtmlTagsByWordTags(ByVal html As String, ByVal htmlFolderPath As String,
                                                        Optional ByRef img As Size = Nothing)
            ' Leaves the HTML unchanged. When the page contains a manager-sign img tag and the
            ' manager has a signature image, it saves that image as manager_sign.png and reports
            ' its scaled size through the ByRef parameter.
            Dim vignette As Image = Nothing
            Dim signStream As MemoryStream = Nothing
            Try
                ' Only the signature PNG is handled, so the loop runs once.
                Dim listOfClasses As New List(Of String) From {"manager_sign.png"}
                Dim width As Integer = 110
                Dim height As Integer = 110
                Dim managerProcedureData = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)

                For Each cl In listOfClasses
                    ' The pattern needs single quotes around data-src and a " />" ending, as the
                    ' page emits them.
                    Dim imgRegEx As String = "<img data-src='" & cl & "'(.*?) />"
                    Dim imageRegex = New Regex(imgRegEx)

                    If imageRegex.Match(html).Success Then
                        If cl = "manager_sign.png" Then
                            Dim manager = ManagerBO.GetById(managerProcedureData.manager_id).Manager(0)
                            If Not manager.Issign_imageNull Then
                                signStream = New MemoryStream(manager.sign_image)
                                ' The stream must stay open while the Image is in use, so both are
                                ' disposed together in Finally, after the image has been saved.
                                vignette = Image.FromStream(signStream)
                            End If
                        End If

                        If Not IsNothing(vignette) Then
                            Dim filePath As String = Path.Combine(htmlFolderPath, cl)
                            ' The size is scaled proportionally to fit 110x110. For example, a
                            ' 220x110 image gives 110x55.
                            If Not IsNothing(img) Then img = GeneratorUtil.ProportionalScaleImage(vignette, width, height, 0.0)
                            vignette.Save(filePath, ImageFormat.Png)
                        End If
                    End If
                Next
            Catch ex As Exception
                ' Any failure is only logged. The caller then goes on with the size it already
                ' had, and no PNG is written.
                _log.ErrorFormat("Ошибка при сохранении изображений во временную папку: {0}", ex)
            Finally
                If vignette IsNot Nothing Then vignette.Dispose()
                If signStream IsNot Nothing Then signStream.Dispose()
            End Try
        End Sub

        ''' <summary>
        ''' удаляет символ перехода строки и заменяет его на пробел
        ''' </summary>
        Private Function AddSpacesToHtml(ByVal html As String) As String
            ' Turns every CRLF into a space and trims, so regexes whose "." does not match
            ' newlines can match markup that spanned several lines. A lone LF is left as is.
            Return html.Replace(vbCrLf, " ").Trim()
        End Function

        ''' <summary>
        ''' Метод заменяет html-представление отчета на word-тэги, которые в дальнейшем используются
        ''' для корректной конвертации html в doc
        ''' </summary>
        ''' <param name="html">html представление отчета</param>
        ''' <param name="fileName">название файла</param>
        ''' <param name="htmlFolderPath">путь для хранения изображений через которые заменяем img-тэги</param>
        ''' <param name="imgSize">размер изображения</param>
        Private Overloads Function ReplaceHtmlTagsByWordTags(ByVal html As String, ByVal fileName As String,
                                                             ByVal htmlFolderPath As String, ByVal imgSize As Size,
                                                             Optional ByVal isOneLineVignettes As Boolean = False) As String
            ' Works on a flattened copy of the HTML. Signature containers and signature img tags
            ' are replaced by Word shape tags that point into "<fileName>_files", each with an id
            ' from a running counter starting at 0.
            Dim htmlAddLine As String = AddSpacesToHtml(html)

            Try
                Dim listOfClasses As New List(Of String) From {"manager_sign.png"}
                Dim img As Integer = 0
                For Each cl In listOfClasses
                    If cl = "manager_sign.png" Then
                        'Заменяем для подписи
                        Dim signRegex = New Regex("(<div class=""manager-sign-img-container"")(.*?)(</div>)", RegexOptions.IgnoreCase Or RegexOptions.Multiline)

                        If signRegex.IsMatch(htmlAddLine) Then
                            For Each match As Match In signRegex.Matches(htmlAddLine)
                                Dim posRegex = New Regex("(?<=(<div\sclass=)(.*?)(left:\s))(.*?)(?=;)", RegexOptions.IgnoreCase Or RegexOptions.Multiline)

                                ' All shape tags refer to the same manager_sign.png. Only the
                                ' counter value given as the id differs between them.
                                Dim imgTag As String = GeneratorUtil.CreateShapeTagById(cl, imgSize.Width, imgSize.Height, CStr(img), fileName & "_files")
                                img += 1

                                ' When the flag is set, o:title attributes are stripped from the
                                ' tag. ConvertHtmlToWord passes False.
                                If isOneLineVignettes Then
                                    Dim titlePattern As String = "o:title=""(.*?)"""
                                    Dim titleRegex = New Regex(titlePattern)
                                    imgTag = titleRegex.Replace(imgTag, String.Empty)
                                End If

                                htmlAddLine = htmlAddLine.Replace(match.Value, imgTag)
                            Next
                        End If

                        Dim imgRegEx As String = "<img data-src='" & cl & "'(.*?) />"
                        Dim imageRegex = New Regex(imgRegEx)

                        ' The presence test runs on the original HTML, while the replacement runs
                        ' on the flattened copy.
                        If imageRegex.Match(html).Success Then
                            ' The leading <br/> puts the signature shape on its own line below the
                            ' preceding text.
                            Dim imgTag As String = "<br/>" & GeneratorUtil.CreateShapeTagById(cl, imgSize.Width, imgSize.Height, CStr(img), fileName & "_files")
                            img += 1

                            If isOneLineVignettes Then
                                Dim titlePattern As String = "o:title=""(.*?)"""
                                Dim titleRegex = New Regex(titlePattern)
                                imgTag = titleRegex.Replace(imgTag, String.Empty)
                            End If

                            ' Regex.Replace swaps every matching img tag for this same tag.
                            htmlAddLine = Regex.Replace(htmlAddLine, imgRegEx, imgTag)
                        End If
                    End If
                Next

            Catch ex As Exception
                ' On error the text replaced so far is returned and only the error is logged.
                _log.ErrorFormat("Ошибка при замене html-тэгов на word-тэги: {0}", ex)
            End Try

            Return htmlAddLine
        End Function

        Public Function OpenSuggestionVUForm() As String Implements IManagerReportPreviewExternal.OpenSuggestionVUForm
            Throw New NotSupportedException()
        End Function

        ''' <summary>
        ''' Открытие папки с готовыми отчетами
        ''' </summary>
        ''' <param name="reportId">идентификатор процедуры</param>
        ''' <param name="fileStorage">Папка файлового хранилища</param>
        Public Sub OpenReportFolder(reportId As String, fileStorage As String) Implements IManagerReportPreviewExternal.OpenReportFolder
            Dim tmp_ManProcId As Guid

            ' The id must parse as a GUID, or an ArgumentException reaches the page. The parsed
            ' id, not _manProcId, is what the controller uses.
            If Not Guid.TryParse(reportId, tmp_ManProcId) Then
                Throw New ArgumentException("Неверный формат идентификатора процеруды")
            End If

            _MReportController.OpenReportFolder(tmp_ManProcId, fileStorage, Me)
        End Sub

        ''' <summary>
        ''' Проверяет, существует ли путь к отчёту из БД в папке отчёта в файловом хранилище АУ
        ''' </summary>
        Public Function IsReportDocExist(reportJsonString As String) As String Implements IManagerReportPreviewExternal.IsReportDocExist
            Dim report As OBVEVO.Domain.MassReport.Report = JsonConvert.DeserializeObject(Of OBVEVO.Domain.MassReport.Report)(reportJsonString)
            ' The stored file name is resolved inside this procedure's report folder, and the
            ' file's existence is returned as a JSON boolean.
            Return JsonConvert.SerializeObject(File.Exists(_MReportController.GetReportFullPath(_manProcId, report.FileName)))
        End Function

#End Region

        Private Sub FormMangerProps_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
            ' Only a user close asks the page to save its section settings. Its script calls back
            ' into SaveSectionsSettingsInDB before the tokens are cancelled.
            If e.CloseReason = CloseReason.UserClosing Then
                wbManagerReportPreview.InvokeScript("window.formExternal.saveSectionsSettingsInDB();")
            End If
            ' Cancelling stops RunFunc tasks that have not started, and OnCommandCompleted sends
            ' no callback for cancelled tasks.
            _cancellationTokenSource.Cancel()
        End Sub

#Region "Методы формирования документов"

        ''' <summary>
        ''' Runs on a thread-pool task started by PrintReport. Its progress calls marshal to the UI
        ''' thread, and the finished .doc is copied into the procedure storage folder matching the
        ''' chosen storage.
        ''' </summary>
        Private Sub PrintWordReport(html As String, saveToDefault As Boolean, ByVal preferredCreationPath As AMAFileStorage, ByVal openAfterCreate As Boolean, Optional reportPath As String = Nothing)
            ' Локально задаём сохранение по-умолчанию
            _saveToDefault = saveToDefault
            _reportPath = reportPath
            StartProgress(Me, "Отчет арбитражного управляющего", "Подготовка документа")
            Dim htmlString As String

            Try
                htmlString = ConvertHtmlToWord(html, preferredCreationPath)
                ShowProgressMessage("Копируем отчет в файловое хранилище")
                ' ConvertHtmlToWord already ensured this folder, and the copy overwrites any file
                ' of the same name.
                Dim pathAfterCopy = Path.Combine(FileStorageBO.GetProcedureFolderPath(_manProcId), AMAFileStorageExtension.GetFolderName(preferredCreationPath))
                File.Copy(htmlString, Path.Combine(pathAfterCopy, Path.GetFileName(htmlString)), True)
                'Переделываем путь на новый
                htmlString = Path.Combine(pathAfterCopy, Path.GetFileName(htmlString))
                ShowProgressMessage("Открываем файл с отчетом")
                DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.ReportPreviewOpenMSWord, Nothing)
            Catch ex As Exception
                ' On failure the path is cleared, so nothing is opened or logged afterwards.
                htmlString = String.Empty
                ShowProgressError(Me, ex.Message, ex)
            End Try

            ' Закрываем прогресс
            CloseProgress()
            ' The document is opened and a generation log entry written only when the caller asked
            ' to open it.
            If Not String.IsNullOrEmpty(htmlString) Then
                If openAfterCreate Then
                    Process.Start(htmlString)
                    Dim reportName = (New FileInfo(htmlString)).Name
                    LogsController.AddInfoToLogAboutGenerationDocument(_manProcId, _parentDocId, reportName, htmlString)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Always converts through the temp store. The PDF is made next to the .doc with the same
        ''' base name, so "R (2).doc" yields "R (2).pdf".
        ''' </summary>
        Private Sub PrintPdfReport(html As String, saveToDefault As Boolean, pdfSavePath As String, openFolderAfterCreate As Boolean, Optional reportPath As String = Nothing)
            _reportPath = reportPath
            _saveToDefault = saveToDefault
            _openFolderAfterCreate = openFolderAfterCreate
            _pdfSavePath = pdfSavePath
            StartProgress(Me, "Отчет арбитражного управляющего", "Подготовка документа")
            Try
                Dim docString = ConvertHtmlToWord(html, AMAFileStorage.TempReportStore)
                Dim pdfString = Path.Combine(Path.GetDirectoryName(docString), $"{Path.GetFileNameWithoutExtension(docString)}.pdf")

                ShowProgressMessage($"Создаем PDF файл {Path.GetFileNameWithoutExtension(pdfString)}")
                If ComBO.TryConvertDocToPdf(docString, pdfString) Then
                    ' Выбираем папку и сохраняем
                    Dim defaultReportFolderPath As String = String.Empty
                    ' An explicit save path wins. Otherwise the PDF goes into the "Отчеты"
                    ' subfolder of the procedure's storage folder.
                    If Not String.IsNullOrEmpty(_pdfSavePath) Then
                        defaultReportFolderPath = _pdfSavePath
                    Else
                        defaultReportFolderPath = Path.Combine(FileStorageBO.GetProcedureFolderPath(_manProcId), "Отчеты")
                    End If
                    Dim saveReportFilePath = Path.Combine(defaultReportFolderPath, Path.GetFileName(pdfString))

                    ' The copy overwrites an existing file, and the watermark is applied to this
                    ' copy rather than to the temp original.
                    File.Copy(pdfString, saveReportFilePath, True)

                    ApplyTrialWatermark(_manProcId, saveReportFilePath)

                    If _openFolderAfterCreate Then
                        Process.Start(defaultReportFolderPath)
                    End If

                    ShowProgressMessage("Открываем файл с отчетом")

                    ' Открываем полученный отчет
                    If Not String.IsNullOrEmpty(saveReportFilePath) Then
                        Process.Start(saveReportFilePath)
                        Dim reportName = (New FileInfo(saveReportFilePath)).Name
                        LogsController.AddInfoToLogAboutGenerationDocument(_manProcId, _parentDocId, reportName, saveReportFilePath)
                    End If
                Else
                    ShowProgressMessage("Произошла ошибка при формированиие отчета в PDF")
                End If
            Catch ex As Exception
                ShowProgressError(Me, ex.Message, ex)
            End Try

            ' Закрываем прогресс
            CloseProgress()

            ' Sent after the progress window closes, including when conversion failed.
            DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.ManagerReportPDF, Nothing)
        End Sub

        Private Sub EditReportDocument(reportId As String, saveToDefault As Boolean, Optional reportPath As String = Nothing)
            _reportPath = reportPath
            _saveToDefault = saveToDefault
            Try
                Dim exporter = New ManagerDocumentGenerator()
                ' The generator receives the current time rather than _reportDate, together with
                ' the stored path, the default-save flag and the page's report id.
                exporter.GenerateDocument(_manProcId, Now, _reportPath, _saveToDefault, reportId, False, "")
                DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.ReportPreviewOpenMSWord, Nothing)
            Catch ex As Exception
                ' The error box is shown and the exception rethrown, so the task faults and the
                ' page receives a fail callback.
                Alert.ShowErrorBox(ex, Nothing)
                Throw
            End Try
        End Sub

#End Region

#Region "Выполнение команд из JS"

        ''' <summary>
        ''' Builds window.externalObj.success or fail with the task id, which matches the string
        ''' RunFunc returned. The result is inserted as a raw script expression, so it has to be
        ''' JSON text.
        ''' </summary>
        Private Sub SendCommandResult(commandTask As Task, result As String)
            Try
                If wbManagerReportPreview.IsHandleCreated Then
                    Dim script As String
                    If commandTask.Status = TaskStatus.RanToCompletion Then
                        script = String.Format("window.externalObj.success('{0}', {1});", JsonConvert.SerializeObject(commandTask.Id), result)
                    Else
                        script = String.Format("window.externalObj.fail('{0}', {1});", JsonConvert.SerializeObject(commandTask.Id), result)
                    End If
                    If Not IsDisposed Then
                        ' Continuations run on pool threads, so the script call is marshalled
                        ' through the browser control. It is skipped once the form is disposed.
                        If InvokeRequired Then
                            wbManagerReportPreview.Invoke(Sub() wbManagerReportPreview.InvokeScript(script))
                        Else
                            wbManagerReportPreview.InvokeScript(script)
                        End If
                    End If
                End If
            Catch ex As Exception
            End Try
        End Sub

        Private Sub HandleCommandError(ex As Exception, func As Func(Of String))
        End Sub

        Public Function RunAction(work As System.Action) As String
            ' Wraps the action as a function that returns an empty string, so it shares RunFunc's
            ' id and callback handling.
            Return RunFunc(
                Function()
                    work.Invoke()
                    Return String.Empty
                End Function)
        End Function

        Public Function RunFunc(func As Func(Of String)) As String
            ' The token is passed to Task.Run and checked on entry, so work queued before the form
            ' closed does not run after it.
            Dim token = _cancellationTokenSource.Token
            Dim commandTask = Task.Run(Of String)(
                Function()
                    token.ThrowIfCancellationRequested()
                    Try
                        Return func.Invoke()
                    Catch ex As Exception
                        HandleCommandError(ex, func)
                        ' Rethrowing faults the task, which sends the page a fail callback through
                        ' OnCommandCompleted.
                        Throw
                    End Try
                End Function, token)
            ' The continuation, not the caller, sends the result. The returned id is the numeric
            ' Task.Id as text, while BackgroundWorker commands use GUIDs.
            commandTask.ContinueWith(AddressOf OnCommandCompleted)
            Return CStr(commandTask.Id)
        End Function

        Private Function GetTaskResult(commandTask As Task(Of String)) As String
            ' Reading Result on a faulted or cancelled task would throw, so those cases give an
            ' empty string.
            If commandTask.Status <> TaskStatus.RanToCompletion Then
                Return String.Empty
            End If
            Return commandTask.Result
        End Function

        Private Sub OnCommandCompleted(commandTask As Task(Of String))
            ' Cancelled tasks get no callback at all. Faulted ones are logged and reported to the
            ' page through fail with an empty result.
            If Not commandTask.IsCanceled Then
                If commandTask.IsFaulted Then
                    _log.Error("Произошла ошибка при обработке команды", commandTask.Exception)
                End If
                SendCommandResult(commandTask, GetTaskResult(commandTask))
            End If
        End Sub

        Private Function ToJson(value As Object) As String
            Dim json As String
            ' Empty or null strings become an empty string instead of "" or null. For example,
            ' "abc" becomes "\"abc\"", False becomes "false" and an empty list becomes "[]".
            If TypeOf value Is String Then
                json = If(String.IsNullOrEmpty(CStr(value)), String.Empty, JsonConvert.SerializeObject(value))
            Else
                json = If(value Is Nothing, String.Empty, JsonConvert.SerializeObject(value))
            End If
            Return json
        End Function

#End Region

        Public Function PrintReport(html As String, saveToDefault As Boolean, storageName As String, openAfterCreate As Boolean, Optional reportPath As String = Nothing) As String Implements IManagerReportPreviewExternal.PrintReport
            Dim preferredCreationPath As AMAFileStorage
            ' The storage name is parsed case-insensitively. An unknown name leaves the enum at
            ' its zero value, and the document is still produced.
            [Enum].TryParse(Of AMAFileStorage)(storageName, True, preferredCreationPath)
            Return RunAction(Sub() PrintWordReport(html, saveToDefault, preferredCreationPath, openAfterCreate, reportPath))
        End Function

        Public Function PrintReportInPDF(html As String, saveToDefault As Boolean, pdfSavePath As String, openFolderAfterCreate As Boolean, Optional reportPath As String = Nothing) As String Implements IManagerReportPreviewExternal.PrintReportInPDF
            ' Runs PrintPdfReport on the thread pool; the page gets the task id and later a
            ' callback.
            Return RunAction(Sub() PrintPdfReport(html, saveToDefault, pdfSavePath, openFolderAfterCreate, reportPath))
        End Function

        Public Function EditReport(reportId As String, saveToDefault As Boolean, Optional reportPath As String = Nothing) As String Implements IManagerReportPreviewExternal.EditReport
            ' Runs EditReportDocument on the thread pool, where a generator failure turns into a
            ' fail callback.
            Return RunAction(Sub() EditReportDocument(reportId, saveToDefault, reportPath))
        End Function

        Public Function GetDefaultSelectedRecipients() As String Implements IManagerReportPreviewExternal.GetDefaultSelectedRecipients
            Return RunFunc(
                Function()
                    Dim recipients As New List(Of DefaultRecipientsModel)
                    ' Adds the court recipient found in the current buffer, if any. Otherwise the
                    ' list stays empty and the page receives "[]".
                    Dim courtRecipient = RecipientsBuilder.GetCourtRecipientFromBuffer(_dataBuffer)
                    If courtRecipient IsNot Nothing Then
                        recipients.Add(courtRecipient)
                    End If
                    Return ToJson(recipients)
                End Function)
        End Function

#Region "Методы для отображения данных на секциях отчёта"

        ''' <summary>
        ''' Получение содержимого раздела дата и время формирования отчета
        ''' </summary>
        Public Function SectionDateReport() As String Implements IPreviewDataExternal.SectionDateReport
            ' Uses the same renderer as SectionManagerInfo_RI_RD, so both return the manager model
            ' for the report date.
            Return RunFunc(Function() ToJson(DataReportRenderController.Арбитражный_управляющий(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого раздела информация о должнике - реструктуризация
        ''' </summary>
        Public Function SectionDebtorInfo_RI() As String Implements IPreviewDataExternal.SectionDebtorInfo_RI
            ' Several sections, including accounts, marriage, marital status and bank cards,
            ' return this same debtor model. The page picks the part it needs.
            Return RunFunc(Function() ToJson(DataReportRenderController.Должник(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого раздела информация о производстве - реструктуризация
        ''' </summary>
        Public Function SectionProcedureInfo_RI() As String Implements IPreviewDataExternal.SectionProcedureInfo_RI
            ' Returns the court-case model, the same one the RD and work sections receive.
            Return RunFunc(Function() ToJson(DataReportRenderController.Судебное_дело(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого раздела информация о производстве - РД
        ''' </summary>
        Public Function SectionProcedureInfo_RD() As String Implements IPreviewDataExternal.SectionProcedureInfo_RD
            ' Identical to the restructuring variant; only the page's section name differs.
            Return RunFunc(Function() ToJson(DataReportRenderController.Судебное_дело(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого секций арбитражного управляющего - реструктуризация, РД
        ''' </summary>
        Public Function SectionManagerInfo_RI_RD() As String Implements IPreviewDataExternal.SectionManagerInfo_RI_RD
            ' Same manager model as SectionDateReport.
            Return RunFunc(Function() ToJson(DataReportRenderController.Арбитражный_управляющий(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого раздела привлеченные специалисты - реструктуризация
        ''' </summary>
        Public Function SectionManagerTeam_RI() As String Implements IPreviewDataExternal.SectionManagerTeam_RI
            ' Team data for the report date from the current buffer.
            Return RunFunc(Function() ToJson(DataReportRenderController.Привлеченные_специалисты(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого раздела привлеченные специалисты - РД
        ''' </summary>
        Public Function SectionManagerTeam_RD() As String Implements IPreviewDataExternal.SectionManagerTeam_RD
            ' Same team model as the restructuring variant.
            Return RunFunc(Function() ToJson(DataReportRenderController.Привлеченные_специалисты(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого раздела жалобы на действия АУ - реструктуризация
        ''' </summary>
        Public Function SectionManagerAppeals_RI() As String Implements IPreviewDataExternal.SectionManagerAppeals_RI
            ' Appeals model from the current buffer and report date.
            Return RunFunc(Function() ToJson(DataReportRenderController.Жалобы_На_Действия_АУ(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого раздела жалобы на действия АУ - РД
        ''' </summary>
        Public Function SectionManagerAppeals_RD() As String Implements IPreviewDataExternal.SectionManagerAppeals_RD
            ' Same appeals model as the restructuring variant.
            Return RunFunc(Function() ToJson(DataReportRenderController.Жалобы_На_Действия_АУ(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого раздела сведения о расчетных счетах должника - реструктуризация
        ''' </summary>
        Public Function SectionDebtorAccounts_RI() As String Implements IPreviewDataExternal.SectionDebtorAccounts_RI
            ' Accounts are taken from the debtor model rather than from a separate renderer.
            Return RunFunc(Function() ToJson(DataReportRenderController.Должник(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого раздела информация о собрании - реструктуризация
        ''' </summary>
        Public Function SectionCreditorMeeting_RI() As String Implements IPreviewDataExternal.SectionCreditorMeeting_RI
            ' Same meetings model as SectionCreditorMeetingsSummary and SectionCreditorMeeting_RD.
            Return RunFunc(Function() ToJson(DataReportRenderController.Собрания(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого раздела конкурсная масса - реструктуризация
        ''' </summary>
        Public Function SectionBankruptEstate_RI() As String Implements IPreviewDataExternal.SectionBankruptEstate_RI
            ' Citizen property model, shared with the RD variant.
            Return RunFunc(Function() ToJson(DataReportRenderController.Имущество_Гражданина(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого раздела конкурсная масса - РД
        ''' </summary>
        Public Function SectionBankruptEstate_RD() As String Implements IPreviewDataExternal.SectionBankruptEstate_RD
            ' Same property model as the restructuring variant.
            Return RunFunc(Function() ToJson(DataReportRenderController.Имущество_Гражданина(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого раздела инвентаризация
        ''' </summary>
        Public Function SectionBankruptEstateInventory() As String Implements IPreviewDataExternal.SectionBankruptEstateInventory
            ' Inventory model, shared with the RD variant.
            Return RunFunc(Function() ToJson(DataReportRenderController.Инвентаризация_имущества(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого раздела инвентаризация - РД
        ''' </summary>
        Public Function SectionBankruptEstateInventory_RD() As String Implements IPreviewDataExternal.SectionBankruptEstateInventory_RD
            ' Same inventory model as SectionBankruptEstateInventory.
            Return RunFunc(Function() ToJson(DataReportRenderController.Инвентаризация_имущества(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого раздела оценка имущества - реструктуризация
        ''' </summary>
        Public Function SectionBankruptEstateEstimate_RI() As String Implements IPreviewDataExternal.SectionBankruptEstateEstimate_RI
            ' Estimate model, shared with the RD variant.
            Return RunFunc(Function() ToJson(DataReportRenderController.Оценка_имущества(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого раздела оценка имущества - РД
        ''' </summary>
        Public Function SectionBankruptEstateEstimate_RD() As String Implements IPreviewDataExternal.SectionBankruptEstateEstimate_RD
            ' Same estimate model as the restructuring variant.
            Return RunFunc(Function() ToJson(DataReportRenderController.Оценка_имущества(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого раздела сведения о продаже имущества - реструктуризация
        ''' </summary>
        Public Function SectionBankruptEstateSales_RI() As String Implements IPreviewDataExternal.SectionBankruptEstateSales_RI
            ' Property sales model for the report date.
            Return RunFunc(Function() ToJson(DataReportRenderController.Сведения_о_продаже_имущества(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого секции сведения о дебиторской задолженности должника - реструктуризация
        ''' </summary>
        Public Function SectionDebtorDebt_RI() As String Implements IPreviewDataExternal.SectionDebtorDebt_RI
            ' Receivables model for the report date.
            Return RunFunc(Function() ToJson(DataReportRenderController.Сведения_о_дебиторке(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого секции информация о принятых мерах - реструктуризация
        ''' </summary>
        Public Function SectionManagerMeasuresRI() As String Implements IPreviewDataExternal.SectionManagerMeasuresRI
            ' Measures model, shared with the RD variant.
            Return RunFunc(Function() ToJson(DataReportRenderController.Информация_о_мерах(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого секции информация о принятых мерах - РД
        ''' </summary>
        Public Function SectionManagerMeasuresRD() As String Implements IPreviewDataExternal.SectionManagerMeasuresRD
            ' Same measures model as SectionManagerMeasuresRI.
            Return RunFunc(Function() ToJson(DataReportRenderController.Информация_о_мерах(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого секции реестродержатель
        ''' </summary>
        Public Function SectionCreditorRegistryOwner_RI_RD() As String Implements IPreviewDataExternal.SectionCreditorRegistryOwner_RI_RD
            ' Registry-holder model, used for both procedure variants.
            Return RunFunc(Function() ToJson(DataReportRenderController.Реестродержатель(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого секции формирование реестра - реструктуризация
        ''' </summary>
        Public Function SectionCreditorRegistryPublications() As String Implements IPreviewDataExternal.SectionCreditorRegistryPublications
            ' The four registry sections all return this same registry-formation model.
            Return RunFunc(Function() ToJson(DataReportRenderController.Формирование_реестра(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого секции формирование реестра - РД
        ''' </summary>
        Public Function SectionCreditorRegistryPublications_RD() As String Implements IPreviewDataExternal.SectionCreditorRegistryPublications_RD
            ' Same registry-formation model as SectionCreditorRegistryPublications.
            Return RunFunc(Function() ToJson(DataReportRenderController.Формирование_реестра(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого секции формирование реестра - сведения о тк - реструктуризация
        ''' </summary>
        Public Function SectionCreditorRegistryDataAboutTK_RI() As String Implements IPreviewDataExternal.SectionCreditorRegistryDataAboutTK_RI
            ' Data about the registry is taken from the same registry-formation model.
            Return RunFunc(Function() ToJson(DataReportRenderController.Формирование_реестра(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого секции формирование реестра - сведения о тк - РД
        ''' </summary>
        Public Function SectionCreditorRegistryDataAboutTK_RD() As String Implements IPreviewDataExternal.SectionCreditorRegistryDataAboutTK_RD
            ' Same registry-formation model as the restructuring variant.
            Return RunFunc(Function() ToJson(DataReportRenderController.Формирование_реестра(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого секции сведения о требованиях кредиторов - реструктуризация
        ''' </summary>
        Public Function SectionCreditorRegistryClaims_RI() As String Implements IPreviewDataExternal.SectionCreditorRegistryClaims_RI
            ' Creditor claims model, shared with the RD variant.
            Return RunFunc(Function() ToJson(DataReportRenderController.Сведения_о_требованиях_кредиторов(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого секции сведения о требованиях кредиторов - РД
        ''' </summary>
        Public Function SectionCreditorRegistryClaims_RD() As String Implements IPreviewDataExternal.SectionCreditorRegistryClaims_RD
            ' Same creditor claims model as the restructuring variant.
            Return RunFunc(Function() ToJson(DataReportRenderController.Сведения_о_требованиях_кредиторов(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого секции сведения о текущих требованиях - реструктуризация
        ''' </summary>
        Public Function SectionCurrentClaims_RI() As String Implements IPreviewDataExternal.SectionCurrentClaims_RI
            ' Current claims model, shared with the RD variant.
            Return RunFunc(Function() ToJson(DataReportRenderController.Сведения_о_текущих_требованиях(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого секции сведения о текущих требованиях - РД
        ''' </summary>
        Public Function SectionCurrentClaims_RD() As String Implements IPreviewDataExternal.SectionCurrentClaims_RD
            ' Same current claims model as the restructuring variant.
            Return RunFunc(Function() ToJson(DataReportRenderController.Сведения_о_текущих_требованиях(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого секции финансовый анализ
        ''' </summary>
        Public Function SectionAnalyseInfo_RI() As String Implements IPreviewDataExternal.SectionAnalyseInfo_RI
            ' The financial-analysis renderer takes only the buffer, so the report date does not
            ' affect this section.
            Return RunFunc(Function() ToJson(DataReportRenderController.Финанализ(_dataBuffer)))
        End Function

        ''' <summary>
        ''' Получение содержимого секции финансовый анализ - РД
        ''' </summary>
        Public Function SectionAnalyseInfo_RD() As String Implements IPreviewDataExternal.SectionAnalyseInfo_RD
            ' Same financial-analysis model as the restructuring variant, also independent of the
            ' report date.
            Return RunFunc(Function() ToJson(DataReportRenderController.Финанализ(_dataBuffer)))
        End Function

        ''' <summary>
        ''' Получение содержимого секции о заключении брака
        ''' </summary>
        Public Function SectionMarriageInfo() As String Implements IPreviewDataExternal.SectionMarriageInfo
            ' Marriage data comes from the shared debtor model.
            Return RunFunc(Function() ToJson(DataReportRenderController.Должник(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого секции о работниках должника
        ''' </summary>
        Public Function SectionManagerDebtorWorkers() As String Implements IPreviewDataExternal.SectionManagerDebtorWorkers
            ' Debtor workers model for the report date.
            Return RunFunc(Function() ToJson(DataReportRenderController.Работники(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого секции о работе должника
        ''' </summary>
        Public Function SectionManagerWork() As String Implements IPreviewDataExternal.SectionManagerWork
            ' Work data comes from the court-case model.
            Return RunFunc(Function() ToJson(DataReportRenderController.Судебное_дело(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого секции о семейном положении должника
        ''' </summary>
        Public Function MaritalStatusDebtor() As String Implements IPreviewDataExternal.MaritalStatusDebtor
            ' Marital status also comes from the debtor model.
            Return RunFunc(Function() ToJson(DataReportRenderController.Должник(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого секции банковские карты должника
        ''' </summary>
        Public Function SectionDebtorBankCards() As String Implements IPreviewDataExternal.SectionDebtorBankCards
            ' Bank cards are read from the debtor model for the report date.
            Return RunFunc(Function() ToJson(DataReportRenderController.Должник(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого секции сведения о поступлениях на основной счет
        ''' </summary>
        Public Function SectionReceiptsToMainAccount() As String Implements IPreviewDataExternal.SectionReceiptsToMainAccount
            ' Receipts to the main account, for the report date.
            Return RunFunc(Function() ToJson(DataReportRenderController.Поступления_на_основной_счет(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого секции сведения о поступлениях наличных средств
        ''' </summary>
        Public Function SectionCashReceipts() As String Implements IPreviewDataExternal.SectionCashReceipts
            ' Cash receipts model for the report date.
            Return RunFunc(Function() ToJson(DataReportRenderController.Поступления_наличных_средств(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого секции сведения о выплатах, имеющихся у должника
        ''' </summary>
        Public Function SectionExcludedLivingWages() As String Implements IPreviewDataExternal.SectionExcludedLivingWages
            ' Payments-to-debtor model for the report date.
            Return RunFunc(Function() ToJson(DataReportRenderController.Выплаты_должнику(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого секции расходы на процедуру
        ''' </summary>
        Public Function SectionProcedureExpense() As String Implements IPreviewDataExternal.SectionProcedureExpense
            ' Procedure expenses model for the report date.
            Return RunFunc(Function() ToJson(DataReportRenderController.Расходы_на_процедуру(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого секции отчет по мероприятиям
        ''' </summary>
        Public Function SectionActionReports() As String Implements IPreviewDataExternal.SectionActionReports
            ' Actions report model for the report date.
            Return RunFunc(Function() ToJson(DataReportRenderController.Отчет_по_мероприятиям(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого секции собрание кредиторов
        ''' </summary>
        Public Function SectionCreditorMeetingsSummary() As String Implements IPreviewDataExternal.SectionCreditorMeetingsSummary
            ' Meetings model shared with the other meeting sections.
            Return RunFunc(Function() ToJson(DataReportRenderController.Собрания(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого секции реестр исходящей корреспонденции
        ''' </summary>
        Public Function SectionMailList() As String Implements IPreviewDataExternal.SectionMailList
            ' Outgoing correspondence model for the report date.
            Return RunFunc(Function() ToJson(DataReportRenderController.Корреспонденция(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого секции иная информация
        ''' </summary>
        Public Function SectionProcedureOtherInfo() As String Implements IPreviewDataExternal.SectionProcedureOtherInfo
            ' Other-information model for the report date.
            Return RunFunc(Function() ToJson(DataReportRenderController.Иная_информация(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого секции приложения к отчету
        ''' </summary>
        Public Function SectionAttachedDocs() As String Implements IPreviewDataExternal.SectionAttachedDocs
            ' Attached documents model for the report date.
            Return RunFunc(Function() ToJson(DataReportRenderController.Приложения_к_отчету(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого секции конец отчета
        ''' </summary>
        Public Function SectionReportEnd() As String Implements IPreviewDataExternal.SectionReportEnd
            ' Report end model for the report date.
            Return RunFunc(Function() ToJson(DataReportRenderController.Конец(_dataBuffer, _reportDate)))
        End Function

        Public Function RestructuringPlan_RD() As String Implements IPreviewDataExternal.RestructuringPlan_RD
            ' The restructuring plan section is built from the buffer for the report date.
            Return RunFunc(Function() ToJson(DataReportRenderController.План_реструктуризации(_dataBuffer, _reportDate)))
        End Function

        ''' <summary>
        ''' Получение содержимого секции собрание кредиторов (отчетный период)
        ''' </summary>
        Public Function SectionCreditorMeeting_RD() As String Implements IPreviewDataExternal.SectionCreditorMeeting_RD
            ' Same meetings model as the other meeting sections.
            Return RunFunc(Function() ToJson(DataReportRenderController.Собрания(_dataBuffer, _reportDate)))
        End Function

#End Region

        Public Function GetContentModel() As String Implements IManagerReportPreviewExternal.GetContentModel
            ' Synchronous. It returns the recipient model JSON prepared by the builder for this
            ' procedure.
            Return _recipientsBuilder.GetRecipientsJson()
        End Function

        Public Function GetSearchOptions() As String Implements IManagerReportPreviewExternal.GetSearchOptions
            ' Synchronous. It returns the builder's search settings as JSON.
            Return _recipientsBuilder.GetSearchSettingsJson()
        End Function

        Public Function AddMailOut(senders As String, Optional preSelectedNumber As String = Nothing) As Boolean Implements IManagerReportPreviewExternal.AddMailOut
            Dim managerProcedureData = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)
            Dim recipients As RecipientsModel() = JsonConvert.DeserializeObject(Of RecipientsModel())(senders)
            Dim documentId As Guid = Guid.Empty
            Dim headerDocumentId As Guid = Guid.Empty
            Dim shortName As String = String.Empty
            Dim procedureId As Guid = managerProcedureData.procedure_id
            ' Derives the short code and the document ids from the procedure type. An unlisted
            ' type leaves both ids empty.
            FillDebtorInfo(procedureId, shortName, documentId, headerDocumentId)

            Dim recordEndings As String() = {"запись", "записи", "записей"}
            Dim addEndings As String() = {"будет добавлена", "будет добавлено", "будет добавлено"}
            Dim mailOutSelectText As New StringBuilder()

            Dim reccount As Integer = recipients.Length

            ' IIf evaluates both branches, so the next mail number is requested even when a number
            ' was preselected; the preselected one is then used.
            Dim mailOutNumber As String = IIf(String.IsNullOrEmpty(preSelectedNumber), MailOutBO.GetNextMailNumber(_manProcId, Nothing), preSelectedNumber)

            ' The confirmation text picks one of three word forms by count. Only a single
            ' recipient gets the mail number in the text.
            If reccount > 1 Then
                mailOutSelectText.AppendFormat("В реестр исходящей корреспонденции {0} {1}", StringUtils.GetNumEnding(reccount, addEndings), reccount)
                mailOutSelectText.AppendFormat(vbCrLf & "{0}. Продолжить?", StringUtils.GetNumEnding(reccount, recordEndings))
            ElseIf reccount = 1 Then
                mailOutSelectText.AppendFormat("В реестр исходящей корреспонденции {0} {1}", StringUtils.GetNumEnding(reccount, addEndings), reccount)
                mailOutSelectText.AppendFormat(vbCrLf & "{0} под номером {1}. Продолжить?", StringUtils.GetNumEnding(reccount, recordEndings), mailOutNumber)
            End If

            ' Zero recipients skip the prompt and return False. Otherwise records are created only
            ' when the user confirms.
            If reccount > 0 AndAlso Alert.OkCancel(Me, mailOutSelectText.ToString) Then
                GoogleAnalytics.Instance().SendAction("Превью отчета (главная форма).", "Добавить в делопроизводство", shortName)

                ' The name of the document chosen by FillDebtorInfo becomes the document name on
                ' each created record.
                Dim doc = DocumentBO.GetById(documentId).Document(0)
                _mailOutCreator.CreateRecipientMailOuts(recipients, False, True, doc.name, PartyKind.Debtor, Global.App.Tuples.RequestDescriptionBuilder.SpouseRelation.None, mailOutNumber, Guid.Empty)

                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Запрос номера новой записи реестра исходящей корреспонденции
        ''' </summary>
        Public Function GetMailOutNumber() As String Implements IManagerReportPreviewExternal.GetMailOutNumber
            ' Returns the next free outgoing-mail number for this procedure.
            Return MailOutBO.GetNextMailNumber(_manProcId, Nothing)
        End Function

        Public Function GetKO(email As String) As String Implements IManagerReportPreviewExternal.GetKO
            ' Looks up a regulation contact by the e-mail from the page.
            Return _regulationContacts.GetRegulationContactFromMimelio(email)
        End Function

        Public Function OpenContactProps(contactId As String) As String Implements IManagerReportPreviewExternal.OpenContactProps
            Return RunFunc(
                Function() As String
                    ' An unparsable or empty id shows an info message and returns an empty result.
                    Dim associationId As Guid = Util.ParseGuid(contactId)
                    If associationId = Guid.Empty Then
                        Alert.Info(Me, "Выбранная запись не найдена в таблице контрагентов.")
                        Return String.Empty
                    End If
                    Dim mdb = New ContactEditForm(associationId)

                    If mdb.ShowDialog(Me) <> DialogResult.OK Then
                        Return String.Empty
                    End If
                    ' Reloaded after OK so the returned name and address reflect the edits. The
                    ' short name is preferred, and null fields become empty parts of the address.
                    Dim recipientsModel = ContactBO.GetById(associationId, Nothing, Nothing).Contact(0)
                    Dim fullName = If(Not recipientsModel.IsContactFullNameNull, recipientsModel.ContactFullName, String.Empty)
                    Dim shortName = If(Not recipientsModel.IsshortnameNull, recipientsModel.shortname, String.Empty)
                    Dim postIndex = If(Not recipientsModel.Ispost_indexNull, recipientsModel.post_index, String.Empty)
                    Dim address = If(Not recipientsModel.Isa_addressNull, recipientsModel.a_address, String.Empty)
                    Dim region = If(Not recipientsModel.Isregion1Null, recipientsModel.region1, String.Empty)
                    Dim city = If(Not recipientsModel.IscityNull, recipientsModel.city, String.Empty)
                    Dim fullAddress = StringUtils.Address(postIndex, region, city, address)
                    Dim result = New ContactAddress(Of String, String, Guid)(If(String.IsNullOrEmpty(shortName), fullName, shortName), fullAddress, associationId)
                    Return ToJson(result)
                End Function)
        End Function

        Public Function OpenContactForm() As String Implements IManagerReportPreviewExternal.OpenContactForm
            Return RunFunc(
                Function() As String
                    Dim lookupForm = New FormLookup(New LookupSettings("Все контрагенты", New LookupFilter() {LFilters.Contacts}))
                    ' Cancelling the lookup or selecting nothing returns an empty string to the
                    ' page's callback.
                    If lookupForm.ShowDialog(Me) <> DialogResult.OK OrElse lookupForm.MyState.SelectItem Is Nothing Then
                        Return String.Empty
                    End If

                    Dim selectItem = lookupForm.MyState.SelectItem
                    Dim fullName = CStr(selectItem("ContactFullName"))
                    Dim shortName = CStr(If(IsDBNull(selectItem("shortname")), String.Empty, selectItem("shortname")))
                    Dim postIndex = CStr(If(IsDBNull(selectItem("post_index")), String.Empty, selectItem("post_index")))
                    Dim address = CStr(If(IsDBNull(selectItem("a_address")), String.Empty, selectItem("a_address")))
                    Dim region = CStr(If(IsDBNull(selectItem("region1")), String.Empty, selectItem("region1")))
                    Dim city = CStr(If(IsDBNull(selectItem("city")), String.Empty, selectItem("city")))
                    ' A null contact id becomes Guid.Empty. Null address fields become empty
                    ' strings before the address is assembled, and the short name is preferred
                    ' over the full name.
                    Dim contactIdValue As Object = If(IsDBNull(selectItem("contact_id")), CObj(Guid.Empty), selectItem("contact_id"))
                    Dim selectedContactId As Guid = CType(contactIdValue, Guid)
                    Dim fullAddress = StringUtils.Address(postIndex, region, city, address)
                    Return ToJson(New ContactAddress(Of String, String, Guid)(If(String.IsNullOrEmpty(shortName), fullName, shortName), fullAddress, selectedContactId))
                End Function)
        End Function

    End Class
End Namespace
