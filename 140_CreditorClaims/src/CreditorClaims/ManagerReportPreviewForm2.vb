' Hosts the arbitration manager's report preview page in a WebBrowser control and acts as that
' page's window.external object, so the page's JavaScript calls these public methods directly.
' Quick lookups such as settings, header data, the signature, the mail number and recipients
' return JSON strings synchronously. Slow work is handed to a BackgroundWorker: preparing report
' data, exporting to Word or PDF, and opening edit dialogs. In those cases the method returns a
' fresh callback GUID at once, and the completion handler later calls window.externalObj.success
' with that GUID and the result JSON, an empty string or "error". Export entry points store their
' options in fields before starting the worker, because the worker reads those fields. Section
' navigation methods record the requested section name and close the modal form with OK.
Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization
Imports Addresses
Imports GARTARO.Data.CS.CustomMessageBox
Imports GARTARO.Data.CS.FA.BO
Imports GARTARO.Data.CS.FA.Controllers
Imports GARTARO.Data.CS.FA.Forms
Imports GARTARO.Data.CS.ManagerProcedure.Report
Imports GARTARO.Data.CS.ManagerProcedure.Report.Forms
Imports GARTARO.Data.CS.ManagerProcedure.Report.Helpers
Imports GARTARO.Data.CS.ManagerProcedure.Report.Models
Imports GARTARO.Data.CS.ManagerProcedure.SuggestionsVU.Controllers
Imports GARTARO.Data.CS.RegulationContacts.BO
Imports GARTARO.Subsidiary.Forms
Imports GARTARO.Subsidiary.Forms.Models
Imports App.ContractValidation
Imports App.Tuples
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

Namespace CreditorClaims
<System.Runtime.InteropServices.ComVisible(True)>
Partial Public Class ManagerReportPreviewForm2
    Implements IManagerReportPreviewExternal, IGenerateReportInPDFExternal

    ''' <summary>
    ''' Folder passed in by EditReport, PrintReport and PrintReportInPDF. EditReportInWord reads it
    ''' on the worker thread and hands it to the document generator, so it must be set before the
    ''' worker starts.
    ''' </summary>
    Private _savePath As String = Nothing

    ''' <summary>
    ''' Builds the search settings JSON and the recipients tree JSON for the page; bound to this
    ''' procedure when the form is constructed.
    ''' </summary>
    Private ReadOnly _recipientsBuilder As RecipientsBuilder
    ''' <summary>
    ''' Creates the outgoing-mail records in AddMailOut; constructed with this form as its owner.
    ''' </summary>
    Private ReadOnly _mailOutManager As MailOutManager
    ''' <summary>
    ''' Procedure key used by every database read and write in this form; fixed for the form's
    ''' lifetime.
    ''' </summary>
    Private ReadOnly _manprocId As Guid
    ''' <summary>
    ''' Log object ID passed to LogsController whenever a Word or PDF report file is produced and
    ''' opened.
    ''' </summary>
    Private ReadOnly _logObjectId As Guid
    'для напдравления, куда сохраняется pdf
    Private _pdfFolder As String = String.Empty
    'для проверки необходимости открытие на ПК PDF-файла 
    Private _openFolder As Boolean = False
    'Сервис для работы со справочником КО
    Private ReadOnly _regulationContacts As RegulationContactsBO

    'Логер
    Private ReadOnly _log As ILog = LogManager.GetLogger(GetType(ManagerReportPreviewForm2))

    'Номер раздела, от которого вызывалось превью
    Public _requestedSection As String = String.Empty

    'Время, когда открыто превью
    Public _reportDate As Date = DateTime.Now

    ''' <summary>
    ''' Worker for the dialog operations started by RunFormOperation. Each call replaces this field
    ''' with a new worker, and FormWorker_RunWorkerCompleted detaches its handlers and sets the
    ''' field back to Nothing.
    ''' </summary>
    Private _formWorker As BackgroundWorker

    ''' <summary>
    ''' Whether the manager's signature goes into the generated document. The export entry points
    ''' set it before the worker reads it in EditReportInWord.
    ''' </summary>
    Private _withSign As Boolean = False

    ''' <summary>
    ''' Builds the per-procedure helpers and the counterparty directory service for the current
    ''' license, then prepares the browser. The page itself is loaded later, in the Load handler.
    ''' </summary>
    Public Sub New(manprocId As Guid, logObjectId As Guid)
        MyBase.New()
        InitializeComponent()

        _recipientsBuilder = New RecipientsBuilder(manprocId)
        _mailOutManager = New MailOutManager(Me, manprocId)
        _manprocId = manprocId
        _logObjectId = logObjectId

        Dim licenseId As String = LicenseManager2.CurrentLicense.license_id
        _regulationContacts = New RegulationContactsBO(DB.g_Connection, Settings.Instance.ALinkAnalytics, licenseId)

        ' Hides the browser's own scroll bars.
        wbManagerReportPreview.ScrollBarsEnabled = False
        ' Makes this form the object the page reaches through window.external. WebBrowser only
        ' accepts a ComVisible object here, which is why the class carries that attribute.
        wbManagerReportPreview.ObjectForScripting = Me
    End Sub

    ''' <summary>
    ''' Получения html-данных самого отчета
    ''' </summary>
    Public Function GetViewContent(Optional reportDate As String = "") As String Implements IManagerReportPreviewExternal.GetViewContent
        ' An optional date string from the page replaces the report date and is parsed with the
        ' current culture. An empty argument keeps the time the form opened. The date must be set
        ' before RunJSAction starts, because GetReportDataJson reads it on the worker thread.
        If Not String.IsNullOrEmpty(reportDate) Then
            _reportDate = Date.Parse(reportDate)
        End If
        ' Returns a callback id; the report JSON prepared by GetReportDataJson arrives later
        ' through window.externalObj.success.
        Return RunJSAction("GetViewContent")
    End Function

    ''' <summary>
    ''' Получение настроек для настроек превью (подписи)
    ''' </summary>
    Public Function GetReportPreviewOptions() As String Implements IManagerReportPreviewExternal.GetReportPreviewOptions
        ' Row 0 of the returned dataset is taken as this procedure. The settings helper turns it
        ' into the signature and preview options, which Json.NET serializes for the page.
        Dim manprocSettings = ManagerProcedureBO.GetByManProcId(_manprocId)
        Dim managerProcedure = manprocSettings.ManagerProcedure(0)
        Dim managerReportSettings = ManagerReportSettingHelper.GetManagerReportSettings(managerProcedure)

        Return JsonConvert.SerializeObject(managerReportSettings)
    End Function

    ''' <summary>
    ''' Получение настройки отображения секций отчёта
    ''' </summary>
    Public Function GetSectionsSettings() As String Implements IManagerReportPreviewExternal.GetSectionsSettings
        Dim manprocSettings = ManagerProcedureBO.GetByManProcId(_manprocId)
        Dim managerProcedure = manprocSettings.ManagerProcedure(0)

        ' The stored value is whatever JSON text the page saved earlier and is returned unchanged;
        ' a null column yields an empty string.
        If Not managerProcedure.Ismanager_report_settingsNull() Then
            Return managerProcedure.manager_report_settings
        End If

        Return String.Empty
    End Function

    ''' <summary>
    ''' Сохранение в БД настройки отображения секций отчёта
    ''' </summary>
    Public Sub SaveSectionsSettingsInDB(savedSectionsSettings As String) Implements IManagerReportPreviewExternal.SaveSectionsSettingsInDB
        ' Overwrites the whole settings text of row 0 with what the page sent, then writes the
        ' dataset back. No merge with the previous value takes place.
        Dim manProcSettings = ManagerProcedureBO.GetByManProcId(_manprocId)
        manProcSettings.ManagerProcedure.Item(0).manager_report_settings = savedSectionsSettings
        ManagerProcedureBO.Update(manProcSettings, Nothing)
    End Sub

    ''' <summary>
    ''' Получение пути к папкам для хранения приложеных документов отчёта
    ''' </summary>
    ''' <returns></returns>
    Public Function GetFoldersForReportDocs() As String Implements IManagerReportPreviewExternal.GetFoldersForReportDocs
        ' Creates the attached-files folder on demand, so a successful call returns a folder that
        ' exists. The IIf maps a null or empty path to an empty string.
        Dim folderPath = AttachedFile.AttachedFileHelper.GetCurrentFilesPath(_manprocId, False)
        If Not Directory.Exists(folderPath) Then
            Directory.CreateDirectory(folderPath)
        End If
        Return IIf(String.IsNullOrEmpty(folderPath), String.Empty, folderPath)
    End Function

    ''' <summary>
    ''' Получение названия текущего контрагент
    ''' </summary>
    ''' <returns></returns>
    Public Function GetKO(shortName As String) As String Implements IManagerReportPreviewExternal.GetKO
        ' Looks up a counterparty by its short name through the regulation contacts service built
        ' in the constructor for the current license.
        Return _regulationContacts.GetRegulationContactFromMimelio(shortName)
    End Function

    ''' <summary>
    ''' Получение html-данных секции Реестра кредиторов
    ''' </summary>
    Public Function GetCreditorRegistyContent() As String Implements IManagerReportPreviewExternal.GetCreditorRegistyContent
        Return RunJSAction("GetCreditorRegistyContent")
    End Function

    ''' <summary>
    ''' Получение html-данных секции Текущих требований 
    ''' </summary>
    Public Function GetCurrentRegistryContent() As String Implements IManagerReportPreviewExternal.GetCurrentRegistryContent
        Return RunJSAction("GetCurrentRegistryContent")
    End Function

    ''' <summary>
    ''' Получениеданных по ДЕЛУ о банкроства для первого столбца в шапке
    ''' </summary>
    Public Function GetHeaderInfo() As String Implements IManagerReportPreviewExternal.GetHeaderInfo
        ' Chains lookups that start from the procedure row. The debtor, arbitration manager and
        ' procedure rows feed BuildManagerData, while the manager ID also selects the header
        ' document and its type.
        Dim managerProcedure = ManagerProcedureBO.GetByManProcId(_manprocId).ManagerProcedure.FirstOrDefault()
        Dim deptor = DeptorBO.GetById(managerProcedure.deptor_id).Deptor.FirstOrDefault()
        Dim arbitrManager = ManagerBO.GetById(managerProcedure.manager_id).Manager.FirstOrDefault()
        Dim procedure = ProcedureBO.GetById(managerProcedure.procedure_id, Nothing).Procedure.FirstOrDefault()
        Dim documentId As Guid = HeaderDataHelper.GetDocumentId(managerProcedure.manager_id)
        Dim documentType = HeaderDataHelper.GetHeaderDocumentId(documentId)
        Dim managerData = HeaderDataHelper.BuildManagerData(managerProcedure, deptor, arbitrManager, procedure)

        ' The header table is filled for that document from the manager data and the procedure
        ' row. It is then shaped into header objects for the first header column and serialized
        ' with Json.NET.
        Dim headerTable = HeaderBO.GetTableByDocumentId(documentId, managerData, managerProcedure)
        Dim headers = HeaderDataHelper.BuildHeaders(headerTable, documentType)
        Return JsonConvert.SerializeObject(headers)
    End Function

    ''' <summary>
    ''' Открытие окна настроек секций отчёта
    ''' </summary>
    Public Sub OpenReportSettings() Implements IManagerReportPreviewExternal.OpenReportSettings
        ' Opens the program properties dialog modally, with hidden tabs removed and the report tab
        ' selected. Nothing is sent back to the page.
        Dim formProperties As New FormProperties()
        formProperties.RemoveHiddenTabs()
        formProperties.SelectTab("TabReport")
        formProperties.ShowDialog(Me)
    End Sub

    ''' <summary>
    ''' Получение подписи АУ
    ''' </summary>
    ''' <returns></returns>
    Public Function GetManagerSign() As String Implements IManagerReportPreviewExternal.GetManagerSign
        Dim manProcSettings = ManagerProcedureBO.GetByManProcId(_manprocId)
        Dim manProc = manProcSettings.ManagerProcedure(0)

        ' Row 0 of the manager lookup is assumed to be the procedure's manager.
        Dim manager = ManagerBO.GetById(manProc.manager_id).Manager(0)
        ' A null signature column gives an empty string.
        If manager.Issign_imageNull Then
            Return String.Empty
        End If

        Try
            ' The image bytes are sent as Base64 text so the page can embed them as a string. A
            ' failure is logged and also ends in an empty string.
            Return Convert.ToBase64String(
                    New MemoryStream(manager.sign_image).ToArray())
        Catch e As Exception
            _log.ErrorFormat("Ошибка при получении подписи АУ: {0}", e)
        End Try

        Return String.Empty
    End Function

    ''' <summary>
    ''' Отправка статистики в Datamart
    ''' </summary>
    Public Sub SendStatistic(groupTitle As String) Implements IManagerReportPreviewExternal.SendStatistic
        Dim AU_Controller = DirectCast(AMABaseController.Instance, MainController)
        ' Only this exact lower-case title sends a statistic, using a fixed section number. Any
        ' other group title is ignored.
        If groupTitle = "исключенияизкм" Then
            AU_Controller.DoSendStatisticToDatamart(CType(286, DMStatisticSections), Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Отправка статистики в Datamart
    ''' </summary>
    Public Sub SendStatisticToDatamart(sID As Integer) Implements IManagerReportPreviewExternal.SendStatisticToDatamart
        Dim statId As DMStatisticSections
        ' Enum.TryParse on numeric text succeeds for any integer, whether or not it names a
        ' defined member. So this check only drops negative ids: 5 is sent as section 5, while -1
        ' sends nothing.
        If sID >= 0 AndAlso [Enum].TryParse(CStr(sID), statId) Then
            Dim AU_Controller = DirectCast(AMABaseController.Instance, MainController)
            AU_Controller.DoSendStatisticToDatamart(statId, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Получение номера исходящей корреспонденции для формирования отчёта
    ''' </summary>
    ''' <returns></returns>
    Public Function GetMailOutNumber() As String Implements IManagerReportPreviewExternal.GetMailOutNumber
        ' Next outgoing-mail number for this procedure, from the same source AddMailOut falls back
        ' to when it is called without a number.
        Return MailOutBO.GetNextMailNumber(_manprocId, Nothing)
    End Function

    ''' <summary>
    ''' Получение списка рассылки
    ''' </summary>
    ''' <returns></returns>
    Public Overloads Function GetDefaultSelectedRecipients() As String Implements IManagerReportPreviewExternal.GetDefaultSelectedRecipients
        ' The list holds at most one entry, the court recipient built for this procedure. When
        ' none is built, the page receives the empty JSON array "[]".
        Dim defaultRecipients As New List(Of DefaultRecipientsModel)
        Dim currentDeptorRec =
            RecipientsBuilder.CreateCourtRecipientModel(_manprocId)
        If currentDeptorRec IsNot Nothing Then defaultRecipients.Add(currentDeptorRec)

        Return JsonConvert.SerializeObject(defaultRecipients)
    End Function

    ''' <summary>
    ''' Creates outgoing-mail records for the recipients JSON after the user confirms. Returns True
    ''' once the records have been requested, and False when the list is empty or the user cancels.
    ''' </summary>
    Public Function AddMailOut(recipients As String, Optional mailOutNumber As String = Nothing) As Boolean Implements IManagerReportPreviewExternal.AddMailOut
        Dim managerProcedureSettings = ManagerProcedureBO.GetByManProcId(_manprocId)
        Dim managerProcedure = managerProcedureSettings.ManagerProcedure(0)

        ' The page sends an array of RecipientsModel objects as JSON. Its length drives both the
        ' wording of the confirmation and whether anything is created at all.
        Dim recupper = JsonConvert.DeserializeObject(Of RecipientsModel())(recipients)

        Dim procedureId As Guid = managerProcedure.procedure_id
        ' Gives the short procedure code, used as the analytics label, and the report title, used
        ' as the mail record description.
        Dim currentProcedureType = GetProcedureNames(procedureId)

        ' Three Russian plural forms (one, few, many); StringUtils.GetNumEnding picks one of them
        ' by count.
        Dim mailOutPlural = {"запись", "записи", "записей"}
        Dim willBeAddedPlural = {"будет добавлена", "будет добавлено", "будет добавлено"}

        Dim sb As New System.Text.StringBuilder
        Dim count As Integer = recupper.Length
        'Номер письма: берем либо из введенного в диалоговом окне в Операции с письмом, либо в методе BuildReport 
        Dim mailNumber As String = IIf(String.IsNullOrEmpty(mailOutNumber), MailOutBO.GetNextMailNumber(_manprocId, Nothing), mailOutNumber)

        ' More than one record shows only the count. A single record also shows the mail number,
        ' because that number belongs to exactly that record.
        If count > 1 Then
            sb.AppendFormat("В реестр исходящей корреспонденции {0} {1}", StringUtils.GetNumEnding(count, willBeAddedPlural), count)
            sb.AppendFormat(Environment.NewLine & "{0}. Продолжить?", StringUtils.GetNumEnding(count, mailOutPlural))
        ElseIf count = 1 Then
            sb.AppendFormat("В реестр исходящей корреспонденции {0} {1}", StringUtils.GetNumEnding(count, willBeAddedPlural), count)
            sb.AppendFormat(Environment.NewLine & "{0} под номером {1}. Продолжить?", StringUtils.GetNumEnding(count, mailOutPlural), mailNumber)
        End If

        ' Zero recipients skip the dialog and return False; otherwise the OK/Cancel answer
        ' decides. On OK an analytics action is sent, and CreateMailOuts receives the recipients,
        ' the report title as description, the debtor as party kind and the chosen number.
        If count > 0 AndAlso Alert.OkCancel(Me, sb.ToString()) Then
            GoogleAnalytics.Instance().SendAction("Превью отчета (главная форма).", "Добавить в делопроизводство", currentProcedureType.Item1)
            _mailOutManager.CreateMailOuts(
                recupper, False, True, currentProcedureType.Item2,
                PartyKind.Debtor, RequestDescriptionBuilder.SpouseRelation.None, mailNumber, Nothing
            )

        Else
            Return False
        End If

        Return True
    End Function

#Region "методы прямого открытия форм"

    ''' <summary>
    ''' Fits the window to the owner's screen first, then navigates the browser to the local preview
    ''' index page.
    ''' </summary>
    Private Sub ManagerReportPreviewForm2_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        FitToOwnerScreen()

        wbManagerReportPreview.Navigate(PathHelper.ManagerReportPreviewIndexPath)
    End Sub

    ''' <summary>
    ''' Shrinks each dimension to the working area of the owner's monitor and leaves smaller
    ''' dimensions alone. A 1400x900 window on a 1366x728 area becomes 1366x728, and a 1000x900
    ''' window becomes 1000x728. Without an owner the size is kept.
    ''' </summary>
    Private Sub FitToOwnerScreen()
        If Owner IsNot Nothing Then
            Dim workingArea As Rectangle = Screen.FromControl(Owner).WorkingArea
            Dim newHeight As Integer = Size.Height
            Dim newWidth As Integer = Size.Width
            If newHeight > workingArea.Height Then
                newHeight = workingArea.Height
            End If
            If newWidth > workingArea.Width Then
                newWidth = workingArea.Width
            End If
            Size = New Size(newWidth, newHeight)
        End If
    End Sub

    ''' <summary>
    ''' Runs on the worker thread for the "GetViewContent" operation: prepares the full report model
    ''' for the procedure at _reportDate and serializes it. On failure it logs the error, shows a
    ''' message box and returns an empty string, so the page receives empty data rather than
    ''' "error".
    ''' </summary>
    Private Function GetReportDataJson() As String
        Try
            Return JsonConvert.SerializeObject(ManagerReportData.Prepare(_manprocId, _reportDate))
        Catch ex As Exception
            _log.ErrorFormat(String.Format("Ошибка при подготовке данных для показа отчёта: {0}", ex))
            MessageBox.Show("Произошла ошибка при подготовке данных для показа отчёта")
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Получение параметров по поиску
    ''' </summary>
    Public Function GetSearchOptions() As String Implements IManagerReportPreviewExternal.GetSearchOptions
        ' Delegates to the recipients builder created for this procedure.
        Return _recipientsBuilder.BuildSearchSettingsJson()
    End Function

    ''' <summary>
    ''' Получение данных для выстраивания дерева отчёта 
    ''' </summary>
    Public Function GetContentModel() As String Implements IManagerReportPreviewExternal.GetContentModel
        ' Returns the recipients tree JSON from the same builder; the page uses it to build the
        ' report tree.
        Return _recipientsBuilder.BuildRecipientsJson()
    End Function

    ''' <summary>
    ''' Maps the procedure's short type code to a report title and returns both as (code, title).
    ''' For example, "КП" and "ОД" both give the bankruptcy manager title, and "РИ" gives the
    ''' financial manager title marked (РИ). Any code not listed returns Nothing. The ByRef argument
    ''' is only read.
    ''' </summary>
    Private Function GetProcedureNames(ByRef procedureId As Guid) As Tuple(Of String, String)
        Dim managerProcedureType = DBCommon.GetShortCurrentProcedureName(
            DBCommon.GetProcedureType(procedureId, Nothing)
        )

        Dim genetiveProcedureName As String
        Select Case managerProcedureType
            Case "Н"
                genetiveProcedureName = "Отчет временного управляющего"
            Case "КП", "ОД"
                genetiveProcedureName = "Отчет конкурсного управляющего"
            Case "РД"
                genetiveProcedureName = "Отчет финансового управляющего (РД)"
            Case "РИ"
                genetiveProcedureName = "Отчет финансового управляющего (РИ)"
            Case "УД"
                genetiveProcedureName = "Отчет финансового управляющего (УД)"
            Case "ВУ"
                genetiveProcedureName = "Отчет внешнего управляющего"
            Case Else
                Return Nothing
        End Select

        Return New Tuple(Of String, String)(managerProcedureType, genetiveProcedureName)
    End Function

    ''' <summary>
    ''' Overload for operations that send no data, such as GetViewContent.
    ''' </summary>
    Private Function RunJSAction(operation As String) As String
        Return RunJSAction(operation, Nothing)
    End Function

    ''' <summary>
    ''' Starts a fresh BackgroundWorker for each request and returns its new callback GUID at once.
    ''' The page keeps that id and matches it when Worker_RunWorkerCompleted calls
    ''' window.externalObj.success. The handlers attached here are removed again in the completion
    ''' handler.
    ''' </summary>
    Private Function RunJSAction(operation As String, data As String) As String
        Dim worker As New BackgroundWorker()
        AddHandler worker.DoWork, AddressOf Worker_DoWork
        AddHandler worker.RunWorkerCompleted, AddressOf Worker_RunWorkerCompleted
        Dim formArgs = New BwFormArgs() With {
            .FormName = "FormManagerReportPreview",
            .FormOperation = operation,
            .CallbackId = Guid.NewGuid(),
            .Data = data
        }
        worker.RunWorkerAsync(formArgs)
        Return formArgs.CallbackId.ToString()
    End Function

    ''' <summary>
    ''' Dispatches on FormOperation. Data comes in as the page's HTML (or Nothing) and leaves as the
    ''' report JSON or an empty string. Any exception turns Data into "error", so the page still
    ''' receives its callback. An operation with no case leaves Data as it came in.
    ''' </summary>
    Private Sub Worker_DoWork(sender As Object, e As DoWorkEventArgs)
        Dim formArgs = DirectCast(e.Argument, BwFormArgs)

        If TypeOf sender Is BackgroundWorker Then
            Try
                Select Case formArgs.FormOperation
                    Case "GetViewContent"
                        formArgs.Data = GetReportDataJson()
                    Case "EditReport"
                        ' EditReportInWord rethrows after showing its own error box, so a failure
                        ' here still ends with "error".
                        EditReportInWord(formArgs)
                        formArgs.Data = String.Empty
                    Case "PrintReport"
                        PrintReportToWord(formArgs)
                        formArgs.Data = String.Empty
                    Case "PrintReportInPDF"
                        ' ExportReportToPdf catches its own errors and returns normally, so the
                        ' statistic below follows every export attempt.
                        ExportReportToPdf(formArgs)
                        formArgs.Data = String.Empty
                        DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.Нажимаем_сохранить_в_PDF_на_превью, Nothing)
                End Select

                e.Result = formArgs
            Catch ex As Exception
                formArgs.Data = "error"
                e.Result = formArgs
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Runs on the UI thread and pushes the result into the page. When the browser's handle no
    ''' longer exists, for example after the form has closed, the script call is skipped. Reading
    ''' e.Result rethrows if DoWork itself threw; that is caught and logged with the operation name
    ''' taken from a blank BwFormArgs.
    ''' </summary>
    Private Sub Worker_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
        Dim worker As BackgroundWorker = Nothing
        worker = TryCast(sender, BackgroundWorker)
        If worker IsNot Nothing Then
            Dim bwForm = New BwFormArgs

            Try
                bwForm = DirectCast(e.Result, BwFormArgs)

                If wbManagerReportPreview.IsHandleCreated Then
                    wbManagerReportPreview.InvokeScript(
                            "window.externalObj.success",
                            bwForm.CallbackId, bwForm.Data)
                End If
            Catch ex As Exception
                Dim errorMessage = String.Format("Ошибка при загрузке данных на форму превью отчёта АУ. Название операции: {0}",
                                                  bwForm.FormOperation)
                _log.Error(errorMessage, ex)
            End Try

            ' Detaching the handlers and disposing releases this per-call worker, since every
            ' RunJSAction call creates its own.
            RemoveHandler worker.DoWork, AddressOf Worker_DoWork
            RemoveHandler worker.RunWorkerCompleted, AddressOf Worker_RunWorkerCompleted
            worker.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Shared by every dialog entry point. The callback id inside formArgs is the one already
    ''' returned to the page, so the result must carry it unchanged.
    ''' </summary>
    Private Sub RunFormOperation(formArgs As BwFormArgs)
        _formWorker = New BackgroundWorker()
        AddHandler _formWorker.DoWork, AddressOf FormWorker_DoWork
        AddHandler _formWorker.RunWorkerCompleted, AddressOf FormWorker_RunWorkerCompleted
        _formWorker.RunWorkerAsync(formArgs)
    End Sub

    ''' <summary>
    ''' The worker thread only reads the procedure row and whether the procedure is for an
    ''' individual. All dialog work is marshalled back with Invoke, because forms must run on the UI
    ''' thread. The worker blocks until the dialog closes, while the script call that started it has
    ''' already returned.
    ''' </summary>
    Private Sub FormWorker_DoWork(sender As Object, e As DoWorkEventArgs)
        Dim formArgs = DirectCast(e.Argument, BwFormArgs)
        ' Copy of the request with empty data. It becomes the result whether or not a case
        ' matched, so an unknown form name or a cancelled dialog sends an empty string.
        Dim bwForm = New BwFormArgs(formArgs.CallbackId, formArgs.FormName, formArgs.FormOperation, String.Empty)

        Dim resultJson As String = String.Empty

        Dim managerProcedure = ManagerProcedureBO.GetByManProcId(_manprocId).ManagerProcedure(0)

        ' Only the FA condition branch uses this flag, to choose the cost units shown in the
        ' report.
        Dim isFL = DBCommon.ProcedureForPhysical(managerProcedure.procedure_id)

        Try
            Invoke(New VoidCallback(
                Sub()
                    ' FormName picks the dialog; for the procedure dialog, FormOperation names the
                    ' tab and Data the sub-section.
                    Select Case formArgs.FormName
                        Case "OpenSubsidiaryForm"
                            Dim bridge As New SubsidiaryBridge()
                            ' The subsidiary form is shown modally, and its data is collected
                            ' again however the dialog was closed.
                            Using subsidiaryForm As New FormSubsidiaryMain(DB.g_Connection, _manprocId, bridge, CType(0, SubsidiaryTabs))
                                subsidiaryForm.ShowDialog(Me)
                            End Using
                            resultJson = JsonConvert.SerializeObject(ManagerReportData.SubsidiaryDataCollect(_manprocId))

                        Case "OpenManagerProps"
                            Dim managerPropsForm As New FormManagerProps(WorkspaceState.CurrentManagerId, False)
                            If managerPropsForm.ShowDialog() = DialogResult.OK Then
                                ' The row is read again after OK so the collected manager data
                                ' reflects what the dialog saved.
                                managerProcedure = ManagerProcedureBO.GetByManProcId(_manprocId).ManagerProcedure(0)
                                resultJson = JsonConvert.SerializeObject(ManagerReportData.ManagerDataCollect(managerProcedure))
                            End If

                        Case "OpenManagerProcedureProps"
                            ' The tab name from FormOperation is passed to the dialog. After OK
                            ' the row is read again, and the result depends on both the tab and
                            ' the sub-section.
                            Dim procedureForm As New ManagerProcedureForm(_manprocId, formArgs.FormOperation, Nothing)
                            If procedureForm.ShowDialog(Me) = DialogResult.OK Then
                                managerProcedure = ManagerProcedureBO.GetByManProcId(_manprocId).ManagerProcedure(0)
                                Select Case formArgs.FormOperation
                                    Case "MainTab"
                                        ' Empty data selects the court case block and
                                        ' "Restructuring" selects the restructuring plan; any
                                        ' other value gives an empty result.
                                        Select Case formArgs.Data
                                            Case String.Empty
                                                resultJson = JsonConvert.SerializeObject(ManagerReportData.CourtCaseDataCollect(managerProcedure))
                                            Case "Restructuring"
                                                resultJson = JsonConvert.SerializeObject(ManagerReportData.RestructPlanCollect(managerProcedure))
                                            Case Else
                                                resultJson = String.Empty
                                        End Select
                                    Case "ManagerTeamTab"
                                        resultJson = JsonConvert.SerializeObject(ManagerReportData.ManagerTeamDataCollect(_manprocId))
                                    Case "AppealsTab"
                                        ' Serialized with JavaScriptSerializer instead of
                                        ' Json.NET, so any dates are written in its
                                        ' "\/Date(...)\/" form rather than as ISO text.
                                        resultJson = New JavaScriptSerializer().Serialize(ManagerReportData.AppealDataCollect(managerProcedure))
                                    Case "MeasureTab"
                                        resultJson = JsonConvert.SerializeObject(ManagerReportData.MeasureDataCollect(managerProcedure))
                                    Case "MemoTab"
                                        ' Serializing a string produces a quoted JSON string
                                        ' literal. A null memo is sent as a quoted empty string
                                        ' rather than as empty data.
                                        If Not managerProcedure.IsdescriptionNull() Then
                                            resultJson = JsonConvert.SerializeObject(managerProcedure.description)
                                        Else
                                            resultJson = JsonConvert.SerializeObject(String.Empty)
                                        End If
                                    Case "OtherTab"
                                        ' Inventory and estimate are stored text columns sent as
                                        ' JSON strings; the registry holder is collected from the
                                        ' row, and anything else gives an empty result.
                                        Select Case formArgs.Data
                                            Case "Inventory"
                                                If Not managerProcedure.Isinventory_dataNull() Then
                                                    resultJson = JsonConvert.SerializeObject(managerProcedure.inventory_data)
                                                Else
                                                    resultJson = JsonConvert.SerializeObject(String.Empty)
                                                End If
                                            Case "Estimate"
                                                If Not managerProcedure.Isestimate_dataNull() Then
                                                    resultJson = JsonConvert.SerializeObject(managerProcedure.estimate_data)
                                                Else
                                                    resultJson = JsonConvert.SerializeObject(String.Empty)
                                                End If
                                            Case "RegistryHolder"
                                                resultJson = JsonConvert.SerializeObject(ManagerReportData.RegistryHolderDataCollect(managerProcedure))
                                            Case Else
                                                resultJson = String.Empty
                                        End Select
                                    Case "PublishInfo"
                                        resultJson = JsonConvert.SerializeObject(ManagerReportData.RegistryInfoDataCollect(managerProcedure))
                                End Select
                            End If

                        ' The dialog opens only when the procedure's own ID or its parent ID
                        ' equals the GUID of one fixed procedure type. For any other procedure
                        ' nothing opens and the result is empty.
                        Case "OpenDateReport"
                            managerProcedure = ManagerProcedureBO.GetByManProcId(_manprocId).ManagerProcedure(0)
                            If managerProcedure.procedure_id.Equals(DBCommon.GetGuid(CType(10, DBCommon.ManagerProcedureType))) OrElse
                               managerProcedure.p_parent_id.Equals(DBCommon.GetGuid(CType(10, DBCommon.ManagerProcedureType))) Then
                                ' The resolution date for the manager's appointment replaces
                                ' assigned_manager_date when it is present. That date and the
                                ' procedure start are both passed to the date dialog.
                                Dim resoluteDate As Date = managerProcedure.assigned_manager_date
                                If Not managerProcedure.Isassigned_manager_resoluteNull() Then
                                    resoluteDate = managerProcedure.assigned_manager_resolute
                                End If
                                Dim procedureStart As Date = managerProcedure.procedure_start
                                Dim reportDateForm As New EditReportDateForm(resoluteDate, procedureStart)
                                If reportDateForm.ShowDialog(Me) = DialogResult.OK Then
                                    DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, _manprocId, CType(260, DMStatisticSections), Nothing)
                                    ' The warning appears only while the setting is on and the
                                    ' chosen date is not today. Ticking its check box and pressing
                                    ' OK turns the setting off for later reports. A second
                                    ' statistic records that the warning was shown.
                                    If Settings.Instance.ShowWarningAboutCheckingDataReport Then
                                        If Date.Parse(reportDateForm.ResultDate).Date <> Date.Now.Date Then
                                            Dim messageForm As New FormMessageWithCheckBox("Вы изменили дату формирования отчета АУ" & vbCrLf & "Проверьте актуальность данных в выделенных цветом полях.", Nothing, MessageBoxIcon.Asterisk, MessageBoxButtons.OK, 450)
                                            If messageForm.ShowDialog() = DialogResult.OK Then
                                                Settings.Instance.ShowWarningAboutCheckingDataReport = Not messageForm.DontShowAgain
                                            End If
                                            DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, _manprocId, CType(261, DMStatisticSections), Nothing)
                                        End If
                                    End If
                                    ' The report is rebuilt for the chosen date and sent to the
                                    ' page; _reportDate itself is left as it was.
                                    Dim reportData = ManagerReportData.Prepare(_manprocId, Date.Parse(reportDateForm.ResultDate))
                                    resultJson = JsonConvert.SerializeObject(reportData)
                                End If
                            End If

                        Case "OpenDebtorProps"
                            ' Uses the procedure row read before Invoke; the debtor data is
                            ' collected again only after OK.
                            Dim debtorForm As New DebtorForm(managerProcedure.manager_id, managerProcedure.deptor_id, managerProcedure.procedure_id)
                            If debtorForm.ShowDialog() = DialogResult.OK Then
                                resultJson = JsonConvert.SerializeObject(ManagerReportData.DebtorDataCollect(managerProcedure.manproc_id, managerProcedure.deptor_id, managerProcedure.procedure_id))
                            End If

                        Case "OpenDebtorWorkersProps"
                            Dim workerListForm As New Dismissal.WorkerListForm(managerProcedure.deptor_id, managerProcedure.manproc_id)
                            If workerListForm.ShowDialog() = DialogResult.OK Then
                                resultJson = JsonConvert.SerializeObject(ManagerReportData.WorkerDataCollect(managerProcedure))
                            End If

                        Case "OpenDebtorPropsAccountsTab"
                            ' Opens the debtor card on its accounts tab; after OK the debtor's
                            ' bank accounts are collected.
                            Dim debtorForm As New DebtorForm(managerProcedure.manproc_id, "DebtorAccountTab")
                            If debtorForm.ShowDialog() = DialogResult.OK Then
                                resultJson = JsonConvert.SerializeObject(ManagerReportData.GetDebtorBankAccountsDataCollect(managerProcedure.manproc_id, managerProcedure.deptor_id))
                            End If

                        Case "OpenDebtorBankCards"
                            Dim cardsForm As New DebtorCardsForm(managerProcedure.deptor_id, managerProcedure.procedure_id, managerProcedure.manproc_id)
                            If cardsForm.ShowDialog() = DialogResult.OK Then
                                resultJson = JsonConvert.SerializeObject(ManagerReportData.DebtorBankCardsDataCollect(managerProcedure.deptor_id))
                            End If

                        Case "OpenContactForm"
                            ' Lookup over all counterparties. A result is built only when OK is
                            ' pressed and an item is actually selected.
                            Dim lookupForm As New FormLookup(New LookupSettings("Все контрагенты", New LookupFilter() {LFilters.Contacts}, CType(0, TypeLookup)))
                            If lookupForm.ShowDialog() = DialogResult.OK AndAlso lookupForm.MyState.SelectItem IsNot Nothing Then
                                Dim fullName As String = String.Empty
                                Dim address As String = String.Empty
                                Dim shortName As String = String.Empty
                                fullName = CStr(lookupForm.MyState.SelectItem("ContactFullName"))
                                ' Each optional column maps DBNull to an empty string, or to
                                ' Guid.Empty for contact_id, before it is used.
                                shortName = CStr(IIf(IsDBNull(lookupForm.MyState.SelectItem("shortname")), String.Empty, lookupForm.MyState.SelectItem("shortname")))
                                Dim aAddress As String = String.Empty
                                Dim region As String = String.Empty
                                Dim city As String = String.Empty
                                Dim postIndex As String = CStr(IIf(IsDBNull(lookupForm.MyState.SelectItem("post_index")), String.Empty, lookupForm.MyState.SelectItem("post_index")))
                                aAddress = CStr(IIf(IsDBNull(lookupForm.MyState.SelectItem("a_address")), String.Empty, lookupForm.MyState.SelectItem("a_address")))
                                region = CStr(IIf(IsDBNull(lookupForm.MyState.SelectItem("region1")), String.Empty, lookupForm.MyState.SelectItem("region1")))
                                city = CStr(IIf(IsDBNull(lookupForm.MyState.SelectItem("city")), String.Empty, lookupForm.MyState.SelectItem("city")))
                                Dim contactId As Guid = IIf(IsDBNull(lookupForm.MyState.SelectItem("contact_id")), Guid.Empty, lookupForm.MyState.SelectItem("contact_id"))
                                ' StringUtils.Address composes the address from post index,
                                ' region, city and street line, in one fixed address form.
                                address = StringUtils.Address(postIndex, region, city, aAddress, CType(2, StringUtils.AddressForm))
                                ' The short name is preferred, and the full name is used when the
                                ' short name is empty. It is sent with the address and contact ID
                                ' through JavaScriptSerializer.
                                resultJson = New JavaScriptSerializer().Serialize(New ContactInfo(Of Object, String, Guid)(IIf(shortName <> String.Empty, shortName, fullName), address, contactId))
                            End If

                        Case "OpenContactProps"
                            ' The page passes the contact ID as text. When the parsed ID is
                            ' Guid.Empty, an info alert is shown and the result stays empty.
                            Dim contactId As Guid = Util.ParseGuid(formArgs.Data)
                            If contactId <> Guid.Empty Then
                                Dim contactForm As New ContactEditForm(contactId)
                                If contactForm.ShowDialog(Me) = DialogResult.OK Then
                                    ' After OK the contact is read again, so the name and address
                                    ' include the edits. Null columns become empty strings, and
                                    ' the ID sent back is the page's original text.
                                    Dim contact = ContactBO.GetById(contactId, Nothing).Contact(0)
                                    Dim fullName As String = CStr(IIf(Not contact.IsContactFullNameNull(), contact.ContactFullName, String.Empty))
                                    Dim shortName As String = CStr(IIf(Not contact.IsshortnameNull(), contact.shortname, String.Empty))
                                    Dim postIndex As String = CStr(IIf(Not contact.Ispost_indexNull(), contact.post_index, String.Empty))
                                    Dim aAddress As String = CStr(IIf(Not contact.Isa_addressNull(), contact.a_address, String.Empty))
                                    Dim region As String = CStr(IIf(Not contact.Isregion1Null(), contact.region1, String.Empty))
                                    Dim city As String = CStr(IIf(Not contact.IscityNull(), contact.city, String.Empty))
                                    Dim address As String = StringUtils.Address(postIndex, region, city, aAddress, CType(2, StringUtils.AddressForm))
                                    resultJson = New JavaScriptSerializer().Serialize(New ContactInfo(Of Object, String, String)(IIf(shortName <> String.Empty, shortName, fullName), address, formArgs.Data))
                                End If
                            Else
                                Alert.Info(Me, "Выбранная запись не найдена в таблице контрагентов.")
                            End If

                        Case "OpenRegistryDataForm"
                            ' The dialog receives the stored registry JSON. On OK its new JSON is
                            ' put on the in-memory row before the registry info is collected, so
                            ' the result reflects the dialog's values.
                            Dim registryForm As New RegistryReportForm(_manprocId, managerProcedure.registry_report_data, managerProcedure.p_shortname, managerProcedure)
                            If registryForm.ShowDialog(Me) = DialogResult.OK Then
                                managerProcedure.registry_report_data = registryForm.RegistryReportJson
                                resultJson = JsonConvert.SerializeObject(ManagerReportData.RegistryInfoDataCollect(managerProcedure))
                            End If

                        Case "EditFAResults"
                            managerProcedure = ManagerProcedureBO.GetByManProcId(_manprocId).ManagerProcedure(0)
                            ' Loads the stored FA results for this procedure. The dialog's
                            ' configuration is chosen by matching the procedure name.
                            Dim faResults As Результаты = Storage.ReadForManProcId(DB.g_Connection, _manprocId)
                            Dim reportFaResults As РезультатыФинанализа
                            Using resultsForm As New FormResultsOfFA(Результаты.По_названию(managerProcedure.p_name), managerProcedure.d_name)
                                resultsForm.LoadFrom(faResults)
                                ' The dialog is owned by the main application window. On OK the
                                ' steps run in order: send the statistic, copy the dialog values
                                ' into faResults, build the report model with a new
                                ' Ходатайствовать part, serialize it, then store faResults.
                                If DialogResult.OK = resultsForm.ShowDialog(DirectCast(AMABaseController.Instance, MainController).AMAState.MainForm) Then
                                    DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, _manprocId, DMStatisticSections.Оповещаем_statsender_что_отправили_результаты_финанализа_в_процедилку, Nothing)
                                    resultsForm.SaveTo(faResults)
                                    reportFaResults = New РезультатыФинанализа()
                                    reportFaResults.Ходатайствовать = New Ходатайствовать()
                                    РезультатыФинанализа.CopyFromTo(faResults, reportFaResults)
                                    resultJson = JsonConvert.SerializeObject(reportFaResults)
                                    Storage.StoreForManProcId(DB.g_Connection, _manprocId, faResults)
                                End If
                            End Using

                        Case "OpenManagerReportAttachedDocsForm"
                            managerProcedure = ManagerProcedureBO.GetByManProcId(_manprocId).ManagerProcedure(0)
                            ' The dialog starts with the attached documents collected from the
                            ' re-read row; on OK its document list is sent.
                            Using attachedDocsForm As New FormManagerReportAttachedDocs(_manprocId, ManagerReportData.AttachedDocsCollect(managerProcedure))
                                If attachedDocsForm.ShowDialog() = DialogResult.OK Then
                                    resultJson = JsonConvert.SerializeObject(attachedDocsForm.ПриложенныеДокументы)
                                End If
                            End Using

                        Case "OpenSuggestionVUForm"
                            Dim suggestions As SuggestionDS = SuggestionBO.GetAll()
                            ' A non-null suggestion means one was chosen in the dialog, and only
                            ' its text is sent to the page.
                            Dim suggestion = SuggestionController.OpenFormWithSavingInDB(_manprocId, suggestions, Me)
                            If suggestion IsNot Nothing Then
                                resultJson = JsonConvert.SerializeObject(suggestion.SuggestionText)
                            End If

                        Case "OpenInfoAboutTheAnalysisOfTheFinancialStatusOfDebtor"
                            ' Loads the stored FA condition info for this procedure, or a default,
                            ' for the dialog to edit. A non-null result is converted for the
                            ' report together with the cost units chosen by isFL.
                            Dim faInfo = InfoAboutTheFAConditionController.GetInfoByManProcOrDefault(managerProcedure)
                            Dim parentId As Guid = ManagerProcedureBO.DefineParentId(managerProcedure.procedure_id)
                            Dim savedInfo = InfoAboutTheFAConditionController.OpenFormWithSavingInDB(managerProcedure.manproc_id, parentId, faInfo, Me)
                            If savedInfo IsNot Nothing Then
                                Dim faReportInfo = ManagerReportData.ConvertToReportAUInfoFA(savedInfo)
                                resultJson = JsonConvert.SerializeObject(New ОбновлениеСведенийФА() With {
                                    .ФА = faReportInfo,
                                    .СуммыУказаныВ = ManagerReportData.GetCostUnits(isFL)
                                })
                            End If
                    End Select

                    ' Set inside the Invoke lambda, so the result is complete before Invoke
                    ' returns on the worker thread.
                    bwForm.Data = resultJson
                    e.Result = bwForm
                End Sub))
        Catch ex As Exception
            ' An exception from any dialog or data collector ends up as "error".
            bwForm.Data = "error"
            e.Result = bwForm
        End Try
    End Sub

    ''' <summary>
    ''' Delivers the result exactly as Worker_RunWorkerCompleted does, but exceptions are swallowed
    ''' without logging. The field is cleared so that the next RunFormOperation starts with a new
    ''' worker.
    ''' </summary>
    Private Sub FormWorker_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
        Try

            Dim bwForm = DirectCast(e.Result, BwFormArgs)

            If wbManagerReportPreview.IsHandleCreated Then
                wbManagerReportPreview.InvokeScript(
                        "window.externalObj.success",
                        bwForm.CallbackId, bwForm.Data)
            End If
        Catch ex As Exception
        End Try

        RemoveHandler _formWorker.DoWork, AddressOf FormWorker_DoWork
        RemoveHandler _formWorker.RunWorkerCompleted, AddressOf FormWorker_RunWorkerCompleted
        _formWorker = Nothing
    End Sub


    ''' <summary>
    ''' Builds the Word document with ManagerDocumentGenerator from the current time, the save path
    ''' and signature flag set by EditReport, and the page's HTML, then sends statistics. Errors are
    ''' shown and rethrown so that Worker_DoWork reports "error".
    ''' </summary>
    Private Sub EditReportInWord(formArgs As BwFormArgs)
        Try
            Dim generator As New ManagerDocumentGenerator()
            generator.GenerateDocument(_manprocId, Now, _savePath, _withSign, formArgs.Data, False, "")
            DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(CType(33, DMStatisticSections), Nothing)
            GoogleAnalytics.Instance().SendAction("Превью отчета (главная форма).", "Открыть в MS Word превью отчет", "Открыть в MS Word превью отчет")
        Catch e As Exception
            Alert.ShowErrorBox(e)
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Runs on the worker thread; the progress helpers marshal themselves onto the UI thread.
    ''' </summary>
    Private Sub PrintReportToWord(formArgs As BwFormArgs)
        ShowProgress(Me, "Отчет арбитражного управляющего", "Подготовка документа")
        Dim reportFile As String
        Try
            ' An empty path from ConvertHtmlToWord makes the copy below throw. That lands in the
            ' catch and leaves reportFile empty.
            reportFile = ConvertHtmlToWord(formArgs.Data)
            ShowProgressMessage("Копируем отчет в файловое хранилище")
            'Правильно копировать в файловое хранилище с таким же именем
            Dim fsPath = Path.Combine(FileStorageBO.GetProcedureFolderPath(_manprocId), "Отчеты")
            ' The file keeps its temp-folder name inside the storage's Отчеты folder and
            ' overwrites a file of the same name. reportFile then points at the stored copy.
            File.Copy(reportFile, Path.Combine(fsPath, Path.GetFileName(reportFile)), True)
            reportFile = Path.Combine(fsPath, Path.GetFileName(reportFile))
            ShowProgressMessage("Открываем файл с отчетом")
            DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.AU_Report_DOC_Click, Nothing)
        Catch ex As Exception
            reportFile = String.Empty

            ShowProgressError(Me, ex.Message, ex)
        End Try
        ' Closed on both paths, after success or after an error message.
        CloseProgress()

        ' Only a successfully copied file is opened with its associated application and logged as
        ' a generated document.
        If Not String.IsNullOrEmpty(reportFile) Then
            Process.Start(reportFile)
            Dim fileName = New FileInfo(reportFile).Name
            LogsController.AddInfoToLogAboutGenerationDocument(_manprocId, _logObjectId, fileName, reportFile, Nothing,
                                                               ActionType.Formation, SectionType.Document, "Document")
        End If
    End Sub


    ''' <summary>
    ''' Turns the page HTML into a .doc. It writes a temp HTML file and an images folder under
    ''' %TEMP%\Отчеты, rewrites the signature markup as VML shapes, converts with ComBO.HtmlToWord
    ''' and then deletes the temp files. Returns the .doc path, or an empty string when a folder
    ''' cannot be made or anything throws.
    ''' </summary>
    Private Function ConvertHtmlToWord(html As String) As String
        Dim resultPatch As String = String.Empty

        Try
            ShowProgressMessage("Получаем сведения о процедуре")
            Dim pm = ManagerProcedureBO.GetByManProcId(_manprocId).ManagerProcedure(0)

            ShowProgressMessage("Получаем сведения о должнике")
            Dim deptor = DeptorBO.GetByManprocId(_manprocId, Nothing).Deptor(0)

            ' The short code picks the title. "РД" matches its own empty case and so keeps the
            ' general title set above, "РИ" gets the financial manager title, and unknown codes
            ' keep the general title.
            Dim procedureShortName = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(pm.procedure_id, Nothing))
            Dim reportTitle = "Отчет арбитражного управляющего"
            Select Case procedureShortName
                Case "Н"
                    reportTitle = "Отчет временного управляющего"
                Case "КП"
                    reportTitle = "Отчет конкурсного управляющего"
                Case "РД"
                Case "РИ"
                    reportTitle = "Отчет финансового управляющего"
                Case Else
                    reportTitle = "Отчет арбитражного управляющего"
            End Select

            ' The name uses the UTC date, for example "Отчет конкурсного управляющего (КП) от
            ' dd.MM.yyyy".
            Dim fileName As String = $"{reportTitle} ({procedureShortName}) от {DateTime.UtcNow.ToString("dd.MM.yyyy")}"
            Dim folderPath As String = Path.Combine(Path.GetTempPath(), "Отчеты")
            'результат может быть и длинный путь, соответственно папка создана не будет 
            If Not Directory.Exists(folderPath) Then
                ShowProgressMessage("Создаем временную папку для отчетов")
                ShowProgressMessage($"...{folderPath}")
                Directory.CreateDirectory(folderPath)
            End If
            If Not Directory.Exists(folderPath) Then
                Return String.Empty
            End If
            ShowProgressMessage("Создали временную папку для отчетов")

            'Папки в ФС для отчетов и документов приложеных в отчетах
            Dim fsReportFolderPath As String = Path.Combine(FileStorageBO.GetProcedureFolderPath(_manprocId), "Отчеты")
            ' The storage folder is prepared here, although the copy into it is done by the
            ' callers.
            If Not Directory.Exists(fsReportFolderPath) Then
                ShowProgressMessage("Создаем папку для отчетов в файловом хранилище")
                ShowProgressMessage($"...{fsReportFolderPath}")
                Directory.CreateDirectory(fsReportFolderPath)
            End If
            If Not Directory.Exists(fsReportFolderPath) Then
                Return String.Empty
            End If
            ShowProgressMessage("Создали папку для отчетов в файловом хранилище")

            ' Finds a free base name by probing .doc files in the temp folder. If "X.doc" and "X
            ' (1).doc" both exist, i reaches 2 and the base becomes "X (2)". The same base also
            ' names the images folder and the temp HTML file.
            Dim uniqueFileName As String = String.Empty
            If File.Exists(Path.Combine(folderPath, fileName & ".doc")) Then
                Dim i As Integer = 1
                uniqueFileName = String.Format("{0} ({1}).doc", fileName, i)
                Do While File.Exists(Path.Combine(folderPath, uniqueFileName))
                    i = i + 1
                    uniqueFileName = String.Format("{0} ({1}).doc", fileName, i)
                Loop
                uniqueFileName = String.Format("{0} ({1})", fileName, i)
            Else
                uniqueFileName = fileName
            End If

            ' Word's layout for HTML with pictures is a sibling "<name>_files" folder, and the
            ' shape tags built later point into it.
            Dim imagesFolder As String = Path.Combine(folderPath, String.Format("{0}_files", uniqueFileName))
            If Not Directory.Exists(imagesFolder) Then
                Directory.CreateDirectory(imagesFolder)
            End If

            Dim size As Size

            ShowProgressMessage("Сохраняем изображения")
            ' Writes the signature PNG into the images folder and returns its scaled size through
            ' the ByRef argument, for the shape tags to use.
            SaveImages(html, imagesFolder, size)
            html = ReplaceImagesWithWordShapes(html, Path.Combine(folderPath, uniqueFileName), imagesFolder, size, False)

            ' Adds the VML and Office namespaces to the root tag so that Word reads the v: shape
            ' tags.
            html = Regex.Replace(html, "<html", "<html xmlns:v=""urn:schemas-microsoft-com:vml"" xmlns:o=""urn:schemas-microsoft-com:office:office""")
            ' Inserted only when no file list link is present and there is a <style> tag to anchor
            ' it. Regex.Replace puts the links before every <style> occurrence.
            If Not html.Contains("filelist.xml") AndAlso html.Contains("<style>") Then
                ' А вот в этой строке - ключ к правильному пониманию Word'ом двух файлов, как одного целого
                Dim imagesLinks = "<link rel=""File-List"" href=""" & imagesFolder & "\filelist.xml"">"
                imagesLinks &= "<link rel=""Edit-Time-Data"" href=""" & imagesFolder & "\editdata.mso"">"
                imagesLinks &= "<!--[if !mso]><style>v\:* {behavior:url(#default#VML);}</style><![endif]-->"
                html = Regex.Replace(html, "<style>", imagesLinks & "<style>")
            End If

            ' The temp HTML shares the base name with the images folder, which keeps the pair
            ' together for Word.
            Dim tempHtml = Path.Combine(folderPath, String.Format("{0}.html", uniqueFileName))
            ShowProgressMessage(String.Format("Создаем временный файл" & ControlChars.NewLine & "{0}", tempHtml))
            Dim streamWriter As New StreamWriter(tempHtml)
            Try
                ShowProgressMessage("Записываем на диск сформированный отчет")
                streamWriter.Write(html)
                streamWriter.Dispose()
            Catch ex As Exception
                _log.DebugFormat("Не удалось записать данныe в файл {0} {1}", tempHtml, ex.Message)
            End Try

            ShowProgressMessage("Конвертируем в .doc")
            ' The conversion reads the temp HTML and its images folder, so both are deleted only
            ' after it returns.
            resultPatch = ComBO.HtmlToWord(tempHtml, False, True)

            If File.Exists(tempHtml) Then
                ShowProgressMessage("Удаляем временные файлы...")
                File.Delete(tempHtml)
            End If

            If Directory.Exists(imagesFolder) Then
                ShowProgressMessage("Удаляем папку с изображениями...")
                Directory.Delete(imagesFolder, True)
            End If
            DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.AU_Report_DOC_Click, Nothing)
        Catch ex As Exception
            ShowProgressError(Me, ex.Message, ex)
        End Try
        Return resultPatch
    End Function


    ''' <summary>
    ''' The progress helpers each re-enter themselves through Invoke when called off the UI thread,
    ''' which is where the worker methods call them from.
    ''' </summary>
    Private Sub ShowProgress(ownerForm As System.Windows.Forms.Form, title As String, message As String)
        If Me.InvokeRequired Then
            Me.Invoke(New VoidCallback(Sub() ShowProgress(ownerForm, title, message)))
        Else
            Progress.Start(ownerForm, title, message, True, False)
        End If
    End Sub

    Private Sub ShowProgressMessage(message As String)
        If Me.InvokeRequired Then
            Me.Invoke(New VoidCallback(Sub() ShowProgressMessage(message)))
        Else
            Progress.ShowMessage(message)
        End If
    End Sub


    Private Sub ShowProgressError(ownerForm As System.Windows.Forms.Form, message As String, exception As Exception)
        If Me.InvokeRequired Then
            Me.Invoke(New VoidCallback(Sub() ShowProgressError(ownerForm, message, exception)))
        Else
            Progress.ShowError(ownerForm, exception.Message, exception)
        End If
    End Sub

    ''' <summary>
    ''' Closes the progress display, marshalling to the UI thread when needed.
    ''' </summary>
    Private Sub CloseProgress()
        If Me.InvokeRequired Then
            Me.Invoke(New VoidCallback(Sub() Progress.CloseP()))
        Else
            Progress.CloseP()
        End If
    End Sub

#End Region

#Region "методы обмена данными"

    ''' <summary>
    ''' Добавление во вкладке Данные
    ''' </summary>
    Public Function EditReport(reportHtml As String, withSign As Boolean, Optional savePath As String = Nothing) As String _
        Implements IManagerReportPreviewExternal.EditReport

        ' The options are stored before the worker starts, because EditReportInWord reads
        ' _savePath and _withSign on the worker thread.
        _savePath = savePath
        _withSign = withSign
        ' Returns the callback id at once; the analytics event below may run while the worker is
        ' already busy.
        Dim result = RunJSAction("EditReport", reportHtml)

        Try
            If withSign Then
                _withSign = withSign
                GoogleAnalytics.Instance().SendAction("Подпись", "Добавить подпись АУ", "Добавление подписи АУ в превью отчета")
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при отправки события о выборе подписи АУ: {0}", ex)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Same flow as EditReport, but the worker runs PrintReportToWord, which saves a copy into file
    ''' storage and opens it.
    ''' </summary>
    Public Function PrintReport(reportHtml As String, withSign As Boolean, Optional savePath As String = Nothing) As String Implements IManagerReportPreviewExternal.PrintReport
        _savePath = savePath
        _withSign = withSign
        Dim result = RunJSAction("PrintReport", reportHtml)

        Try
            If withSign Then
                _withSign = withSign
                GoogleAnalytics.Instance().SendAction("Подпись", "Добавить подпись АУ", "Добавление подписи АУ в превью отчета")
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при отправки события о выборе подписи АУ: {0}", ex)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Stores the target folder and the open-folder flag for ExportReportToPdf. An empty pdfFolder
    ''' makes the export use the storage's Отчеты folder.
    ''' </summary>
    Public Function PrintReportInPDF(reportHtml As String, withSign As Boolean, pdfFolder As String, openFolder As Boolean, Optional savePath As String = Nothing) As String Implements IManagerReportPreviewExternal.PrintReportInPDF
        _savePath = savePath
        _withSign = withSign
        _openFolder = openFolder
        _pdfFolder = pdfFolder

        Dim result = RunJSAction("PrintReportInPDF", reportHtml)

        Try
            If withSign Then
                _withSign = withSign
                GoogleAnalytics.Instance().SendAction("Подпись", "Добавить подпись АУ", "Добавление подписи АУ в превью отчета")
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при отправки события о выборе подписи АУ: {0}", ex)
        End Try

        Return result
    End Function
#End Region

#Region "методы открытия форм со страницы вывода отчёта"

    ''' <summary>
    ''' Открытие формы Арбитражный управляющий со страницы Реестра вывода отчёта
    ''' </summary>
    ''' <returns></returns>
    Public Function OpenManagerProps() As String Implements IManagerReportPreviewExternal.OpenManagerProps
        ' The dialog entry points share one pattern. Each builds a new callback id and a
        ' BwFormArgs naming the dialog (FormName), the tab (FormOperation) and the sub-section
        ' (Data), calls RunFormOperation, and returns the id for the page to match.
        Dim formArgs = New BwFormArgs(Guid.NewGuid(), "OpenManagerProps", String.Empty, String.Empty)
        RunFormOperation(formArgs)
        Return formArgs.CallbackId.ToString()
    End Function

    ''' <summary>
    ''' Открытие формы Процедуры банкротства на вкладке Основные свдения, подраздел Основные сведения о процедуре
    ''' </summary>
    ''' <returns></returns>
    Public Function OpenManagerProcedurePropsMainTab() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsMainTab
        Dim callbackId As Guid = Guid.NewGuid()
        Try
            ' The tab "MainTab" with empty data makes FormWorker_DoWork return the court case
            ' block.
            Dim formArgs = New BwFormArgs(callbackId, "OpenManagerProcedureProps", "MainTab", String.Empty)
            RunFormOperation(formArgs)
        Catch ex As Exception
        End Try
        Return callbackId.ToString()
    End Function

    ''' <summary>
    ''' Открытие формы Процедура банкротства на вкладке Основные свдения, подраздел реструктуризация долга
    ''' </summary>
    Public Function OpenManagerProcedurePropsMainTabRestructuring() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsMainTabRestructuring
        Dim callbackId As Guid = Guid.NewGuid()
        Try
            ' Data "Restructuring" selects the restructuring plan result instead of the court case
            ' block.
            Dim formArgs = New BwFormArgs(callbackId, "OpenManagerProcedureProps", "MainTab", "Restructuring")
            RunFormOperation(formArgs)
        Catch ex As Exception
        End Try
        Return callbackId.ToString()
    End Function

    ''' <summary>
    ''' Открытие формы Процедура банкротства на вкладке Прочее, секция сведения об инвентаризации
    ''' </summary>
    ''' <returns></returns>
    Public Function OpenManagerProcedurePropsInventoryInfo() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsInventoryInfo
        Dim callbackId As Guid = Guid.NewGuid()
        ' OtherTab with "Inventory" returns the stored inventory text as a JSON string, or a
        ' quoted empty string.
        Dim formArgs = New BwFormArgs(callbackId, "OpenManagerProcedureProps", "OtherTab", "Inventory")
        RunFormOperation(formArgs)
        Return callbackId.ToString()
    End Function

    ''' <summary>
    ''' Открытие формы Процедура банкротства на вкладке Прочее, секции Сведения о сметах
    ''' </summary>
    ''' <returns></returns>
    Public Function OpenManagerProcedurePropsEstimateInfo() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsEstimateInfo
        Dim callbackId As Guid = Guid.NewGuid()
        ' OtherTab with "Estimate" returns the stored estimate text in the same way.
        Dim formArgs = New BwFormArgs(callbackId, "OpenManagerProcedureProps", "OtherTab", "Estimate")
        RunFormOperation(formArgs)
        Return callbackId.ToString()
    End Function

    ''' <summary>
    ''' Открытие формы Процедура банкротства на вкладке Прочее, секции Ведения реестра 
    ''' </summary>
    ''' <returns></returns>
    Public Function OpenManagerProcedurePropsRegistryOwner() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsRegistryOwner
        Dim callbackId As Guid = Guid.NewGuid()
        ' OtherTab with "RegistryHolder" returns data collected from the row instead of a stored
        ' text.
        Dim formArgs = New BwFormArgs(callbackId, "OpenManagerProcedureProps", "OtherTab", "RegistryHolder")
        RunFormOperation(formArgs)
        Return callbackId.ToString()
    End Function

    ''' <summary>
    ''' Открытие формы Процедура банкротства на вкладке Информация на ЕФРСБ, секции Сведения о Реестродержателе 
    ''' </summary>
    ''' <returns></returns>
    Public Function OpenManagerProcedurePropsRegistrySummary() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsRegistrySummary
        Dim callbackId As Guid = Guid.NewGuid()
        ' PublishInfo returns the registry info collected from the procedure row read again after
        ' OK.
        Dim formArgs = New BwFormArgs(callbackId, "OpenManagerProcedureProps", "PublishInfo", String.Empty)
        RunFormOperation(formArgs)
        Return callbackId.ToString()
    End Function

    ''' <summary>
    ''' Открытие формы сведений о ТК из Реестра кредиторов
    ''' </summary>
    ''' <returns></returns>
    Public Function OperCreditorRegistryDataAboutTK() As String Implements IManagerReportPreviewExternal.OperCreditorRegistryDataAboutTK
        Dim callbackId As Guid = Guid.NewGuid()
        ' Handled by the OpenRegistryDataForm branch, which reads neither FormOperation nor Data.
        Dim formArgs = New BwFormArgs(callbackId, "OpenRegistryDataForm", String.Empty, String.Empty)
        RunFormOperation(formArgs)
        Return callbackId.ToString()
    End Function

    ''' <summary>
    ''' Открытие формы Процедура банкротства на вкладке Команда АУ
    ''' </summary>
    ''' <returns></returns>
    Public Function OpenManagerProcedurePropsManagerTeamTab() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsManagerTeamTab
        Dim callbackId As Guid = Guid.NewGuid()
        Dim formArgs = New BwFormArgs(callbackId, "OpenManagerProcedureProps", "ManagerTeamTab", String.Empty)
        RunFormOperation(formArgs)
        Return callbackId.ToString()
    End Function

    ''' <summary>
    ''' Открытие формы Результаты финанализа
    ''' </summary>
    ''' <returns></returns>
    Public Function EditFAResults() As String Implements IManagerReportPreviewExternal.EditFAResults
        Dim callbackId As Guid = Guid.NewGuid()
        ' Handled by the EditFAResults branch, which also stores the edited results before the
        ' callback fires.
        Dim formArgs = New BwFormArgs(callbackId, "EditFAResults", String.Empty, String.Empty)
        RunFormOperation(formArgs)
        Return callbackId.ToString()
    End Function

    ''' <summary>
    ''' Открытие формы Процедура банкротства на вкладке Обжалование
    ''' </summary>
    ''' <returns></returns>
    Public Function OpenManagerProcedurePropsAppealsTab() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsAppealsTab
        Dim callbackId As Guid = Guid.NewGuid()
        Dim formArgs = New BwFormArgs(callbackId, "OpenManagerProcedureProps", "AppealsTab", String.Empty)
        RunFormOperation(formArgs)
        Return callbackId.ToString()
    End Function

    ''' <summary>
    ''' Открытие формы Процедура банкротства на вкладке Мероприятия
    ''' </summary>
    ''' <returns></returns>
    Public Function OpenManagerProcedurePropsMeasureTab() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsMeasureTab
        Dim callbackId As Guid = Guid.NewGuid()
        Dim formArgs = New BwFormArgs(callbackId, "OpenManagerProcedureProps", "MeasureTab", String.Empty)
        RunFormOperation(formArgs)
        Return callbackId.ToString()
    End Function

    ''' <summary>
    ''' Открытие формы Процедура банкротства на вкладке Заметки
    ''' </summary>
    ''' <returns></returns>
    Public Function OpenManagerProcedurePropsMemoTab() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsMemoTab
        Dim callbackId As Guid = Guid.NewGuid()
        Dim formArgs = New BwFormArgs(callbackId, "OpenManagerProcedureProps", "MemoTab", String.Empty)
        RunFormOperation(formArgs)
        Return callbackId.ToString()
    End Function

    ''' <summary>
    ''' Открытие карточки должника
    ''' </summary>
    ''' <returns></returns>
    Public Function OpenSubsidiaryForm() As String Implements IManagerReportPreviewExternal.OpenSubsidiaryForm
        Dim callbackId As Guid = Guid.NewGuid()
        Try
            Dim formArgs = New BwFormArgs(callbackId, "OpenSubsidiaryForm", String.Empty, String.Empty)
            RunFormOperation(formArgs)
        Catch ex As Exception
        End Try
        Return callbackId.ToString()
    End Function

    ''' <summary>
    ''' Открытие формы Штат сотрудников должника
    ''' </summary>
    Public Function OpenDebtorWorkersProps() As String Implements IManagerReportPreviewExternal.OpenDebtorWorkersProps
        Dim callbackId As Guid = Guid.NewGuid()
        Dim formArgs = New BwFormArgs(callbackId, "OpenDebtorWorkersProps", String.Empty, String.Empty)
        RunFormOperation(formArgs)
        Return callbackId.ToString()
    End Function

    ''' <summary>
    ''' Открытие формы банковских карт должника
    ''' </summary>
    ''' <returns></returns>
    Public Function OpenDebtorBankCards() As String Implements IManagerReportPreviewExternal.OpenDebtorBankCards
        Dim callbackId As Guid = Guid.NewGuid()
        Dim formArgs = New BwFormArgs(callbackId, "OpenDebtorBankCards", String.Empty, String.Empty)
        RunFormOperation(formArgs)
        Return callbackId.ToString()
    End Function

    ''' <summary>
    ''' Открытие формы Выбора контрагента
    ''' </summary>
    ''' <returns></returns>
    Public Function OpenContactForm() As String Implements IManagerReportPreviewExternal.OpenContactForm
        Dim callbackId As Guid = Guid.NewGuid()
        Dim formArgs = New BwFormArgs(callbackId, "OpenContactForm", String.Empty, String.Empty)
        RunFormOperation(formArgs)
        Return callbackId.ToString()
    End Function

    ''' <summary>
    ''' Открытие формы Контрагента
    ''' </summary>
    ''' <returns></returns>
    Public Function OpenContactProps(contactId As String) As String Implements IManagerReportPreviewExternal.OpenContactProps
        Dim callbackId As Guid = Guid.NewGuid()
        ' The contact ID text travels in Data and is echoed back in the result.
        Dim formArgs = New BwFormArgs(callbackId, "OpenContactProps", String.Empty, contactId)
        RunFormOperation(formArgs)
        Return callbackId.ToString()
    End Function

    ''' <summary>
    ''' Открытие формы Дата отчёта
    ''' </summary>
    ''' <returns></returns>
    Public Function OpenDateReport() As String Implements IManagerReportPreviewExternal.OpenDateReport
        Dim callbackId As Guid = Guid.NewGuid()
        ' The resulting JSON is a complete report model for the new date, not a single section.
        Dim formArgs = New BwFormArgs(callbackId, "OpenDateReport", String.Empty, String.Empty)
        RunFormOperation(formArgs)
        Return callbackId.ToString()
    End Function

    ''' <summary>
    ''' Открытие формы Приложения к Отчёту АУ
    ''' </summary>
    ''' <returns></returns>
    Public Function OpenManagerReportAttachedDocsForm() As String Implements IManagerReportPreviewExternal.OpenManagerReportAttachedDocsForm
        Dim callbackId As Guid = Guid.NewGuid()
        Dim formArgs = New BwFormArgs(callbackId, "OpenManagerReportAttachedDocsForm", String.Empty, String.Empty)
        RunFormOperation(formArgs)
        Return callbackId.ToString()
    End Function

    Public Function OpenSuggestionVUForm() As String Implements IManagerReportPreviewExternal.OpenSuggestionVUForm
        Dim callbackId As Guid = Guid.NewGuid()
        Dim formArgs = New BwFormArgs(callbackId, "OpenSuggestionVUForm", String.Empty, String.Empty)
        RunFormOperation(formArgs)
        Return callbackId.ToString()
    End Function

    ''' <summary>
    ''' Открытие формы СВЕДЕНИЯ о результатах проведённого анализа финансового состояния должника с вкладки ФУ раздела Прочее Отчёта АУ, СРО 
    '''  и Отчёт о текущей деятельности ФУ
    ''' </summary>
    ''' <returns></returns>
    Public Function OpenInfoAboutTheAnalysisOfTheFinancialStatusOfDebtor() As String Implements IManagerReportPreviewExternal.OpenInfoAboutTheAnalysisOfTheFinancialStatusOfDebtor
        Dim callbackId As Guid = Guid.NewGuid()
        Dim formArgs = New BwFormArgs(callbackId, "OpenInfoAboutTheAnalysisOfTheFinancialStatusOfDebtor", String.Empty, String.Empty)
        RunFormOperation(formArgs)
        Return callbackId.ToString()
    End Function

    Public Function OpenFormInfoAboutFADebtorPhysical() As String Implements IManagerReportPreviewExternal.OpenFormInfoAboutFADebtorPhysical
        ' Always throws; per its message, this form exists only in the newer preview for
        ' individual debtors.
        Throw New Exception("Данная форма открывается только на форме нового превью отчёта АУ для ФЛ")
    End Function

#End Region

#Region "методы открытия отчёта либо раздела"

    ''' <summary>
    ''' Открытие карточки должника
    ''' </summary>
    ''' <returns></returns>
    Public Function OpenDebtorProps() As String Implements IManagerReportPreviewExternal.OpenDebtorProps
        Dim callbackId As Guid = Guid.NewGuid()
        Dim formArgs = New BwFormArgs(callbackId, "OpenDebtorProps", String.Empty, String.Empty)
        RunFormOperation(formArgs)
        Return callbackId.ToString()
    End Function

    ''' <summary>
    ''' Открытие карточки должника на вкладке "счета"
    ''' </summary>
    Public Function OpenDebtorPropsAccountsTab() As String Implements IManagerReportPreviewExternal.OpenDebtorPropsAccountsTab
        Dim callbackId As Guid = Guid.NewGuid()
        Dim formArgs = New BwFormArgs(callbackId, "OpenDebtorPropsAccountsTab", String.Empty, String.Empty)
        RunFormOperation(formArgs)
        Return callbackId.ToString()
    End Function

    Public Function OpenDebtorPropsPhysicalTab() As String Implements IManagerReportPreviewExternal.OpenDebtorPropsPhysicalTab
        ' Always throws, for the same reason.
        Throw New Exception("Данная форма открывается только на форме нового превью отчёта АУ для ФЛ")
    End Function

    Public Sub OpenAccountingSummarySection() Implements IManagerReportPreviewExternal.OpenAccountingSummarySection
        ' Records the section name for whoever showed this form, then closes the modal preview
        ' with OK by setting DialogResult. The methods below repeat this for their own sections.
        _requestedSection = "OpenAccountingSummarySection"
        Me.DialogResult = DialogResult.OK
    End Sub

    Public Sub OpenCreditorRegistrySection() Implements IManagerReportPreviewExternal.OpenCreditorRegistrySection
        _requestedSection = "OpenCreditorRegistrySection"
        Me.DialogResult = DialogResult.OK
    End Sub

    Public Sub OpenBankruptEstateSection() Implements IManagerReportPreviewExternal.OpenBankruptEstateSection
        _requestedSection = "OpenBankruptEstateSection"
        Me.DialogResult = DialogResult.OK
    End Sub

    Public Sub OpenBankruptEstatePersonalSection() Implements IManagerReportPreviewExternal.OpenBankruptEstatePersonalSection
        _requestedSection = "OpenBankruptEstatePersonalSection"
        Me.DialogResult = DialogResult.OK
    End Sub

    Public Sub OpenCurrentClaimsSection() Implements IManagerReportPreviewExternal.OpenCurrentClaimsSection
        _requestedSection = "OpenCurrentClaimsSection"
        Me.DialogResult = DialogResult.OK
    End Sub

    Public Sub OpenCreditorMeetingSection() Implements IManagerReportPreviewExternal.OpenCreditorMeetingSection
        _requestedSection = "OpenCreditorMeetingSection"
        Me.DialogResult = DialogResult.OK
    End Sub

    Public Sub OpenDebtorDebtsSection() Implements IManagerReportPreviewExternal.OpenDebtorDebtsSection
        _requestedSection = "OpenDebtorDebtsSection"
        Me.DialogResult = DialogResult.OK
    End Sub

    Public Sub OpenActionsSection() Implements IManagerReportPreviewExternal.OpenActionsSection
        _requestedSection = "OpenActionsSection"
        Me.DialogResult = DialogResult.OK
    End Sub

    Public Sub OpenMailsSection() Implements IManagerReportPreviewExternal.OpenMailsSection
        _requestedSection = "OpenMailsSection"
        Me.DialogResult = DialogResult.OK
    End Sub

#End Region


#Region "методы работы с файлами"

    Public Function OpenFolderDialog(initialPath As String) As String Implements IGenerateReportInPDFExternal.OpenFolderDialog
        Dim path = String.Empty

        Dim dialog As New FolderBrowserDialog
        ' Starts in the configured AFMRoot folder when it exists. A cancelled dialog or an empty
        ' selection returns an empty string.
        If Directory.Exists(Settings.Instance.AFMRoot) Then
            dialog.SelectedPath = Settings.Instance.AFMRoot
        End If

        If dialog.ShowDialog() = DialogResult.OK AndAlso Not String.IsNullOrEmpty(dialog.SelectedPath) Then
            path = dialog.SelectedPath
        End If
        Return path
    End Function

    ''' <summary>
    ''' Показываем диалоговое окно выбора файла для вывода отчста 
    ''' </summary>
    ''' <returns></returns>
    Public Function OpenFolder(initialPath As String) As String Implements IGenerateReportInPDFExternal.OpenFolder
        Dim path As String

        Dim openFileDialog = New OpenFileDialog()
        openFileDialog.InitialDirectory = initialPath
        ' Cancel returns initialPath unchanged, so cancelling keeps the path the page already had.
        If openFileDialog.ShowDialog() = DialogResult.OK Then
            path = openFileDialog.FileName
        Else
            path = initialPath
        End If

        Return path
    End Function

    Public Function AskAndCreateDirectory(directoryPath As String) As Boolean Implements IGenerateReportInPDFExternal.AskAndCreateDirectory
        ' Asks before creating. The result is whether the directory exists afterwards, so a
        ' refusal returns False, and so does a failed create, which is reported and logged.
        Dim yesNo = Alert.OkCancel(Nothing, $"Папки с названием {Path.GetFileName(directoryPath)} не существует. Создать и продолжить?")
        If yesNo Then
            Try
                Directory.CreateDirectory(directoryPath)
            Catch ex As Exception
                Dim st = $"Не удалось создать путь {directoryPath}"
                Alert.ErrorMessage(Nothing, ex)
                _log.Error(st, ex)
            End Try

            Return Directory.Exists(directoryPath)
        End If

        Return False
    End Function

    Public Function ValidatePath(directoryPath As String) As Boolean Implements IGenerateReportInPDFExternal.ValidatePath
        'Если путь пустой или не указан, значит валидация не нужна
        If directoryPath = String.Empty Then
            ' VB string equality treats Nothing as equal to String.Empty, so a null path also
            ' skips the check.
            Return True
        End If
        Return IO.Directory.Exists(directoryPath)
    End Function

    Public Sub OnClickSelectDocumentRecipient() Implements IManagerReportPreviewExternal.OnClickSelectDocumentRecipient
        DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.SelectRecipientClick, Nothing)
    End Sub

    ''' <summary>
    ''' Конвертирование html в PDF
    ''' </summary>
    Public Sub ExportReportToPdf(formArgs As BwFormArgs)
        ' Runs on the worker thread. It builds the .doc, converts it to a PDF beside it, copies
        ' the PDF to the chosen or default folder and applies the trial watermark rule. It then
        ' optionally opens the folder, and finally opens and logs the PDF.
        ShowProgress(Me, "Отчет арбитражного управляющего", "Подготовка документа")
        Try
            Dim path As String = ConvertHtmlToWord(formArgs.Data)
            ' The PDF sits beside the .doc with the same base name: "%TEMP%\Отчеты\X (2).doc"
            ' gives "%TEMP%\Отчеты\X (2).pdf".
            Dim pdf As String = IO.Path.Combine(IO.Path.GetDirectoryName(path), IO.Path.GetFileNameWithoutExtension(path) & ".pdf")
            ShowProgressMessage("Создаем PDF файл " & IO.Path.GetFileNameWithoutExtension(pdf))

            ' When conversion fails, only a progress message is shown and nothing is copied or
            ' opened.
            If ComBO.TryConvertDocToPdf(path, pdf) Then
                Dim reportPath As String = String.Empty
                If Not String.IsNullOrEmpty(_pdfFolder) Then
                    reportPath = _pdfFolder
                Else
                    reportPath = IO.Path.Combine(FileStorageBO.GetProcedureFolderPath(_manprocId), "Отчеты")
                End If

                Dim reportNewPath As String = IO.Path.Combine(reportPath, IO.Path.GetFileName(pdf))
                ' Overwrites any PDF of the same name in the target folder.
                IO.File.Copy(pdf, reportNewPath, True)

                ЗащититьPDFОтчётаОтКопирования(_manprocId, reportNewPath)

                If _openFolder Then
                    Process.Start(reportPath)
                End If

                ShowProgressMessage("Открываем файл с отчетом")
                If Not String.IsNullOrEmpty(reportNewPath) Then
                    Process.Start(reportNewPath)

                    Dim fileName = New IO.FileInfo(reportNewPath).Name
                    LogsController.AddInfoToLogAboutGenerationDocument(_manprocId, _logObjectId, fileName, reportNewPath, Nothing,
                                                                       ActionType.Formation, SectionType.Document, "Document")
                End If
            Else
                ShowProgressMessage("Произошла ошибка при формированиие отчета в PDF")
            End If

        Catch ex As Exception
            ShowProgressError(Me, ex.Message, ex)
        End Try

        CloseProgress() ' это закрывает ProgressBar
    End Sub

    ''' <summary>
    ''' Защита PDF отчёта АУ от копирования
    ''' </summary>
    Private Shared Sub ЗащититьPDFОтчётаОтКопирования(manprocId As Guid, путьКОтчётуPDF As String)
        ' Looks up the manager's name for this procedure. The watermark is applied only when the
        ' host runs as a trial and that name equals one fixed value. The watermarked file then
        ' replaces the report in place, and its temp copy is deleted with any delete failure
        ' ignored.
        Dim имяПользователяВJwt = ManagerBO.GetManagerName(ManagerProcedureBO.GetByManProcId(manprocId).ManagerProcedure.FirstOrDefault().manager_id, False, Nothing, False, Nothing)
        Dim доступноТолькоТестовымЛицензиям As Boolean = IIf(имяПользователяВJwt.Equals("Тестов Тест Тестович"), True, False)
        If Launcher.Host.IsTrial AndAlso доступноТолькоТестовымЛицензиям Then
            Dim pathToTempReadonlyVersion As String = ComBO.GeneratePdfWithWatermark(путьКОтчётуPDF)
            IO.File.Copy(pathToTempReadonlyVersion, путьКОтчётуPDF, True)
            Try
                IO.File.Delete(pathToTempReadonlyVersion)
            Catch
            End Try
        End If
    End Sub

    Public Sub AlertInfo(message As String) Implements IManagerReportPreviewExternal.AlertInfo
        Alert.Info(Me, message)
    End Sub

    ''' <summary>
    ''' Cохраняем изображения из преобразовываемого html во временную папку
    ''' </summary>
    ''' <param name="html">преобразовываемый html</param>
    ''' <param name="saveFolderPath">папка, в которую сохраняются изображения</param>
    ''' <param name="size">размеры изображения</param>
    Private Sub SaveImages(html As String, saveFolderPath As String, Optional ByRef size As Size = Nothing)
        ' Only the manager signature is handled. If the HTML has a matching img tag and the
        ' manager has a stored signature, the image is loaded, its display size is fitted within
        ' 110 by 110, and the image is saved as PNG. Errors are logged and not rethrown, so the
        ' document is still produced.
        Try
            Dim listImageName As New List(Of String) From {
                "manager_sign.png"
            }

            'Размеры подписи АУ, по макету
            Dim manSignWidth As Integer = 110
            Dim manSignHeight As Integer = 110

            Dim manprocSettings = ManagerProcedureBO.GetByManProcId(_manprocId)
            Dim managerProcedure = manprocSettings.ManagerProcedure(0)
            Dim signImage As Image = Nothing

            For Each imageName In listImageName
                ' The pattern needs single quotes around the name and the text " />" at the end. A
                ' tag written in any other way does not match, and no file is saved.
                Dim pattern As String = String.Concat("<img data-src='", imageName, "'(.*?) />")

                Dim imgRegex As New Regex(pattern)
                Dim match As Match = imgRegex.Match(html)
                If match.Success Then

                    If imageName = "manager_sign.png" Then
                        Dim manSettings = ManagerBO.GetById(managerProcedure.manager_id)
                        Dim managerSettings = manSettings.Manager(0)
                        If Not managerSettings.Issign_imageNull Then
                            Dim stream = New MemoryStream(managerSettings.sign_image)
                            ' Image.FromStream needs its stream for as long as the image is used,
                            ' so the stream is not closed here.
                            signImage = Image.FromStream(stream)
                        End If
                    End If

                    If Not IsNothing(signImage) Then
                        Dim filePath = Path.Combine(saveFolderPath, imageName)

                        If Not IsNothing(size) Then
                            ' size is ByRef, so the caller receives the scaled dimensions that
                            ' ReplaceImagesWithWordShapes then uses.
                            size = GeneratorUtil.ProportionalScaleImage(signImage, manSignWidth, manSignHeight, 0.0)
                        End If

                        ' Сохраняем изображение во временную папку
                        signImage.Save(filePath, ImageFormat.Png)
                    End If
                End If
            Next
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при сохранении изображений во временную папку: {0}", ex)
        End Try
    End Sub


    ''' <summary>
    ''' Replaces CR LF pairs with spaces so the later regexes, whose "." does not match line breaks,
    ''' can find tags that spanned lines. Lone LF characters stay as they are.
    ''' </summary>
    Private Function NormalizeLineBreaks(str As String) As String
        Return str.Replace(ControlChars.NewLine, " ").Trim()
    End Function


    ''' <summary>
    ''' Replaces the signature markup with Word VML shape tags pointing into fileBasePath plus
    ''' "_files". Each manager-sign container div is replaced first, then the data-src img tag. num
    ''' gives every shape a distinct id (0, 1, ...). With removeTitle the o:title attribute is
    ''' stripped. Errors are logged and the partly rewritten text is returned.
    ''' </summary>
    Private Function ReplaceImagesWithWordShapes(html As String, fileBasePath As String, imagesFolder As String,
                      dimensions As Size, Optional removeTitle As Boolean = False) As String

        Dim fmm As String = NormalizeLineBreaks(html)

        Try
            Dim listImageName As New List(Of String) From {
                "manager_sign.png"
            }

            Dim num As Integer = 0
            For Each imageName In listImageName
                If imageName = "manager_sign.png" Then
                    Dim x As New Regex(
                         "(<div class=""manager-sign-img-container"")(.*?)(</div>)",
                         RegexOptions.IgnoreCase & RegexOptions.Multiline)
                    If x.IsMatch(fmm) Then
                        For Each signMatch As Match In x.Matches(fmm)
                            'Ищем left, что бы он не переносился
                            Dim sel As New Regex("(?<=(<div\sclass=)(.*?)(left:\s))(.*?)(?=;)", RegexOptions.IgnoreCase & RegexOptions.Multiline)


                            Dim img As String = GeneratorUtil.CreateShapeTagById(
                                imageName,
                                 dimensions.Width,
                                 dimensions.Height,
                                 CStr(num),
                                 fileBasePath & "_files"
                                 )
                            num += 1

                            If removeTitle Then
                                Dim imgHeader As String = "o:title=""(.*?)"""
                                Dim rgxImgHeader As New Regex(imgHeader)
                                img = rgxImgHeader.Replace(img, String.Empty)
                            End If

                            ' String.Replace swaps every identical copy of this div text, not just
                            ' this match.
                            fmm = fmm.Replace(signMatch.Value, img)
                        Next
                    End If
                    Dim pattern As String = "<img data-src='" + imageName + "'(.*?) />"

                    Dim imgRegex = New Regex(pattern)
                    ' The presence test runs on the original html while the replacement runs on
                    ' fmm. An img tag that sat inside a container div already replaced above is
                    ' therefore no longer there to replace.
                    Dim match As Match = imgRegex.Match(html)
                    If match.Success Then
                        ' The leading line break puts this shape on its own line, unlike the
                        ' container shapes above.
                        Dim img As String = "<br/>" + GeneratorUtil.CreateShapeTagById(
                            imageName,
                             dimensions.Width,
                             dimensions.Height,
                             CStr(num),
                             fileBasePath & "_files"
                             )
                        num += 1
                        If removeTitle Then
                            Dim imgHeader As String = "o:title=""(.*?)"""
                            Dim rgxImgHeader As New Regex(imgHeader)
                            img = rgxImgHeader.Replace(img, String.Empty)
                        End If

                        ' Regex.Replace replaces every matching img tag with this same shape tag
                        ' and id.
                        fmm = Regex.Replace(fmm, pattern, img)
                    End If
                End If
            Next
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при замене html-тэгов на word-тэги: {0}", ex)
        End Try

        Return fmm
    End Function

#End Region

#Region "методы открытия инструкций"

    Public Sub OpenInstruction(instructionName As String) Implements IManagerReportPreviewExternal.OpenInstruction
    End Sub

    ''' <summary>
    ''' Only a close started by the user asks the page to run its saveSectionsSettingsInDB script.
    ''' </summary>
    Private Sub ManagerReportPreviewForm2_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            wbManagerReportPreview.InvokeScript("window.formExternal.saveSectionsSettingsInDB();")
        End If
    End Sub


#End Region

End Class
End Namespace
