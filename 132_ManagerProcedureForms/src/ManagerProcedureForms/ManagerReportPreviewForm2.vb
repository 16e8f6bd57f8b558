' Hosts a WinForms dialog whose embedded browser shows the report preview page, and exposes this
' form to the page script. The page calls the public methods here to fetch JSON data, open editing
' dialogs and produce Word or PDF output. Long calls return a fresh GUID at once and hand the work
' to a BackgroundWorker. When the work finishes, the form calls window.externalObj.success on the
' page with that GUID and the JSON result, or the text "error". Dialog calls go through
' StartFormOperation, which reads the procedure row on the worker thread and then runs the dialog
' on the UI thread with Invoke. Report output goes from HTML, with the signature turned into Word
' shape markup, to .doc through ComBO, optionally on to PDF, and is then copied into the
' procedure's report folder.
Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization
Imports [Assembly].Views
Imports GARTARO.Data.CS.AttachedFile
Imports GARTARO.Data.CS.CustomMessageBox
Imports GARTARO.Data.CS.FA.BO
Imports GARTARO.Data.CS.FA.Controllers
Imports GARTARO.Data.CS.FA.Forms
Imports GARTARO.ReportPreviewPersonal.Report
Imports GARTARO.ReportPreviewPersonal.Report.Forms
Imports GARTARO.ReportPreviewPersonal.Report.Helpers
Imports GARTARO.ReportPreviewPersonal.Report.Models
Imports GARTARO.Data.CS.ManagerProcedure.SuggestionsVU.Controllers
Imports GARTARO.Data.CS.ManagerProcedure.SuggestionsVU.Model
Imports GARTARO.Data.CS.RegulationContacts.BO
Imports GARTARO.Subsidiary.Forms
Imports GARTARO.Subsidiary.Forms.Models
Imports App.Analytics.Requests
Imports Exchange
Imports Interop.Datamart
Imports log4net
Imports Newtonsoft.Json
Imports OBVEVO.Analytics
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.FA
Imports OBVEVO.Domain.Logs
Imports OBVEVO.RecipientsSerialization
Imports OBVEVO.Reports
Imports OBVEVO.Reports.BO
Imports OBVEVO.UIBase
Imports OBVEVO.UIBase.Lookup
Imports OBVEVO.UIBase.Lookup.StandartLookup
Imports OBVEVO.WebForms.Browsers
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Interfaces
Imports OBVEVO.WebForms.Model

Namespace ManagerProcedureForms
''' <summary>
''' ComVisible is needed because the constructor assigns this form to the browser's
''' ObjectForScripting, and the page script reaches every public member through COM.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)>
Public Class ManagerReportPreviewForm2
    Implements IManagerReportPreviewExternal
    Implements IGenerateReportInPDFExternal

#Region "Fields"
    'FileName сохраненного временного html-файла
    Private _filenameHtmlSrc As String = Nothing
    'Данные для подстановки в отчет - полные данные АУ
    Private ReadOnly formSearchDataManager As RecipientsBuilder

    ''' <summary>
    ''' Creates the outgoing mail records in AddMailOut. It is built with this form as owner and
    ''' with the procedure id.
    ''' </summary>
    Private ReadOnly FormEditData As MailOutCreator

    'Id процедуры АУ
    Private ReadOnly main_doc_id As Guid
    'Id процедуры для записи в журнал действий
    Private ReadOnly proc_id As Guid

    'Путь к папке с отчётами в PDF-формате, присланный с веба
    Private _pathToFolderReportsInPDFFormat As String = String.Empty

    'Признак открытия папки с сохраненным отчетом
    Private _autoOpenReportFolder As Boolean = False

    ''' <summary>
    ''' Built in the constructor from the shared connection, the analytics link setting and the
    ''' current license id, which is used as the login. GetKO reads contacts through it.
    ''' </summary>
    Private ReadOnly _regulationContactsBo As RegulationContactsBO

    ''' <summary>
    ''' Logger for failures in signature loading, data preparation, delivery of results and file
    ''' writing.
    ''' </summary>
    Private ReadOnly logger As ILog = LogManager.GetLogger(GetType(ManagerReportPreviewForm2))

    ''' <summary>
    ''' Set by the Open...Section methods just before they close the dialog with OK. It is public so
    ''' it can be read after the dialog returns.
    ''' </summary>
    Public _lastSectionName As String = String.Empty

    ''' <summary>
    ''' Report date used by GetReportPreviewModel and by the data collectors in bwOpenForm_DoWork.
    ''' It starts as the construction time and is replaced only when GetViewContent receives a
    ''' non-empty date string.
    ''' </summary>
    Public _reportDate As DateTime = DateTime.Now

    ''' <summary>
    ''' Holds the worker started by the latest StartFormOperation. Its completion handler detaches
    ''' the handlers from whatever worker the field holds at that moment and then sets the field to
    ''' Nothing.
    ''' </summary>
    Private bwOpenForm As BackgroundWorker

    'Признак того, что в отчет добавляется подпись АУ
    Private _withManagerSign As Boolean = False

#End Region

    ''' <summary>
    ''' manProcId identifies the manager procedure whose data the queries here read. procId is used
    ''' only in the action log entries written after a generated report is opened.
    ''' </summary>
    Public Sub New(ByVal manProcId As Guid, ByVal procId As Guid)
        InitializeComponent()

        formSearchDataManager = New RecipientsBuilder(manProcId)
        FormEditData = New MailOutCreator(Me, manProcId)
        main_doc_id = manProcId
        proc_id = procId

        ' The license id is passed to the regulation contacts component as the current user's
        ' login.
        Dim currentUserLogin As String = LicenseManager2.CurrentLicense.license_id
        _regulationContactsBo = New RegulationContactsBO(DB.g_Connection, Settings.Instance.ALinkAnalytics, currentUserLogin)

        ' Scrollbars of the browser control are turned off. ObjectForScripting then makes this
        ' form visible to the page as window.external, so the page can call the interface methods
        ' below.
        wbManagerReportPreview.ScrollBarsEnabled = False
        wbManagerReportPreview.ObjectForScripting = Me
    End Sub

    ''' <summary>
    ''' Метод получения Json модели отчёта для добавления ее на фронтенд 
    ''' </summary>
    ''' <returns>Json модель отчёта</returns>
    Public Function GetViewContent(Optional reportDate As String = "") As String Implements IManagerReportPreviewExternal.GetViewContent
        ' An empty or missing date keeps the previous _reportDate. A non-empty string is parsed
        ' with the current culture, so text the culture cannot read throws FormatException before
        ' any work starts.
        If Not String.IsNullOrEmpty(reportDate) Then
            _reportDate = DateTime.Parse(reportDate)
        End If
        ' Returns only the callback GUID. The JSON model arrives later through
        ' window.externalObj.success, after bw_DoWork has run GetReportPreviewModel for
        ' _reportDate.
        Return CallBackEdit("GetViewContent")
    End Function

    ''' <summary>
    ''' Метод получения Json модели настроек доступных для редактирования в будущем отчёте
    ''' </summary>
    ''' <returns>Json модель настроек доступных для редактирования в будущем отчёте</returns>
    Public Function GetReportPreviewOptions() As String Implements IManagerReportPreviewExternal.GetReportPreviewOptions
        ' Takes the first procedure row, so it expects the procedure to exist. It returns the
        ' editable report settings derived from that row, serialized to JSON.
        Return JsonConvert.SerializeObject(ManagerReportSettingHelper.GetManagerReportSettings(ManagerProcedureBO.GetByManProcId(main_doc_id).ManagerProcedure(0)))
    End Function

    ''' <summary>
    ''' Метод получения настроек выбора разделов в будущем отчёте
    ''' </summary>
    Public Function GetSectionsSettings() As String Implements IManagerReportPreviewExternal.GetSectionsSettings
        ' Returns the section settings JSON exactly as SaveSectionsSettingsInDB stored it. A null
        ' column gives an empty string.
        Dim manProcRow = ManagerProcedureBO.GetByManProcId(main_doc_id).ManagerProcedure(0)
        If Not manProcRow.Ismanager_report_settingsNull Then
            Return manProcRow.manager_report_settings
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Метод сохранения настроек разделов в будущем отчёте
    ''' </summary>
    ''' <param name="sectionsSettings">Строка, json модель настроек разделов отчёта</param>
    Public Sub SaveSectionsSettingsInDB(sectionsSettings As String) Implements IManagerReportPreviewExternal.SaveSectionsSettingsInDB
        ' Overwrites the settings column with the page's JSON text as given, with no parsing, and
        ' writes the loaded dataset back through ManagerProcedureBO.Update.
        Dim manProcData = ManagerProcedureBO.GetByManProcId(main_doc_id)
        manProcData.ManagerProcedure(0).manager_report_settings = sectionsSettings
        ManagerProcedureBO.Update(manProcData)
    End Sub

    ''' <summary>
    ''' Получение папки для сохранения отчёта, а также изображений отчёта
    ''' </summary>
    Public Function GetFoldersForReportDocs() As String Implements IManagerReportPreviewExternal.GetFoldersForReportDocs
        ' Resolves the attached-files folder for the procedure and creates it on first use. IIf
        ' turns an empty path into String.Empty for the page.
        Dim reportDocsPath = AttachedFileHelper.GetCurrentFilesPath(main_doc_id)
        If Not Directory.Exists(reportDocsPath) Then Directory.CreateDirectory(reportDocsPath)
        Return IIf(String.IsNullOrEmpty(reportDocsPath), String.Empty, reportDocsPath)
    End Function

    ''' <summary>
    ''' Passes the page's contact key straight to the regulation contacts component and returns its
    ''' text unchanged.
    ''' </summary>
    Public Function GetKO(contactKey As String) As String Implements IManagerReportPreviewExternal.GetKO
        Return _regulationContactsBo.GetRegulationContactFromMimelio(contactKey)
    End Function

    Public Function GetCreditorRegistyContent() As String Implements IManagerReportPreviewExternal.GetCreditorRegistyContent
        Return CallBackEdit("GetCreditorRegistyContent")
    End Function

    Public Function GetCurrentRegistryContent() As String Implements IManagerReportPreviewExternal.GetCurrentRegistryContent
        Return CallBackEdit("GetCurrentRegistryContent")
    End Function

    Public Function GetHeaderInfo() As String Implements IManagerReportPreviewExternal.GetHeaderInfo
        ' Collects the procedure, debtor, manager and main procedure rows, each with
        ' FirstOrDefault. It builds the manager's user data from them and finds the header
        ' document through the manager's first document id. It returns the header info filled from
        ' that document's table, serialized to JSON.
        Dim baseManProc = ManagerProcedureBO.GetByManProcId(main_doc_id).ManagerProcedure.FirstOrDefault()
        Dim baseDebtor = DeptorBO.GetById(baseManProc.deptor_id).Deptor.FirstOrDefault()
        Dim baseManager = ManagerBO.GetById(baseManProc.manager_id).Manager.FirstOrDefault()
        Dim baseMainProcedure = ProcedureBO.GetById(baseManProc.procedure_id).Procedure.FirstOrDefault()
        Dim head_id = HeaderDataProvider.GetFirstDocumentId(baseManProc.manager_id)
        Dim documentId = HeaderDataProvider.GetHeaderDocumentId(head_id)
        Dim existUserData = HeaderDataProvider.BuildManagerReport(baseManProc, baseDebtor, baseManager, baseMainProcedure)
        Return JsonConvert.SerializeObject(HeaderDataProvider.FillHeaderInfoFromManagerData(HeaderBO.GetTableByDocumentId(head_id, existUserData, baseManProc), documentId))
    End Function

    ''' <summary>
    ''' Opens the application properties dialog modally on the report tab, with tabs shown according
    ''' to the procedure type. It returns an empty string after the dialog closes, so the page
    ''' learns only that the dialog was closed.
    ''' </summary>
    Public Function OpenReportSettings() As String Implements IManagerReportPreviewExternal.OpenReportSettings
        Using form As New PropertiesForm
            form.RemoveHiddenTabs()
            form.SelectTab("TabReport")
            Dim tReportProcedureType = DBCommon.GetProcedureType(ManagerProcedureBO.GetByManProcId(main_doc_id).ManagerProcedure(0).procedure_id)
            form.ApplyProcedureTypeVisibility(tReportProcedureType)
            form.ShowDialog(Me)
            Return String.Empty
        End Using
    End Function

    Public Function GetManagerSign() As String Implements IManagerReportPreviewExternal.GetManagerSign
        Dim tManagerTable = ManagerBO.GetById(ManagerProcedureBO.GetByManProcId(main_doc_id).ManagerProcedure(0).manager_id).Manager(0)
        ' A null signature column gives an empty string. Otherwise the stored bytes are returned
        ' as Base64 text for the page to embed. A conversion failure is logged and also gives an
        ' empty string.
        If tManagerTable.Issign_imageNull Then Return String.Empty

        Try
            Return Convert.ToBase64String(New MemoryStream(tManagerTable.sign_image).ToArray())

        Catch ex As Exception
            logger.ErrorFormat("Ошибка при получении подписи АУ: {0}", ex)

        End Try

        Return String.Empty
    End Function

    ''' <summary>
    ''' Only the key "исключенияизкм" sends a statistic, for the excluded-reason section. Any other
    ''' key is ignored silently.
    ''' </summary>
    Public Sub SendStatistic(statisticKey As String) Implements IManagerReportPreviewExternal.SendStatistic
        Dim controller = DirectCast(AMABaseController.Instance, MainController)
        If statisticKey = "исключенияизкм" Then controller.DoSendStatisticToDatamart(DMStatisticSections.ReasonExcludedFromKMInReportAU)
    End Sub

    Public Sub SendStatisticToDatamart(sectionId As Integer) Implements IManagerReportPreviewExternal.SendStatisticToDatamart
        Dim section As DMStatisticSections
        ' Negative ids return at once. Other ids go through Enum.TryParse via their text form, and
        ' an id that cannot be parsed also returns without sending anything.
        If sectionId < 0 OrElse Not [Enum].TryParse(sectionId, section) Then Return

        Dim controller = DirectCast(AMABaseController.Instance, MainController)
        controller.DoSendStatisticToDatamart(section)
    End Sub

    Public Function GetMailOutNumber() As String Implements IManagerReportPreviewExternal.GetMailOutNumber
        ' Returns the next outgoing mail number for this procedure. AddMailOut makes the same call
        ' when the page passes no number.
        Return MailOutBO.GetNextMailNumber(main_doc_id)
    End Function

    ''' <summary>
    ''' Метод для получения предвыбранных адресатов
    ''' </summary>
    ''' <returns> Json с моделью предвыбранных адресатов</returns>
    Public Function GetDefaultSelectedRecipients() As String Implements IManagerReportPreviewExternal.GetDefaultSelectedRecipients
        ' The list holds at most one entry, the court recipient. It serializes to an empty JSON
        ' array when the builder finds no court recipient.
        Dim recipients As New List(Of DefaultRecipientsModel)
        Dim recipient = RecipientsBuilder.GetCourtRecipient(main_doc_id)
        If recipient IsNot Nothing Then
            recipients.Add(recipient)
        End If
        Return JsonConvert.SerializeObject(recipients)
    End Function

    Public Function AddMailOut(recipientsJson As String, Optional mailOutNumberValue As String = Nothing) As Boolean Implements IManagerReportPreviewExternal.AddMailOut

        ' Recipients arrive as a JSON array of RecipientsModel. Their count decides both the
        ' confirmation text and whether any record is created.
        Dim baseManProc = ManagerProcedureBO.GetByManProcId(main_doc_id).ManagerProcedure(0)

        'Десериализация получателей
        Dim selectedRecipients = JsonConvert.DeserializeObject(Of RecipientsModel())(recipientsJson)

        'Получаем тип и имя процедуры
        Dim progProcData = GetTypeAndNameOfProc(baseManProc.procedure_id)

        ' Three word forms for one, few and many, picked by StringUtils.GetNumEnding from the
        ' count. The second array gives the verb phrase that agrees with the noun.
        Dim recordsNum = New String() {"запись", "записи", "записей"}
        Dim wasAdded = New String() {"будет добавлена", "будет добавлено", "будет добавлено"}

        Dim mailOutMessage = New System.Text.StringBuilder
        Dim countOfRecord = selectedRecipients.Length

        ' A number supplied by the page wins. Only a null or empty value falls back to the next
        ' free number for the procedure.
        Dim mailOutNumber As String = IIf(String.IsNullOrEmpty(mailOutNumberValue), MailOutBO.GetNextMailNumber(main_doc_id), mailOutNumberValue)

        ' Worked example: with 3 recipients the prompt states the verb phrase, the count 3 and the
        ' plural noun, with no number. With 1 recipient the second line also shows mailOutNumber
        ' after the noun.
        If countOfRecord > 1 Then
            mailOutMessage.AppendFormat("В реестр исходящей корреспонденции {0} {1}", StringUtils.GetNumEnding(countOfRecord, wasAdded), countOfRecord)
            mailOutMessage.AppendFormat(vbCrLf & "{0}. Продолжить?", StringUtils.GetNumEnding(countOfRecord, recordsNum))
        ElseIf countOfRecord = 1 Then
            mailOutMessage.AppendFormat("В реестр исходящей корреспонденции {0} {1}", StringUtils.GetNumEnding(countOfRecord, wasAdded), countOfRecord)
            mailOutMessage.AppendFormat(vbCrLf & "{0} под номером {1}. Продолжить?", StringUtils.GetNumEnding(countOfRecord, recordsNum), mailOutNumber)
        End If

        ' Zero recipients build no message and return False without a prompt, and Cancel also
        ' returns False. On OK the action is reported to analytics with the procedure's short
        ' code. The records are then created with the report title from GetTypeAndNameOfProc, the
        ' debtor as party and mailOutNumber.
        If countOfRecord > 0 AndAlso Alert.OkCancel(Me, mailOutMessage.ToString()) Then

            Dim analytic As GoogleAnalytics = GoogleAnalytics.Instance
            analytic.SendAction("Превью отчета (главная форма).", "Добавить в делопроизводство", progProcData.Item1)

            FormEditData.CreateRecipientMailOuts(selectedRecipients, False, True, progProcData.Item2, PartyKind.Debtor, Global.App.Tuples.RequestDescriptionBuilder.SpouseRelation.None, mailOutNumber, Nothing)
            Return True

        End If
        Return False
    End Function

#Region ".NET Event Methods"

    ''' <summary>
    ''' Clamps the size to the owner's screen, then loads the local preview page. The page script
    ''' calls back into this form through ObjectForScripting.
    ''' </summary>
    Private Sub FormManagerReportPreview_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        SetFormSize()
        wbManagerReportPreview.Navigate(PathHelper.ManagerReportPreviewIndexPath)
    End Sub

    Private Sub FormManagerReportPreview_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' The page script is invoked from within FormClosing, so it runs while the browser control
        ' and its page are still alive. Closes for any other reason skip this save.
        If e.CloseReason = CloseReason.UserClosing Then
            'В случае закрытии формы, при нажатии на Х, а не на кнопку Сохранить или Отменить, сохраняем настройки разделов в БД
            BrowserExtension.InvokeScript(wbManagerReportPreview, "window.formExternal.saveSectionsSettingsInDB();")
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Keeps the designed size unless it exceeds the working area of the screen that shows the
    ''' owner. For example, a 1600x1000 form on a 1366x728 working area becomes 1366x728, while a
    ''' 1000x700 form stays as it is. Without an owner nothing changes.
    ''' </summary>
    Private Sub SetFormSize()
        If Owner IsNot Nothing Then
            Dim rect As Rectangle = Screen.FromControl(Owner).WorkingArea
            Dim newHeight = Size.Height
            Dim newWidth = Size.Width
            If newHeight > rect.Height Then newHeight = rect.Height
            If newWidth > rect.Width Then newWidth = rect.Width
            Size = New Size(newWidth, newHeight)
        End If
    End Sub

    Private Function GetReportPreviewModel() As String
        Try
            ' Builds the full report model for _reportDate and serializes it. A failure is logged
            ' and shown in a message box, and the empty string then goes to the page as callback
            ' data instead of "error", because bw_DoWork sees no exception.
            Return JsonConvert.SerializeObject(ManagerReportData.PreparePersonal(main_doc_id, _reportDate))

        Catch ex As Exception
            logger.ErrorFormat($"Ошибка при подготовке данных для показа отчёта: {ex}")
            MessageBox.Show("Произошла ошибка при подготовке данных для показа отчёта")
            Return String.Empty
        End Try
    End Function

    Public Function GetSearchOptions() As String Implements IManagerReportPreviewExternal.GetSearchOptions
        Return formSearchDataManager.GetSearchSettingsJson()
    End Function

    Public Function GetContentModel() As String Implements IManagerReportPreviewExternal.GetContentModel
        Return formSearchDataManager.GetRecipientsJson()
    End Function

    ''' <summary>
    ''' Maps the procedure's short code to its report title and returns (code, title). КП and ОД
    ''' share the same title, and any code not listed returns Nothing.
    ''' </summary>
    Private Function GetTypeAndNameOfProc(ByRef procedureId As Guid) As Tuple(Of String, String)
        ' Сокращенное название процедуры
        Dim shortProcName = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(procedureId))
        Dim nameProc As String
        Select Case shortProcName
            Case "Н"
                nameProc = "Отчет временного управляющего"

            Case "КП"
                nameProc = "Отчет конкурсного управляющего"

            Case "ОД"
                nameProc = "Отчет конкурсного управляющего"

            Case "РД"
                nameProc = "Отчет финансового управляющего (РД)"

            Case "РИ"
                nameProc = "Отчет финансового управляющего (РИ)"

            Case "УД"
                nameProc = "Отчет финансового управляющего (УД)"

            Case "ВУ"
                nameProc = "Отчет внешнего управляющего"

            Case Else
                Return Nothing
        End Select

        Return New Tuple(Of String, String)(shortProcName, nameProc)
    End Function

#Region " Report Operations "

    ''' <summary>
    ''' Overload for operations that carry no input data, such as GetViewContent.
    ''' </summary>
    Private Function CallBackEdit(operation As String) As String
        Return CallBackEdit(operation, Nothing)
    End Function

    ''' <summary>
    ''' Starts a new worker for each call, so several operations can run at the same time and the
    ''' page tells them apart by CallbackId. The GUID is returned before any work starts. args.Data
    ''' carries the input (the report HTML) in and the result out, and bw_RunWorkerCompleted
    ''' delivers it.
    ''' </summary>
    Private Function CallBackEdit(operation As String, data As String) As String
        Dim bw As New BackgroundWorker()
        AddHandler bw.DoWork, AddressOf bw_DoWork
        AddHandler bw.RunWorkerCompleted, AddressOf bw_RunWorkerCompleted
        Dim args As New BwFormArgs()
        args.FormName = "FormManagerReportPreview"
        args.FormOperation = operation
        args.CallbackId = Guid.NewGuid()
        args.Data = data
        bw.RunWorkerAsync(args)
        Return args.CallbackId.ToString()
    End Function

    ''' <summary>
    ''' Runs on a thread-pool thread. The operation name selects the work. The report-producing
    ''' branches clear Data, so the page gets an empty string on success, and any exception turns
    ''' Data into "error". An operation with no branch leaves Data as it came in.
    ''' </summary>
    Private Sub bw_DoWork(sender As Object, e As DoWorkEventArgs)
        Dim args As BwFormArgs = DirectCast(e.Argument, BwFormArgs)
        If TypeOf sender Is BackgroundWorker Then
            Try
                Select Case args.FormOperation
                    Case "GetViewContent"
                        args.Data = GetReportPreviewModel()
                    Case "EditReport"
                        ' GenerateReportWithManagerSign shows its own error box and then rethrows,
                        ' and the catch below turns that into "error" for the page.
                        GenerateReportWithManagerSign(args)
                        args.Data = String.Empty
                    Case "PrintReport"
                        ReportGenerationCollapseAUSignInDOCX(args)
                        args.Data = String.Empty
                    Case "PrintReportInPDF"
                        ExportReportToPdf(args)
                        args.Data = String.Empty
                        ' The PDF statistic is sent after ExportReportToPdf returns. That method
                        ' catches its own errors, so the statistic is also sent when the
                        ' conversion reported a failure.
                        DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.ManagerReportPDF)
                End Select
                e.Result = args
            Catch ex As Exception
                args.Data = "error"
                e.Result = args
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Raised on the thread that started the worker, which is what lets it call into the browser.
    ''' The IsHandleCreated check drops a result that arrives after the browser's handle is gone.
    ''' </summary>
    Private Sub bw_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
        Dim bw As BackgroundWorker = Nothing
        bw = TryCast(sender, BackgroundWorker)
        If bw IsNot Nothing Then
            Dim result As New BwFormArgs()
            Try
                result = DirectCast(e.Result, BwFormArgs)
                If wbManagerReportPreview.IsHandleCreated Then
                    BrowserExtension.InvokeScript(wbManagerReportPreview, "window.externalObj.success", New Object() {result.CallbackId, result.Data})
                End If
            Catch ex As Exception
                ' result was reset to a new BwFormArgs before the cast, so this message can still
                ' be built when the cast fails, with an empty operation name.
                Dim message As String = String.Format("Ошибка при загрузке данных на форму превью отчёта АУ. Название операции: {0}", result.FormOperation)
                logger.Error(message, ex)
            End Try
            ' Handlers are detached and the worker disposed after every completion, including a
            ' failed delivery, so each worker is used once and released.
            RemoveHandler bw.DoWork, AddressOf bw_DoWork
            RemoveHandler bw.RunWorkerCompleted, AddressOf bw_RunWorkerCompleted
            bw.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Starts a dialog operation on a new worker stored in bwOpenForm. The calling Open... method
    ''' returns its GUID at once, and the page gets the data when the dialog closes.
    ''' </summary>
    Private Sub StartFormOperation(args As BwFormArgs)
        bwOpenForm = New BackgroundWorker()
        AddHandler bwOpenForm.DoWork, AddressOf bwOpenForm_DoWork
        AddHandler bwOpenForm.RunWorkerCompleted, AddressOf bwOpenForm_RunWorkerCompleted
        bwOpenForm.RunWorkerAsync(args)
    End Sub

    ''' <summary>
    ''' The procedure row and its physical-person characteristics are read on the worker thread
    ''' before switching to the UI thread. Branches whose dialog can change the row reload it after
    ''' OK.
    ''' </summary>
    Private Sub bwOpenForm_DoWork(sender As Object, e As DoWorkEventArgs)
        Dim args As BwFormArgs = DirectCast(e.Argument, BwFormArgs)
        Dim result = New BwFormArgs(args.CallbackId, args.FormName, args.FormOperation, String.Empty)
        Dim data = String.Empty
        Dim baseManProc = ManagerProcedureBO.GetByManProcId(main_doc_id).ManagerProcedure(0)
        Dim proctureCharacteristics = DBCommon.ProcedureForPhysical(baseManProc.procedure_id)

        Try
            ' Invoke runs the whole body on the UI thread and blocks this worker until the dialogs
            ' close. data stays an empty string when a dialog is cancelled, so the page gets ""
            ' rather than "error". An exception inside the body comes back through Invoke and is
            ' turned into "error" by the outer catch.
            Invoke(Sub()
                       Select Case args.FormName
                           Case "OpenSubsidiaryForm"
                               Dim bridge As New SubsidiaryBridge()
                               Using subsidiaryForm As New FormSubsidiaryMain(DB.g_Connection, main_doc_id, bridge, SubsidiaryTabs.ControlPerson)
                                   subsidiaryForm.ShowDialog(Me)
                               End Using
                               data = JsonConvert.SerializeObject(ManagerReportData.SubsidiaryDataCollect())

                           Case "OpenManagerProps"
                               ' Opens the current workspace manager's properties. On OK the row
                               ' is reloaded and only the manager part of the report model is
                               ' rebuilt and sent.
                               Dim managerForm As New FormManagerProps(WorkspaceState.CurrentManagerId, False)
                               If managerForm.ShowDialog() = DialogResult.OK Then
                                   baseManProc = ManagerProcedureBO.GetByManProcId(main_doc_id).ManagerProcedure(0)
                                   data = JsonConvert.SerializeObject(ManagerReportData.ManagerDataCollect(baseManProc))
                               End If

                           Case "OpenManagerProcedureProps"
                               ' FormOperation names the tab to open and is passed to the
                               ' procedure form. args.Data picks the sub-section for MainTab and
                               ' OtherTab. A FormOperation with no branch below sends an empty
                               ' string after OK.
                               Dim procedureForm As New ManagerProcedureForm(main_doc_id, args.FormOperation, CType(Nothing, ManagerProcedureForm.SettingFlagsState))
                               If procedureForm.ShowDialog(Me) = DialogResult.OK Then
                                   baseManProc = ManagerProcedureBO.GetByManProcId(main_doc_id).ManagerProcedure(0)
                                   Select Case args.FormOperation
                                       Case "MainTab"
                                           ' For MainTab, an empty Data returns court case data
                                           ' and "Restructuring" returns the restructuring plan,
                                           ' both for _reportDate. Any other value returns an
                                           ' empty string.
                                           Select Case args.Data
                                               Case String.Empty
                                                   data = JsonConvert.SerializeObject(ManagerReportData.CourtCaseDataCollect(baseManProc, _reportDate))
                                               Case "Restructuring"
                                                   data = JsonConvert.SerializeObject(ManagerReportData.RestructPlanCollect(baseManProc, _reportDate))
                                               Case Else
                                                   data = String.Empty
                                           End Select
                                       Case "ManagerTeamTab"
                                           data = JsonConvert.SerializeObject(ManagerReportData.ManagerTeamDataCollect(main_doc_id))
                                       Case "AppealsTab"
                                           ' Appeals are serialized with JavaScriptSerializer,
                                           ' unlike the other branches, so values such as dates
                                           ' reach the page in that serializer's format. The page
                                           ' parser must match whichever serializer is used here.
                                           data = New JavaScriptSerializer().Serialize(ManagerReportData.AppealDataCollect(baseManProc))
                                       Case "MeasureTab"
                                           data = JsonConvert.SerializeObject(ManagerReportData.MeasureDataCollect(baseManProc))
                                       Case "MemoTab"
                                           ' The memo goes out as a JSON string literal. A null
                                           ' column becomes the JSON text "", which is still a
                                           ' valid string for the page to parse.
                                           If Not baseManProc.IsdescriptionNull() Then
                                               data = JsonConvert.SerializeObject(baseManProc.description)
                                           Else
                                               data = JsonConvert.SerializeObject(String.Empty)
                                           End If
                                       Case "OtherTab"
                                           Select Case args.Data
                                               Case "Inventory"
                                                   If Not baseManProc.Isinventory_dataNull() Then
                                                       data = JsonConvert.SerializeObject(baseManProc.inventory_data)
                                                   Else
                                                       data = JsonConvert.SerializeObject(String.Empty)
                                                   End If
                                               Case "Estimate"
                                                   If Not baseManProc.Isestimate_dataNull() Then
                                                       data = JsonConvert.SerializeObject(baseManProc.estimate_data)
                                                   Else
                                                       data = JsonConvert.SerializeObject(String.Empty)
                                                   End If
                                               Case "RegistryHolder"
                                                   data = JsonConvert.SerializeObject(ManagerReportData.RegistryHolderDataCollect(baseManProc))
                                               Case Else
                                                   data = String.Empty
                                           End Select
                                       Case "PublishInfo"
                                           data = JsonConvert.SerializeObject(ManagerReportData.RegistryInfoDataCollect(baseManProc))
                                   End Select
                               End If

                           Case "OpenDateReport"
                               baseManProc = ManagerProcedureBO.GetByManProcId(main_doc_id).ManagerProcedure(0)
                               ' Only procedures whose own or parent type equals
                               ' ManagerProcedureType.PropertyRealization get the date dialog. For
                               ' the rest, the page receives empty data.
                               If baseManProc.procedure_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)) OrElse
                                  baseManProc.p_parent_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)) Then
                                   ' The assigned date defaults to the manager assignment date and
                                   ' is replaced by the resolution date when that column is set.
                                   ' It and the procedure start date are passed to the date
                                   ' dialog.
                                   Dim assignedDate As DateTime = baseManProc.assigned_manager_date
                                   If Not baseManProc.Isassigned_manager_resoluteNull() Then
                                       assignedDate = baseManProc.assigned_manager_resolute
                                   End If
                                   Dim procedureStart As DateTime = baseManProc.procedure_start
                                   Dim dateForm As New EditReportDateForm(assignedDate, procedureStart)
                                   If dateForm.ShowDialog(Me) = DialogResult.OK Then
                                       DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, main_doc_id, DMStatisticSections.FormEditDateReportSaveDate, Nothing)
                                       If Settings.Instance.ShowWarningAboutCheckingDataReport Then
                                           ' The warning appears only when the setting is on and
                                           ' the chosen date is not today. Ticking the checkbox
                                           ' and pressing OK turns the setting off for later
                                           ' calls, and the statistic is sent whichever button
                                           ' closes the warning.
                                           If DateTime.Parse(dateForm.ReportDateText).Date <> DateTime.Now.Date Then
                                               Dim warningForm As New FormMessageWithCheckBox("Вы изменили дату формирования отчета АУ" & vbCrLf & "Проверьте актуальность данных в выделенных цветом полях.", Nothing, MessageBoxIcon.Information, MessageBoxButtons.OK, 450)
                                               If warningForm.ShowDialog() = DialogResult.OK Then
                                                   Settings.Instance.ShowWarningAboutCheckingDataReport = Not warningForm.DontShowAgain
                                               End If
                                               DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, main_doc_id, DMStatisticSections.FormManagerReportPreviewChangeDateNotificationOkClick, Nothing)
                                           End If
                                       End If
                                       ' The whole report model is rebuilt for the chosen date and
                                       ' sent as one object. _reportDate is not changed here, so
                                       ' later dialog refreshes in this form still use the earlier
                                       ' date.
                                       Dim reportInfo As Информация_для_отчета_АУ = ManagerReportData.PreparePersonal(main_doc_id, DateTime.Parse(dateForm.ReportDateText))
                                       data = JsonConvert.SerializeObject(reportInfo)
                                   End If
                               End If

                           Case "OpenDebtorProps"
                               ' The debtor dialog receives the manager, debtor and procedure ids.
                               ' On OK only the debtor part is rebuilt for _reportDate.
                               Dim debtorForm As New DebtorForm(baseManProc.manager_id, baseManProc.deptor_id, baseManProc.procedure_id)
                               If debtorForm.ShowDialog() = DialogResult.OK Then
                                   data = JsonConvert.SerializeObject(ManagerReportData.DebtorDataCollect(baseManProc, _reportDate))
                               End If

                           Case "OpenDebtorWorkersProps"
                               Dim workersForm As New Dismissal.WorkerListForm(baseManProc.deptor_id, baseManProc.manproc_id)
                               If workersForm.ShowDialog() = DialogResult.OK Then
                                   data = JsonConvert.SerializeObject(ManagerReportData.WorkerDataCollect(baseManProc))
                               End If

                           Case "OpenDebtorPropsAccountsTab"
                               ' This DebtorForm overload opens from the procedure id on the
                               ' accounts tab. On OK the debtor's bank account data for
                               ' _reportDate is sent.
                               Dim accountsForm As New DebtorForm(baseManProc.manproc_id, "DebtorAccountTab")
                               If accountsForm.ShowDialog() = DialogResult.OK Then
                                   data = JsonConvert.SerializeObject(ManagerReportData.GetDebtorBankAccountsDataCollect(baseManProc, _reportDate))
                               End If

                           Case "OpenDebtorBankCards"
                               Dim cardsForm As New DebtorCardsForm(baseManProc.deptor_id, baseManProc.procedure_id, baseManProc.manproc_id)
                               If cardsForm.ShowDialog() = DialogResult.OK Then
                                   data = JsonConvert.SerializeObject(ManagerReportData.DebtorBankCardsDataCollect(baseManProc.deptor_id))
                               End If

                           Case "OpenContactForm"
                               ' The lookup is limited to contacts. A cancelled dialog, or OK with
                               ' no selected item, leaves data empty.
                               Dim lookupForm As New FormLookup(New LookupSettings("Все контрагенты", New LookupFilter() {LFilters.Contacts}, TypeLookup.Lookup))
                               If lookupForm.ShowDialog() = DialogResult.OK AndAlso lookupForm.MyState.SelectItem IsNot Nothing Then
                                   Dim fullName As String = String.Empty
                                   Dim addressText As String = String.Empty
                                   Dim shortName As String = String.Empty
                                   fullName = CStr(lookupForm.MyState.SelectItem("ContactFullName"))
                                   ' DBNull columns become empty strings before the name and
                                   ' address are formatted.
                                   shortName = CStr(IIf(IsDBNull(lookupForm.MyState.SelectItem("shortname")), String.Empty, lookupForm.MyState.SelectItem("shortname")))
                                   Dim street As String = String.Empty
                                   Dim region As String = String.Empty
                                   Dim city As String = String.Empty
                                   Dim postIndex As String = CStr(IIf(IsDBNull(lookupForm.MyState.SelectItem("post_index")), String.Empty, lookupForm.MyState.SelectItem("post_index")))
                                   street = CStr(IIf(IsDBNull(lookupForm.MyState.SelectItem("a_address")), String.Empty, lookupForm.MyState.SelectItem("a_address")))
                                   region = CStr(IIf(IsDBNull(lookupForm.MyState.SelectItem("region1")), String.Empty, lookupForm.MyState.SelectItem("region1")))
                                   city = CStr(IIf(IsDBNull(lookupForm.MyState.SelectItem("city")), String.Empty, lookupForm.MyState.SelectItem("city")))
                                   ' A DBNull id becomes Guid.Empty. The display name is the short
                                   ' name when it is non-empty, otherwise the full name; for
                                   ' example, short name "" and full name "X" give "X". The
                                   ' address is built by StringUtils.Address, form 2, from index,
                                   ' region, city and street.
                                   Dim selectedContactId As Guid = CType(IIf(IsDBNull(lookupForm.MyState.SelectItem("contact_id")), Guid.Empty, lookupForm.MyState.SelectItem("contact_id")), Guid)
                                   addressText = StringUtils.Address(postIndex, region, city, street, CType(2, StringUtils.AddressForm))
                                   data = New JavaScriptSerializer().Serialize(New ContactAddress(Of Object, String, Guid)(IIf(shortName <> String.Empty, shortName, fullName), addressText, selectedContactId))
                               End If

                           Case "OpenContactProps"
                               ' args.Data holds the contact id text from OpenContactProps. An id
                               ' that parses to Guid.Empty shows an info box and sends an empty
                               ' string.
                               Dim contactGuid As Guid = Util.ParseGuid(args.Data)
                               If contactGuid <> Guid.Empty Then
                                   Dim contactForm As New ContactEditForm(contactGuid)
                                   If contactForm.ShowDialog(Me) = DialogResult.OK Then
                                       ' After OK the contact is read again, so the page receives
                                       ' the edited values. The id goes back as the original text
                                       ' from the page, not as a Guid.
                                       Dim contact = ContactBO.GetById(contactGuid).Contact(0)
                                       Dim contactFullName As String = CStr(IIf(Not contact.IsContactFullNameNull(), contact.ContactFullName, String.Empty))
                                       Dim contactShortName As String = CStr(IIf(Not contact.IsshortnameNull(), contact.shortname, String.Empty))
                                       Dim contactPostIndex As String = CStr(IIf(Not contact.Ispost_indexNull(), contact.post_index, String.Empty))
                                       Dim contactStreet As String = CStr(IIf(Not contact.Isa_addressNull(), contact.a_address, String.Empty))
                                       Dim contactRegion As String = CStr(IIf(Not contact.Isregion1Null(), contact.region1, String.Empty))
                                       Dim contactCity As String = CStr(IIf(Not contact.IscityNull(), contact.city, String.Empty))
                                       Dim contactAddressText As String = StringUtils.Address(contactPostIndex, contactRegion, contactCity, contactStreet, CType(2, StringUtils.AddressForm))
                                       data = New JavaScriptSerializer().Serialize(New ContactAddress(Of Object, String, String)(IIf(contactShortName <> String.Empty, contactShortName, contactFullName), contactAddressText, args.Data))
                                   End If
                               Else
                                   Alert.Info(Me, "Выбранная запись не найдена в таблице контрагентов.")
                               End If

                           Case "OpenRegistryDataForm"
                               ' The registry dialog starts from the row's stored registry report
                               ' data. On OK the new content is placed in the in-memory row, and
                               ' the registry info built from that row is sent.
                               Dim registryForm As New RegistryReportForm(main_doc_id, baseManProc.registry_report_data, baseManProc.p_shortname, baseManProc)
                               If registryForm.ShowDialog(Me) = DialogResult.OK Then
                                   baseManProc.registry_report_data = registryForm.ReportContent
                                   data = JsonConvert.SerializeObject(ManagerReportData.RegistryInfoDataCollect(baseManProc))
                               End If

                           Case "EditFAResults"
                               baseManProc = ManagerProcedureBO.GetByManProcId(main_doc_id).ManagerProcedure(0)
                               ' The saved FA results are loaded and edited in a dialog owned by
                               ' the main application form. On OK they are copied into a new
                               ' report model, whose nested Ходатайствовать object is created
                               ' before the copy. The model is serialized, and only after that are
                               ' the results stored back to the database.
                               Dim faResults As Результаты = Storage.ReadForManProcId(DB.g_Connection, main_doc_id)
                               Dim reportResults As РезультатыФинанализа
                               Using faForm As New FormResultsOfFA(Результаты.По_названию(baseManProc.p_name), baseManProc.d_name)
                                   faForm.LoadFrom(faResults)
                                   If DialogResult.OK = faForm.ShowDialog(DirectCast(AMABaseController.Instance, MainController).AMAState.MainForm) Then
                                       DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, main_doc_id, DMStatisticSections.FormResultsOfFASave, Nothing)
                                       faForm.SaveTo(faResults)
                                       reportResults = New РезультатыФинанализа()
                                       reportResults.Ходатайствовать = New GARTARO.ReportPreviewPersonal.Report.Models.Ходатайствовать()
                                       РезультатыФинанализа.CopyFromTo(faResults, reportResults)
                                       data = JsonConvert.SerializeObject(reportResults)
                                       Storage.StoreForManProcId(DB.g_Connection, main_doc_id, faResults)
                                   End If
                               End Using

                           Case "OpenManagerReportAttachedDocsForm"
                               baseManProc = ManagerProcedureBO.GetByManProcId(main_doc_id).ManagerProcedure(0)
                               ' The dialog starts from the attached documents collected for
                               ' _reportDate. On OK the page gets the document list the dialog
                               ' holds when it closes.
                               Using attachedDocsForm As New FormManagerReportAttachedDocs(main_doc_id, ManagerReportData.AttachedDocsCollect(baseManProc, _reportDate))
                                   If attachedDocsForm.ShowDialog() = DialogResult.OK Then
                                       data = JsonConvert.SerializeObject(attachedDocsForm.ПриложенныеДокументы)
                                   End If
                               End Using

                           Case "OpenSuggestionVUForm"
                               Dim suggestions As SuggestionDS = SuggestionBO.GetAll()
                               ' The controller shows the dialog and does the database saving
                               ' itself. A Nothing result leaves data empty; otherwise only the
                               ' suggestion text is sent, as a JSON string.
                               Dim suggestion As SuggestionVUModel = SuggestionController.OpenFormWithSavingInDB(main_doc_id, suggestions, Me)
                               If suggestion IsNot Nothing Then
                                   data = JsonConvert.SerializeObject(suggestion.SuggestionText)
                               End If

                           Case "OpenInfoAboutTheAnalysisOfTheFinancialStatusOfDebtor"
                               ' The current info, or a default, and the parent procedure id feed
                               ' a dialog that saves on its own. The saved model is converted to
                               ' the report's FA model and sent together with the cost units
                               ' derived from the characteristics read before Invoke.
                               Dim currentInfo As InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel = InfoAboutTheFAConditionController.GetInfoByManProcOrDefault(baseManProc)
                               Dim parentId As Guid = ManagerProcedureBO.DefineParentId(baseManProc.procedure_id)
                               Dim savedInfo As InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel = InfoAboutTheFAConditionController.OpenFormWithSavingInDB(baseManProc.manproc_id, parentId, currentInfo, Me)
                               If savedInfo IsNot Nothing Then
                                   Dim reportInfoFA As Global.GARTARO.Data.CS.ManagerProcedure.Report.Models.СведенияОФинансовомАнализе = Global.GARTARO.Data.CS.ManagerProcedure.Report.ManagerReportData.ConvertToReportAUInfoFA(savedInfo)
                                   data = JsonConvert.SerializeObject(New Global.GARTARO.Data.CS.ManagerProcedure.Report.Models.ОбновлениеСведенийФА() With {.ФА = reportInfoFA, .СуммыУказаныВ = ManagerReportData.GetCostUnits(proctureCharacteristics)})
                               End If
                       End Select

                       ' result is filled inside the UI-thread delegate. If the delegate throws
                       ' before this point, the outer catch supplies "error" instead.
                       result.Data = data
                       e.Result = result
                   End Sub)
        Catch ex As Exception
            result.Data = "error"
            e.Result = result
        End Try
    End Sub

    ''' <summary>
    ''' The script call is skipped once the browser handle is gone, and any failure in the call is
    ''' ignored. The handlers are then detached from the worker held in bwOpenForm, and the field is
    ''' cleared.
    ''' </summary>
    Private Sub bwOpenForm_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
        Try
            Dim result = DirectCast(e.Result, BwFormArgs)
            If wbManagerReportPreview.IsHandleCreated Then
                BrowserExtension.InvokeScript(wbManagerReportPreview, "window.externalObj.success", New Object() {result.CallbackId, result.Data})
            End If
        Catch ex As Exception
        End Try

        RemoveHandler bwOpenForm.DoWork, AddressOf bwOpenForm_DoWork
        RemoveHandler bwOpenForm.RunWorkerCompleted, AddressOf bwOpenForm_RunWorkerCompleted
        bwOpenForm = Nothing
    End Sub

    ''' <summary>
    ''' The source file name and the signature flag are stored before the worker starts, because
    ''' GenerateReportWithManagerSign reads them from these fields, not from args.
    ''' </summary>
    Public Function EditReport(reportHtml As String, withManagerSign As Boolean, Optional htmlSrcFileName As String = Nothing) As String Implements IManagerReportPreviewExternal.EditReport
        _filenameHtmlSrc = htmlSrcFileName
        _withManagerSign = withManagerSign
        Dim callbackId As String = CallBackEdit("EditReport", reportHtml)
        ' The analytics event records only the choice to add the signature. Its failure is logged
        ' and cannot affect the GUID that is returned.
        Try
            If withManagerSign Then
                _withManagerSign = withManagerSign
                GoogleAnalytics.Instance.SendAction("Подпись", "Добавить подпись АУ", "Добавление подписи АУ в превью отчета")
            End If
        Catch ex As Exception
            logger.ErrorFormat("Ошибка при отправки события о выборе подписи АУ: {0}", ex)
        End Try
        Return callbackId
    End Function

    ''' <summary>
    ''' Same flow as EditReport, but the worker runs the Word output path, which opens a copy stored
    ''' in the procedure's report folder.
    ''' </summary>
    Public Function PrintReport(reportHtml As String, withManagerSign As Boolean, reportFolderPath As String, openReportFolder As Boolean, Optional htmlSrcFileName As String = Nothing) As String Implements IManagerReportPreviewExternal.PrintReport
        _filenameHtmlSrc = htmlSrcFileName
        _withManagerSign = withManagerSign
        Dim callbackId As String = CallBackEdit("PrintReport", reportHtml)
        Try
            If withManagerSign Then
                _withManagerSign = withManagerSign
                GoogleAnalytics.Instance.SendAction("Подпись", "Добавить подпись АУ", "Добавление подписи АУ в превью отчета")
            End If
        Catch ex As Exception
            logger.ErrorFormat("Ошибка при отправки события о выборе подписи АУ: {0}", ex)
        End Try
        Return callbackId
    End Function

    ''' <summary>
    ''' The PDF path also stores the target folder and the open-folder flag for ExportReportToPdf to
    ''' read. An empty folder path makes that method use the procedure's report folder.
    ''' </summary>
    Public Function PrintReportInPDF(reportHtml As String, withManagerSign As Boolean, reportFolderPath As String, openReportFolder As Boolean, Optional htmlSrcFileName As String = Nothing) As String Implements IManagerReportPreviewExternal.PrintReportInPDF
        _filenameHtmlSrc = htmlSrcFileName
        _withManagerSign = withManagerSign
        _autoOpenReportFolder = openReportFolder
        _pathToFolderReportsInPDFFormat = reportFolderPath
        Dim callbackId As String = CallBackEdit("PrintReportInPDF", reportHtml)
        Try
            If withManagerSign Then
                _withManagerSign = withManagerSign
                GoogleAnalytics.Instance.SendAction("Подпись", "Добавить подпись АУ", "Добавление подписи АУ в превью отчета")
            End If
        Catch ex As Exception
            logger.ErrorFormat("Ошибка при отправки события о выборе подписи АУ: {0}", ex)
        End Try
        Return callbackId
    End Function

#End Region

#Region " Open Managerr Procedure Props"

    ''' <summary>
    ''' Pattern shared by the Open... methods below: build BwFormArgs from a callback GUID, form
    ''' name, operation and data, start the dialog worker, and return the GUID at once.
    ''' </summary>
    Public Function OpenManagerProps() As String Implements IManagerReportPreviewExternal.OpenManagerProps
        Dim callbackId As Guid = Guid.NewGuid()
        Dim args As New BwFormArgs(callbackId, "OpenManagerProps", String.Empty, String.Empty)
        StartFormOperation(args)
        Return callbackId.ToString()
    End Function

    ''' <summary>
    ''' A failure while starting the worker is swallowed, so the page still gets a GUID, but no
    ''' success call will ever come for it.
    ''' </summary>
    Public Function OpenManagerProcedurePropsMainTab() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsMainTab
        Dim callbackId = Guid.NewGuid()
        Try
            Dim args As New BwFormArgs(callbackId, "OpenManagerProcedureProps", "MainTab", String.Empty)
            StartFormOperation(args)
        Catch ex As Exception
        End Try
        Return callbackId.ToString()
    End Function

    Public Function OpenManagerProcedurePropsMainTabRestructuring() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsMainTabRestructuring
        Dim callbackId = Guid.NewGuid()
        Try
            ' Data "Restructuring" makes the MainTab branch send the restructuring plan instead of
            ' the court case data.
            Dim args As New BwFormArgs(callbackId, "OpenManagerProcedureProps", "MainTab", "Restructuring")
            StartFormOperation(args)
        Catch ex As Exception
        End Try
        Return callbackId.ToString()
    End Function

    Public Function OpenManagerProcedurePropsInventoryInfo() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsInventoryInfo
        Dim callbackId = Guid.NewGuid()
        ' OtherTab with "Inventory" sends the inventory column as a JSON string, or "" when the
        ' column is null.
        Dim args As New BwFormArgs(callbackId, "OpenManagerProcedureProps", "OtherTab", "Inventory")
        StartFormOperation(args)
        Return callbackId.ToString()
    End Function

    Public Function OpenManagerProcedurePropsEstimateInfo() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsEstimateInfo
        Dim callbackId = Guid.NewGuid()
        ' Same as the inventory call, for the estimate column.
        Dim args As New BwFormArgs(callbackId, "OpenManagerProcedureProps", "OtherTab", "Estimate")
        StartFormOperation(args)
        Return callbackId.ToString()
    End Function

    Public Function OpenManagerProcedurePropsRegistryOwner() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsRegistryOwner
        Dim callbackId = Guid.NewGuid()
        ' "RegistryHolder" sends the registry holder data built from the reloaded row.
        Dim args As New BwFormArgs(callbackId, "OpenManagerProcedureProps", "OtherTab", "RegistryHolder")
        StartFormOperation(args)
        Return callbackId.ToString()
    End Function

    Public Function OpenManagerProcedurePropsRegistrySummary() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsRegistrySummary
        Dim callbackId = Guid.NewGuid()
        ' PublishInfo is passed as the tab name. After OK the registry info data is sent.
        Dim args As New BwFormArgs(callbackId, "OpenManagerProcedureProps", "PublishInfo", String.Empty)
        StartFormOperation(args)
        Return callbackId.ToString()
    End Function

    Public Function OperCreditorRegistryDataAboutTK() As String Implements IManagerReportPreviewExternal.OperCreditorRegistryDataAboutTK
        Dim callbackId = Guid.NewGuid()
        ' Opens the registry report dialog. No operation name or data is needed.
        Dim args As New BwFormArgs(callbackId, "OpenRegistryDataForm", String.Empty, String.Empty)
        StartFormOperation(args)
        Return callbackId.ToString()

    End Function

    Public Function OpenManagerProcedurePropsManagerTeamTab() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsManagerTeamTab
        Dim callbackId = Guid.NewGuid()
        Dim args As New BwFormArgs(callbackId, "OpenManagerProcedureProps", "ManagerTeamTab", String.Empty)
        StartFormOperation(args)
        Return callbackId.ToString()
    End Function

    Public Function EditFAResults() As String Implements IManagerReportPreviewExternal.EditFAResults
        ' The FA results are written to the database only when the user presses OK in the dialog.
        Dim callbackId = Guid.NewGuid()
        Dim args As New BwFormArgs(callbackId, "EditFAResults", String.Empty, String.Empty)
        StartFormOperation(args)
        Return callbackId.ToString()
    End Function

    Public Function OpenManagerProcedurePropsAppealsTab() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsAppealsTab
        Dim callbackId = Guid.NewGuid()
        Dim args As New BwFormArgs(callbackId, "OpenManagerProcedureProps", "AppealsTab", String.Empty)
        StartFormOperation(args)
        Return callbackId.ToString()
    End Function

    Public Function OpenManagerProcedurePropsMeasureTab() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsMeasureTab
        Dim callbackId = Guid.NewGuid()
        Dim args As New BwFormArgs(callbackId, "OpenManagerProcedureProps", "MeasureTab", String.Empty)
        StartFormOperation(args)
        Return callbackId.ToString()
    End Function

    Public Function OpenManagerProcedurePropsMemoTab() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsMemoTab
        Dim callbackId = Guid.NewGuid()
        Dim args As New BwFormArgs(callbackId, "OpenManagerProcedureProps", "MemoTab", String.Empty)
        StartFormOperation(args)
        Return callbackId.ToString()
    End Function

#End Region 'Open Managerr Procedure Props

#Region " Open Subsidiary Form "
    ''' <summary>
    ''' The subsidiary branch does not check the dialog result, so collected subsidiary data is sent
    ''' however the dialog closes.
    ''' </summary>
    Public Function OpenSubsidiaryForm() As String Implements IManagerReportPreviewExternal.OpenSubsidiaryForm
        Dim callbackId = Guid.NewGuid()
        Try
            Dim args As New BwFormArgs(callbackId, "OpenSubsidiaryForm", String.Empty, String.Empty)
            StartFormOperation(args)
        Catch ex As Exception
        End Try
        Return callbackId.ToString()
    End Function
#End Region 'Open Subsidiary Form

#Region " Open Debtor Props "

    ''' <summary>
    ''' On OK the debtor's worker list data is sent.
    ''' </summary>
    Public Function OpenDebtorWorkersProps() As String Implements IManagerReportPreviewExternal.OpenDebtorWorkersProps
        Dim callbackId = Guid.NewGuid()
        Dim args As New BwFormArgs(callbackId, "OpenDebtorWorkersProps", String.Empty, String.Empty)
        StartFormOperation(args)
        Return callbackId.ToString()

    End Function

#End Region

    ''' <summary>
    ''' On OK the bank card data for the debtor is sent.
    ''' </summary>
    Public Function OpenDebtorBankCards() As String Implements IManagerReportPreviewExternal.OpenDebtorBankCards
        Dim callbackId = Guid.NewGuid()
        Dim args As New BwFormArgs(callbackId, "OpenDebtorBankCards", String.Empty, String.Empty)
        StartFormOperation(args)
        Return callbackId.ToString()
    End Function

#Region " Open Contact Props "

    ''' <summary>
    ''' Picks a contact from the lookup and returns its display name, formatted address and id as
    ''' one JSON object.
    ''' </summary>
    Public Function OpenContactForm() As String Implements IManagerReportPreviewExternal.OpenContactForm
        Dim callbackId = Guid.NewGuid()
        Dim args As New BwFormArgs(callbackId, "OpenContactForm", String.Empty, String.Empty)
        StartFormOperation(args)
        Return callbackId.ToString()
    End Function

    ''' <summary>
    ''' The contact id travels in args.Data, and the dialog worker parses it.
    ''' </summary>
    Public Function OpenContactProps(contactId As String) As String Implements IManagerReportPreviewExternal.OpenContactProps
        Dim callbackId = Guid.NewGuid()
        Dim args As New BwFormArgs(callbackId, "OpenContactProps", String.Empty, contactId)
        StartFormOperation(args)
        Return callbackId.ToString()
    End Function

#End Region

    ''' <summary>
    ''' The date dialog is shown only for property realization procedures. Other procedures get an
    ''' empty string.
    ''' </summary>
    Public Function OpenDateReport() As String Implements IManagerReportPreviewExternal.OpenDateReport
        Dim callbackId = Guid.NewGuid()
        Dim args As New BwFormArgs(callbackId, "OpenDateReport", String.Empty, String.Empty)
        StartFormOperation(args)
        Return callbackId.ToString()
    End Function

    Public Function OpenManagerReportAttachedDocsForm() As String Implements IManagerReportPreviewExternal.OpenManagerReportAttachedDocsForm
        Dim callbackId = Guid.NewGuid()
        Dim args As New BwFormArgs(callbackId, "OpenManagerReportAttachedDocsForm", String.Empty, String.Empty)
        StartFormOperation(args)
        Return callbackId.ToString()
    End Function

    Public Function OpenSuggestionVUForm() As String Implements IManagerReportPreviewExternal.OpenSuggestionVUForm
        Dim callbackId = Guid.NewGuid()
        Dim args As New BwFormArgs(callbackId, "OpenSuggestionVUForm", String.Empty, String.Empty)
        StartFormOperation(args)
        Return callbackId.ToString()
    End Function

    ''' <summary>
    ''' Вызываем форму сведений о финансовом анализе
    ''' </summary>
    Public Function OpenInfoAboutTheAnalysisOfTheFinancialStatusOfDebtor() As String Implements IManagerReportPreviewExternal.OpenInfoAboutTheAnalysisOfTheFinancialStatusOfDebtor

        Dim callbackId = Guid.NewGuid()
        Dim args As New BwFormArgs(callbackId, "OpenInfoAboutTheAnalysisOfTheFinancialStatusOfDebtor", String.Empty, String.Empty)
        StartFormOperation(args)
        Return callbackId.ToString()

    End Function

    ''' <summary>
    ''' Throws at once, and the exception goes back to the calling script. This form has no
    ''' physical-person dialog for this call.
    ''' </summary>
    Public Function OpenFormInfoAboutFADebtorPhysical() As String Implements IManagerReportPreviewExternal.OpenFormInfoAboutFADebtorPhysical
        Throw New Exception("Данная форма открывается только на форме нового превью отчёта АУ для ФЛ")

    End Function

#Region " Open Debtor Props "

    Public Function OpenDebtorProps() As String Implements IManagerReportPreviewExternal.OpenDebtorProps
        Dim callbackId = Guid.NewGuid()
        Dim args As New BwFormArgs(callbackId, "OpenDebtorProps", String.Empty, String.Empty)
        StartFormOperation(args)
        Return callbackId.ToString()
    End Function

    Public Function OpenDebtorPropsAccountsTab() As String Implements IManagerReportPreviewExternal.OpenDebtorPropsAccountsTab
        Dim callbackId = Guid.NewGuid()
        Dim args As New BwFormArgs(callbackId, "OpenDebtorPropsAccountsTab", String.Empty, String.Empty)
        StartFormOperation(args)
        Return callbackId.ToString()

    End Function

    ''' <summary>
    ''' Throws at once, in the same way as OpenFormInfoAboutFADebtorPhysical.
    ''' </summary>
    Public Function OpenDebtorPropsPhysicalTab() As String Implements IManagerReportPreviewExternal.OpenDebtorPropsPhysicalTab
        Throw New Exception("Данная форма открывается только на форме нового превью отчёта АУ для ФЛ")

    End Function

#End Region

    ''' <summary>
    ''' Setting DialogResult closes this modal dialog with OK. _lastSectionName is set first, so it
    ''' is already in place when ShowDialog returns. The section methods below follow the same
    ''' pattern.
    ''' </summary>
    Public Sub OpenAccountingSummarySection() Implements IManagerReportPreviewExternal.OpenAccountingSummarySection
        _lastSectionName = "OpenAccountingSummarySection"
        DialogResult = DialogResult.OK
    End Sub

    Public Sub OpenCreditorRegistrySection() Implements IManagerReportPreviewExternal.OpenCreditorRegistrySection
        _lastSectionName = "OpenCreditorRegistrySection"
        DialogResult = DialogResult.OK
    End Sub

    Public Sub OpenBankruptEstateSection() Implements IManagerReportPreviewExternal.OpenBankruptEstateSection
        _lastSectionName = "OpenBankruptEstateSection"
        DialogResult = DialogResult.OK
    End Sub

    Public Sub OpenBankruptEstatePersonalSection() Implements IManagerReportPreviewExternal.OpenBankruptEstatePersonalSection
        _lastSectionName = "OpenBankruptEstatePersonalSection"
        DialogResult = DialogResult.OK
    End Sub

    Public Sub OpenCurrentClaimsSection() Implements IManagerReportPreviewExternal.OpenCurrentClaimsSection
        _lastSectionName = "OpenCurrentClaimsSection"
        DialogResult = DialogResult.OK
    End Sub

    Public Sub OpenCreditorMeetingSection() Implements IManagerReportPreviewExternal.OpenCreditorMeetingSection
        _lastSectionName = "OpenCreditorMeetingSection"
        DialogResult = DialogResult.OK
    End Sub

    Public Sub OpenDebtorDebtsSection() Implements IManagerReportPreviewExternal.OpenDebtorDebtsSection
        _lastSectionName = "OpenDebtorDebtsSection"
        DialogResult = DialogResult.OK
    End Sub

    Public Sub OpenActionsSection() Implements IManagerReportPreviewExternal.OpenActionsSection
        _lastSectionName = "OpenActionsSection"
        DialogResult = DialogResult.OK
    End Sub

    Public Sub OpenMailsSection() Implements IManagerReportPreviewExternal.OpenMailsSection
        _lastSectionName = "OpenMailsSection"
        DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' The browser starts at the configured root folder when that folder exists. Cancel, or an
    ''' empty selection, returns an empty string.
    ''' </summary>
    Public Function OpenFolderDialog(folderPath As String) As String Implements IGenerateReportInPDFExternal.OpenFolderDialog
        Dim resultPath As String = String.Empty

        Dim folderBrowserDialog As New FolderBrowserDialog()
        If Directory.Exists(Settings.Instance.AFMRoot) Then
            folderBrowserDialog.SelectedPath = Settings.Instance.AFMRoot
        End If

        If folderBrowserDialog.ShowDialog() = DialogResult.OK AndAlso Not String.IsNullOrEmpty(folderBrowserDialog.SelectedPath) Then
            resultPath = folderBrowserDialog.SelectedPath
        End If

        Return resultPath
    End Function

    ''' <summary>
    ''' Shows a file picker that starts in folderPath. It returns the chosen file path, or
    ''' folderPath unchanged when the picker is cancelled.
    ''' </summary>
    Public Function OpenFolder(folderPath As String) As String Implements IGenerateReportInPDFExternal.OpenFolder
        Dim fileDialogTitle As String

        Dim fileDialog = New OpenFileDialog()
        fileDialog.InitialDirectory = folderPath

        If (fileDialog.ShowDialog() = DialogResult.OK) Then
            fileDialogTitle = fileDialog.FileName
        Else
            fileDialogTitle = folderPath
        End If

        Return fileDialogTitle
    End Function

    ''' <summary>
    ''' Returns the JSON text true or false. After OK, a creation error is shown and logged, and the
    ''' result is whether the folder exists afterwards. Cancel returns false without touching the
    ''' disk.
    ''' </summary>
    Public Function AskAndCreateDirectory(folderPath As String) As String Implements IGenerateReportInPDFExternal.AskAndCreateDirectory
        If Alert.OkCancel(Nothing, $"Папки с названием {Path.GetFileName(folderPath)} не существует. Создать и продолжить?") Then
            Try
                Directory.CreateDirectory(folderPath)
            Catch ex As Exception
                Dim message = $"Не удалось создать путь {folderPath}"
                Alert.ErrorMessage(Nothing, ex)
                logger.Error(message, ex)
            End Try
            Return JsonConvert.SerializeObject(Directory.Exists(folderPath))
        End If
        Return JsonConvert.SerializeObject(False)
    End Function

    ''' <summary>
    ''' An empty path counts as valid, which matches ExportReportToPdf falling back to the
    ''' procedure's report folder when no folder was sent. Any other path must name an existing
    ''' folder.
    ''' </summary>
    Public Function ValidatePath(folderPath As String) As Boolean Implements IGenerateReportInPDFExternal.ValidatePath
        If folderPath = String.Empty Then Return True
        Return Directory.Exists(folderPath)
    End Function

    Public Sub OnClickSelectDocumentRecipient() Implements IManagerReportPreviewExternal.OnClickSelectDocumentRecipient
        ' Sends the recipients statistic only. No dialog is opened.
        Dim actionTrackingController = DirectCast(AMABaseController.Instance, MainController)
        actionTrackingController.DoSendStatisticToDatamart(DMStatisticSections.ReportPreviewRecipients)
    End Sub

#Region " Open Report For Printing in PDF "
    ''' <summary>
    ''' Runs on the worker thread. Each progress helper marshals its UI call through Invoke.
    ''' </summary>
    Public Sub ExportReportToPdf(args As BwFormArgs)
        FormProgress(Me, "Отчет арбитражного управляющего", "Подготовка документа")

        Try
            ' The PDF name is the .doc path with its extension changed, in the same temp folder;
            ' for example, Name.doc gives Name.pdf next to it.
            Dim persistedReportPath = GenerateHtmlReportAndConvertToDoc(args.Data)
            Dim reportInPDFFormatName = Path.Combine(Path.GetDirectoryName(persistedReportPath),
                                                     Path.GetFileNameWithoutExtension(persistedReportPath) & ".pdf")
            DrawMessageInProgressForm($"Создаем PDF файл {Path.GetFileNameWithoutExtension(reportInPDFFormatName)}")

            ' A failed conversion only shows a message in the progress form. Nothing is copied or
            ' opened in that case.
            If ComBO.TryConvertDocToPdf(persistedReportPath, reportInPDFFormatName) Then
                Dim reportsFolder = String.Empty
                'Если путь к папке с отчетом, присланный с фронта, непустой, то сохраняем в него, иначе в папку отчетов процедуры
                If Not String.IsNullOrEmpty(_pathToFolderReportsInPDFFormat) Then
                    reportsFolder = _pathToFolderReportsInPDFFormat
                Else
                    reportsFolder = Path.Combine(FileStorageBO.GetProcedureFolderPath(main_doc_id), "Отчеты")
                End If
                ' The PDF is copied over any file with the same name in the target folder. The
                ' watermark is applied to that copy, and the temp PDF is left as it was.
                Dim reportCopying = Path.Combine(reportsFolder, Path.GetFileName(reportInPDFFormatName))
                File.Copy(reportInPDFFormatName, reportCopying, True)
                AddTrialWatermark(main_doc_id, reportCopying)
                'Открываем папку с сохраненным отчётом, если признак открытия папки true
                If _autoOpenReportFolder Then
                    Process.Start(reportsFolder)
                End If
                ' When requested, the target folder is opened before the file. The copied file is
                ' then opened, and its generation is logged under proc_id.
                DrawMessageInProgressForm("Открываем файл с отчетом")
                If Not String.IsNullOrEmpty(reportCopying) Then
                    Process.Start(reportCopying)
                    ' Получаем имя файла
                    Dim tFileInfo = New FileInfo(reportCopying)
                    Dim fileName = tFileInfo.Name
                    ' Логируем создание файла (открытие файла отчета)
                    LogsController.AddInfoToLogAboutGenerationDocument(main_doc_id, proc_id, fileName, reportCopying, Nothing, ActionType.GenerateDocument, SectionType.Documents, "Document")
                End If
            Else
                DrawMessageInProgressForm("Произошла ошибка при формированиие отчета в PDF")
            End If

        Catch ex As Exception
            ShowProgressError(Me, ex.Message, ex)
        End Try

        ' Reached after both success and a caught failure, so the progress form is closed in both
        ' cases.
        CloseProgress()
    End Sub

    ''' <summary>
    ''' Наложение водяного знака на PDF-отчет тестового АУ в пробной версии
    ''' </summary>
    ''' <param name="manProcId"></param>
    ''' <param name="pdfPath"></param>
    Private Shared Sub AddTrialWatermark(manProcId As Guid, pdfPath As String)
        ' The watermark is added only in a trial host, and only when the procedure's manager name
        ' equals a fixed test name. The watermarked file replaces the PDF in place, and its temp
        ' copy is then deleted, with delete errors ignored.
        Dim isTestManager As Boolean = CBool(IIf(ManagerBO.GetManagerName(ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure.FirstOrDefault().manager_id, False, Nothing, False, Nothing).Equals("Тестов Тест Тестович"), True, False))
        If Launcher.Host.IsTrial Then
            If isTestManager Then
                Dim watermarkedPath As String = ComBO.GeneratePdfWithWatermark(pdfPath)
                File.Copy(watermarkedPath, pdfPath, True)
                Try
                    File.Delete(watermarkedPath)
                Catch ex As Exception
                End Try
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Открытие формы прогресса
    ''' </summary>
    Private Sub FormProgress(progressOwner As Form, title As String, message As String)
        'Создание формы прогресса
        If InvokeRequired Then
            ' Invoke runs this method again on the UI thread and waits for it, so the progress
            ' form exists before the worker goes on.
            Invoke(Sub() FormProgress(progressOwner, title, message))
        Else
            Progress.Start(progressOwner, title, message, True, False)
        End If
    End Sub

    ''' <summary>
    ''' Вывод сообщения на форме прогресса
    ''' </summary>
    Private Sub DrawMessageInProgressForm(message As String)
        If InvokeRequired Then
            Invoke(Sub() DrawMessageInProgressForm(message))
        Else
            Progress.ShowMessage(message)
        End If
    End Sub

    ''' <summary>
    ''' Отображение ошибок
    ''' </summary>
    Private Sub ShowProgressError(progressOwner As Form, message As String, ex As Exception)
        ' Marshalled the same way as the other progress helpers. The error text shown comes from
        ' ex.Message.
        If InvokeRequired Then
            Invoke(Sub() ShowProgressError(progressOwner, message, ex))
        Else
            Progress.ShowError(progressOwner, ex.Message, ex)
        End If
    End Sub

    Private Sub CloseProgress()
        If InvokeRequired Then
            Invoke(Sub() Progress.CloseP())
        Else
            Progress.CloseP()
        End If
    End Sub

#Region "Create Report Doc on FileStore"

    ''' <summary>
    ''' Hands the page HTML to ManagerDocumentGenerator with the current time and the source file
    ''' name and signature flag set by EditReport. On failure an error box is shown and the
    ''' exception is rethrown, so bw_DoWork sends "error".
    ''' </summary>
    Private Sub GenerateReportWithManagerSign(args As BwFormArgs)
        Try
            Dim reportGenerator = New ManagerDocumentGenerator()
            reportGenerator.GenerateDocument(main_doc_id, Now, _filenameHtmlSrc, _withManagerSign,
                                            args.Data, False, "")

            Dim controller = DirectCast(AMABaseController.Instance, MainController)
            controller.DoSendStatisticToDatamart(DMStatisticSections.ReportPreviewOpenMSWord32700)
            Dim analytic As GoogleAnalytics = GoogleAnalytics.Instance
            analytic.SendAction("Превью отчета (главная форма).", "Открыть в MS Word превью отчет", "Открыть в MS Word превью отчет")
        Catch ex As Exception
            Alert.ShowErrorBox(ex, Nothing)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Word output path: builds the .doc, copies it into the procedure's "Отчеты" folder, then
    ''' opens the copy and logs it.
    ''' </summary>
    Private Sub ReportGenerationCollapseAUSignInDOCX(args As BwFormArgs)
        FormProgress(Me, "Отчет арбитражного управляющего", "Подготовка документа")

        Dim outputFile As String
        Try
            outputFile = GenerateHtmlReportAndConvertToDoc(args.Data)
            DrawMessageInProgressForm("Копируем отчет в файловое хранилище")

            Const documentsFolderName As String = "Отчеты"
            Dim procedureReportsFolder As String = Path.Combine(FileStorageBO.GetProcedureFolderPath(main_doc_id), documentsFolderName)

            Dim reportCopying = Path.Combine(procedureReportsFolder, Path.GetFileName(outputFile))
            ' Overwrites an existing report with the same name in the procedure folder.
            File.Copy(outputFile, reportCopying, True)

            outputFile = reportCopying
            DrawMessageInProgressForm("Открываем файл с отчетом")

            DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.ReportPreviewOpenMSWord32700)

        Catch ex As Exception
            ' An empty outputFile makes the code below skip opening and logging.
            outputFile = String.Empty
            ShowProgressError(Me, ex.Message, ex)
        End Try

        CloseProgress()
        ' Opening and logging happen only after the progress form is closed, and only when the
        ' copy succeeded.
        If Not String.IsNullOrEmpty(outputFile) Then
            Process.Start(outputFile)

            Dim userReports As FileInfo = New FileInfo(outputFile)
            Dim fileName As String = userReports.Name
            ' Пишем в лог информацию об открытии файла (формирование отчета в Word)
            LogsController.AddInfoToLogAboutGenerationDocument(main_doc_id, proc_id, fileName, outputFile, Nothing, ActionType.GenerateDocument, SectionType.Documents, "Document")
        End If
    End Sub

    ''' <summary>
    ''' Генерация html-отчёта и конвертация его в doc
    ''' </summary>
    ''' <param name="reportHtml"></param>
    ''' <returns></returns>
    Private Function GenerateHtmlReportAndConvertToDoc(reportHtml As String) As String
        ' imgSourceSize is filled by SaveImageToTempFolder and then sizes the signature shapes. It
        ' stays at its default size when no signature image is saved.
        Dim imgSourceSize As Size
        Dim outputFile As String = String.Empty
        Try
            DrawMessageInProgressForm("Получаем сведения о процедуре")
            Dim baseManProc = ManagerProcedureBO.GetByManProcId(main_doc_id).ManagerProcedure(0)

            DrawMessageInProgressForm("Получаем сведения о должнике")
            Dim baseDebtor = DeptorBO.GetByManprocId(main_doc_id).Deptor(0)

            ' Only Н, КП, РД and РИ get a specific title; any other code, including ОД and УД,
            ' gets the generic title. The base file name is the title, the code in brackets and
            ' today's UTC date in dd.MM.yyyy format.
            Dim uniqueReportCode = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(baseManProc.procedure_id))
            Dim uniqueReportName As String = "Отчет арбитражного управляющего"

            Select Case uniqueReportCode
                Case "Н"
                    uniqueReportName = "Отчет временного управляющего"

                Case "КП"
                    uniqueReportName = "Отчет конкурсного управляющего"

                Case "РД", "РИ"
                    uniqueReportName = "Отчет финансового управляющего"

                Case Else
                    uniqueReportName = "Отчет арбитражного управляющего"

            End Select
            'Уникальное имя файла
            Dim enrollment As String = String.Format("{0} ({1}) от {2}", uniqueReportName, uniqueReportCode, DateTime.UtcNow.ToString("dd.MM.yyyy"))

            'Сохраняем во временную папку
            Dim tempFolderForReports = Path.Combine(Path.GetTempPath(), "Отчеты")

            ' The folder is created when it is missing. If it still does not exist, the method
            ' returns an empty string without showing an error.
            If Not Directory.Exists(tempFolderForReports) Then
                DrawMessageInProgressForm("Создаем временную папку для отчетов")
                DrawMessageInProgressForm($"...{tempFolderForReports}")
                Directory.CreateDirectory(tempFolderForReports)
            End If

            If Not Directory.Exists(tempFolderForReports) Then
                Return String.Empty
            End If
            DrawMessageInProgressForm("Создали временную папку для отчетов")

            Dim fileStorageForReports = Path.Combine(FileStorageBO.GetProcedureFolderPath(main_doc_id), "Отчеты")

            If Not Directory.Exists(fileStorageForReports) Then
                DrawMessageInProgressForm("Создаем папку для отчетов в файловом хранилище")
                DrawMessageInProgressForm($"...{fileStorageForReports}")
                Directory.CreateDirectory(fileStorageForReports)
            End If

            If Not Directory.Exists(fileStorageForReports) Then
                Return String.Empty
            End If
            DrawMessageInProgressForm("Создали папку для отчетов в файловом хранилище")

            Dim reportTitle As String = String.Empty

            ' Picks a free name in the temp folder: if Name.doc exists, it tries Name (1).doc,
            ' then Name (2).doc, and so on. For example, with Name.doc and Name (1).doc present,
            ' the loop stops at 2 and reportTitle becomes Name (2), without the extension. Only
            ' the temp folder is checked, not the file storage.
            If File.Exists(Path.Combine(tempFolderForReports, $"{enrollment}.doc")) Then
                Dim indexSuffixTitle As Integer = 1
                reportTitle = $"{enrollment} ({indexSuffixTitle}).doc"
                While File.Exists(Path.Combine(tempFolderForReports, reportTitle))
                    indexSuffixTitle += 1
                    reportTitle = $"{enrollment} ({indexSuffixTitle}).doc"
                End While
                reportTitle = $"{enrollment} ({indexSuffixTitle})"
            Else
                reportTitle = enrollment
            End If

            'Папка в которой будут лежать сохраненные img
            Dim tempPathFileWithNameAndFolder As String = Path.Combine(tempFolderForReports, $"{reportTitle}_files")

            ' The folder is named <title>_files, which is the same path the shape tags point to
            ' through reportFilePath & "_files".
            If Not Directory.Exists(tempPathFileWithNameAndFolder) Then
                Directory.CreateDirectory(tempPathFileWithNameAndFolder)
            End If

            'Сохраняем изображения во временную папку
            DrawMessageInProgressForm("Сохраняем изображения")
            ' Writes the signature PNG into the images folder and returns its scaled size through
            ' the ByRef parameter.
            SaveImageToTempFolder(reportHtml, tempPathFileWithNameAndFolder, imgSourceSize)

            'Изменяем тег img на теги word
            reportHtml = ReplaceReportImgTags(reportHtml, Path.Combine(tempFolderForReports, reportTitle), tempPathFileWithNameAndFolder, imgSourceSize, False)

            'Добавляем пространства имен VML и Office в тег <html>
            reportHtml = Regex.Replace(reportHtml, "<html", "<html xmlns:v=""urn:schemas-microsoft-com:vml"" xmlns:o=""urn:schemas-microsoft-com:office:office""")

            'Добавляем служебные ссылки Word перед тегом <style>
            If Not reportHtml.Contains("filelist.xml") AndAlso reportHtml.Contains("<style>") Then
                ' Word's file-list and edit-data links point into the images folder. The
                ' conditional style gives VML behavior to non-Office renderers. Regex.Replace
                ' inserts this block before every "<style>" tag, and the filelist.xml check stops
                ' a second insertion.
                Dim stylesHeader As String = "<link rel=""File-List"" href=""" & tempPathFileWithNameAndFolder & "\filelist.xml"">"
                stylesHeader += "<link rel=""Edit-Time-Data"" href=""" & tempPathFileWithNameAndFolder & "\editdata.mso"">"
                stylesHeader += "<!--[if !mso]><style>v\:* {behavior:url(#default#VML);}</style><![endif]-->"
                reportHtml = Regex.Replace(reportHtml, "<style>", stylesHeader & "<style>")
            End If

            'Сохраняем новое содержимое отчёта на целевой файл
            Dim filepath As String = Path.Combine(tempFolderForReports, reportTitle & ".html")
            DrawMessageInProgressForm($"Создаем временный файл{vbCrLf}{filepath}")

            ' StreamWriter writes with its default UTF-8 encoding. A write failure is only logged
            ' at debug level, and the conversion below still runs on whatever file exists.
            Dim writer As New StreamWriter(filepath)
            Try
                DrawMessageInProgressForm("Записываем на диск сформированный отчет")
                writer.Write(reportHtml)
                writer.Dispose()

            Catch ex As Exception
                logger.DebugFormat("Не удалось записать данныe в файл {0} {1}", filepath, ex.Message)

            End Try

            'Конвертируем  в .doc.
            DrawMessageInProgressForm("Конвертируем в .doc")
            ' ComBO converts the HTML file, and the .doc path it returns is the result both
            ' callers copy. The temp HTML file and the image folder are deleted after the
            ' conversion.
            outputFile = ComBO.HtmlToWord(filepath, False, True)

            If File.Exists(filepath) Then
                DrawMessageInProgressForm("Удаляем временные файлы...")
                File.Delete(filepath)
            End If

            If Directory.Exists(tempPathFileWithNameAndFolder) Then
                DrawMessageInProgressForm("Удаляем папку с изображениями...")
                Directory.Delete(tempPathFileWithNameAndFolder, True)
            End If

            DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.ReportPreviewOpenMSWord32700)

        Catch ex As Exception
            ' Errors are shown in the progress form. outputFile keeps its value, which is empty
            ' unless the conversion finished.
            ShowProgressError(Me, ex.Message, ex)
        End Try
        Return outputFile
    End Function

    ''' <summary>
    ''' Показ информационного окна
    ''' </summary>
    ''' <param name="message"></param>
    Public Sub AlertInfo(message As String) Implements IManagerReportPreviewExternal.AlertInfo
        ' Shows the page's text in an info box owned by this form.
        Alert.Info(Me, message)
    End Sub

    ''' <summary>
    ''' Сохранение изображений в папку
    ''' </summary>
    ''' <param name="reportHtml"></param>
    ''' <param name="imagesFolder"></param>
    ''' <param name="imgSize"></param>
    Private Sub SaveImageToTempFolder(reportHtml As String, imagesFolder As String, Optional ByRef imgSize As Size = Nothing)
        Try
            ' Only the manager signature image is handled here. The 110 by 110 limits bound its
            ' scaled size.
            Dim listOfTagImg As New List(Of String) From {"manager_sign.png"}

            Dim maxWidth As Integer = 110
            Dim maxHeight As Integer = 110
            Dim baseManProc = ManagerProcedureBO.GetByManProcId(main_doc_id).ManagerProcedure(0)
            Dim imgManagerSign As Image = Nothing

            For Each imgTagWithFile As String In listOfTagImg
                ' Looks for an <img data-src='manager_sign.png' ... /> tag that fits on one line,
                ' since "." does not match a newline. Without such a tag nothing is saved and
                ' imgSize keeps the value passed in.
                Dim imgTag As String = "<img data-src='" & imgTagWithFile & "'(.*?) />"
                Dim imageElement As New Regex(imgTag)
                If imageElement.Match(reportHtml).Success Then
                    If imgTagWithFile = "manager_sign.png" Then
                        Dim tManagerTable = ManagerBO.GetById(baseManProc.manager_id).Manager(0)
                        If Not tManagerTable.Issign_imageNull Then
                            ' A null signature column leaves imgManagerSign as Nothing, and
                            ' nothing is saved. Otherwise the image is written as PNG under its
                            ' tag name, and its proportionally scaled size is returned.
                            imgManagerSign = Image.FromStream(New MemoryStream(tManagerTable.sign_image))
                        End If
                    End If

                    If Not IsNothing(imgManagerSign) Then
                        Dim imagePath As String = Path.Combine(imagesFolder, imgTagWithFile)
                        If Not IsNothing(imgSize) Then imgSize = GeneratorUtil.ProportionalScaleImage(imgManagerSign, maxWidth, maxHeight, 0.0)
                        imgManagerSign.Save(imagePath, ImageFormat.Png)
                    End If
                End If
            Next

        Catch ex As Exception
            ' A failure is only logged, so report generation goes on without the signature file.
            logger.ErrorFormat("Ошибка при сохранении изображений во временную папку: {0}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Замена переводов строки пробелами
    ''' </summary>
    ''' <param name="text"></param>
    ''' <returns></returns>
    Private Function NormalizeLineBreaks(text As String) As String
        ' Only CR LF pairs are replaced, so a lone LF stays, and the result is trimmed.
        ' ReplaceReportImgTags depends on this, because "." in its patterns does not match a
        ' newline.
        Return text.Replace(vbCrLf, " ").Trim()
    End Function

    ''' <summary>
    ''' Формируем теги Word, для подстановки изображений 
    ''' </summary>
    ''' <param name="reportHtml"></param>
    ''' <param name="reportFilePath"></param>
    ''' <param name="imagesFolder"></param>
    ''' <returns></returns>
    Private Function ReplaceReportImgTags(reportHtml As String, reportFilePath As String, imagesFolder As String, sourceSize As Size, Optional ByVal removeTitles As Boolean = False) As String
        ' Works on the copy with normalized line breaks. The img check further down still tests
        ' the original text.
        Dim newString As String = NormalizeLineBreaks(reportHtml)
        Try
            Dim listOfTagImg As New List(Of String) From {"manager_sign.png"}

            Dim shapeIndex As Integer = 0

            For Each imgTagWithFile As String In listOfTagImg
                If imgTagWithFile = "manager_sign.png" Then
                    ' Each manager-sign container div, from its opening tag to the first </div>
                    ' after it, is replaced with a Word shape from GeneratorUtil. The shape is
                    ' sized by sourceSize and linked into reportFilePath_files. shapeIndex numbers
                    ' the shapes in order: two containers get 0 and 1, and a later img tag gets 2.
                    Dim imgTagManagerSign = New Regex("(<div class=""manager-sign-img-container"")(.*?)(</div>)", RegexOptions.IgnoreCase Or RegexOptions.Multiline)
                    If imgTagManagerSign.IsMatch(newString) Then

                        Dim signMatches = imgTagManagerSign.Matches(newString)
                        For Each signMatch As Match In signMatches
                            Dim divClass As New Regex("(?<=(<div\sclass=)(.*?)(left:\s))(.*?)(?=;)", RegexOptions.IgnoreCase & RegexOptions.Multiline)
                            Dim imgReplacement As String = GeneratorUtil.CreateShapeTagById(imgTagWithFile, sourceSize.Width, sourceSize.Height, shapeIndex, reportFilePath & "_files")

                            shapeIndex += 1

                            ' removeTitles strips o:title attributes from the shape markup.
                            ' GenerateHtmlReportAndConvertToDoc passes False.
                            If removeTitles Then
                                Dim titlePattern As String = "o:title=""(.*?)"""
                                Dim titleRegex As New Regex(titlePattern)
                                imgReplacement = titleRegex.Replace(imgReplacement, String.Empty)
                            End If
                            newString = newString.Replace(signMatch.Value, imgReplacement)
                        Next
                    End If

                    Dim imgTag As String = "<img data-src='" & imgTagWithFile & "'(.*?) />"
                    Dim imageElement As New Regex(imgTag)

                    ' When the original HTML holds a signature img tag, Regex.Replace replaces
                    ' every match with a line break plus the same shape tag, using the next index.
                    If imageElement.Match(reportHtml).Success Then
                        Dim imgReplacement As String = "<br/>" + GeneratorUtil.CreateShapeTagById(imgTagWithFile, sourceSize.Width, sourceSize.Height, shapeIndex, reportFilePath & "_files")
                        shapeIndex += 1

                        If removeTitles Then
                            Dim titlePattern As String = "o:title=""(.*?)"""
                            Dim titleRegex As New Regex(titlePattern)
                            imgReplacement = titleRegex.Replace(imgReplacement, String.Empty)
                        End If

                        newString = Regex.Replace(newString, imgTag, imgReplacement)
                    End If
                End If
            Next

        Catch ex As Exception
            ' On error the partly replaced text is returned, and the log entry is the only record
            ' of the failure.
            logger.ErrorFormat("Ошибка при замене html-тэгов на word-тэги: {0}", ex)
        End Try

        Return newString
    End Function
#End Region

    ''' <summary>
    ''' Accepts the page's call and does nothing.
    ''' </summary>
    Public Sub OpenInstruction(instructionKey As String) Implements IManagerReportPreviewExternal.OpenInstruction
    End Sub

End Class
End Namespace
