' Drives the personal manager report preview: a browser control loads the report page and gets
' this form as its scripting object, so the page's script calls the public methods here. Data
' requests and report generation go through CallAsync, which starts a BackgroundWorker and returns
' a callback id at once. Edit requests go through RunFormActionAsync, whose worker switches back
' to the UI thread to show a modal dialog and rebuild the affected report section. Every worker
' ends by pushing (callbackId, data) to window.externalObj.success, where "error" marks a failure.
' Report output goes through SaveReport (HTML template plus signature image, converted to .doc),
' then either opens the .doc or converts it to PDF. The entry points set fields such as
' scanfilename, _withSign and the PDF destination before the worker starts, and the worker reads
' them afterwards.
Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization
Imports GARTARO.Data.CS.AttachedFile
Imports GARTARO.Data.CS.CustomMessageBox
Imports GARTARO.Data.CS.CustomMessageBox.Controller
Imports GARTARO.Data.CS.CustomMessageBox.Forms
Imports GARTARO.Data.CS.FA.BO
Imports GARTARO.Data.CS.FA.Controllers
Imports GARTARO.Data.CS.FA.Forms
Imports GARTARO.Data.CS.RegulationContacts.BO
Imports GARTARO.MassReport.Interfaces
Imports GARTARO.MassReport.Forms
Imports GARTARO.ReportPreviewPersonal.Report
Imports GARTARO.ReportPreviewPersonal.Report.Controllers
Imports GARTARO.ReportPreviewPersonal.Report.Forms
Imports GARTARO.ReportPreviewPersonal.Report.Helpers
Imports GARTARO.ReportPreviewPersonal.Report.Models
Imports Addresses
Imports App.ContractValidation
Imports Dismissal
Imports Interop.Datamart
Imports Interop.Instruction
Imports log4net
Imports Newtonsoft.Json
Imports OBVEVO.Analytics
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.Declension
Imports OBVEVO.Domain.FA
Imports OBVEVO.Domain.Logs
Imports OBVEVO.Domain.ManagerReportPreview.RestructuringPlan
Imports OBVEVO.Domain.MassReport
Imports OBVEVO.RecipientsSerialization
Imports OBVEVO.Reports
Imports OBVEVO.Reports.BO
Imports OBVEVO.SharpUtils
Imports OBVEVO.UIBase
Imports OBVEVO.UIBase.Lookup
Imports OBVEVO.UIBase.Lookup.StandartLookup
Imports OBVEVO.WebForms.Browsers
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Interfaces
Imports OBVEVO.WebForms.Model

Namespace CreditorClaims
Partial Public Class ManagerReportPreviewForm
    Implements IManagerReportPreviewExternal, IGenerateReportInPDFExternal

    Private Const ManagerReportPreviewPersonalIndexName As String = "managerReportPreviewPersonal.index.html"
    ''' <summary>
    ''' Signature file name from the last EditReport/Print* call; BackgroundEditReport hands it to
    ''' the document generator on the worker thread.
    ''' </summary>
    Private scanfilename As String = Nothing

    ''' <summary>
    ''' Built once for this procedure; supplies the JSON for the recipient search settings and the
    ''' recipient table of the mailing dialog.
    ''' </summary>
    Private ReadOnly _recipientsBuilder As RecipientsBuilder
    ''' <summary>
    ''' Creates outgoing-correspondence records for AddMailOut; bound to this form and this
    ''' procedure in the constructor.
    ''' </summary>
    Private ReadOnly _mailOutManager As MailOutManager

    ''' <summary>
    ''' Key of the manager procedure that nearly every lookup, save and file path in this form is
    ''' built from.
    ''' </summary>
    Private ReadOnly _manProcId As Guid
    ''' <summary>
    ''' Used only as the documentation id when a generated .doc or .pdf is written to the document
    ''' log.
    ''' </summary>
    Private ReadOnly _documentationId As Guid

#Region "Параметры сохранения отчета"
    ''' <summary>
    ''' PDF destination chosen on the page; ExportPdfReport falls back to the procedure's "Отчеты"
    ''' storage folder when this is empty.
    ''' </summary>
    Private fileDirForSavingInReestr As String = String.Empty
    ''' <summary>
    ''' When True, ExportPdfReport opens the destination folder in the shell after copying the PDF
    ''' there.
    ''' </summary>
    Private openFolderAfterSaving As Boolean = False
#End Region

    ''' <summary>
    ''' Backs GetKO; built with the database connection, the analytics link setting and the current
    ''' license id.
    ''' </summary>
    Private ReadOnly _regulationContactsBO As RegulationContactsBO

    ''' <summary>
    ''' Holds the quarterly mass-report logic: status, actions, attached documents, signing and
    ''' printing of approved reports.
    ''' </summary>
    Private ReadOnly _massReportController As IMassReportController

    Private _printApproved As Boolean
    ''' <summary>
    ''' Inverse of the isEfrsbSetting constructor argument; the page reads it through
    ''' GetOpenMassReportVisibility.
    ''' </summary>
    Private IsArbitrApproved As Boolean
    ''' <summary>
    ''' Chooses the file naming in SaveReport during PDF export: False for a dated working copy,
    ''' True for the approved-report name.
    ''' </summary>
    Private n_PrintApprovedReport As Boolean

    Private ReadOnly _log As ILog = log4net.LogManager.GetLogger(GetType(ManagerReportPreviewForm))
    ''' <summary>
    ''' Set by the Open*Section methods just before they close the dialog with OK, so the caller can
    ''' tell which section to open next.
    ''' </summary>
    Public SelectedSection As String = String.Empty
    ''' <summary>
    ''' Date the report data is prepared for. GetViewContent can replace it, and the date dialog
    ''' updates it through a ByRef argument.
    ''' </summary>
    Public ReportDate As Date = Date.Now

    ''' <summary>
    ''' Latest edit-form worker. A newer call replaces it, and the completion handler clears it only
    ''' if it still points to the worker that finished.
    ''' </summary>
    Private _formWorker As BackgroundWorker
    ''' <summary>
    ''' Whether the manager's signature goes into the generated document; set by each report entry
    ''' point before its worker starts.
    ''' </summary>
    Private _withSign As Boolean = False

    ''' <summary>
    ''' Конструктор
    ''' </summary>
    Sub New(manProcId As Guid, documentationId As Guid, massReportController As GARTARO.MassReport.Core.MassReportController, isEfrsbSetting As Boolean)

        ' Этот вызов является обязательным для конструктора.
        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
        _massReportController = massReportController

        ' Both helpers are tied to the procedure id here and are not rebuilt, so the form serves
        ' exactly one procedure for its lifetime.
        _recipientsBuilder = New RecipientsBuilder(manProcId)
        _mailOutManager = New MailOutManager(Me, manProcId)

        _manProcId = manProcId
        _documentationId = documentationId
        ' With an EFRSB setting the "open mass report" button is hidden on the page, and without
        ' one it is shown.
        IsArbitrApproved = Not (isEfrsbSetting)

        ' The contacts helper needs the current license id together with the global connection and
        ' the analytics link from settings.
        Dim licenseId As String = LicenseManager2.CurrentLicense.license_id
        _regulationContactsBO = New RegulationContactsBO(DB.g_Connection, OBVEVO.Common.Settings.Instance.ALinkAnalytics, licenseId)

        ' The page handles its own scrolling, so the control's scroll bars are turned off.
        wbManagerReportPreview.ScrollBarsEnabled = False
        ' Makes the public members of this form callable from the page's script, which is how
        ' every request in this class arrives.
        wbManagerReportPreview.ObjectForScripting = Me

    End Sub

#Region "Запросы из javascript"

    ''' <summary>
    ''' Получение HTML контента
    ''' </summary>
    Public Function GetViewContent(Optional ByVal reportDateText As String = "") As String Implements IManagerReportPreviewExternal.GetViewContent
        ' An empty argument keeps the current ReportDate. Text that Date.Parse cannot read under
        ' the current culture throws before any work starts.
        If Not String.IsNullOrEmpty(reportDateText) Then
            ReportDate = Date.Parse(reportDateText)
        End If
        ' Returns only the callback id; the serialized report data reaches the page later through
        ' window.externalObj.success.
        Return CallAsync("GetViewContent")
    End Function

    ''' <summary>
    ''' Получение настроек отчета
    ''' </summary>
    ''' <returns></returns>
    Public Function GetReportPreviewOptions() As String Implements IManagerReportPreviewExternal.GetReportPreviewOptions
        ' Indexing row 0 means a missing procedure row throws instead of yielding empty settings.
        Dim managerProcedure = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)

        ' Settings are derived from the procedure row and sent to the page as Json.NET JSON.
        Return JsonConvert.SerializeObject(ManagerReportSettingHelper.GetManagerReportSettings(managerProcedure))
    End Function

    Public Function GetSectionsSettings() As String Implements IManagerReportPreviewExternal.GetSectionsSettings
        Dim managerProcedure = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)
        ' Returns the stored section layout string unchanged, or an empty string when the column
        ' is NULL so the page can fall back to defaults.
        If Not managerProcedure.Ismanager_report_personal_settingsNull() Then
            Return managerProcedure.manager_report_personal_settings
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Overwrites the stored layout with whatever string the page sends; the value is not parsed
    ''' here.
    ''' </summary>
    Public Sub SaveSectionsSettingsInDB(settings As String) Implements IManagerReportPreviewExternal.SaveSectionsSettingsInDB
        Dim data = ManagerProcedureBO.GetByManProcId(_manProcId)
        data.ManagerProcedure(0).manager_report_personal_settings = settings
        ManagerProcedureBO.Update(data, Nothing)
    End Sub

    ''' <summary>
    '''    Получение пути к файловому хранилищу для отчетов
    ''' </summary>
    ''' <returns></returns>
    Public Function GetFoldersForReportDocs() As String Implements IManagerReportPreviewExternal.GetFoldersForReportDocs
        ' False selects the working-document storage path; GetFoldersForApprovedReportDocs passes
        ' True for the approved-report path.
        Dim reportDocsPath = AttachedFileHelper.GetCurrentFilesPath(_manProcId, False)

        ' The folder is created before its path is returned, so the page gets a path that already
        ' exists.
        If Not Directory.Exists(reportDocsPath) Then
            Directory.CreateDirectory(reportDocsPath)
        End If

        If Not String.IsNullOrEmpty(reportDocsPath) Then
            Return reportDocsPath
        End If

        Return String.Empty
    End Function

    Public Function GetFoldersForApprovedReportDocs() As String
        ' Same flow as GetFoldersForReportDocs, but for the storage path of approved reports.
        Dim reportDocsPath = AttachedFileHelper.GetCurrentFilesPath(_manProcId, True)

        If Not Directory.Exists(reportDocsPath) Then
            Directory.CreateDirectory(reportDocsPath)
        End If

        If Not String.IsNullOrEmpty(reportDocsPath) Then
            Return reportDocsPath
        End If

        Return String.Empty
    End Function

    ''' <summary>
    ''' Получение видимости кнопки 'Открыть МПС'
    ''' </summary>
    Public Function GetOpenMassReportVisibility() As Boolean Implements IManagerReportPreviewExternal.GetOpenMassReportVisibility
        Return IsArbitrApproved
    End Function

    ''' <summary>
    '''  Вывод сообщений с возможность выбора 'Да'/'Нет'
    ''' </summary>
    Public Function AlertYesNo(message As String) As String Implements IManagerReportPreviewExternal.AlertYesNo
        ' The controller's yes/no answer is serialized to JSON so the script gets a value it can
        ' parse.
        Return JsonConvert.SerializeObject(_massReportController.AlertYesNo(Me, message))
    End Function

    Public Function GetReportStatus() As String Implements IManagerReportPreviewExternal.GetReportStatus
        ' Reads the mass-report record for this procedure so the page can show its status.
        Dim massReport As Report = _massReportController.GetByManProcId(_manProcId)

        ' With no stored report, the page still gets a placeholder: status value 0, this
        ' procedure, the current manager, and IsTooEarly from the deadline check on the end of the
        ' current quarter.
        If massReport Is Nothing Then
            massReport = New Report With {
                .Status = CType(0, ReportStatus),
                .ManProcId = _manProcId,
                .ManagerId = WorkspaceState.CurrentManagerId,
                .IsTooEarly = QuarterHelper.IsDeadline(QuarterHelper.GetQuarterByDate(Date.Now).EndDate)
            }
        End If

        Return JsonConvert.SerializeObject(massReport)
    End Function

    Public Function IsAMALite() As String Implements IManagerReportPreviewExternal.IsAMALite
        ' The lite-edition flag is sent as a JSON boolean.
        Return JsonConvert.SerializeObject(OBVEVO.Common.Common.g_IsLite)
    End Function

    Public Function GetSupportActive() As String Implements IManagerReportPreviewExternal.GetSupportActive
        ' The license is reinitialised first so MaxSupportDate is current.
        WorkspaceState.InitializeLicense()
        ' Only the date parts are compared, so support that ends today still counts as active
        ' (compare result 0 gives true).
        Return JsonConvert.SerializeObject(Date.Compare(WorkspaceState.MaxSupportDate.Date, Date.Now.Date) >= 0)
    End Function

    Public Sub ShowShowInactiveSupportWarning() Implements IManagerReportPreviewExternal.ShowShowInactiveSupportWarning
        Dim form As New SupportActivationForm
        ' Shown modally over this form; the page waits for the call to return.
        form.ShowDialog(Me)
    End Sub

    Public Sub UpdateReportStatus(data As String)
        ' The page sends the whole report as JSON; ApproveDate is always replaced with the current
        ' time, whatever the page sent.
        Dim massReport As Report = JsonConvert.DeserializeObject(Of Report)(data)
        massReport.ApproveDate = Date.Now
        _massReportController.UpdateReports(New List(Of Report) From {massReport})
        ' Repaints the form after the controller has saved the change.
        Refresh()
    End Sub

    ''' <summary>
    '''   Сообщение от javascript о новом Действии
    ''' </summary>
    Public Sub CatchReportAction(actionJson As String) Implements IManagerReportPreviewExternal.CatchReportAction
        ' Actions come from the page as JSON and go to the controller without a second argument.
        Dim action As MassReportAction = JsonConvert.DeserializeObject(Of MassReportAction)(actionJson)
        _massReportController.CatchAction(action, Nothing)
        Refresh()
    End Sub

    ''' <summary>
    '''   Открыть инструкцию.
    ''' </summary>
    Public Sub OpenInstruction(procedureName As String) Implements IManagerReportPreviewExternal.OpenInstruction
        Dim instructionUrl As String
        ' The comparison ignores case through ToLower. An empty name, or any other procedure name,
        ' opens the other instruction.
        If Not String.IsNullOrEmpty(procedureName) AndAlso procedureName.ToLower() = "реструктуризация долгов" Then
            instructionUrl = InstructionUrlHelper.GetUrl(CType(42, InstructionUrlIds))
        Else
            instructionUrl = InstructionUrlHelper.GetUrl(CType(41, InstructionUrlIds))
        End If

        ' OpenSite falls back to Internet Explorer when the default browser cannot be launched.
        OpenSite(instructionUrl)
    End Sub

    ''' <summary>
    '''   Получить полный путь к файлу отчета.
    ''' </summary>
    Public Function GetReportFullPath(manProcIdText As String, fileName As String) As String
        Dim manprocId As Guid
        ' The id comes from script as text, so bad input throws ArgumentException here rather than
        ' reaching the controller.
        If Not Guid.TryParse(manProcIdText, manprocId) Then
            Throw New ArgumentException("Неверный идентификатор процедуры")
        End If

        Return _massReportController.GetReportFullPath(manprocId, fileName)
    End Function
#End Region

    ''' <summary>
    '''   Открыть форму вложенных документов
    ''' </summary>
    Public Function OpenAttachedDocsArbitrForm(reportJson As String) As String Implements IManagerReportPreviewExternal.OpenAttachedDocsArbitrForm
        Dim massReport As Report = JsonConvert.DeserializeObject(Of Report)(reportJson)
        ' The controller's result from the attached-documents dialog is returned to the page as
        ' JSON.
        Return JsonConvert.SerializeObject(_massReportController.OpenAttachedDocsForm(massReport, Me))
    End Function

    ''' <summary>
    '''   Подготовить документы к выгрузке в Мой Арбитр
    ''' </summary>
    Public Sub PrepareDocumentsForMyArbitr(manProcIdText As String) Implements IManagerReportPreviewExternal.PrepareDocumentsForMyArbitr
        Dim id As Guid
        Dim errorMessage As String = String.Empty

        ' On a bad id the user sees a warning, and the exception still goes back to the calling
        ' script.
        If Not Guid.TryParse(manProcIdText, id) Then
            errorMessage = "Неверный идентификатор процедуры"
            Alert.Warning(Me, errorMessage)
            Throw New ArgumentException(errorMessage)
        End If

        Try
            ' A controller failure is also shown as a warning with its message and then rethrown
            ' to the script.
            _massReportController.PrepareDocumentsForMyArbitr(id)
        Catch ex As Exception
            errorMessage = String.Format("{0}", ex.Message)
            Alert.Warning(Me, errorMessage)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    '''   Открыть форму подписания
    ''' </summary>
    Public Sub OpenDocSignForm(manProcIdText As String) Implements IManagerReportPreviewExternal.OpenDocSignForm
        Dim id As Guid

        ' Same id check as GetReportFullPath; controller exceptions are rethrown to the page
        ' unchanged.
        If Not Guid.TryParse(manProcIdText, id) Then
            Throw New ArgumentException("Неверный идентификатор процедуры")
        End If

        Try
            _massReportController.OpenDocSignForm(id)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub OpenSite(url As String)
        Try
            ' Opens the URL with the shell's default handler.
            WinAPIWrapper.ShellExecute(url)
        Catch ex As Exception
            ' The failure is logged before the fallback runs; if the fallback also fails, that
            ' exception reaches the caller.
            _log.ErrorFormat("Ошибка при открытии сайта URL: {0}, Сообщение об ошибке: {1}", url, ex.Message)
            ' Если не получилось открыть сайт в браузере по умолчанию, попробуем открыть его в IE
            Process.Start("iexplore.exe", url)
        End Try
    End Sub

    Public Function GetKO(request As String) As String Implements IManagerReportPreviewExternal.GetKO
        ' Добавляем КО
        Return _regulationContactsBO.GetRegulationContactFromMimelio(request)
    End Function

    Public Function GetCreditorRegistyContent() As String Implements IManagerReportPreviewExternal.GetCreditorRegistyContent
        ' Runs on a worker like GetViewContent. bw_DoWork has no branch for this name, so the
        ' worker sends back its Data as is, which is Nothing here.
        Return CallAsync("GetCreditorRegistyContent")
    End Function

    Public Function GetCurrentRegistryContent() As String Implements IManagerReportPreviewExternal.GetCurrentRegistryContent
        ' Same path as GetCreditorRegistyContent: the callback id now, the worker's Data later.
        Return CallAsync("GetCurrentRegistryContent")
    End Function

    Public Function GetHeaderInfo() As String Implements IManagerReportPreviewExternal.GetHeaderInfo
        ' Builds the report header from the procedure, its debtor, its manager and its procedure
        ' type. The header document id is looked up from the manager's document id.
        Dim managerProcedure = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure.FirstOrDefault()
        Dim debtor = DeptorBO.GetById(managerProcedure.deptor_id).Deptor.FirstOrDefault()
        Dim manager = ManagerBO.GetById(managerProcedure.manager_id).Manager.FirstOrDefault()
        Dim procedure = ProcedureBO.GetById(managerProcedure.procedure_id, Nothing).Procedure.FirstOrDefault()
        Dim documentId = HeaderDataHelper.GetDocumentId(managerProcedure.manager_id)
        Dim headerDocumentId = HeaderDataHelper.GetHeaderDocumentId(documentId)
        Dim managerData = HeaderDataHelper.BuildManagerData(managerProcedure, debtor, manager, procedure)
        ' The header table is built from the stored header rows filled with managerData, then
        ' serialized for the page.
        Return JsonConvert.SerializeObject(HeaderDataHelper.BuildHeaderTable(HeaderBO.GetTableByDocumentId(documentId, managerData, managerProcedure), headerDocumentId))
    End Function

    Public Sub OpenReportSettings() Implements IManagerReportPreviewExternal.OpenReportSettings
        Dim form As New FormProperties
        ' Hidden tabs are removed and the report tab is selected, so the properties dialog opens
        ' on the report settings.
        form.RemoveHiddenTabs()
        form.SelectTab("TabReport")
        form.ShowDialog(Me)
    End Sub

    Public Sub OpenReport(reportJson As String) Implements IManagerReportPreviewExternal.OpenReport
        Dim massReport As Report = JsonConvert.DeserializeObject(Of Report)(reportJson)
        ' The report object comes from the page as JSON; opening it is left to the mass-report
        ' controller.
        _massReportController.OpenReport(massReport, Me)
    End Sub

    Public Function GetManagerSign() As String Implements IManagerReportPreviewExternal.GetManagerSign
        Dim signBase64 As String
        ' The manager is reached through this procedure's manager_id; a missing procedure or
        ' manager row throws.
        Dim manager As ManagerDS.ManagerRow = ManagerBO.GetById(ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0).manager_id).Manager(0)

        ' NULL image data gives an empty string, which the page can treat as "no signature".
        If manager.Issign_imageNull() Then
            signBase64 = String.Empty
        Else
            Try
                ' The stored bytes are base64-encoded for embedding in the page; for example 3
                ' bytes become 4 characters.
                signBase64 = Convert.ToBase64String(New MemoryStream(manager.sign_image).ToArray())
            Catch ex As Exception
                ' A failed conversion is logged and also gives an empty string, so the page never
                ' receives a partial value.
                _log.ErrorFormat("Ошибка при получении подписи АУ: {0}", ex)
                signBase64 = String.Empty
            End Try
        End If

        Return signBase64
    End Function

    Public Sub SendStatistic(statisticName As String) Implements IManagerReportPreviewExternal.SendStatistic
        Dim controller As MainController = CType(AMABaseController.Instance, MainController)

        ' Only this exact lower-case name sends a statistic; any other name is ignored.
        If statisticName = "исключенияизкм" Then
            controller.DoSendStatisticToDatamart(CType(286, DMStatisticSections), Nothing)
        End If
    End Sub

    Public Sub SendStatisticToDatamart(sectionId As Integer) Implements IManagerReportPreviewExternal.SendStatisticToDatamart
        Dim section As DMStatisticSections
        ' Negative ids are ignored. Enum.TryParse on a numeric string accepts any other number,
        ' whether or not the enum defines it.
        If sectionId >= 0 AndAlso [Enum].TryParse(CStr(sectionId), section) Then
            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(section, Nothing)
        End If
    End Sub

    ''' <summary>
    '''   Получить номер письма
    ''' </summary>
    ''' <returns>Номер письма в реестре исходящей корреспонденции</returns>
    Public Function GetMailOutNumber() As String Implements IManagerReportPreviewExternal.GetMailOutNumber
        ' Fetches the next outgoing mail number for this procedure without reserving it.
        Return MailOutBO.GetNextMailNumber(_manProcId, Nothing)
    End Function

    ''' <summary>
    '''   Получение дефолтных получателей
    ''' </summary>
    Public Function GetDefaultSelectedRecipients() As String Implements IManagerReportPreviewExternal.GetDefaultSelectedRecipients
        Dim recipients As New List(Of DefaultRecipientsModel)
        ' The court is the only default recipient. If no court model can be built, the page gets
        ' an empty JSON array.
        Dim defaultRecipient As DefaultRecipientsModel = RecipientsBuilder.CreateCourtRecipientModel(_manProcId)

        If defaultRecipient IsNot Nothing Then
            recipients.Add(defaultRecipient)
        End If

        Return JsonConvert.SerializeObject(recipients)
    End Function

    ''' <summary>
    '''   Добавить в Реестр исходящей корреспонденции
    ''' </summary>
    ''' <param name="recipientsJson">Выбранные получатели документа</param>
    ''' <param name="mailNumber">Номер исходящего документа</param>
    ''' <returns>Результат добавления в реестр (Добавлено в реестр - true)</returns>
    Public Function AddMailOut(recipientsJson As String, Optional mailNumber As String = Nothing) As Boolean Implements IManagerReportPreviewExternal.AddMailOut

        ' Row 0 of the procedure supplies procedure_id, which picks the documentation used for the
        ' mail entries.
        Dim manProcData = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)
        Dim recepients As RecipientsModel() = JsonConvert.DeserializeObject(Of RecipientsModel())(recipientsJson)

        Dim documentationId As Guid = Guid.Empty
        Dim documentId As Guid = Guid.Empty
        Dim procedureShortName As String = String.Empty
        Dim procedureId As Guid = manProcData.procedure_id
        ' Fills the short name and documentation ids by procedure type; for a type not listed they
        ' keep their empty start values.
        GetDocumentData(procedureId, procedureShortName, documentationId, documentId)

        ' Сообщение для пользователя
        Dim recordForms As String() = {"запись", "записи", "записей"}
        Dim addedForms As String() = {"будет добавлена", "будет добавлено", "будет добавлено"}
        Dim sb_message As New StringBuilder
        Dim qt As Integer = recepients.Length
        ' IIf evaluates both branches, so the next mail number is always fetched, even when the
        ' page supplies one.
        Dim number As String = CStr(IIf(String.IsNullOrEmpty(mailNumber), MailOutBO.GetNextMailNumber(_manProcId, Nothing), mailNumber))

        ' With several recipients the message gives the count only; one number is shown only for a
        ' single recipient.
        If qt > 1 Then
            sb_message.AppendFormat("В реестр исходящей корреспонденции {0} {1}", StringUtils.GetNumEnding(qt, addedForms), qt)
            sb_message.AppendFormat(vbCrLf & "{0}. Продолжить?", StringUtils.GetNumEnding(qt, recordForms))
        ElseIf qt = 1 Then
            sb_message.AppendFormat("В реестр исходящей корреспонденции {0} {1}", StringUtils.GetNumEnding(qt, addedForms), qt)
            sb_message.AppendFormat(vbCrLf & "{0} под номером {1}. Продолжить?", StringUtils.GetNumEnding(qt, recordForms), number)
        End If

        ' Добавляем в Реестр исходящей корреспонденции
        If qt > 0 AndAlso Alert.OkCancel(Me, sb_message.ToString) Then
            GoogleAnalytics.Instance().SendAction("Превью отчета (главная форма).", "Добавить в делопроизводство", procedureShortName)
            ' The mail entries take their document name from the documentation row chosen by
            ' GetDocumentData.
            Dim documentModel As DocumentDS.DocumentRow = DocumentBO.GetById(documentationId).Document(0)
            ' One outgoing record per recipient, using the chosen number, with the debtor as party
            ' kind and no spouse relation.
            _mailOutManager.CreateMailOuts(recepients, False, True, documentModel.name, PartyKind.Debtor, App.Tuples.RequestDescriptionBuilder.SpouseRelation.None, number, Guid.Empty)
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub ManagerReportPreviewForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The form is fitted to the screen before the page starts loading.
        ChangeFormSizeOnLoad()
        ' Loading the page starts the script, which then calls back into this form for data.
        wbManagerReportPreview.Navigate(PathHelper.ManagerReportPreviewPersonalIndexPath)
    End Sub

    Private Sub ChangeFormSizeOnLoad()
        ' Without an owner there is nothing to measure against, so the designer size is kept.
        If Not Me.Owner Is Nothing Then
            Dim workArea As Rectangle = Screen.FromControl(Me.Owner).WorkingArea

            'Подгоняем размер формы в соответствии с рабочей областью экрана
            Dim height As Integer = Me.Size.Height
            Dim width As Integer = Size.Width

            ' Each side is only shrunk to fit the working area. For example 1200x900 on a 1920x860
            ' work area becomes 1200x860.
            If (height > workArea.Height) Then height = workArea.Height
            If (width > workArea.Width) Then width = workArea.Width

            Me.Size = New Size(width, height)
        End If
    End Sub

    ''' <summary>
    ''' Получение HTML контента
    ''' </summary>
    Private Function PrepareViewContent() As String
        ' Runs on a worker thread from bw_DoWork and collects the whole personal report for
        ' ReportDate.
        Try
            Return JsonConvert.SerializeObject(ManagerReportData.PreparePersonal(_manProcId, ReportDate))
        Catch ex As Exception
            ' On failure the user sees a message box and the page gets an empty string instead of
            ' "error".
            _log.ErrorFormat(String.Format("Ошибка при подготовке данных для показа отчёта: {0}", ex))
            MessageBox.Show("Произошла ошибка при подготовке данных для показа отчёта")
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Получение данных для заполнения поисковых настроек в форме рассылки
    ''' </summary>
    ''' <returns>Json объекта с полями поисковых настроек</returns>
    Public Function GetSearchOptions() As String Implements IManagerReportPreviewExternal.GetSearchOptions
        ' JSON for the search fields of the mailing dialog, taken from the recipients builder.
        Return _recipientsBuilder.BuildSearchSettingsJson()
    End Function

    ''' <summary>
    ''' Получение данных для заполнения таблицы в рассылке адресатам
    ''' </summary>
    ''' <returns>Json объекта с получателями</returns>
    Public Function GetContentModel() As String Implements IManagerReportPreviewExternal.GetContentModel
        ' JSON rows for the mailing dialog's recipient table.
        Return _recipientsBuilder.BuildRecipientsJson()
    End Function

#Region "Асинхронное получение данных для формы"
    ''' <summary>
    ''' Получаем сведения о документации в зависимости от типа процедуры
    ''' </summary>
    Private Sub GetDocumentData(ByRef procedureId As Guid,
                                ByRef procedureShortName As String,
                                ByRef documentationId As Guid,
                                ByRef documentId As Guid)
        ' сведения о документации
        Dim doc_3_2 As New Guid("00000032-0000-0000-0000-000000000000")
        Dim doc_1015 As New Guid("000003f7-0000-0000-0000-000000000000")

        Dim doc_461 As New Guid("000001cd-0000-0000-0000-000000000000")
        Dim doc_1124 As New Guid("00000464-0000-0000-0000-000000000000")
        Dim doc_435 As New Guid("000001b3-0000-0000-0000-000000000000")
        Dim doc_1157 As New Guid("00000485-0000-0000-0000-000000000000")
        Dim doc_436 As New Guid("000001b4-0000-0000-0000-000000000000")
        Dim doc_1171 As New Guid("00000495-0000-0000-0000-000000000000")
        Dim doc_470 As New Guid("000001cd-0000-0000-0000-000000000000")
        Dim doc_1325 As New Guid("0000052d-0000-0000-0000-000000000000")

        ' Выставляем переменные в зависимости от процедуры
        Select Case procedureId
            Case New Guid("00000005-0000-0000-0000-000000000000")
                procedureShortName = "Н"
                documentationId = doc_3_2
                documentId = doc_1015

            Case New Guid("00000006-0000-0000-0000-000000000000")
                procedureShortName = "КП"
                documentationId = doc_461
                documentId = doc_1124

            Case New Guid("00000009-0000-0000-0000-000000000000")
                procedureShortName = "РД"
                documentationId = doc_435
                documentId = doc_1157

            Case New Guid("0000000A-0000-0000-0000-000000000000")
                procedureShortName = "РИ"
                documentationId = doc_436
                documentId = doc_1171

            ' This type shares its documentation and document ids with the previous one and
            ' differs only in the short name.
            Case New Guid("0000000B-0000-0000-0000-000000000000")
                procedureShortName = "УД"
                documentationId = doc_436
                documentId = doc_1171

            Case New Guid("00000008-0000-0000-0000-000000000000")
                procedureShortName = "ОД"
                documentationId = doc_470
                documentId = doc_1325
        End Select

    End Sub

    Private Function CallAsync(operation As String) As String
        ' Operations that need no input pass Nothing as their data.
        Return CallAsync(operation, Nothing)
    End Function

    Private Function CallAsync(ByVal operation As String, data As String) As String
        ' Each call gets its own worker, so several operations can run at once and finish in any
        ' order. The callback id tells the page which result is which.
        Dim worker As New BackgroundWorker()

        ' The handlers are attached per worker and removed again in bw_RunWorkerCompleted.
        AddHandler worker.DoWork, AddressOf bw_DoWork
        AddHandler worker.RunWorkerCompleted, AddressOf bw_RunWorkerCompleted
        Dim args As BwFormArgs
        args = Nothing
        ' FormName is fixed for this path; FormOperation picks the branch in bw_DoWork, and Data
        ' carries the template or other input.
        args.FormName = "FormManagerReportPreview"
        args.FormOperation = operation
        args.CallbackId = Guid.NewGuid()
        args.Data = data
        worker.RunWorkerAsync(args)
        ' The page keeps this id and matches it with the id passed later to
        ' window.externalObj.success.
        Return args.CallbackId.ToString
    End Function

    Private Sub bw_DoWork(sender As Object, e As DoWorkEventArgs)
        ' The argument packs the operation, the callback id and the input data; the same value
        ' goes back as the result.
        Dim args As BwFormArgs = CType(e.Argument, BwFormArgs)

        If TypeOf sender Is BackgroundWorker Then
            Try
                ' Operations with no Case here come back with their input Data unchanged.
                Select Case args.FormOperation
                    Case "GetViewContent"
                        args.Data = PrepareViewContent()
                    Case "EditReport"
                        BackgroundEditReport(args)
                        args.Data = String.Empty
                    Case "PrintReport"
                        BackgroundPrintReport(args)
                        args.Data = String.Empty
                    Case "PrintApprovedReport"
                        ' The boolean print result reaches the page as the text "True" or "False".
                        args.Data = CStr(BackgroundPrintApprovedReport(args))
                    Case "PrintReportInPDF"
                        ' ExportPdfReport catches its own errors, so the statistic after it is
                        ' sent even when the PDF was not produced.
                        ExportPdfReport(args)
                        args.Data = String.Empty
                        CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(CType(215, DMStatisticSections), Nothing)
                End Select

                e.Result = args
            Catch ex As Exception
                ' Any exception from the chosen branch turns into the "error" marker, so the page
                ' still gets a reply for its callback id.
                args.Data = "error"
                e.Result = args
            End Try
        End If
    End Sub

    ''' <summary>
    ''' BackgroundWorker raises this on the thread that started the worker, so the browser control
    ''' can be used directly here.
    ''' </summary>
    Private Sub bw_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
        Dim worker As BackgroundWorker = Nothing
        worker = TryCast(sender, BackgroundWorker)

        If worker IsNot Nothing Then
            Dim args As BwFormArgs
            args = Nothing
            Try
                args = CType(e.Result, BwFormArgs)
                ' After the browser handle is gone, for example once the form has closed, the
                ' result is dropped instead of being sent to script.
                If wbManagerReportPreview.IsHandleCreated Then
                    BrowserExtension.InvokeScript(wbManagerReportPreview,
                        "window.externalObj.success",
                         args.CallbackId,
                         args.Data)
                End If
            Catch ex As Exception
                Dim message As String = String.Format("Ошибка при загрузке данных на форму превью отчёта АУ. Название операции: {0}", args.FormOperation)
                ' A failure while delivering the result is only logged; the page gets no reply for
                ' that callback id.
                _log.Error(message, ex)
            End Try

            ' The handlers are detached and the worker disposed so finished workers do not stay
            ' reachable through this form.
            RemoveHandler worker.DoWork, AddressOf bw_DoWork
            RemoveHandler worker.RunWorkerCompleted, AddressOf bw_RunWorkerCompleted
            worker.Dispose()
        End If
    End Sub
#End Region

#Region "Открытие форм редактирования данных отчета"
    Private Sub RunFormActionAsync(args As BwFormArgs)
        ' A new worker per request; the field points to the latest one, and earlier ones still run
        ' to completion and deliver their own results.
        _formWorker = New BackgroundWorker()
        AddHandler _formWorker.DoWork, AddressOf FormWorker_DoWork
        AddHandler _formWorker.RunWorkerCompleted, AddressOf FormWorker_RunWorkerCompleted
        _formWorker.RunWorkerAsync(args)
    End Sub

    Private Shared Function EditReportDate(managerProcedure As ManagerProcedureDS.ManagerProcedureRow, ByRef selectedDate As Date, Optional owner As IWin32Window = Nothing) As String
        If managerProcedure Is Nothing Then
            Return String.Empty
        End If

        ' The earliest allowed report date is the manager resolution date, or the assignment date
        ' when the resolution is NULL.
        Dim minDate As Date = If(managerProcedure.Isassigned_manager_resoluteNull(), managerProcedure.assigned_manager_date, managerProcedure.assigned_manager_resolute)
        Dim procedureStart As Date = managerProcedure.procedure_start

        Using form As New EditReportDateForm(minDate, procedureStart)
            ' The dialog opens on the date currently in use, which is ReportDate when called from
            ' FormWorker_DoWork.
            form.SetReportDate(selectedDate)
            If form.ShowDialog(owner) = System.Windows.Forms.DialogResult.OK Then
                ' Writes back through the ByRef argument. If ResultDate does not parse, TryParse
                ' sets it to Date.MinValue.
                Date.TryParse(form.ResultDate, selectedDate)
                DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, managerProcedure.manproc_id, CType(398, DMStatisticSections), Nothing)
                If OBVEVO.Common.Settings.Instance.ShowWarningAboutCheckingDataReport Then
                    ' The warning appears only while the setting is on and the chosen date is not
                    ' today; ticking "don't show again" turns the setting off.
                    If Date.Compare(selectedDate.Date, Date.Now.Date) <> 0 Then
                        Dim warningForm As New FormMessageWithCheckBox("Вы изменили дату формирования отчета АУ" & vbCrLf & "Проверьте актуальность данных в выделенных цветом полях.", Nothing, MessageBoxIcon.Asterisk, MessageBoxButtons.OK, 450)
                        If warningForm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                            OBVEVO.Common.Settings.Instance.ShowWarningAboutCheckingDataReport = Not warningForm.DontShowAgain
                        End If
                        DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, managerProcedure.manproc_id, CType(261, DMStatisticSections), Nothing)
                    End If
                End If
                ' After a confirmed change the whole report is rebuilt for the new date, because
                ' every section may depend on it.
                Return JsonConvert.SerializeObject(ManagerReportData.PreparePersonal(managerProcedure.manproc_id, selectedDate))
            End If
        End Using

        ' Cancel gives an empty string, which leaves the page's current content in place.
        Return String.Empty
    End Function

    Private Sub FormWorker_DoWork(sender As Object, e As DoWorkEventArgs)
        Dim formArgs As BwFormArgs = CType(e.Argument, BwFormArgs)
        ' The reply keeps the request's callback id, names and operation, and starts with empty
        ' data so a branch that does nothing sends back "".
        Dim responseArgs As New BwFormArgs(formArgs.CallbackId, formArgs.FormName, formArgs.FormOperation, String.Empty)
        Dim resultData As String = String.Empty
        ' The procedure row is read on the worker thread before switching to the UI thread;
        ' branches that edit data read it again afterwards.
        Dim procedureRow As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)
        DBCommon.ProcedureForPhysical(procedureRow.procedure_id)

        Try
            ' Modal dialogs must run on the UI thread, so the whole dispatch is marshalled there.
            ' The worker thread blocks until it finishes.
            Me.Invoke(New VoidCallback(
                Sub()
                    Select Case formArgs.FormName
                        Case "OpenDateReport"
                            ' ReportDate is passed ByRef, so a confirmed date becomes the form's
                            ' report date for all later requests.
                            resultData = EditReportDate(procedureRow, ReportDate, Me)

                        Case "OpenSubsidiaryForm"
                            resultData = JsonConvert.SerializeObject(ManagerReportData.SubsidiaryDataCollect())

                        Case "OpenManagerProps"
                            Dim managerForm As New FormManagerProps(WorkspaceState.CurrentManagerId, False) With {
                                .ShowEmailWarningText = Not String.IsNullOrEmpty(procedureRow.manager_email)
                            }
                            ' The procedure row is read again after a confirmed edit so the
                            ' manager section is built from saved data.
                            If managerForm.ShowDialog() = DialogResult.OK Then
                                procedureRow = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)
                                resultData = JsonConvert.SerializeObject(ManagerReportData.ManagerDataCollect(procedureRow))
                            End If

                        Case "OpenManagerProcedureProps"
                            ' FormOperation is given to the procedure dialog as the tab to open,
                            ' and it also picks the section rebuilt below.
                            Dim procedureForm As New ManagerProcedureForm(_manProcId, formArgs.FormOperation, Nothing)
                            If procedureForm.ShowDialog(Me) = DialogResult.OK Then
                                procedureRow = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)

                                Select Case formArgs.FormOperation
                                    Case "MainTab"
                                        ' On the main tab, Data chooses between the court-case
                                        ' section and the restructuring plan. Any other value
                                        ' returns "".
                                        Select Case formArgs.Data
                                            Case String.Empty
                                                resultData = JsonConvert.SerializeObject(ManagerReportData.CourtCaseDataCollect(procedureRow))
                                            Case "Restructuring"
                                                resultData = JsonConvert.SerializeObject(ManagerReportData.RestructPlanCollect(procedureRow, ReportDate))
                                            Case Else
                                                resultData = String.Empty
                                        End Select

                                    Case "ManagerTeamTab"
                                        resultData = JsonConvert.SerializeObject(ManagerReportData.ManagerTeamDataCollect(_manProcId))

                                    Case "AppealsTab"
                                        ' Serialized with JavaScriptSerializer rather than
                                        ' Json.NET, so dates reach the page in its "\/Date(ms)\/"
                                        ' format.
                                        resultData = New JavaScriptSerializer().Serialize(ManagerReportData.AppealDataCollect(procedureRow))

                                    Case "MeasureTab"
                                        resultData = JsonConvert.SerializeObject(ManagerReportData.MeasureDataCollect(procedureRow))

                                    Case "MemoTab"
                                        ' The memo is always sent as a JSON string, with NULL
                                        ' becoming an empty string, so the page can parse it
                                        ' either way.
                                        If Not procedureRow.IsdescriptionNull() Then
                                            resultData = JsonConvert.SerializeObject(procedureRow.description)
                                        Else
                                            resultData = JsonConvert.SerializeObject(String.Empty)
                                        End If

                                    Case "OtherTab"
                                        ' On the "other" tab, Data picks the stored inventory or
                                        ' estimate text or the registry holder data; anything else
                                        ' returns "".
                                        Select Case formArgs.Data
                                            Case "Inventory"
                                                If Not procedureRow.Isinventory_dataNull() Then
                                                    resultData = JsonConvert.SerializeObject(procedureRow.inventory_data)
                                                Else
                                                    resultData = JsonConvert.SerializeObject(String.Empty)
                                                End If
                                            Case "Estimate"
                                                If Not procedureRow.Isestimate_dataNull() Then
                                                    resultData = JsonConvert.SerializeObject(procedureRow.estimate_data)
                                                Else
                                                    resultData = JsonConvert.SerializeObject(String.Empty)
                                                End If
                                            Case "RegistryHolder"
                                                resultData = JsonConvert.SerializeObject(ManagerReportData.RegistryHolderDataCollect(procedureRow))
                                            Case Else
                                                resultData = String.Empty
                                        End Select

                                    Case "PublishInfo"
                                        resultData = JsonConvert.SerializeObject(ManagerReportData.RegistryInfoDataCollect(procedureRow))
                                End Select
                            End If

                        Case "OpenDebtorProps"
                            ' This debtor section is rebuilt without a report date, while the
                            ' physical-person tab below passes ReportDate.
                            Dim debtorForm As New DebtorForm(procedureRow.manager_id, procedureRow.deptor_id, procedureRow.procedure_id)
                            If debtorForm.ShowDialog() = DialogResult.OK Then
                                resultData = JsonConvert.SerializeObject(ManagerReportData.DebtorDataCollect(procedureRow, Nothing))
                            End If

                        Case "OpenDebtorWorkersProps"
                            Dim workersForm As New WorkerListForm(procedureRow.deptor_id, procedureRow.manproc_id)
                            If workersForm.ShowDialog() = DialogResult.OK Then
                                resultData = JsonConvert.SerializeObject(ManagerReportData.WorkerDataCollect(procedureRow))
                            End If

                        Case "OpenDebtorPropsAccountsTab"
                            ' Shows the period dialog and then the accounts tab; see
                            ' BackgroundChangeReportPreview.
                            resultData = BackgroundChangeReportPreview(procedureRow)

                        Case "OpenDebtorBankCards"
                            Dim cardsForm As New DebtorCardsForm(procedureRow.deptor_id, procedureRow.procedure_id, procedureRow.manproc_id)
                            If cardsForm.ShowDialog() = DialogResult.OK Then
                                resultData = JsonConvert.SerializeObject(ManagerReportData.DebtorBankCardsDataCollect(procedureRow.deptor_id))
                            End If

                        Case "OpenDebtorPropsPhysicalTab"
                            Dim physicalForm As New DebtorForm(procedureRow.manproc_id, "DebtorPhysicalProps")
                            If physicalForm.ShowDialog() = DialogResult.OK Then
                                resultData = JsonConvert.SerializeObject(ManagerReportData.DebtorDataCollect(procedureRow, ReportDate))
                            End If

                        Case "OpenContactForm"
                            ' Opens the contact lookup over all contacts. Only an OK with a
                            ' selected row produces a result.
                            Dim lookupForm As New FormLookup(New LookupSettings("Все контрагенты", New LookupFilter() {LFilters.Contacts}, CType(0, TypeLookup)))
                            If lookupForm.ShowDialog() = DialogResult.OK AndAlso lookupForm.MyState.SelectItem IsNot Nothing Then
                                Dim fullName As String = String.Empty
                                Dim address As String = String.Empty
                                Dim shortName As String = String.Empty
                                fullName = CStr(lookupForm.MyState.SelectItem("ContactFullName"))
                                ' Missing (DBNull) columns in the selected row become empty
                                ' strings, and a missing contact_id becomes Guid.Empty.
                                shortName = CStr(IIf(IsDBNull(lookupForm.MyState.SelectItem("shortname")), String.Empty, lookupForm.MyState.SelectItem("shortname")))
                                Dim street As String = String.Empty
                                Dim region As String = String.Empty
                                Dim city As String = String.Empty
                                Dim postIndex As String = CStr(IIf(IsDBNull(lookupForm.MyState.SelectItem("post_index")), String.Empty, lookupForm.MyState.SelectItem("post_index")))
                                street = CStr(IIf(IsDBNull(lookupForm.MyState.SelectItem("a_address")), String.Empty, lookupForm.MyState.SelectItem("a_address")))
                                region = CStr(IIf(IsDBNull(lookupForm.MyState.SelectItem("region1")), String.Empty, lookupForm.MyState.SelectItem("region1")))
                                city = CStr(IIf(IsDBNull(lookupForm.MyState.SelectItem("city")), String.Empty, lookupForm.MyState.SelectItem("city")))
                                Dim contactId As Guid = CType(IIf(IsDBNull(lookupForm.MyState.SelectItem("contact_id")), Guid.Empty, lookupForm.MyState.SelectItem("contact_id")), Guid)
                                ' The address is built from postcode, region, city and street in
                                ' the address form given by value 2.
                                address = StringUtils.Address(postIndex, region, city, street, CType(2, StringUtils.AddressForm))
                                ' The short name is preferred when present, otherwise the full
                                ' name; name, address and contact id go to the page together.
                                resultData = New JavaScriptSerializer().Serialize(New ContactInfo(Of Object, String, Guid)(IIf(shortName <> String.Empty, shortName, fullName), address, contactId))
                            End If

                        Case "OpenContactProps"
                            ' The contact id arrives as text in Data; one that parses to
                            ' Guid.Empty only shows an info message and returns "".
                            Dim editedContactId As Guid = Util.ParseGuid(formArgs.Data)
                            If editedContactId <> Guid.Empty Then
                                Dim contactForm As New ContactEditForm(editedContactId)
                                If contactForm.ShowDialog(Me) = DialogResult.OK Then
                                    ' The contact is re-read after the edit dialog, so the page
                                    ' gets the saved name and address, with NULL fields as empty
                                    ' strings.
                                    Dim contact As ContactDS.ContactRow = ContactBO.GetById(editedContactId, Nothing).Contact(0)
                                    Dim contactFullName As String = CStr(IIf(Not contact.IsContactFullNameNull(), contact.ContactFullName, String.Empty))
                                    Dim contactShortName As String = CStr(IIf(Not contact.IsshortnameNull(), contact.shortname, String.Empty))
                                    Dim contactPostIndex As String = CStr(IIf(Not contact.Ispost_indexNull(), contact.post_index, String.Empty))
                                    Dim contactStreet As String = CStr(IIf(Not contact.Isa_addressNull(), contact.a_address, String.Empty))
                                    Dim contactRegion As String = CStr(IIf(Not contact.Isregion1Null(), contact.region1, String.Empty))
                                    Dim contactCity As String = CStr(IIf(Not contact.IscityNull(), contact.city, String.Empty))
                                    Dim contactAddress As String = StringUtils.Address(contactPostIndex, contactRegion, contactCity, contactStreet, CType(2, StringUtils.AddressForm))
                                    ' The id is sent back as the original text from the page, not
                                    ' re-formatted from the Guid.
                                    resultData = New JavaScriptSerializer().Serialize(New ContactInfo(Of Object, String, String)(IIf(contactShortName <> String.Empty, contactShortName, contactFullName), contactAddress, formArgs.Data))
                                End If
                            Else
                                Alert.Info(Me, "Выбранная запись не найдена в таблице контрагентов.")
                            End If

                        Case "OpenRegistryDataForm"
                            Dim registryForm As New RegistryReportForm(_manProcId, procedureRow.registry_report_data, procedureRow.p_shortname, procedureRow)
                            If registryForm.ShowDialog(Me) = DialogResult.OK Then
                                ' Only the in-memory row gets the dialog's JSON here, and the
                                ' registry section is then collected from that row.
                                procedureRow.registry_report_data = registryForm.RegistryReportJson
                                resultData = JsonConvert.SerializeObject(ManagerReportData.RegistryInfoDataCollect(procedureRow))
                            End If

                        Case "EditFAResults"
                            procedureRow = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)
                            ' Current financial-analysis results for the procedure are loaded
                            ' first so the dialog opens filled in.
                            Dim faResults As Результаты = Storage.ReadForManProcId(DB.g_Connection, _manProcId)
                            Dim faModel As РезультатыФинанализа
                            Using faForm As New FormResultsOfFA(Результаты.По_названию(procedureRow.p_name), procedureRow.d_name)
                                faForm.LoadFrom(faResults)
                                ' The dialog is owned by the application's main form rather than
                                ' by this preview form.
                                If DialogResult.OK = faForm.ShowDialog(CType(AMABaseController.Instance, MainController).AMAState.MainForm) Then
                                    DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, _manProcId, CType(245, DMStatisticSections), Nothing)
                                    faForm.SaveTo(faResults)
                                    ' The nested Ходатайствовать object is created before
                                    ' CopyFromTo, which then fills the report model from the saved
                                    ' results.
                                    faModel = New РезультатыФинанализа()
                                    faModel.Ходатайствовать = New Ходатайствовать()
                                    РезультатыФинанализа.CopyFromTo(faResults, faModel)
                                    resultData = JsonConvert.SerializeObject(faModel)
                                    ' The results are stored after the JSON is built; if storing
                                    ' throws, the page gets "error" instead of that JSON.
                                    Storage.StoreForManProcId(DB.g_Connection, _manProcId, faResults)
                                End If
                            End Using

                        Case "OpenManagerReportAttachedDocsForm"
                            procedureRow = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)
                            ' The dialog is filled with the attached documents collected for the
                            ' current report date.
                            Using attachedDocsForm As New FormManagerReportAttachedDocs(_manProcId, ManagerReportData.AttachedDocsCollect(procedureRow, ReportDate))
                                If attachedDocsForm.ShowDialog() = DialogResult.OK Then
                                    resultData = JsonConvert.SerializeObject(attachedDocsForm.ПриложенныеДокументы)
                                End If
                            End Using

                        Case "OpenFormInfoAboutFADebtorPhysical"
                            Dim faInfo As InfoAboutFADebtorPhysicalModel = InfoAboutFADebtorPhysicalController.GetInfoByManProcOrDefault(procedureRow)
                            Dim faSettings As FormInfoAboutFADebtorPhysical.FormInfoAboutFADebtorPhysicalSetting = InfoAboutFADebtorPhysicalController.GetSettingsForForm(ManagerProcedureBO.DefineParentId(procedureRow.procedure_id))
                            ' The controller shows the dialog and saves to the database; a Nothing
                            ' result leaves the reply empty.
                            Dim savedFaInfo As InfoAboutFADebtorPhysicalModel = InfoAboutFADebtorPhysicalController.OpenFormWithSavingInDB(procedureRow.manproc_id, faInfo, faSettings, Me)
                            If savedFaInfo IsNot Nothing Then
                                Dim reportFaInfo As СведенияОФинансовомАнализе = ManagerReportData.ConvertToReportAUInfoFA(savedFaInfo)
                                resultData = JsonConvert.SerializeObject(reportFaInfo)
                            End If

                        Case "OpenFormRestructuringPlanInfo"
                            procedureRow = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)
                            ' A NULL plan column gives an empty plan, otherwise the stored JSON is
                            ' deserialized.
                            Dim planContent As RestructuringPlanContent = If(procedureRow.Isrestructuring_plan_jsonNull(), New RestructuringPlanContent(), JsonConvert.DeserializeObject(Of RestructuringPlanContent)(procedureRow.restructuring_plan_json))
                            Dim planController As New RestructuringPlanController(_manProcId, DB.g_Connection)
                            Using planForm As New FormRestructuringPlanInfo(planContent, planController)
                                If planForm.ShowDialog(Me) = DialogResult.OK Then
                                    ' A plan with no confirm date (Date.MinValue), or one
                                    ' confirmed on or before ReportDate, goes into the report; a
                                    ' plan confirmed after that date yields an empty
                                    ' ПланРеструктуризации.
                                    If Date.Compare(planForm.GetRestructuringPlanContent.PlanConfirmDate, Date.MinValue) = 0 OrElse
                                        Date.Compare(planForm.GetRestructuringPlanContent.PlanConfirmDate, ReportDate) <= 0 Then
                                        Dim reportPlan As ПланРеструктуризации = ManagerReportData.ConvertToReportRestructuringPlan(planForm.GetRestructuringPlanContent)
                                        Dim court As ContactDS.ContactRow = ContactBO.GetById(procedureRow.contact_id, Nothing).Contact.FirstOrDefault()
                                        If court IsNot Nothing Then
                                            ' When the procedure's court contact exists, its name
                                            ' is put into the case form given by value 1.
                                            reportPlan.Суд_родительный = StringUtils.GetTextToPadezh(court.lastname, CType(1, Padezh))
                                        End If
                                        resultData = JsonConvert.SerializeObject(reportPlan)
                                    Else
                                        resultData = JsonConvert.SerializeObject(New ПланРеструктуризации())
                                    End If
                                End If
                            End Using
                    End Select

                    ' Set inside the marshalled call so every branch, including one that shows
                    ' nothing, replies with its callback id.
                    responseArgs.Data = resultData
                    e.Result = responseArgs
                End Sub))
        Catch ex As Exception
            ' Any exception from a dialog or a data collector reaches here through Invoke and is
            ' reported to the page as "error".
            responseArgs.Data = "error"
            e.Result = responseArgs
        End Try
    End Sub

    Private Shared Function BackgroundChangeReportPreview(managerProcedure As ManagerProcedureDS.ManagerProcedureRow) As String
        Dim controller As MainController = CType(AMABaseController.Instance, MainController)
        controller.DoSendStatisticToDatamart(CType(361, DMStatisticSections), Nothing)

        ' The start date falls back from the stored start, to the resolution start date, to
        ' procedure_start.
        Dim accounts_report_au_period_start As Date = If(managerProcedure.Isaccounts_report_au_period_startNull(),
                                                         Date.MinValue,
                                                         managerProcedure.accounts_report_au_period_start)
        If Date.Compare(accounts_report_au_period_start, Date.MinValue) = 0 Then
            accounts_report_au_period_start = If(managerProcedure.Isproc_start_resoluteNull(),
                                 managerProcedure.procedure_start,
                                 managerProcedure.proc_start_resolute)
        End If

        ' A missing end date is passed to the period dialog as Date.MinValue.
        Dim accounts_report_au_period_end As Date = If(managerProcedure.Isaccounts_report_au_period_endNull(),
                                                       Date.MinValue,
                                                       managerProcedure.accounts_report_au_period_end)

        Dim formSetings = PeriodSelectionController.GetSettingsForAccountsPreviewReportAU(accounts_report_au_period_start, accounts_report_au_period_end)
        Using form As New FormPeriodSelection(Guid.Empty, formSetings)
            If form.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                ' If either selected date is empty (MinValue), both stored dates are cleared, so
                ' the period is stored whole or not at all.
                If Date.Compare(form.GetStartPeriodDate, Date.MinValue) = 0 OrElse
                    Date.Compare(form.GetEndPeriodDate, Date.MinValue) = 0 Then
                    managerProcedure.Setaccounts_report_au_period_startNull()
                    managerProcedure.Setaccounts_report_au_period_endNull()
                Else
                    managerProcedure.accounts_report_au_period_start = form.GetStartPeriodDate
                    managerProcedure.accounts_report_au_period_end = form.GetEndPeriodDate
                End If

                ' Only the accounts period columns are saved here.
                ManagerProcedureBO.UpdateAccountsPeriod(managerProcedure)
            ElseIf form.FormClosedByUserClosing Then
                Return String.Empty
            End If

            controller.DoSendStatisticToDatamart(CType(362, DMStatisticSections), Nothing)
        End Using

        ' The accounts tab is shown whatever its result, and the bank-accounts section is always
        ' rebuilt afterwards.
        Dim accounts As New DebtorForm(managerProcedure.manproc_id, "DebtorAccountTab")
        accounts.ShowDialog()
        Return JsonConvert.SerializeObject(ManagerReportData.GetDebtorBankAccountsDataCollect(managerProcedure))
    End Function
#End Region

#Region "Формирование отчета в BackgroundWork"
    Private Sub BackgroundEditReport(args As BwFormArgs)
        Try
            Dim generator As New ManagerDocumentGenerator()
            ' The document is generated for the current time, with the page template in args.Data
            ' and the signature settings from the fields set by EditReport.
            generator.GenerateDocument(_manProcId, Now, scanfilename, _withSign, args.Data, False, "")
            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(CType(33, DMStatisticSections), Nothing)
            GoogleAnalytics.Instance().SendAction("Превью отчета (главная форма).", "Открыть в MS Word превью отчет", "Открыть в MS Word превью отчет")
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            ' Rethrown after the error box so bw_DoWork reports "error" to the page.
            Throw
        End Try
    End Sub

    Private Sub BackgroundPrintReport(args As BwFormArgs)
        ' The progress window helpers marshal to the UI thread, because this method runs on a
        ' worker.
        ShowLoadingWindow(Me, "Отчет арбитражного управляющего", "Подготовка документа")

        Dim wordDoc As String
        Try
            ' SaveReport returns the path of the converted .doc in the temp folder, or an empty
            ' string on failure.
            wordDoc = SaveReport(args.Data, False)
            ShowProgressText("Копируем отчет в файловое хранилище")
            Dim reportFolderPath = Path.Combine(FileStorageBO.GetProcedureFolderPath(_manProcId), "Отчеты")
            ' The .doc is copied into the procedure's "Отчеты" storage folder, overwriting an
            ' existing file, and that copy is the one opened.
            File.Copy(wordDoc, Path.Combine(reportFolderPath, Path.GetFileName(wordDoc)), True)
            wordDoc = Path.Combine(reportFolderPath, Path.GetFileName(wordDoc))
            ShowProgressText("Открываем файл с отчетом")

            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(CType(206, DMStatisticSections), Nothing)
        Catch ex As Exception
            ' On any failure the path is cleared so nothing is opened or logged below.
            wordDoc = String.Empty
            ShowErrorWindow(Me, ex.Message, ex)
        End Try

        ' The progress window is closed before the document opens so it does not cover the word
        ' processor.
        CloseLoadingWindow()

        If Not String.IsNullOrEmpty(wordDoc) Then
            Process.Start(wordDoc)

            Dim fileName As String = New FileInfo(wordDoc).Name

            ' The opened copy is written to the document log with fixed action and section type
            ' values.
            LogsController.AddInfoToLogAboutGenerationDocument(_manProcId, _documentationId, fileName, wordDoc, Guid.Empty, CType(4, ActionType), CType(9, SectionType), "Document")
        End If
    End Sub

    Private Function BackgroundPrintApprovedReport(args As BwFormArgs) As Boolean
        Try
            ' The template from the page is printed without a confirmation step.
            Dim data As New PrintParams() With {
                .ManProcId = _manProcId,
                .NeedToConfirm = False,
                .Template = args.Data
            }

            ' A new Word instance is created through COM for the controller to print with.
            Dim objWord As Object = CreateObject("Word.Application", "")
            ' The signature image cache is filled for this procedure and the current manager
            ' before printing.
            _massReportController.FillSignImageCacheData(_manProcId, WorkspaceState.CurrentManagerId)
            Return _massReportController.PrintReport(data, objWord)
        Catch ex As Exception
            ' Any failure, including a missing Word installation, gives False, which reaches the
            ' page as "False".
            Return False
        End Try
    End Function
#End Region

#Region "Сохранение отчета на диск и конвертация в doc"
    Private Function SaveReport(template As String, Optional ByVal isApproved As Boolean = False) As String
        Dim imageSize As Size
        Dim save_image_convert_result As String = String.Empty

        Try
            ShowProgressText("Получаем сведения о процедуре")
            Dim managerProcedure = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)

            ShowProgressText("Получаем сведения о должнике")
            Dim deptorData = DeptorBO.GetByManprocId(_manProcId, Nothing).Deptor(0)

            ' The title is chosen from the short name of the procedure type, with the general
            ' manager report title as fallback.
            Dim procedureShortName As String = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(managerProcedure.procedure_id, Nothing))

            Dim reportTitle As String = "Отчет арбитражного управляющего"
            Select Case procedureShortName
                Case "Н"
                    reportTitle = "Отчет временного управляющего"
                Case "КП"
                    reportTitle = "Отчет конкурсного управляющего"
                Case "РД", "РИ"
                    reportTitle = "Отчет финансового управляющего"
                Case Else
                    reportTitle = "Отчет арбитражного управляющего"
            End Select

            Dim reportName As String = String.Empty
            Dim tempFolder As String = String.Empty

            ' A working copy is named after title, short name and the current UTC date; an
            ' approved report takes its name from ReportPreviewBridge.
            If Not isApproved Then
                reportName = String.Format("{0} ({1}) от {2}", reportTitle, procedureShortName, DateTime.UtcNow.ToString("dd.MM.yyyy"))
                tempFolder = Path.Combine(Path.GetTempPath(), "Отчеты")
            Else
                Dim saveFileReport = New ReportPreviewBridge
                reportName = saveFileReport.SetFileName(_manProcId)
                tempFolder = Path.Combine(Path.GetTempPath(), "Утвержденные отчеты")
            End If

            ' The temp folder is created if missing, and the method gives up with "" if it still
            ' does not exist.
            If Not Directory.Exists(tempFolder) Then
                ShowProgressText("Создаем временную папку для отчетов")
                ShowProgressText(String.Format("...{0}", tempFolder))
                Directory.CreateDirectory(tempFolder)
            End If

            If Not Directory.Exists(tempFolder) Then
                Return String.Empty
            Else
                ShowProgressText("Создали временную папку для отчетов")
            End If

            ' The storage "Отчеты" folder is made sure to exist too, because callers copy the
            ' result into it.
            Dim ls_reportFolderPath = Path.Combine(FileStorageBO.GetProcedureFolderPath(_manProcId), "Отчеты")

            If Not Directory.Exists(ls_reportFolderPath) Then
                ShowProgressText("Создаем папку для отчетов в файловом хранилище")
                ShowProgressText(String.Format("...{0}", ls_reportFolderPath))
                Directory.CreateDirectory(ls_reportFolderPath)
            End If

            If Not Directory.Exists(ls_reportFolderPath) Then
                Return String.Empty
            Else
                ShowProgressText("Создали папку для отчетов в файловом хранилище")
            End If

            Dim fileName As String = String.Empty
            ' Подбираем свободное имя файла, если это не утвержденный отчет
            If Not isApproved Then
                ' Working copies never overwrite: with "X.doc" and "X (1).doc" present, i reaches
                ' 2 and the name becomes "X (2)". Approved reports keep their name.
                If File.Exists(Path.Combine(tempFolder, reportName & ".doc")) Then
                    Dim i As Integer = 1
                    fileName = String.Format("{0} ({1}).doc", reportName, i)
                    While File.Exists(Path.Combine(tempFolder, fileName))
                        i += 1
                        fileName = String.Format("{0} ({1}).doc", reportName, i)
                    End While
                    fileName = String.Format("{0} ({1})", reportName, i)
                Else
                    fileName = reportName
                End If
            Else
                fileName = reportName
            End If

            ' Image folder "<name>_files" beside the HTML; SaveImagesToReportHtml builds the same
            ' path from the report file path.
            Dim vz_imageFolder = Path.Combine(tempFolder, String.Format("{0}_files", fileName))

            If Not Directory.Exists(vz_imageFolder) Then
                Directory.CreateDirectory(vz_imageFolder)
            End If

            ShowProgressText("Сохраняем изображения")
            ' Saves the signature PNG and sets imageSize, which the next step uses for the shape
            ' size.
            SaveImagesToTempFolder(template, vz_imageFolder, imageSize)
            ' Replaces the signature placeholders with VML shapes that point into the image
            ' folder.
            template = SaveImagesToReportHtml(template, Path.Combine(tempFolder, fileName), vz_imageFolder, imageSize, False)

            ' Adds the VML and Office namespaces so the converter can read the inserted v: shapes.
            template = Regex.Replace(template, "<html", "<html xmlns:v=""urn:schemas-microsoft-com:vml"" xmlns:o=""urn:schemas-microsoft-com:office:office""")

            ' The file-list and edit-data links and the VML behaviour style go before every
            ' <style> tag, and only when the template has no file list yet.
            If Not template.Contains("filelist.xml") AndAlso template.Contains("<style>") Then
                Dim filelist As String = "<link rel=""File-List"" href=""" + vz_imageFolder + "\filelist.xml"">"
                filelist = filelist + "<link rel=""Edit-Time-Data"" href=""" + vz_imageFolder + "\editdata.mso"">"
                filelist += "<!--[if !mso]><style>v\:* {behavior:url(#default#VML);}</style><![endif]-->"
                template = Regex.Replace(template, "<style>", filelist + "<style>")
            End If

            Dim vz_file = Path.Combine(tempFolder, fileName & ".html")
            ShowProgressText(String.Format("Создаем временный файл" & vbCrLf & "{0}", vz_file))
            ' A failed write is only logged; conversion still runs on whatever is in the file.
            Dim writer = New StreamWriter(vz_file)
            Try
                ShowProgressText("Записываем на диск сформированный отчет")
                writer.Write(template)
                writer.Dispose()
            Catch exp As Exception
                _log.DebugFormat("Не удалось записать данныe в файл {0} {1}", vz_file, exp.Message)
            End Try

            ' Конвертируем отчет в .doc
            ShowProgressText("Конвертируем в .doc")
            ' The result of this conversion is what the method returns and what callers use as the
            ' .doc path.
            save_image_convert_result = ComBO.HtmlToWord(vz_file, False, True)

            'Удаляем временные файлы
            If File.Exists(vz_file) Then
                ShowProgressText("Удаляем временные файлы...")
                File.Delete(vz_file)
            End If

            If Directory.Exists(vz_imageFolder) Then
                ShowProgressText("Удаляем папку с изображениями...")
                Directory.Delete(vz_imageFolder, True)
            End If

            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(CType(206, DMStatisticSections), Nothing)
        Catch ex As Exception
            ' Errors are shown in the progress window and the method returns the conversion result
            ' reached so far, which is "" if conversion never ran.
            ShowErrorWindow(Me, ex.Message, ex)
        End Try

        Return save_image_convert_result
    End Function

    Private Sub ShowLoadingWindow(parentForm As Form, title As String, message As String)
        ' Called from worker threads, so each helper re-invokes itself on the UI thread before
        ' touching the progress window.
        If Me.InvokeRequired Then
            Me.Invoke(New VoidCallback(Sub() ShowLoadingWindow(parentForm, title, message)))
        Else
            OBVEVO.Common.CS.Progress.Start(parentForm, title, message, True, False)
        End If
    End Sub

    Private Sub ShowProgressText(message As String)
        If Me.InvokeRequired Then
            Me.Invoke(New VoidCallback(Sub() ShowProgressText(message)))
        Else
            OBVEVO.Common.CS.Progress.ShowMessage(message)
        End If
    End Sub

    Private Sub ShowErrorWindow(parentForm As Form, message As String, ex As Exception)
        If Me.InvokeRequired Then
            Me.Invoke(New VoidCallback(Sub() ShowErrorWindow(parentForm, message, ex)))
        Else
            OBVEVO.Common.CS.Progress.ShowError(parentForm, ex.Message, ex)
        End If
    End Sub

    Private Sub CloseLoadingWindow()
        If Me.InvokeRequired Then
            Me.Invoke(New VoidCallback(Sub() OBVEVO.Common.CS.Progress.CloseP()))
        Else
            OBVEVO.Common.CS.Progress.CloseP()
        End If
    End Sub

    Private Sub FormWorker_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
        ' Delivery failures are swallowed here, unlike in bw_RunWorkerCompleted, where they are
        ' logged.
        Try
            Dim args As BwFormArgs = CType(e.Result, BwFormArgs)
            If wbManagerReportPreview.IsHandleCreated Then
                BrowserExtension.InvokeScript(wbManagerReportPreview, "window.externalObj.success", args.CallbackId, args.Data)
            End If
        Catch ex As Exception
        End Try

        Dim worker As BackgroundWorker = CType(sender, BackgroundWorker)
        RemoveHandler worker.DoWork, AddressOf FormWorker_DoWork
        RemoveHandler worker.RunWorkerCompleted, AddressOf FormWorker_RunWorkerCompleted
        worker.Dispose()
        ' The field is cleared only if no newer edit worker has replaced it in the meantime.
        If _formWorker Is worker Then
            _formWorker = Nothing
        End If
    End Sub
#End Region

#Region "Формирование отчета по запросу javascript"
    Public Function EditReport(template As String, withSign As Boolean, Optional signFileName As String = Nothing) As String Implements IManagerReportPreviewExternal.EditReport
        ' Both fields must be set before CallAsync, because the worker reads them after this
        ' method has returned.
        scanfilename = signFileName
        _withSign = withSign
        Dim callbackId As String = CallAsync("EditReport", template)
        Try
            If withSign Then
                _withSign = withSign
                ' The analytics action is sent only when a signature was requested; failure to
                ' send is logged and does not stop the report.
                GoogleAnalytics.Instance().SendAction("Подпись", "Добавить подпись АУ", "Добавление подписи АУ в превью отчета")
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при отправки события о выборе подписи АУ: {0}", ex)
        End Try
        Return callbackId
    End Function

    Public Function PrintReport(template As String, withSign As Boolean, Optional signFileName As String = Nothing) As String Implements IManagerReportPreviewExternal.PrintReport
        scanfilename = signFileName
        _withSign = withSign
        Dim callbackId As String = CallAsync("PrintReport", template)
        Try
            If withSign Then
                _withSign = withSign
                GoogleAnalytics.Instance().SendAction("Подпись", "Добавить подпись АУ", "Добавление подписи АУ в превью отчета")
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при отправки события о выборе подписи АУ: {0}", ex)
        End Try
        Return callbackId
    End Function

    Public Function PrintApprovedReport(template As String, withSign As Boolean, isApproved As Boolean, Optional signFileName As String = Nothing) As String
        ' The same field setup as PrintReport plus the approval flag; the worker prints through
        ' the mass-report controller.
        _printApproved = isApproved
        scanfilename = signFileName
        _withSign = withSign
        Dim callbackId As String = CallAsync("PrintApprovedReport", template)
        Try
            If withSign Then
                _withSign = withSign
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при отправки события о выборе подписи АУ: {0}", ex)
        End Try
        Return callbackId
    End Function

    Public Function PrintReportInPDF(template As String, withSign As Boolean, saveFolder As String, openFolder As Boolean, Optional signFileName As String = Nothing) As String Implements IManagerReportPreviewExternal.PrintReportInPDF
        scanfilename = signFileName
        _withSign = withSign
        ' Destination, open-folder choice and naming mode are stored for ExportPdfReport, which
        ' runs on the worker.
        openFolderAfterSaving = openFolder
        fileDirForSavingInReestr = saveFolder
        ' False makes SaveReport use the dated, non-overwriting working-copy name.
        n_PrintApprovedReport = False
        Dim callbackId As String = CallAsync("PrintReportInPDF", template)
        Try
            If withSign Then
                _withSign = withSign
                GoogleAnalytics.Instance().SendAction("Подпись", "Добавить подпись АУ", "Добавление подписи АУ в превью отчета")
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при отправки события о выборе подписи АУ: {0}", ex)
        End Try
        Return callbackId
    End Function

    Public Function PrintApprovedReportInPDF(template As String, withSign As Boolean, saveFolder As String, openFolder As Boolean, Optional signFileName As String = Nothing) As String
        scanfilename = signFileName
        _withSign = withSign
        openFolderAfterSaving = openFolder
        fileDirForSavingInReestr = saveFolder
        ' True makes SaveReport name the file as an approved report; otherwise identical to
        ' PrintReportInPDF.
        n_PrintApprovedReport = True
        Dim callbackId As String = CallAsync("PrintReportInPDF", template)
        Try
            If withSign Then
                _withSign = withSign
                GoogleAnalytics.Instance().SendAction("Подпись", "Добавить подпись АУ", "Добавление подписи АУ в превью отчета")
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при отправки события о выборе подписи АУ: {0}", ex)
        End Try
        Return callbackId
    End Function
#End Region

#Region "Запрос части данных на форме превью отчета и открытие определенных форм"
    Public Function OpenManagerProps() As String Implements IManagerReportPreviewExternal.OpenManagerProps
        ' Every Open* request follows this pattern: new callback id, BwFormArgs (id, form name,
        ' operation, data), then RunFormActionAsync.
        Dim callbackId As Guid = Guid.NewGuid()
        Dim args As New BwFormArgs(callbackId, "OpenManagerProps", String.Empty, String.Empty)
        RunFormActionAsync(args)
        Return callbackId.ToString()
    End Function

    Public Function OpenManagerProcedurePropsMainTab() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsMainTab
        Dim callbackId As Guid = Guid.NewGuid()
        ' If starting the worker throws, the id is still returned, and no success callback arrives
        ' for it.
        Try
            Dim args As New BwFormArgs(callbackId, "OpenManagerProcedureProps", "MainTab", String.Empty)
            RunFormActionAsync(args)
        Catch ex As Exception
        End Try
        Return callbackId.ToString()
    End Function

    Public Function OpenManagerProcedurePropsMainTabRestructuring() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsMainTabRestructuring
        Dim callbackId As Guid = Guid.NewGuid()
        Try
            ' Same dialog and tab as the main-tab request, but "Restructuring" makes the worker
            ' rebuild the restructuring plan section.
            Dim args As New BwFormArgs(callbackId, "OpenManagerProcedureProps", "MainTab", "Restructuring")
            RunFormActionAsync(args)
        Catch ex As Exception
        End Try
        Return callbackId.ToString()
    End Function

    Public Function OpenManagerProcedurePropsInventoryInfo() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsInventoryInfo
        Dim callbackId As Guid = Guid.NewGuid()
        ' OtherTab with Data "Inventory" returns the stored inventory text.
        Dim args As New BwFormArgs(callbackId, "OpenManagerProcedureProps", "OtherTab", "Inventory")
        RunFormActionAsync(args)
        Return callbackId.ToString()
    End Function

    Public Function OpenManagerProcedurePropsEstimateInfo() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsEstimateInfo
        Dim callbackId As Guid = Guid.NewGuid()
        Dim args As New BwFormArgs(callbackId, "OpenManagerProcedureProps", "OtherTab", "Estimate")
        RunFormActionAsync(args)
        Return callbackId.ToString()
    End Function

    Public Function OpenManagerProcedurePropsRegistryOwner() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsRegistryOwner
        Dim callbackId As Guid = Guid.NewGuid()
        Dim args As New BwFormArgs(callbackId, "OpenManagerProcedureProps", "OtherTab", "RegistryHolder")
        RunFormActionAsync(args)
        Return callbackId.ToString()
    End Function

    Public Function OpenManagerProcedurePropsRegistrySummary() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsRegistrySummary
        Dim callbackId As Guid = Guid.NewGuid()
        ' The "PublishInfo" operation opens the procedure dialog and rebuilds the registry info
        ' section.
        Dim args As New BwFormArgs(callbackId, "OpenManagerProcedureProps", "PublishInfo", String.Empty)
        RunFormActionAsync(args)
        Return callbackId.ToString()
    End Function

    Public Function OperCreditorRegistryDataAboutTK() As String Implements IManagerReportPreviewExternal.OperCreditorRegistryDataAboutTK
        Dim callbackId As Guid = Guid.NewGuid()
        Dim args As New BwFormArgs(callbackId, "OpenRegistryDataForm", String.Empty, String.Empty)
        RunFormActionAsync(args)
        Return callbackId.ToString()
    End Function

    Public Function OpenManagerProcedurePropsManagerTeamTab() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsManagerTeamTab
        Dim callbackId As Guid = Guid.NewGuid()
        Dim args As New BwFormArgs(callbackId, "OpenManagerProcedureProps", "ManagerTeamTab", String.Empty)
        RunFormActionAsync(args)
        Return callbackId.ToString()
    End Function

    Public Function EditFAResults() As String Implements IManagerReportPreviewExternal.EditFAResults
        Dim callbackId As Guid = Guid.NewGuid()
        Dim args As New BwFormArgs(callbackId, "EditFAResults", String.Empty, String.Empty)
        RunFormActionAsync(args)
        Return callbackId.ToString()
    End Function

    Public Function OpenManagerProcedurePropsAppealsTab() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsAppealsTab
        Dim callbackId As Guid = Guid.NewGuid()
        Dim args As New BwFormArgs(callbackId, "OpenManagerProcedureProps", "AppealsTab", String.Empty)
        RunFormActionAsync(args)
        Return callbackId.ToString()
    End Function

    Public Function OpenManagerProcedurePropsMeasureTab() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsMeasureTab
        Dim callbackId As Guid = Guid.NewGuid()
        Dim args As New BwFormArgs(callbackId, "OpenManagerProcedureProps", "MeasureTab", String.Empty)
        RunFormActionAsync(args)
        Return callbackId.ToString()
    End Function

    Public Function OpenManagerProcedurePropsMemoTab() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsMemoTab
        Dim callbackId As Guid = Guid.NewGuid()
        Dim args As New BwFormArgs(callbackId, "OpenManagerProcedureProps", "MemoTab", String.Empty)
        RunFormActionAsync(args)
        Return callbackId.ToString()
    End Function

    Public Function OpenSubsidiaryForm() As String Implements IManagerReportPreviewExternal.OpenSubsidiaryForm
        Dim callbackId As Guid = Guid.NewGuid()
        Try
            Dim args As New BwFormArgs(callbackId, "OpenSubsidiaryForm", String.Empty, String.Empty)
            RunFormActionAsync(args)
        Catch ex As Exception
        End Try
        Return callbackId.ToString()
    End Function

    Public Function OpenDebtorWorkersProps() As String Implements IManagerReportPreviewExternal.OpenDebtorWorkersProps
        Dim callbackId As Guid = Guid.NewGuid()
        Dim args As New BwFormArgs(callbackId, "OpenDebtorWorkersProps", String.Empty, String.Empty)
        RunFormActionAsync(args)
        Return callbackId.ToString()
    End Function

    Public Function OpenDebtorBankCards() As String Implements IManagerReportPreviewExternal.OpenDebtorBankCards
        Dim callbackId As Guid = Guid.NewGuid()
        Dim args As New BwFormArgs(callbackId, "OpenDebtorBankCards", String.Empty, String.Empty)
        RunFormActionAsync(args)
        Return callbackId.ToString()
    End Function

    Public Function OpenContactForm() As String Implements IManagerReportPreviewExternal.OpenContactForm
        Dim callbackId As Guid = Guid.NewGuid()
        Dim args As New BwFormArgs(callbackId, "OpenContactForm", String.Empty, String.Empty)
        RunFormActionAsync(args)
        Return callbackId.ToString()
    End Function

    Public Function OpenContactProps(contactId As String) As String Implements IManagerReportPreviewExternal.OpenContactProps
        Dim callbackId As Guid = Guid.NewGuid()
        ' The contact id text travels in Data and is parsed on the worker side.
        Dim args As New BwFormArgs(callbackId, "OpenContactProps", String.Empty, contactId)
        RunFormActionAsync(args)
        Return callbackId.ToString()
    End Function

    Public Function OpenDateReport() As String Implements IManagerReportPreviewExternal.OpenDateReport
        Dim callbackId As Guid = Guid.NewGuid()
        Dim args As New BwFormArgs(callbackId, "OpenDateReport", String.Empty, String.Empty)
        RunFormActionAsync(args)
        Return callbackId.ToString()
    End Function

    Public Function OpenManagerReportAttachedDocsForm() As String Implements IManagerReportPreviewExternal.OpenManagerReportAttachedDocsForm
        Dim callbackId As Guid = Guid.NewGuid()
        Dim args As New BwFormArgs(callbackId, "OpenManagerReportAttachedDocsForm", String.Empty, String.Empty)
        RunFormActionAsync(args)
        Return callbackId.ToString()
    End Function

    Public Function OpenFormRestructuringPlanInfo() As String Implements IManagerReportPreviewExternal.OpenFormRestructuringPlanInfo
        Dim callbackId As Guid = Guid.NewGuid()
        Dim args As New BwFormArgs(callbackId, "OpenFormRestructuringPlanInfo", String.Empty, String.Empty)
        RunFormActionAsync(args)
        Return callbackId.ToString()
    End Function

    Public Function OpenInfoAboutTheAnalysisOfTheFinancialStatusOfDebtor() As String Implements IManagerReportPreviewExternal.OpenInfoAboutTheAnalysisOfTheFinancialStatusOfDebtor
        ' Always throws: this form serves the physical-person report, and this dialog belongs to
        ' the legal-entity preview.
        Throw New Exception("Данная форма открывается только на форме первью отчёта АУ для ЮЛ")
    End Function

    Public Function OpenFormInfoAboutFADebtorPhysical() As String Implements IManagerReportPreviewExternal.OpenFormInfoAboutFADebtorPhysical
        Dim callbackId As Guid = Guid.NewGuid()
        Dim args As New BwFormArgs(callbackId, "OpenFormInfoAboutFADebtorPhysical", String.Empty, String.Empty)
        RunFormActionAsync(args)
        Return callbackId.ToString()
    End Function

    Public Function OpenDebtorProps() As String Implements IManagerReportPreviewExternal.OpenDebtorProps
        Dim callbackId As Guid = Guid.NewGuid()
        Dim args As New BwFormArgs(callbackId, "OpenDebtorProps", String.Empty, String.Empty)
        RunFormActionAsync(args)
        Return callbackId.ToString()
    End Function

    Public Function OpenDebtorPropsAccountsTab() As String Implements IManagerReportPreviewExternal.OpenDebtorPropsAccountsTab
        Dim callbackId As Guid = Guid.NewGuid()
        Dim args As New BwFormArgs(callbackId, "OpenDebtorPropsAccountsTab", String.Empty, String.Empty)
        RunFormActionAsync(args)
        Return callbackId.ToString()
    End Function

    Public Function OpenDebtorPropsPhysicalTab() As String Implements IManagerReportPreviewExternal.OpenDebtorPropsPhysicalTab
        Dim callbackId As Guid = Guid.NewGuid()
        Dim args As New BwFormArgs(callbackId, "OpenDebtorPropsPhysicalTab", String.Empty, String.Empty)
        RunFormActionAsync(args)
        Return callbackId.ToString()
    End Function

    Public Sub OpenAccountingSummarySection() Implements IManagerReportPreviewExternal.OpenAccountingSummarySection
        ' Closes the modal preview with OK; the caller reads SelectedSection to open the matching
        ' section. The methods below follow the same rule.
        SelectedSection = "OpenAccountingSummarySection"
        Me.DialogResult = DialogResult.OK
    End Sub

    Public Sub OpenCreditorRegistrySection() Implements IManagerReportPreviewExternal.OpenCreditorRegistrySection
        SelectedSection = "OpenCreditorRegistrySection"
        Me.DialogResult = DialogResult.OK
    End Sub

    Public Sub OpenBankruptEstateSection() Implements IManagerReportPreviewExternal.OpenBankruptEstateSection
        SelectedSection = "OpenBankruptEstateSection"
        Me.DialogResult = DialogResult.OK
    End Sub

    Public Sub OpenBankruptEstatePersonalSection() Implements IManagerReportPreviewExternal.OpenBankruptEstatePersonalSection
        SelectedSection = "OpenBankruptEstatePersonalSection"
        Me.DialogResult = DialogResult.OK
    End Sub

    Public Sub OpenCurrentClaimsSection() Implements IManagerReportPreviewExternal.OpenCurrentClaimsSection
        SelectedSection = "OpenCurrentClaimsSection"
        Me.DialogResult = DialogResult.OK
    End Sub

    Public Sub OpenCreditorMeetingSection() Implements IManagerReportPreviewExternal.OpenCreditorMeetingSection
        SelectedSection = "OpenCreditorMeetingSection"
        Me.DialogResult = DialogResult.OK
    End Sub

    Public Sub OpenDebtorDebtsSection() Implements IManagerReportPreviewExternal.OpenDebtorDebtsSection
        SelectedSection = "OpenDebtorDebtsSection"
        Me.DialogResult = DialogResult.OK
    End Sub

    Public Sub OpenActionsSection() Implements IManagerReportPreviewExternal.OpenActionsSection
        SelectedSection = "OpenActionsSection"
        Me.DialogResult = DialogResult.OK
    End Sub

    Public Sub OpenMailsSection() Implements IManagerReportPreviewExternal.OpenMailsSection
        SelectedSection = "OpenMailsSection"
        Me.DialogResult = DialogResult.OK
    End Sub

    Public Sub OpenMassReportForm() Implements IManagerReportPreviewExternal.OpenMassReportForm
        Dim isOpened As Boolean = False
        Dim factory As New FormMassReportFactory(_massReportController)

        ' The list is treated as already open when any open form has exactly this title.
        For Each openedForm As Form In Application.OpenForms
            If openedForm.Text = "Ежеквартальные отчеты о деятельности АУ" Then
                isOpened = True
            End If
        Next

        If Not isOpened Then
            ' Shown modally over this form; a second open request only gets an info message.
            CType(factory.Create(), FormMassReport).ShowDialog(Me)
        Else
            Alert.Info(Me, "Окно со списком отчетов уже открыто")
        End If
    End Sub

    Public Function OpenFolderDialog(currentPath As String) As String Implements IGenerateReportInPDFExternal.OpenFolderDialog
        Dim selectedPath As String = String.Empty
        Dim dialog As New FolderBrowserDialog()

        ' The dialog starts at the configured root folder when it exists.
        If Directory.Exists(OBVEVO.Common.Settings.Instance.AFMRoot) Then
            dialog.SelectedPath = OBVEVO.Common.Settings.Instance.AFMRoot
        End If

        ' Cancel or an empty selection gives "".
        If dialog.ShowDialog() = DialogResult.OK AndAlso Not String.IsNullOrEmpty(dialog.SelectedPath) Then
            selectedPath = dialog.SelectedPath
        End If

        Return selectedPath
    End Function

    Public Function OpenFolder(initialDirectory As String) As String Implements IGenerateReportInPDFExternal.OpenFolder
        Dim dialog As New OpenFileDialog()
        dialog.InitialDirectory = initialDirectory

        If dialog.ShowDialog() = DialogResult.OK Then
            Return dialog.FileName
        Else
            ' Cancel returns the starting directory, so the page always gets a usable path.
            Return initialDirectory
        End If
    End Function

    Public Function AskAndCreateDirectory(folderPath As String) As Boolean Implements IGenerateReportInPDFExternal.AskAndCreateDirectory
        ' Only the last path segment is named in the question.
        If Alert.OkCancel(Nothing, String.Format("Папки с названием {0} не существует. Создать и продолжить?", Path.GetFileName(folderPath))) Then
            Try
                Directory.CreateDirectory(folderPath)
            Catch ex As Exception
                Dim message As String = String.Format("Не удалось создать путь {0}", folderPath)
                Alert.ErrorMessage(Nothing, ex)
                _log.Error(message, ex)
            End Try
            ' The result is whether the folder exists after the attempt, so a failed creation
            ' gives False after the error is shown and logged.
            Return Directory.Exists(folderPath)
        Else
            Return False
        End If
    End Function

    Public Function ValidatePath(folderPath As String) As Boolean Implements IGenerateReportInPDFExternal.ValidatePath
        ' An empty path counts as valid because ExportPdfReport then saves into the procedure's
        ' storage "Отчеты" folder.
        If folderPath = String.Empty Then
            Return True
        Else
            Return Directory.Exists(folderPath)
        End If
    End Function

    Public Sub OnClickSelectDocumentRecipient() Implements IManagerReportPreviewExternal.OnClickSelectDocumentRecipient
        CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(CType(32, DMStatisticSections), Nothing)
    End Sub
#End Region

#Region "Конвертация в .pdf"
    Public Sub ExportPdfReport(args As BwFormArgs)
        ShowLoadingWindow(Me, "Отчет арбитражного управляющего", "Подготовка документа")

        Try
            ' The .doc is built first; the PDF is written beside it in the temp folder under the
            ' same base name.
            Dim wordDoc As String = SaveReport(args.Data, n_PrintApprovedReport)
            Dim pdfDoc As String = Path.Combine(Path.GetDirectoryName(wordDoc), Path.GetFileNameWithoutExtension(wordDoc) & ".pdf")

            ShowProgressText(String.Format("Создаем PDF файл {0}", Path.GetFileNameWithoutExtension(pdfDoc)))

            ' If conversion fails, the user only sees a progress message; nothing is copied,
            ' opened or logged.
            If ComBO.TryConvertDocToPdf(wordDoc, pdfDoc) Then
                Dim foldPath As String = String.Empty
                If Not String.IsNullOrEmpty(fileDirForSavingInReestr) Then
                    foldPath = fileDirForSavingInReestr
                Else
                    foldPath = Path.Combine(FileStorageBO.GetProcedureFolderPath(_manProcId),
                                                        "Отчеты")
                End If

                Dim pdfDocPath = Path.Combine(foldPath, Path.GetFileName(pdfDoc))
                ' The PDF copy overwrites an existing file of the same name in the destination.
                File.Copy(pdfDoc, pdfDocPath, True)

                ' This may replace the copied PDF with a watermarked one, so it must run before
                ' the file is opened or logged.
                AddReportToManagerContract(_manProcId, pdfDocPath)

                If openFolderAfterSaving Then
                    Process.Start(foldPath)
                End If

                ShowProgressText("Открываем файл с отчетом")

                If Not String.IsNullOrEmpty(pdfDocPath) Then
                    ' The copy in the destination folder is opened and logged, not the temp file.
                    Process.Start(pdfDocPath)
                    Dim fileName As String = New FileInfo(pdfDocPath).Name
                    LogsController.AddInfoToLogAboutGenerationDocument(_manProcId, _documentationId, fileName, pdfDocPath, Guid.Empty, CType(4, ActionType), CType(9, SectionType), "Document")
                End If
            Else
                ShowProgressText("Произошла ошибка при формированиие отчета в PDF")
            End If
        Catch ex As Exception
            ShowErrorWindow(Me, ex.Message, ex)
        End Try

        CloseLoadingWindow()
    End Sub

    Private Shared Sub AddReportToManagerContract(manprocId As Guid, reportPdfDocPath As String)
        ' The manager's name is looked up for this procedure and compared with a fixed test
        ' manager name below.
        Dim managerName = ManagerBO.GetManagerName(ManagerProcedureBO.GetByManProcId(manprocId).ManagerProcedure.FirstOrDefault().manager_id, False, Nothing, False, Nothing)

        Dim isTestAccount As Boolean = CBool(IIf(managerName.Equals("Тестов Тест Тестович"), True, False))

        ' Only a trial host with that test manager gets the watermark: the watermarked temp PDF
        ' overwrites the report, and a failed temp delete is ignored.
        If Launcher.Host.IsTrial Then
            If isTestAccount Then
                Dim tempPdfPath = ComBO.GeneratePdfWithWatermark(reportPdfDocPath)
                File.Copy(tempPdfPath, reportPdfDocPath, True)
                Try
                    File.Delete(tempPdfPath)
                Catch ex As Exception
                End Try
            End If
        End If
    End Sub
#End Region

    Public Sub AlertInfo(message As String) Implements IManagerReportPreviewExternal.AlertInfo
        Alert.Info(Me, message)
    End Sub

#Region "Работа с изображениями"
    Private Sub SaveImagesToTempFolder(template As String, savePath As String, Optional ByRef normalizeSize As Size = Nothing)
        Dim resizeImg As Image = Nothing
        Dim signStream As MemoryStream = Nothing
        Try
            ' Only the manager signature is handled; the loop allows more placeholder names.
            Dim imgNames As New List(Of String) From {"manager_sign.png"}

            ' The signature is scaled to fit within a 110 by 110 box.
            Dim resizeMaxHeight As Integer = 110, resizeMaxWidth As Integer = 110
            Dim managerProcedure As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)

            For Each imgName As String In imgNames
                ' A placeholder of the form <img data-src='manager_sign.png' ... /> in the
                ' template triggers saving; without it no file is written.
                Dim imgData As String = "<img data-src='" & imgName & "'(.*?) />"

                Dim imgRegimg As New Regex(imgData)
                If imgRegimg.Match(template).Success Then
                    If imgName = "manager_sign.png" Then
                        Dim manager As ManagerDS.ManagerRow = ManagerBO.GetById(managerProcedure.manager_id).Manager(0)
                        If Not manager.Issign_imageNull() Then
                            ' The stream stays open until Finally because an image read from a
                            ' stream needs that stream until the image is saved and disposed.
                            signStream = New MemoryStream(manager.sign_image)
                            resizeImg = Image.FromStream(signStream)
                        End If
                    End If
                    If Not IsNothing(resizeImg) Then
                        Dim newPath As String = Path.Combine(savePath, imgName)

                        ' Size is a structure and never Nothing, so the scaled size is always
                        ' calculated and returned through ByRef.
                        If Not IsNothing(normalizeSize) Then
                            normalizeSize = GeneratorUtil.ProportionalScaleImage(resizeImg, resizeMaxHeight, resizeMaxWidth, 0.0)
                        End If

                        ' Saved as PNG under the placeholder name, which the VML shape tag then
                        ' points to.
                        resizeImg.Save(newPath, Imaging.ImageFormat.Png)
                    End If
                End If
            Next
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при сохранении изображений во временную папку: {0}", ex)
        Finally
            ' Both are disposed even after an error; the error itself is only logged.
            If resizeImg IsNot Nothing Then resizeImg.Dispose()
            If signStream IsNot Nothing Then signStream.Dispose()
        End Try
    End Sub

    Private Function ReplaceNoneLineBreaks(returnValue As String) As String
        ' Line breaks become spaces so the regular expressions, which do not use Singleline, can
        ' match tags that spanned lines.
        Return returnValue.Replace(vbCrLf, " ").Trim()
    End Function

    Private Function SaveImagesToReportHtml(html As String, reportFilePath As String, imagesFolder As String, normalizeSize As Size, Optional ByVal isConvertFromFineReader As Boolean = False) As String
        Dim returnValue As String = ReplaceNoneLineBreaks(html)
        Try
            Dim imgNames As New List(Of String) From {"manager_sign.png"}

            ' i numbers the generated shapes so each gets its own id; for example one container
            ' and one img placeholder get 0 and 1.
            Dim i As Integer = 0
            For Each imgName As String In imgNames
                If imgName = "manager_sign.png" Then
                    ' Matches from the container's opening tag to the first closing div, so the
                    ' container must not hold nested divs.
                    Dim regexImageClass = New Regex("(<div class=""manager-sign-img-container"")(.*?)(</div>)", RegexOptions.IgnoreCase Or RegexOptions.Multiline)

                    If regexImageClass.IsMatch(returnValue) Then
                        For Each match As Match In regexImageClass.Matches(returnValue)
                            ' Each container is replaced by a shape of the normalized size, linked
                            ' to the image in "<reportFilePath>_files".
                            Dim shapeTagToReplace As String = GeneratorUtil.CreateShapeTagById(imgName, normalizeSize.Width, normalizeSize.Height, i, reportFilePath & "_files")
                            i += 1

                            ' This branch strips o:title attributes from the shape; SaveReport
                            ' passes False, so it does not run there.
                            If isConvertFromFineReader Then
                                Dim titleParams As String = "o:title=""(.*?)"""
                                Dim regTitleParams = New Regex(titleParams)
                                shapeTagToReplace = regTitleParams.Replace(shapeTagToReplace, String.Empty)
                            End If

                            returnValue = returnValue.Replace(match.Value, shapeTagToReplace)
                        Next
                    End If
                    Dim pattern As String = "<img data-src='" + imgName + "'(.*?) />"
                    Dim imgRegimg As New Regex(pattern)
                    ' Tested against the original html, but replacement runs on the flattened
                    ' text, and every matching img becomes a line break plus a shape.
                    If imgRegimg.Match(html).Success Then
                        Dim shapeTagToReplace As String = "<br/>" + GeneratorUtil.CreateShapeTagById(imgName, normalizeSize.Width, normalizeSize.Height, i, reportFilePath & "_files")
                        i += 1

                        If isConvertFromFineReader Then
                            Dim titleParams As String = "o:title=""(.*?)"""
                            Dim regTitleParams = New Regex(titleParams)
                            shapeTagToReplace = regTitleParams.Replace(shapeTagToReplace, String.Empty)
                        End If

                        returnValue = Regex.Replace(returnValue, pattern, shapeTagToReplace)
                    End If
                End If
            Next
        Catch ex As Exception
            ' On error the text is returned with whatever replacements were already made.
            _log.ErrorFormat("Ошибка при замене html-тэгов на word-тэги: {0}", ex)
        End Try

        Return returnValue
    End Function

#End Region

    Private Sub FormManagerReportPreview_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' On a user close the page's script is asked to save the section settings.
        If e.CloseReason = CloseReason.UserClosing Then
            ' Сохраняем настройки разделов на форме в БД.
            BrowserExtension.InvokeScript(wbManagerReportPreview, "window.formExternal.saveSectionsSettingsInDB();")
        End If
    End Sub

End Class
End Namespace
