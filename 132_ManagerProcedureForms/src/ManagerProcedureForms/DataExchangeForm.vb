' Hosts the data-exchange settings page in an embedded browser and answers the page's script
' calls. The page uses these calls to read and save per-procedure exchange flags, user exchange
' options, scheduler options and offer acceptance, and to start a data transfer. Most calls take
' or return JSON strings built with JavaScriptSerializer or Newtonsoft and go through the BO
' classes for the current manager and user in WorkspaceState. The full procedure list and the
' procedure count share one filter chain: the manager's rows, then ProPlus project-group
' permissions, then dropping procedures whose license state is read-only. Results that cannot be
' returned at once reach the page later through window.externalObj script functions. These include
' the folder picker's result and the start and finish events of the shared background exchange.
Imports System.ComponentModel
Imports System.Web.Script.Serialization
Imports GARTARO.Domain
Imports Interop.Datamart
Imports DMStatisticSections = Interop.Datamart.DMStatisticSections
Imports Interop.Instruction
Imports OBVEVO.Analytics
Imports OBVEVO.Analytics.GoogleCalendarAPI
Imports OBVEVO.Common.CS.UI.Dialogs
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.DataExchange
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms.Browsers
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Model

Namespace ManagerProcedureForms
    <System.Runtime.InteropServices.ComVisible(True)>
    Partial Public Class DataExchangeForm
        Inherits OBVEVO.WebForms.WebBrowserFormBase
        Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange.IExternalDataExchange

#Region "Private fields, consts"

        ''' <summary>
        ''' These labels go verbatim as the category and action of the analytics event that
        ''' AttachToGoogleCalendar sends after a successful login.
        ''' </summary>
        Private Const CategoryGoogleCalendar As String = "Google Календарь"
        Private Const ActionAttachToGoogleCalendar As String = "Привязать к Google Календарю"
        Private Const ActionDetachFromGoogleCalendar As String = "Отвязать от Google Календаря"
        Private ReadOnly log As log4net.ILog
        ''' <summary>
        ''' Set from the constructor argument, but the settings and option methods below key on
        ''' WorkspaceState.CurrentUser.Id, and SaveDataExchangeUserOptions declares a local with the
        ''' same name that hides this field.
        ''' </summary>
        Private ReadOnly userId As Guid
        ''' <summary>
        ''' Loaded from the database in the constructor. SaveDataExchangeUserOptions replaces it,
        ''' serializing the old value first as the "before" snapshot for statistics.
        ''' GetDataExchangeUserOptions and StartTransferData ignore it and reread the database.
        ''' </summary>
        Private exchangeSettings As UserDataExchangeSettings
        ''' <summary>
        ''' Must be constructed before GetSettingsFromDB runs, because that method asks this client
        ''' whether the user is authorized and clears the calendar flag otherwise.
        ''' </summary>
        Private client As GoogleCalendarClient
        ''' <summary>
        ''' Raised by GetManagerAcceptOffertsData when the stored access acceptance is False.
        ''' Cleared by SaveManagerAcceptOffertsData after it sends the acceptance statistic, so that
        ''' statistic goes out at most once per unaccepted-to-accepted change seen by this form.
        ''' </summary>
        Private IsNeedStatistic As Boolean = False

        Private _progress As OBVEVO.Common.CS.Progress
        Private _worker As BackgroundWorker
        ''' <summary>
        ''' Holds the worker of the folder dialog in flight, from StartOpenFolderDialog until
        ''' bw_WorkCompletedBWParamsForm detaches its handlers and sets it to Nothing.
        ''' </summary>
        Dim _bw_formParams As BackgroundWorker

        ''' <summary>
        ''' CType throws InvalidCastException if the controller singleton is not a MainController,
        ''' unlike SendToDatamart and OpenBackgroundTasksForm, which use TryCast and skip the call.
        ''' </summary>
        Private ReadOnly Property CurrentAmaState As WorkspaceState
            Get
                Return CType(AMABaseController.Instance, MainController).AMAState
            End Get
        End Property

#End Region

#Region "Constructor"
        ''' <summary>
        ''' Wires the form to the shared BackgroundDataExchange singleton and loads the user's
        ''' exchange settings; the page itself is navigated only when Load fires.
        ''' </summary>
        Public Sub New(ByVal ownerId As Guid)
            MyBase.New()
            log = log4net.LogManager.GetLogger(GetType(DataExchangeForm))
            InitializeComponent()
            ' Layout is declared at 120 DPI, so WinForms scales by the ratio of the screen DPI to
            ' 120; at 96 DPI controls shrink by 96/120 = 0.8, at 144 DPI they grow by 1.2.
            Me.AutoScaleDimensions = New SizeF(120.0F, 120.0F)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
            userId = ownerId
            client = New GoogleCalendarClient(WorkspaceState.CurrentUser.Id)
            ' Runs after client is assigned on the line above; reversing the two would call
            ' IsAuthorized on Nothing inside GetSettingsFromDB.
            exchangeSettings = GetSettingsFromDB()

            AddHandler Load, AddressOf LoadDataExchangePage
            ' The singleton's events keep a reference to this form through these delegates until
            ' OnClose removes them, so a closed form would otherwise still receive start and
            ' finish notifications.
            AddHandler BackgroundDataExchange.Instance.DataExchangeStarted, AddressOf StartDataTranserHandler
            AddHandler BackgroundDataExchange.Instance.DataExchangeFinished, AddressOf EndDataTransferHandler
            AddHandler FormClosing, AddressOf OnClose
        End Sub

        ''' <summary>
        ''' Tells the page through its changeState script function that a transfer is running; the
        ''' value is the string "true", not a boolean, matching IsDataTransferWorking.
        ''' </summary>
        Private Sub StartDataTranserHandler()
            WebBrowser.InvokeScript("window.externalObj.changeState", "dataTransferProcessing", "true")
        End Sub

        Private Sub EndDataTransferHandler()
            WebBrowser.InvokeScript("window.externalObj.changeState", "dataTransferProcessing", "false")
        End Sub

        ''' <summary>
        ''' Detaches from the singleton's events on FormClosing so later transfers do not invoke
        ''' script on this form's browser after it closes; it also removes itself so the handler
        ''' runs once.
        ''' </summary>
        Private Sub OnClose(sender As Object, e As System.EventArgs)
            RemoveHandler BackgroundDataExchange.Instance.DataExchangeStarted, AddressOf StartDataTranserHandler
            RemoveHandler BackgroundDataExchange.Instance.DataExchangeFinished, AddressOf EndDataTransferHandler
            RemoveHandler FormClosing, AddressOf OnClose
        End Sub

        ''' <summary>
        ''' The page receives the text "true" or "false" rather than a boolean, read from the
        ''' singleton's current processing flag at call time.
        ''' </summary>
        Public Function IsDataTransferWorking() As String Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange.IExternalDataExchange.IsDataTransferWorking
            Return IIf(BackgroundDataExchange.Instance.IsDataExchangeProcessing, "true", "false")
        End Function

        ''' <summary>
        ''' Each time the form loads, the browser is pointed at the local exchange page, the input
        ''' context menu is set up again and a screen view named after the window title is reported.
        ''' </summary>
        Public Sub LoadDataExchangePage(sender As Object, e As System.EventArgs)
            WebBrowser.Navigate(PathHelper.DataExchangeHtmlPath)
            SetContextMenuItemForInputElement()
            SendScreenToGoogleAnalitycs(Text)
        End Sub

        ''' <summary>
        ''' Key under which the base form identifies this form.
        ''' </summary>
        Public Overrides Function GetFormName() As String
            Return "dataExchange"
        End Function

        Public Overrides Sub CloseForm()
            Close()
        End Sub

#End Region

#Region "Инструкции"
        ''' <summary>
        ''' Reports success only when OpenWebSite returned without throwing. Failures, including the
        ''' fallback browser launch, come back as {"Success":false,"Message":...} instead of an
        ''' exception crossing into script.
        ''' </summary>
        Public Function OpenSite(ByVal _site As String) As String Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange.IExternalDataExchange.OpenSite
            Dim javaScriptSerializer As New JavaScriptSerializer()
            Dim ErrMessage As String = String.Empty
            Try
                OpenWebSite(_site)
            Catch ex As Exception
                ErrMessage = ex.Message
            End Try
            If String.IsNullOrEmpty(ErrMessage) Then
                Return javaScriptSerializer.Serialize(New With {.Success = True})
            Else
                Return javaScriptSerializer.Serialize(New With {.Success = False, .Message = ErrMessage})
            End If
        End Function

        ''' <summary>
        ''' The argument is an article id, not a URL. For example, "42" is resolved through
        ''' InstructionUrlHelper.GetUrl(42) and opened, "abc" is only logged, and any other failure
        ''' is logged and swallowed.
        ''' </summary>
        Public Sub OpenSupportLink(ByVal supportUrl As String) Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange.IExternalDataExchange.OpenSupportLink
            Try
                Dim InstructionId As Integer = 0
                If Integer.TryParse(supportUrl, InstructionId) Then
                    Dim url As String = InstructionUrlHelper.GetUrl(InstructionId)
                    OpenSite(url)
                Else
                    log.ErrorFormat("Неправильно указан идентификатор статьи, пытаются открыть: {0}", supportUrl)
                End If
            Catch ex As Exception
                log.ErrorFormat("Ошибка при переходе на статью из базы знаний: {0}", ex)
            End Try
        End Sub

#End Region

#Region "Support"

        ''' <summary>
        ''' Reloads the license first so a support purchase made while the form is open is seen.
        ''' Dates are compared without time, so support ending today still counts as active.
        ''' </summary>
        Public Function GetSupportIsActive() As Boolean Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange.IExternalDataExchange.GetSupportIsActive
            WorkspaceState.InitializeLicense()
            Return WorkspaceState.MaxSupportDate.Date >= DateTime.Now.Date
        End Function

        Public Function GetIsTrial() As Boolean Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange.IExternalDataExchange.GetIsTrial
            Return Launcher.Host.IsTrial
        End Function

        ''' <summary>
        ''' After the purchase page is opened, the license is reloaded and the page navigated again,
        ''' so the page's state queries run anew against the refreshed license.
        ''' </summary>
        Public Sub ShowActivateSupportForm() Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange.IExternalDataExchange.ShowActivateSupportForm
            LicenseManager3.OpenDordadorBuyPage()
            WorkspaceState.InitializeLicense()
            WebBrowser.Navigate(PathHelper.DataExchangeHtmlPath)
            SetContextMenuItemForInputElement()
        End Sub

        Public Sub MailToSupport() Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange.IExternalDataExchange.MailToSupport
            ' Opens a new message addressed to the support address from Settings in whatever
            ' program the shell associates with mailto links.
            System.Diagnostics.Process.Start(("mailto:" & OBVEVO.Common.Settings.Instance.SupportEmail))
        End Sub

        Public Sub CloseDataExchangeForm() Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange.IExternalDataExchange.CloseDataExchangeForm
            Close()
        End Sub

#End Region

#Region "Procedure list for datamart/register/report/mimelio"

        ''' <summary>
        ''' Returns every available procedure, already filtered by ProPlus permissions and read-only
        ''' license state, as an array of the nested objects built by ProcedureItem2.ToTupleObject.
        ''' </summary>
        Public Function GetProceduresList() As String Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange.IExternalDataExchange.GetProceduresList
            Dim proceduresList As List(Of ProcedureItem2) = GetAvailabelProcedureListUI()

            Dim serializer As New JavaScriptSerializer()
            ' Raises the serializer's output cap; Serialize throws InvalidOperationException when
            ' the JSON is longer than MaxJsonLength, so a long procedure list needs more than the
            ' default.
            serializer.MaxJsonLength = 8388608
            Return serializer.Serialize(proceduresList.Select(Function(p) p.ToTupleObject()).ToArray())
        End Function

        Public Function GetProceduresByPage(ByVal args As String) As String Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange.IExternalDataExchange.GetProceduresByPage
            ' The page sends a zero-based page number as text; Integer.Parse throws on anything
            ' non-numeric, and the exception goes back to the calling script.
            Dim pageNumber As Integer = Integer.Parse(args)

            Dim proceduresList As List(Of ProcedureItem2) = GetAvailabelProcedureList(pageNumber)

            Dim serializer As New JavaScriptSerializer()
            serializer.MaxJsonLength = 8388608
            Return serializer.Serialize(proceduresList.Select(Function(p) p.ToTupleObject()).ToArray())
        End Function

        ''' <summary>
        ''' Counts the manager's procedures marked for datamart export that pass the same ProPlus
        ''' permission filter and read-only license check as GetAvailabelProcedureListUI.
        ''' </summary>
        Public Function GetDatamartProceduresCount() As Integer Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange.IExternalDataExchange.GetDatamartProceduresCount
            Dim AvailableIDs As List(Of Guid)
            Dim availableProceduresIds As List(Of Guid)
            Dim proceduresForExportToDatamart = DataExchangeBO.GetDatamartProceduresGuids(WorkspaceState.CurrentManagerId, Nothing)

            AvailableIDs = New List(Of Guid)()
            availableProceduresIds = New List(Of Guid)()
            ' Only the ProPlus edition restricts by project groups: 3 is the functionality code
            ' passed to the permission controller, and the procedures of the groups it returns
            ' form the allow-list.
            If OBVEVO.Common.Common.g_IsProPlus Then
                Dim ProPlusFunctional = 3 'функционал в проф+
                Dim UserPermissionController = New GARTARO.Data.CS.UserPermission.UserPermissionController(OBVEVO.Data.DB.g_Connection)
                Dim availableProjectGroups As List(Of GARTARO.Domain.ProjectGroup) = UserPermissionController.GetAvailableProjectGroup(WorkspaceState.CurrentUser, ProPlusFunctional)
                AvailableIDs = UserPermissionController.GetAvailableProceduresIdByProjectGroupList(availableProjectGroups)
            End If

            If proceduresForExportToDatamart.Count > 0 Then
                ' Outside ProPlus the predicate is always True, so every exported procedure
                ' passes; inside ProPlus a procedure missing from AvailableIDs is dropped, and an
                ' empty allow-list drops all of them.
                availableProceduresIds.AddRange(proceduresForExportToDatamart.Where(Function(f)
                                                                                        If OBVEVO.Common.Common.g_IsProPlus Then
                                                                                            Return AvailableIDs.Contains(f)
                                                                                        Else
                                                                                            Return True
                                                                                        End If
                                                                                    End Function))
            End If

            ' Each remaining id costs one license-state lookup; only ReadOnlyState is excluded, so
            ' any other state is counted.
            availableProceduresIds = availableProceduresIds.Where(Function(f) LicenseManager3.GetProcedureState(f) <> ValidationState.ReadOnlyState).ToList()

            Return availableProceduresIds.Count
        End Function

        ''' <summary>
        ''' Creating and Saving list of selected procedures
        ''' </summary>
        Public Sub SaveAllDataExchangeProcedures(ByVal proceduresJson As String) Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange.IExternalDataExchange.SaveAllDataExchangeProcedures
            Dim serializer As New JavaScriptSerializer()
            ' A JSON array deserializes to Object(), whose elements are Dictionary(Of String,
            ' Object); each element's shape is the one FillDataExchangeRowByJson reads.
            Dim selectList As Object() = serializer.DeserializeObject(proceduresJson)
            Dim dataExchangeTable As OBVEVO.Data.DataExchangeDS = OBVEVO.Data.BO.DataExchangeBO.GetProcedureListByManagerId(WorkspaceState.CurrentManagerId, Nothing)

            For Each procData As Dictionary(Of String, Object) In selectList
                Dim manProcId = New Guid(procData("ManProcId").ToString())
                ' Edits happen on rows of the single table loaded for the manager, so the one
                ' UpdateManagerProcedure call after the loop writes all the changes together.
                Dim dataExchangeRow As OBVEVO.Data.DataExchangeDS.DataExchangeRow = dataExchangeTable.DataExchange.FirstOrDefault(Function(p) p.manproc_id = manProcId)
                FillDataExchangeRowByJson(dataExchangeRow, procData)
            Next

            OBVEVO.Data.BO.DataExchangeBO.UpdateManagerProcedure(dataExchangeTable)
        End Sub

        ''' <summary>
        ''' Saving procedure in DataExchanges
        ''' </summary>
        Public Sub SaveDataExchangeProcedure(ByVal procedureJson As String) Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange.IExternalDataExchange.SaveDataExchangeProcedure
            ' Null or empty input, a missing ManProcId key, or a ManProcId with no stored row all
            ' end without saving and without an error.
            If Not String.IsNullOrEmpty(procedureJson) Then
                Dim json As New JavaScriptSerializer()
                Dim outData As Dictionary(Of String, Object) = json.Deserialize(Of Dictionary(Of String, Object))(procedureJson)
                If outData.ContainsKey("ManProcId") Then
                    ' Only the first row returned for the id is updated.
                    Dim dataExchange As OBVEVO.Data.DataExchangeDS = OBVEVO.Data.BO.DataExchangeBO.GetByManprocId(New Guid((outData("ManProcId")).ToString()))
                    If dataExchange.DataExchange.Count > 0 Then
                        Dim dataExchangeRow As OBVEVO.Data.DataExchangeDS.DataExchangeRow = dataExchange.DataExchange(0)
                        FillDataExchangeRowByJson(dataExchangeRow, outData)
                        OBVEVO.Data.BO.DataExchangeBO.UpdateManagerProcedure(dataExchange)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Expects JSON shaped as
        ''' {"DatamartDataExchange":{"Registry":..,"Report":..,"KM":..,"RTT":..},"GalteNorDataExchange":..,"OutcomeSourceType":..,"SendKmForBidding":..}.
        ''' A missing key throws KeyNotFoundException, and text that cannot be converted throws
        ''' InvalidCastException.
        ''' </summary>
        Private Sub FillDataExchangeRowByJson(ByVal dataExchangeRow As OBVEVO.Data.DataExchangeDS.DataExchangeRow, ByVal values As Dictionary(Of String, Object))
            ' The nested value is indexed by late binding, and the string "True" or "False" is
            ' converted implicitly to the Boolean column; the other three datamart flags follow
            ' the same pattern.
            dataExchangeRow.is_use_data_mart = values("DatamartDataExchange")("Registry").ToString
            dataExchangeRow.is_use_data_mart_report = values("DatamartDataExchange")("Report").ToString
            dataExchangeRow.is_use_data_mart_km = values("DatamartDataExchange")("KM").ToString
            dataExchangeRow.is_use_data_mart_rtt = values("DatamartDataExchange")("RTT").ToString
            dataExchangeRow.is_use_access_available = CBool(values("GalteNorDataExchange").ToString)
            ' OutcomeSourceType is kept as an integer; CreateDataTransferProcedure later treats
            ' the value 1 as "debtor pays" and every other value as not.
            dataExchangeRow.outcome_source_type = CInt(values("OutcomeSourceType").ToString)
            dataExchangeRow.send_km_for_bidding = CBool(CBool(values("SendKmForBidding")).ToString())
        End Sub

#End Region


#Region "Data exchange options"

        ''' <summary>
        ''' Store settings into DB and update SettingsProviders
        ''' </summary>
        Public Sub SaveDataExchangeUserOptions(ByVal optionsJson As String) Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange.IExternalDataExchange.SaveDataExchangeUserOptions
            ' The old settings are serialized before being replaced so
            ' TrackChangingOptionsBackgroundDataExchange can compare before and after. The court
            ' documents and court dates flags are forced on whatever the page sent.
            Dim userId As Guid = WorkspaceState.CurrentUser.Id
            Dim TempSettings = OBVEVO.Model.DataExchange.DataExchangeSettingsSerializer.SerializeSettings(exchangeSettings)
            exchangeSettings = OBVEVO.Model.DataExchange.DataExchangeSettingsSerializer.DeserializeSettings(optionsJson)
            exchangeSettings.SaveCourtDocs = True
            exchangeSettings.GetCourtDates = True
            Dim sett As String = OBVEVO.Model.DataExchange.DataExchangeSettingsSerializer.SerializeSettings(exchangeSettings)

            ' The database copy must be written before LoadUserSettings below, since the singleton
            ' reloads its settings from the stored user row.
            UserBO.UpdateUserDataExchangeOptions(userId, sett)

            'Обновляем в SettingsProviders хранимые в БД текущего пользователя настройки 
            BackgroundDataExchange.Instance.LoadUserSettings()

            TrackChangingOptionsBackgroundDataExchange(TempSettings)
        End Sub

        ''' <summary>
        ''' Sends a datamart statistic only when a background option changes from off to on. For
        ''' example, false before and true after sends one event, while true to true or true to
        ''' false sends nothing. Missing background settings on either side skip both checks.
        ''' </summary>
        Private Sub TrackChangingOptionsBackgroundDataExchange(tempSetting As String)
            Dim tempSettings = OBVEVO.Model.DataExchange.DataExchangeSettingsSerializer.DeserializeSettings(tempSetting)
            If tempSettings?.BackgroundTasksSettings Is Nothing Then
                Return
            End If
            If exchangeSettings?.BackgroundTasksSettings Is Nothing Then
                Return
            End If

            If Not tempSettings.BackgroundTasksSettings.SaveReportInWordForDaysBefore AndAlso exchangeSettings.BackgroundTasksSettings.SaveReportInWordForDaysBefore Then
                SendToDatamart(DMStatisticSections.BackgroundSavingOfReportsToWord)
            End If
            If Not tempSettings.BackgroundTasksSettings.AutomaticSendingReportsToCreditorsByEmailForDaysBefore AndAlso exchangeSettings.BackgroundTasksSettings.AutomaticSendingReportsToCreditorsByEmailForDaysBefore Then
                SendToDatamart(DMStatisticSections.BackgroundSendingOfTheReportToCreditors)
            End If
        End Sub

        ''' <summary>
        ''' Gets user's DataExchangeSettings
        ''' </summary>
        Public Function GetDataExchangeUserOptions() As String Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange.IExternalDataExchange.GetDataExchangeUserOptions
            ' Reads the database again rather than the cached exchangeSettings, so the page sees
            ' what was last saved. The result is an empty string when the user row is missing.
            Dim exchange = GetSettingsFromDB()

            If exchange IsNot Nothing Then
                Dim json As New JavaScriptSerializer()
                Return json.Serialize(exchange)
            Else
                Return String.Empty
            End If
        End Function

        Public Function IsLite() As Boolean Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange.IExternalDataExchange.IsLite
            Return OBVEVO.Common.Common.g_IsLite
        End Function

        ''' <summary>
        ''' Возвращает все настройки пользователя.
        ''' </summary>
        Private Function GetSettingsFromDB() As UserDataExchangeSettings
            ' Returns Nothing when the user row is missing. Otherwise it deserializes the stored
            ' JSON and applies the same overrides every caller relies on: court dates and court
            ' documents on, and calendar sending off unless the calendar client is authorized.
            Dim dt = UserBO.GetById(WorkspaceState.CurrentUser.Id)
            Dim userSett As UserDataExchangeSettings = Nothing
            If dt.User.Count > 0 Then
                Dim usRow = dt.User(0)
                Dim settingsJson As String = ""

                ' A null settings column is handed to the deserializer as an empty string instead
                ' of the stored JSON.
                If Not dt.User(0).Isdata_exchange_settingsNull Then
                    settingsJson = dt.User(0).data_exchange_settings
                End If

                userSett = OBVEVO.Model.DataExchange.DataExchangeSettingsSerializer.DeserializeSettings(settingsJson)

                If Not client.IsAuthorized() Then userSett.SendCourtDatesToGoogleCalendar = False
                userSett.GetCourtDates = True
                userSett.SaveCourtDocs = True
                Return userSett
            End If
            Return userSett
        End Function

        ''' <summary>
        ''' Возвращаем список логов обновления
        ''' </summary>
        Public Function GetDataExchangeLogs() As String Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange.IExternalDataExchange.GetDataExchangeLogs
            ' Builds one display item per stored exchange log row, turning null columns into empty
            ' text and relative file names into absolute paths under the current transfer-log
            ' folder.
            Dim dataLogs As New List(Of DataExchangeLogItem)
            Dim logsDataset As DataExchangeLogDS = DataExchangeLogBO.GetAll()
            Dim pathTransferLog = FileStorageBO.GetDataTransferLogsPath()

            For Each row As DataExchangeLogDS.DataExchangeLogRow In logsDataset.DataExchangeLog
                Dim itemLog As New DataExchangeLogItem
                Dim username As String = String.Empty
                Dim filepath As String = String.Empty
                Dim description As String = String.Empty
                Dim startedDate As DateTime = DateTime.MinValue
                Dim finishDateDate As DateTime = DateTime.MinValue
                'A.Лог не содержит абсолютных путей -  это сильно снижает юзабилити, тормозит процесс траблшутинга, мешает аналитике на этапе разбора обращений:
                '   + В логе должны быть только абсолютные пути (чтоб было легко посмотреть файлик по ссылке нажав ctrl+click)
                '   + При изменении папки для хранения, должны быть и новые пути хранения лога
                '   => необходимо для каждого лога рассчитывать абсолютный путь, а не просто выводить имя файла
                If Not row.IsfilepathNull() Then
                    filepath = row.filepath
                    ' Rooted paths are kept as stored; a bare name such as "log.txt" becomes the
                    ' transfer-log folder joined with "log.txt", so moving that folder changes
                    ' every computed path.
                    If Not String.IsNullOrEmpty(filepath) AndAlso Not System.IO.Path.IsPathRooted(filepath) Then
                        filepath = System.IO.Path.Combine(pathTransferLog, filepath)
                    End If
                End If

                If Not row.IsdescriptionNull() Then
                    description = row.description
                End If

                If Not row.Is_usernameNull Then username = row._username

                If Not row.Isstart_dateNull Then
                    startedDate = row.start_date
                End If
                If Not row.Isfinish_dateNull Then
                    finishDateDate = row.finish_date
                End If

                itemLog.Description = description
                itemLog.Filepath = filepath
                itemLog.IsStartedByTimer = row.is_started_by_timer
                ' The escaped slashes keep "/" literal instead of the culture's date separator,
                ' giving text like "2021/03/05 14:07:09" whose string order matches time order.
                itemLog.StartDate = IIf(row.Isstart_dateNull, "", startedDate.ToString("yyyy\/MM\/dd HH:mm:ss"))
                itemLog.FinishDate = IIf(row.Isfinish_dateNull, "", finishDateDate.ToString("yyyy\/MM\/dd HH:mm:ss"))
                itemLog.Username = username
                dataLogs.Add(itemLog)
            Next

            ' The sort is on the formatted strings, which order chronologically because of the
            ' fixed-width year-first format; rows with no start date have "" and therefore end up
            ' last.
            dataLogs = dataLogs.OrderByDescending(Function(x) x.StartDate).ToList()
            Dim javaScriptSerializer As New JavaScriptSerializer()
            Return javaScriptSerializer.Serialize(dataLogs)
        End Function

        Public Sub OpenFile(ByVal _filePath As String) Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange.IExternalDataExchange.OpenFile
            ' Only existing files ending in exactly ".txt" are opened with their associated
            ' program; the extension check is case-sensitive, so ".TXT" shows the "not a log file"
            ' warning.
            If IO.File.Exists(_filePath) Then
                If IO.Path.GetExtension(_filePath) = ".txt" Then
                    System.Diagnostics.Process.Start(_filePath)
                Else
                    OBVEVO.Common.Alert.Warning(Nothing, "Искомый файл не является файлом журнала обновления")
                End If
            Else
                OBVEVO.Common.Alert.Warning(Nothing, "Файл журнала обновления не найден")
            End If
        End Sub

#End Region

#Region "GoogleCalendar"

        ''' <summary>
        ''' Проверяем подключение к GoogleAccount.
        ''' </summary>
        Public Function CheckGoogleCalendarAttach() As Boolean Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange.IExternalDataExchange.CheckGoogleCalendarAttach
            ' Asks the calendar client at call time, so the answer follows logins made through
            ' AttachToGoogleCalendar without reloading the form.
            Return client.IsAuthorized()
        End Function

        Public Sub AttachToGoogleCalendar() Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange.IExternalDataExchange.AttachToGoogleCalendar
            ' Analytics and datamart events are sent only after a successful login; errors while
            ' sending them are logged and swallowed, so they never undo or block the attachment.
            If client.Login() Then
                Try
                    'Track GA
                    Dim ga As New GoogleAnalytics
                    Dim actionType As String = "Click"
                    ga.SendAction(CategoryGoogleCalendar, actionType, ActionAttachToGoogleCalendar)

                    SendToDatamart(DMStatisticSections.GoogleCalendarAttach)

                Catch ex As Exception
                    log.ErrorFormat("Ошибка при синхронизации GA: {0}", ex)
                End Try
            End If
        End Sub

#End Region

#Region "Background Tasks"

        Public Sub OpenBackgroundTasksForm() Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange.IExternalDataExchange.OpenBackgroundTasksForm
            ' Does nothing when the controller singleton is not a MainController.
            Dim mainForm = TryCast(AMABaseController.Instance, MainController)

            If (mainForm IsNot Nothing) Then
                mainForm.ShowBackgroundTasks(Nothing)
            End If
        End Sub

        Public Sub OpenBackgroundDataInstruction() Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange.IExternalDataExchange.OpenBackgroundDataInstruction
            Dim url As String = InstructionUrlHelper.GetUrl(InstructionUrlIds.BackgroundDataTransfer)
            Me.OpenSite(url)
        End Sub

#End Region

#Region "AcceptOfferts"

        ''' <summary>
        ''' Reads the manager's first acceptance row. Null columns and a missing row both leave the
        ''' corresponding flag at its default of False. The call also sets IsNeedStatistic, which
        ''' SaveManagerAcceptOffertsData depends on.
        ''' </summary>
        Public Function GetManagerAcceptOffertsData() As String Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange.IExternalDataExchange.GetManagerAcceptOffertsData
            Dim managerDataExchangeRows As DataExchangeDS = ManagerDataExchangeBO.GetByManagerId(WorkspaceState.CurrentManagerId, Nothing, Nothing)

            If (managerDataExchangeRows.ManagerDataExchange.Count > 0) Then
                Dim managerDataExchangeRow As DataExchangeDS.ManagerDataExchangeRow = managerDataExchangeRows.ManagerDataExchange(0)

                Dim Result As New AcceptOffersStatus()
                If (Not managerDataExchangeRow.Isis_accept_data_martNull()) Then Result.IsAcceptDatamart = managerDataExchangeRow.is_accept_data_mart
                If (Not managerDataExchangeRow.Isis_accept_accessNull()) Then
                    Result.IsAcceptAccess = managerDataExchangeRow.is_accept_access
                    ' Remembering "not yet accepted" here is what lets a later save tell a fresh
                    ' acceptance from a repeated one.
                    IsNeedStatistic = Not managerDataExchangeRow.is_accept_access
                End If
                Return Newtonsoft.Json.JsonConvert.SerializeObject(Result)
            Else
                Return Newtonsoft.Json.JsonConvert.SerializeObject(New AcceptOffersStatus())
            End If
        End Function

        Public Sub SaveManagerAcceptOffertsData(data As String) Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange.IExternalDataExchange.SaveManagerAcceptOffertsData
            Dim json As New JavaScriptSerializer()
            Try
                Dim dataPart As AcceptOffersStatus = json.Deserialize(Of AcceptOffersStatus)(data)

                ' The new row is never added to its table; it only carries the two flags and the
                ' manager id to UpdateAcceptStatusByManagerId.
                Dim managerDataExchangeRow As DataExchangeDS.ManagerDataExchangeRow = (New DataExchangeDS()).ManagerDataExchange.NewManagerDataExchangeRow()
                managerDataExchangeRow.is_accept_data_mart = dataPart.IsAcceptDatamart
                managerDataExchangeRow.is_accept_access = dataPart.IsAcceptAccess
                managerDataExchangeRow.manager_id = WorkspaceState.CurrentManagerId

                ManagerDataExchangeBO.UpdateAcceptStatusByManagerId(managerDataExchangeRow, Nothing, Nothing)

                ' The statistic fires only if access is accepted now and
                ' GetManagerAcceptOffertsData earlier saw it unaccepted. Without that earlier
                ' read, IsNeedStatistic stays False and nothing is sent.
                If (managerDataExchangeRow.is_accept_access AndAlso IsNeedStatistic) Then
                    SendToDatamart(DMStatisticSections.DataTransferAcceptGaltenorOffert)
                    IsNeedStatistic = False
                End If

            Catch ex As Exception
                OBVEVO.Common.Alert.Warning(Me, "Произошла ошибка при сохранении данных о согласии с офертами, попробуйте перезапустить форму настроек обновления данных")
            End Try
        End Sub

        ''' <summary>
        ''' Shows the progress text with an ellipsis appended, for example "Saving" appears as
        ''' "Saving..."; a progress report without a user state shows nothing.
        ''' </summary>
        Private Sub worker_ProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)
            If e.UserState IsNot Nothing Then
                OBVEVO.Common.CS.Progress.ShowMessage(String.Format("{0}...", e.UserState.ToString))
            End If
        End Sub


        Private Sub SuccessRegistryGalteNor()
            ' Reports a fixed status text at 0 percent through _worker.
            _worker.ReportProgress(0, "Зарегистрирована учётная запись в системе Bankro.TECH")
        End Sub
        Private Sub ConfirmEmailGalteNor()
            _worker.ReportProgress(0, "Подтверждение регистрации учётной записи в системе Bankro.TECH")
        End Sub

#End Region

#Region "Registration in GaltenorAPI"

        ''' <summary>
        ''' Looks up the manager of the procedure currently open in the workspace state; indexing
        ''' (0) assumes the procedure and manager rows exist.
        ''' </summary>
        Public Function GetManagerInfoForGalteNorRegister() As String Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange.IExternalDataExchange.GetManagerInfoForGalteNorRegister
            Dim manProcRow = ManagerProcedureBO.GetByManProcId(CurrentAmaState.ManProcId).ManagerProcedure(0)
            Dim managerRow As ManagerDS.ManagerRow = ManagerBO.GetById(manProcRow.manager_id).Manager(0)

            Dim firstName As String = String.Empty
            Dim Lastname As String = String.Empty
            Dim email As String = String.Empty
            Dim celPhone As String = String.Empty

            If Not managerRow.IsfirstnameNull Then firstName = managerRow.firstname
            If Not managerRow.IslastnameNull Then Lastname = managerRow.lastname
            If Not managerRow.IsemailNull Then email = managerRow.email
            If Not managerRow.IscelphoneNull Then celPhone = managerRow.celphone

            Dim javaScriptSerializer As New JavaScriptSerializer()
            ' The anonymous type takes its member names from the variables, so the JSON keys are
            ' exactly firstName, Lastname, email and celPhone, with null columns sent as empty
            ' strings.
            Return javaScriptSerializer.Serialize(New With {firstName, Lastname, email, celPhone})
        End Function

#End Region

#Region "Transfer data"

        Public Sub StartTransferData() Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange.IExternalDataExchange.StartTransferData
            ' Transfers need the server database, so the local-database mode stops here with a
            ' warning before anything is closed or built.
            If OBVEVO.Common.Settings.Instance.IsLocalDB Then
                OBVEVO.Common.Alert.Warning(Me, "Обновление данных и фоновое обновление данных недоступно в автономном режиме. Для обновления данных перейдите в основной режим.")
                Exit Sub
            End If

            'Закрываем форму настроек обмена данными, чтобы т.к. она не должна перекрывать форму обмена данными
            Me.Close()

            ' The transfer covers every procedure the page would list, with the same permission
            ' and read-only filtering.
            Dim proceduresList As List(Of ProcedureItem2) = GetAvailabelProcedureListUI()

            Dim proceduresListForTransferData As List(Of DataTransferProcedureInfoShort) = CreateDataTransferProcedure(proceduresList)

            Dim countLoaded = proceduresListForTransferData.Count

            ' Settings are reread from the database, so options saved a moment earlier through
            ' SaveDataExchangeUserOptions are the ones used.
            Dim dataExchangeSett = GetSettingsFromDB()

            Dim transferSettings As New DataTransferSettings
            transferSettings.AMAVersion = OBVEVO.Common.Settings.Instance.PRODUCT_VERSION_FULL.ToString()
            transferSettings.ManagerId = WorkspaceState.CurrentManagerId
            transferSettings.UserId = WorkspaceState.CurrentUser.Id
            transferSettings.SaveCourtDocs = True
            transferSettings.GetCourtDates = True
            transferSettings.AddElrolorOutcomes = dataExchangeSett.AddElrolorOutcomes
            transferSettings.IsConfirmedOutcomes = dataExchangeSett.IsConfirmedOutcomes
            transferSettings.DownloadEfrsbMessage = dataExchangeSett.DownloadEfrsbMessage
            transferSettings.AutomationEfrsbMessageInManagerProcedureProps = dataExchangeSett.AutomationEfrsbMessageInManagerProcedureProps
            transferSettings.AutomationEfrsbMessageInMeetingProps = dataExchangeSett.AutomationEfrsbMessageInMeetingProps
            transferSettings.AutomationEfrsbMessageInCreditorClaimAboutReceiving = dataExchangeSett.AutomationEfrsbMessageInCreditorClaimAboutReceiving
            transferSettings.AutomationEfrsbMessageInCreditorClaimAboutInclusion = dataExchangeSett.AutomationEfrsbMessageInCreditorClaimAboutInclusion

            ' Calendar sync is dropped for licenses covering exactly one debtor, even if the user
            ' enabled it.
            transferSettings.ShouldSyncWithGoogleCalendar = dataExchangeSett.SendCourtDatesToGoogleCalendar AndAlso Not IsOneDebtorLicense()
            transferSettings.ShouldSaveClaims = dataExchangeSett.ShouldSaveClaims
            transferSettings.SkipClaimsWithoutContactData = dataExchangeSett.SkipClaimsWithoutContactData
            transferSettings.DeleteContentAfterSync = dataExchangeSett.DeleteContentAfterSync
            transferSettings.ContentSyncPath = dataExchangeSett.ContentSyncPath
            transferSettings.Procedures = proceduresListForTransferData
            transferSettings.Token = LicenseManager2.CurrentLicense.license_id
            transferSettings.ContractNumber = LicenseManager2.DefaultContractNumber
            transferSettings.ProductEdition = WorkspaceState.ProductEdition
            transferSettings.SendKmForBidding = dataExchangeSett.SendKmForBidding

            ' Sending debtors' debts requires a non-trial license, unexpired support and an active
            ' subscription as judged by HasMimelioSubscription; loading control persons needs the
            ' user option plus that subscription.
            transferSettings.IsSendDebtorsDebt = Not Launcher.Host.IsTrial AndAlso Not Launcher.Host.IsSupportExpired AndAlso HasMimelioSubscription()
            transferSettings.LoadControlPersons = dataExchangeSett.LoadControlPersons AndAlso HasMimelioSubscription()

            transferSettings.BackgroundTasksSettings = dataExchangeSett.BackgroundTasksSettings

            Dim transferForm As DataTransferForm.DataTransferForm = Nothing
            ' The background constructor hands the transfer to the shared BackgroundDataExchange
            ' singleton, whose start and finish events drive the page state through the handlers
            ' above.
            If dataExchangeSett.IsUseBackground Then
                transferForm = New DataTransferForm.DataTransferForm(BackgroundDataExchange.Instance, transferSettings)
            Else
                transferForm = New DataTransferForm.DataTransferForm(transferSettings)
            End If
            Using transferForm
                transferForm.ShowDialog(Me)
            End Using
            ' Runs after the transfer dialog closes, in addition to the refresh
            ' OnDataTransferFormClosed issues when this form closes.
            OBVEVO.UIBase.AMABaseController.Instance.DoCommand("Refresh")
        End Sub

        ''' <summary>
        ''' Any close of this form asks the main controller to refresh, whether or not data was
        ''' transferred.
        ''' </summary>
        Private Sub OnDataTransferFormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
            OBVEVO.UIBase.AMABaseController.Instance.DoCommand("Refresh")
        End Sub

        Public Function GetSchedullerOptions() As String Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange.IExternalDataExchange.GetSchedullerOptions
            Dim dt = UserBO.GetById(WorkspaceState.CurrentUser.Id)

            If dt.User.Count > 0 Then
                If Not dt.User(0).Isscheduller_optionsNull Then
                    Dim schedullerOptions As String = dt.User(0).scheduller_options

                    If Not String.IsNullOrEmpty(schedullerOptions) Then
                        Return schedullerOptions
                    End If
                End If
            End If

            ' With no user row or no stored options, the page gets defaults with assembly, court
            ' date and trade sync all on.
            Return Newtonsoft.Json.JsonConvert.SerializeObject(
                    New GARTARO.Domain.SchedullerSettings() With {
                        .SyncAssembly = True,
                        .SyncCourtDates = True,
                        .SyncTrades = True
                    })
        End Function

        ''' <summary>Keeps the page's scheduler options in the user's row, where GetSchedullerOptions reads them.</summary>
        Public Sub SaveSchedullerOptions(optionsString As String) Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange.IExternalDataExchange.SaveSchedullerOptions
            Dim dt = UserBO.GetById(WorkspaceState.CurrentUser.Id)
            ' When the user row is missing, the options are dropped without an error.
            If dt.User.Count > 0 Then
                dt.User(0).scheduller_options = optionsString
                UserBO.Update(dt)
            End If
        End Sub

#End Region

#Region "Select folder dialog"

        ''' <summary>
        ''' A new worker is created per request. Its DoWork marshals the dialog back to the UI
        ''' thread, and completion reports to the page, so OpenFolderDialog can return before the
        ''' user has chosen.
        ''' </summary>
        Private Sub StartOpenFolderDialog(args As BwFormArgs)
            Me._bw_formParams = New BackgroundWorker()
            AddHandler _bw_formParams.DoWork, AddressOf bw_DoWorkBWParamsForm
            AddHandler _bw_formParams.RunWorkerCompleted, AddressOf bw_WorkCompletedBWParamsForm
            _bw_formParams.RunWorkerAsync(args)
        End Sub

        ''' <summary>
        ''' Produces a BwFormArgs with the same callback id and, in Data, the chosen path, an empty
        ''' string on cancel, or the text "error" if showing the dialog threw.
        ''' </summary>
        Private Sub bw_DoWorkBWParamsForm(sender As Object, e As DoWorkEventArgs)
            Dim args As BwFormArgs = e.Argument
            Dim result As BwFormArgs
            result = New BwFormArgs(args.CallbackId, args.FormName, args.FormOperation, String.Empty)

            Dim selectedPath As String = String.Empty
            Try
                ' The dialog must be created and shown on the UI thread, so the whole block runs
                ' through Invoke and the worker thread waits for it to finish.
                Me.Invoke(New System.Action(Sub()
                                         If (args.FormName = "OpenFolderDialog") Then
                                             Dim dialog As New FolderBrowserDialogEx()
                                             dialog.ShowEditbox = True
                                             dialog.Title = "Выбор папки"
                                             dialog.RootFolder = Environment.SpecialFolder.MyComputer
                                             ' The starting folder is the page's path if it
                                             ' exists. Otherwise it is a fixed subfolder of the
                                             ' user profile if that exists, otherwise the profile
                                             ' folder itself.
                                             If System.IO.Directory.Exists(args.Data) Then
                                                 dialog.SelectedPath = args.Data
                                             Else
                                                 Dim userPath As String = Environment.GetEnvironmentVariable("USERPROFILE")
                                                 Dim defFolder As String = System.IO.Path.Combine(userPath, System.IO.Path.Combine("YandexDisk", "LORDATEC"))
                                                 If System.IO.Directory.Exists(defFolder) Then
                                                     dialog.SelectedPath = defFolder
                                                 Else
                                                     dialog.SelectedPath = userPath
                                                 End If
                                             End If
                                             dialog.StartPosition = FormStartPosition.CenterParent

                                             Dim dlrResult As DialogResult = dialog.ShowDialog(Me)

                                             ' Cancel leaves selectedPath empty. OK with an empty
                                             ' selection gives back the path the page sent in.
                                             If dlrResult = DialogResult.OK Then
                                                 If (Not String.IsNullOrEmpty(dialog.SelectedPath)) Then
                                                     selectedPath = dialog.SelectedPath
                                                 Else
                                                     selectedPath = args.Data
                                                 End If
                                             End If
                                         End If
                                         result.Data = selectedPath
                                         e.Result = result
                                     End Sub))
            Catch ex As System.Exception
                result.Data = "error"
                e.Result = result
            End Try
        End Sub

        Private Sub bw_WorkCompletedBWParamsForm(sender As Object, e As RunWorkerCompletedEventArgs)
            Try
                Dim result As BwFormArgs = e.Result
                ' Reports the outcome to the page through its success callback with the callback
                ' id from OpenFolderDialog. The call is skipped if the browser has no handle, and
                ' any script error is ignored.
                If WebBrowser.IsHandleCreated Then WebBrowser.InvokeScript("window.externalObj.success", result.CallbackId, result.Data)
            Catch ex As Exception
            End Try
            ' The handlers are removed and the field cleared so the finished worker holds no
            ' reference to this form.
            RemoveHandler _bw_formParams.DoWork, AddressOf bw_DoWorkBWParamsForm
            RemoveHandler _bw_formParams.RunWorkerCompleted, AddressOf bw_WorkCompletedBWParamsForm
            _bw_formParams = Nothing
        End Sub

#End Region

#Region "Open folder dialog"

        ''' <summary>
        ''' Returns a fresh callback id at once; the page must keep it to match the later
        ''' window.externalObj.success call that carries the chosen folder.
        ''' </summary>
        Public Function OpenFolderDialog(ByVal path As String) As String Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange.IExternalDataExchange.OpenFolderDialog
            Dim _callBackId As Guid = Guid.NewGuid()
            Dim args As BwFormArgs = New BwFormArgs(_callBackId, "OpenFolderDialog", String.Empty, path)
            StartOpenFolderDialog(args)
            Return _callBackId.ToString()
        End Function

#End Region

#Region "Validate Path"

        ''' <summary>
        ''' An empty path counts as valid, and so does Nothing, since VB's = treats Nothing as equal
        ''' to an empty string; any other path is valid only if the directory exists now.
        ''' </summary>
        Public Function ValidatePath(ByVal path As String) As Boolean Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange.IExternalDataExchange.ValidatePath
            If path = String.Empty Then
                Return True
            End If
            Return IO.Directory.Exists(path)
        End Function

#End Region

#Region "GA"

        Public Sub OnSaveBackgroundSettings() Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange.IExternalDataExchange.OnSaveBackgroundSettings
            SendToDatamart(DMStatisticSections.DataTransferBackgroundSettings)
        End Sub

        Public Sub OnSaveSyncPhotoPath() Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange.IExternalDataExchange.OnSaveSyncPhotoPath
            SendToDatamart(DMStatisticSections.DataTransferSyncPhotoSettings)
        End Sub

        Public Sub OnSendKmForBiddingChecked() Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange.IExternalDataExchange.OnSendKmForBiddingChecked
            SendToDatamart(DMStatisticSections.DataExchangeSetSendKmForBidding)
        End Sub

        Public Sub OnGaltenorTabEnterFirstTime() Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange.IExternalDataExchange.OnGaltenorTabEnterFirstTime
            SendToDatamart(DMStatisticSections.DataTransferGaltenorTabEnterFirstTime)
        End Sub

        ''' <summary>
        ''' Statistics go through the main controller; when the controller singleton is not a
        ''' MainController, the event is silently not sent.
        ''' </summary>
        Private Sub SendToDatamart(section As Interop.Datamart.DMStatisticSections)
            Dim mainForm = TryCast(AMABaseController.Instance, MainController)
            If (mainForm IsNot Nothing) Then
                mainForm.DoSendStatisticToDatamart(section, Nothing)
            End If
        End Sub

#End Region

#Region "Mimelio subscription"

        ''' <summary>
        ''' The subscription end date is stored as text. A missing license, an empty date or text
        ''' that DateTime.TryParse cannot read in the current culture all give False.
        ''' </summary>
        Public Function HasMimelioSubscription() As Boolean Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange.IExternalDataExchange.HasMimelioSubscription
            If LicenseManager2.CurrentLicense IsNot Nothing AndAlso Not String.IsNullOrEmpty(LicenseManager2.CurrentLicense.mimelio_date_end) Then
                Dim expirationDateOfMimelio = DateTime.MinValue
                If DateTime.TryParse(LicenseManager2.CurrentLicense.mimelio_date_end, expirationDateOfMimelio) Then
                    ' Only dates are compared, so a subscription ending today still counts as
                    ' active until midnight.
                    Return expirationDateOfMimelio.Date >= DateTime.Now.Date
                End If
            End If
            Return False
        End Function

        Public Sub OpenRsitWithLoginPopup() Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange.IExternalDataExchange.OpenDordadorWithLoginPopup
            Dim url As String = InstructionUrlHelper.GetUrl(InstructionUrlIds.MimelioRequestsSection)
            OpenWebSite(url)
        End Sub

        Public Sub OpenMimelioSubscribeInstruction() Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange.IExternalDataExchange.OpenMimelioSubscribeInstruction
            Dim url As String = InstructionUrlHelper.GetUrl(InstructionUrlIds.MimelioSubscribeInstruction)
            OpenWebSite(url)
        End Sub

#End Region

        ''' <summary>
        ''' True only for a license whose debtor count is exactly 1; StartTransferData uses this to
        ''' turn calendar sync off.
        ''' </summary>
        Public Function IsOneDebtorLicense() As Boolean Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange.IExternalDataExchange.IsOneDebtorLicense
            Return LicenseManager2.CurrentLicense IsNot Nothing AndAlso LicenseManager2.CurrentLicense.debtors_count = 1
        End Function

#Region "Private function"

        ''' <summary>
        ''' Открываем информационный ресурс по ссылке в браузере по умолчанию. Если не получается -- открываем в IE.
        ''' </summary>
        Private Sub OpenWebSite(ByVal _site As String)
            ' Tries the shell's default handler first; if that throws, the error is logged and the
            ' GoTo jumps past Exit Sub to launch Internet Explorer with the same address.
            Try
                OBVEVO.Common.WinAPIWrapper.ShellExecute(_site)
            Catch ex As Exception
                log.ErrorFormat("Ошибка при открытии сайта в браузере по умолчанию. URL: {0}, Сообщение об ошибке: {1}", _site, ex.Message)
                GoTo NotDefaultBrowser
            End Try
            ' Exit Sub keeps a successful shell launch from also falling into the fallback below.
            Exit Sub
NotDefaultBrowser:
            ' Exceptions from this fallback are not caught here; OpenSite turns them into a
            ' failure JSON, while the other callers let them propagate.
            System.Diagnostics.Process.Start("iexplore.exe", _site)
        End Sub

        ''' <summary>
        ''' Builds the same nested object shape as ProcedureItem2.ToTupleObject straight from a data
        ''' row, without the OutcomeSourceType member.
        ''' </summary>
        Private Function ToDynamic(p As DataExchangeDS.DataExchangeRow)
            Return New With {
            .ManProcID = p.manproc_id.ToString(),
            .Debtor = New With {
                .Name = p._debtor_name,
                .Procedure_type = p._procedure_type,
                .CaseNumber = p._case_number
            },
            .IsUseDatamart = New With {
                .Registry = p.is_use_data_mart,
                .Report = p.is_use_data_mart_report,
                .KM = p.is_use_data_mart_km,
                .RTT = p.is_use_data_mart_rtt
            },
             .IsUseAccess = p.is_use_access_available,
             .SendKmForBidding = p.send_km_for_bidding
        }
        End Function

        ''' <summary>
        ''' Maps each listed procedure to the short descriptor the transfer form consumes, turning
        ''' datamart flags into Allow* permissions and the string id back into a Guid.
        ''' </summary>
        Private Function CreateDataTransferProcedure(list As List(Of ProcedureItem2)) As List(Of DataTransferProcedureInfoShort)
            Dim proceduresListForTransferData As New List(Of DataTransferProcedureInfoShort)
            For Each procedure As ProcedureItem2 In list
                Dim dataTransferProcedure As New DataTransferProcedureInfoShort()
                dataTransferProcedure.AllowCTB = procedure.AccessAvailable

                dataTransferProcedure.AllowSendKmToDatamart = procedure.KmEnabled
                dataTransferProcedure.AllowSendRegistryToDatamart = procedure.RegistryEnabled
                dataTransferProcedure.AllowSendReportToDatamart = procedure.ReportEnabled
                dataTransferProcedure.AllowSendRttToDatamart = procedure.RttEnabled
                dataTransferProcedure.ManProcID = New Guid(procedure.ManProcId)
                ' Outcome source type 1 marks the debtor as payer; for example 1 gives True and 0
                ' or 2 give False.
                dataTransferProcedure.IsDeptorPayer = procedure.OutcomeSourceType = 1
                dataTransferProcedure.SendKmForBidding = procedure.SendKmForBidding
                proceduresListForTransferData.Add(dataTransferProcedure)
            Next
            Return proceduresListForTransferData
        End Function

        ''' <summary>
        ''' Filters in a fixed order: the manager's rows, then the ProPlus allow-list of
        ''' project-group procedures (any row outside ProPlus), then procedures whose license state
        ''' is not read-only.
        ''' </summary>
        Private Function GetAvailabelProcedureListUI() As List(Of ProcedureItem2)
            Dim table As DataExchangeDS = DataExchangeBO.GetProcedureListByManagerId(WorkspaceState.CurrentManagerId, Nothing)
            Dim proceduresList As List(Of ProcedureItem2) = New List(Of ProcedureItem2)()
            Dim AvailableIDs = New List(Of Guid)()

            If OBVEVO.Common.Common.g_IsProPlus Then
                Dim ProPlusFunctional = 3 'функционал в проф+
                Dim UserPermissionController = New GARTARO.Data.CS.UserPermission.UserPermissionController(OBVEVO.Data.DB.g_Connection)
                Dim availableProjectGroups As List(Of GARTARO.Domain.ProjectGroup) = UserPermissionController.GetAvailableProjectGroup(WorkspaceState.CurrentUser, ProPlusFunctional)
                AvailableIDs = UserPermissionController.GetAvailableProceduresIdByProjectGroupList(availableProjectGroups)
            End If

            If table.DataExchange.Count > 0 Then
                proceduresList.AddRange(table.DataExchange.Where(Function(p)
                                                                     If OBVEVO.Common.Common.g_IsProPlus Then
                                                                         Return AvailableIDs.Contains(p.manproc_id)
                                                                     Else
                                                                         Return True
                                                                     End If
                                                                 End Function).[Select](Function(p) New ProcedureItem2(p)))
            End If

            ' The id string round-trips through Guid.ToString and New Guid, so each remaining
            ' procedure costs one license-state lookup.
            proceduresList = proceduresList.Where(Function(p) LicenseManager3.GetProcedureState(New Guid(p.ManProcId)) <> ValidationState.ReadOnlyState).ToList()

            Return proceduresList
        End Function

        ''' <summary>
        ''' Returns a page of ten procedures with read-only ones removed. PostgreSQL pages in the
        ''' query itself, while other databases load all the manager's rows and page in memory.
        ''' </summary>
        Private Function GetAvailabelProcedureList(pageNumber As Integer) As List(Of ProcedureItem2)
            Dim dataExchangeRows As List(Of DataExchangeDS.DataExchangeRow)
            If GARTARO.DBHelpers.DBCommandsHelper.IsPostgresql(OBVEVO.Data.DB.g_Connection) Then
                dataExchangeRows = OBVEVO.Data.BO.DataExchangeBO.GetProcedureListByManagerIdAndPagePG(WorkspaceState.CurrentManagerId, pageNumber, Nothing).DataExchange.ToList()
            Else
                ' With a zero-based page number, page 0 takes rows 0 to 9 and page 2 takes rows 20
                ' to 29; a page past the end gives an empty list.
                dataExchangeRows = OBVEVO.Data.BO.DataExchangeBO.GetProcedureListByManagerId(WorkspaceState.CurrentManagerId, Nothing).DataExchange.Skip(pageNumber * 10).Take(10).ToList()
            End If
            Dim procedures As List(Of ProcedureItem2) = New List(Of ProcedureItem2)()
            Dim AvailableIDs = New List(Of Guid)()
            procedures.AddRange(dataExchangeRows.[Select](Function(p) New ProcedureItem2(p)))

            If OBVEVO.Common.Common.g_IsProPlus Then
                Dim ProPlusFunctional = 3 'функционал в проф+
                Dim UserPermissionController = New GARTARO.Data.CS.UserPermission.UserPermissionController(OBVEVO.Data.DB.g_Connection)
                Dim availableProjectGroups As List(Of GARTARO.Domain.ProjectGroup) = UserPermissionController.GetAvailableProjectGroup(WorkspaceState.CurrentUser, ProPlusFunctional)
                AvailableIDs = UserPermissionController.GetAvailableProceduresIdByProjectGroupList(availableProjectGroups)
            End If

            Return procedures.Where(Function(p) LicenseManager3.GetProcedureState(New Guid(p.ManProcId)) <> ValidationState.ReadOnlyState).ToList()
        End Function
#End Region

#Region "Nested classes"

        ''' <summary>
        ''' A flat copy of one exchange row, used to send procedures to the page and to build
        ''' transfer descriptors.
        ''' </summary>
        Private Class ProcedureItem2
            ''' <summary>
            ''' Produces the JSON shape the page reads: ManProcID, Debtor{Name, Procedure_type,
            ''' CaseNumber}, IsUseDatamart{Registry, Report, KM, RTT}, IsUseAccess,
            ''' OutcomeSourceType and SendKmForBidding. The save methods expect different outer key
            ''' names, as FillDataExchangeRowByJson shows.
            ''' </summary>
            Public Function ToTupleObject() As Object
                Return New With {
                .ManProcID = ManProcId,
                .Debtor = New With {
                    .Name = DebtorName,
                    .Procedure_type = ProcedureType,
                    .CaseNumber = CaseNumber
                },
                .IsUseDatamart = New With {
                    .Registry = RegistryEnabled,
                    .Report = ReportEnabled,
                    .KM = KmEnabled,
                    .RTT = RttEnabled
                },
                 .IsUseAccess = AccessAvailable,
                 .OutcomeSourceType = OutcomeSourceType,
                 .SendKmForBidding = SendKmForBidding
            }
            End Function

            ''' <summary>
            ''' Copies every column straight from the row; the id is kept as a string, which callers
            ''' turn back into a Guid.
            ''' </summary>
            Public Sub New(p As DataExchangeDS.DataExchangeRow)
                ManProcId = p.manproc_id.ToString()
                Me.DebtorName = p._debtor_name
                Me.ProcedureType = p._procedure_type
                Me.CaseNumber = p._case_number
                Me.RegistryEnabled = p.is_use_data_mart
                Me.ReportEnabled = p.is_use_data_mart_report

                Me.KmEnabled = p.is_use_data_mart_km
                Me.RttEnabled = p.is_use_data_mart_rtt
                Me.AccessAvailable = p.is_use_access_available
                Me.OutcomeSourceType = p.outcome_source_type
                Me.SendKmForBidding = p.send_km_for_bidding
            End Sub

            Public ManProcId As String
            Public DebtorName As String
            Public ProcedureType As String
            Public CaseNumber As String
            Public RegistryEnabled As Boolean
            Public ReportEnabled As Boolean
            Public KmEnabled As Boolean
            Public RttEnabled As Boolean
            Public AccessAvailable As Boolean
            Public OutcomeSourceType As Int32
            Public SendKmForBidding As Boolean

            ''' <summary>
            ''' Joins debtor and procedure type with a comma, for example "Debtor, Procedure type".
            ''' </summary>
            Public ReadOnly Property Title() As String
                Get
                    Return DebtorName & ", " & ProcedureType
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Orders items by Title with String.Compare, which is culture-sensitive and
        ''' case-sensitive.
        ''' </summary>
        Private Class ProcedureTitleComparer
            Implements IComparer(Of ProcedureItem2)

            Function Compare(x As ProcedureItem2, y As ProcedureItem2) As Integer Implements IComparer(Of ProcedureItem2).Compare
                Return String.Compare(x.Title, y.Title)
            End Function
        End Class

        Private Class MailCredentials

            Public Property Email() As String
                Get
                    Return m_Email
                End Get
                Set
                    m_Email = Value
                End Set
            End Property
            Private m_Email As String

            Public Property Domain() As String
                Get
                    Return m_Domain
                End Get
                Set
                    m_Domain = Value
                End Set
            End Property
            Private m_Domain As String

            Public Property Password() As String
                Get
                    Return m_Password
                End Get
                Set
                    m_Password = Value
                End Set
            End Property
            Private m_Password As String
        End Class

        ''' <summary>
        ''' Dates are kept as preformatted strings so the serialized JSON carries the same text the
        ''' list sorts on.
        ''' </summary>
        Private Class DataExchangeLogItem
            Public Property Filepath() As String
                Get
                    Return m_Filepath
                End Get
                Set
                    m_Filepath = Value
                End Set
            End Property
            Private m_Filepath As String

            Public Property Description() As String
                Get
                    Return m_Description
                End Get
                Set
                    m_Description = Value
                End Set
            End Property
            Private m_Description As String

            Public Property StartDate() As String
                Get
                    Return m_StartDate
                End Get
                Set
                    m_StartDate = Value
                End Set
            End Property
            Private m_StartDate As String

            Public Property FinishDate() As String
                Get
                    Return m_FinishDate
                End Get
                Set
                    m_FinishDate = Value
                End Set
            End Property
            Private m_FinishDate As String

            Public Property IsStartedByTimer() As Boolean
                Get
                    Return m_IsStartedByTimer
                End Get
                Set
                    m_IsStartedByTimer = Value
                End Set
            End Property
            Private m_IsStartedByTimer As Boolean

            Public Property Username() As String
                Get
                    Return m_Username
                End Get
                Set
                    m_Username = Value
                End Set
            End Property
            Private m_Username As String
        End Class

        ''' <summary>
        ''' Both flags default to False; the property names are the JSON keys both written by
        ''' GetManagerAcceptOffertsData and read by SaveManagerAcceptOffertsData.
        ''' </summary>
        Private Class AcceptOffersStatus
            Public Property IsAcceptDatamart As Boolean
            Public Property IsAcceptAccess As Boolean
        End Class
#End Region
    End Class
End Namespace
