' Hosts an HTML page in a WebBrowser control and exposes itself to that page's script, so the page
' can drive task handling for one bankruptcy case through the IManagerTaskPropsExternal members.
' The constructor reads the case row once and caches the manager, procedure and debtor ids that
' later calls use for database reads, file paths, envelope addresses and navigation. Script calls
' get back JSON strings built from business objects, create outgoing-mail rows with log entries,
' mark tasks done or skipped, and start printing or Word editing of request packages. Long print
' and Word jobs run on a BackgroundWorker while the calling method pumps UI messages until the job
' ends, so from the script's side each call finishes synchronously.
Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms.Interfaces
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports OBVEVO.Analytics
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Reports
Imports OBVEVO.Reports.BO
Imports OBVEVO.Domain.Address
Imports OBVEVO.Domain.Declension
Imports OBVEVO.Domain.Debtor.DebtorData
Imports OBVEVO.Domain.Manager.ManagerData
Imports OBVEVO.Domain.ManagerProcedure
Imports GARTARO.Domain
Imports GARTARO.NameDeclension.Core.MorpherDeclension
Imports Slepov.Russian.Morpher
Imports App.Interop

Namespace CreditorClaims
    ''' <summary>
    ''' COM visibility is required because the instance is assigned as ObjectForScripting, and the
    ''' page's script can reach its public members only through COM.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)>
    Public Class ManagerTaskPropsPanel
        Implements IManagerTaskPropsExternal

        Public SelectedRequestIds() As String
        ''' <summary>
        ''' JSON text with the current task's properties. Outside code sets this public field;
        ''' GetTaskProps hands it back unchanged and GetIsScan parses it as a JSON object with
        ''' string keys.
        ''' </summary>
        Public _taskProps As String = Nothing
        ''' <summary>
        ''' Returned unchanged by GetElrolorMessageText; nothing in this class assigns it, so its
        ''' value depends entirely on the code that creates the panel.
        ''' </summary>
        Public _elrolorMessageText As String = Nothing
#Region "Новая логика"

        'Наименование должника
        Private notdebtorName As String

        'Идентификатор дела банкротства
        Private managProcId As Guid
        ''' <summary>
        ''' These ids are copied from the case row in the constructor and never change afterwards.
        ''' They feed manager updates, envelope return addresses, report wording, the debtor lookup
        ''' and reselecting the case after mail rows are written.
        ''' </summary>
        Private managerId As Guid
        Private deptorId As Guid
        Private procedureId As Guid

        'Признак супруга, для формы ПИ
        Private ReadOnly _isSpouseRequest As Boolean = False

        ''' <summary> Логгер </summary>
        Private ReadOnly _log_ As log4net.ILog = log4net.LogManager.GetLogger(GetType(ManagerTaskPropsPanel))

        'Название раздела УЗ Запросы в органы ДПМ
        Private Const SECTION_ARBITRAL_DPM As String = "ДПМ"

        ''' <summary>
        ''' Shared by PrintRequest and OpenRequrestWord. Each of those calls replaces it with a new
        ''' worker and wires the handlers for its own job, so only the latest worker is referenced
        ''' here.
        ''' </summary>
        Private bw_editWordArgs As BackgroundWorker

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Precondition: manProcId must have a ManagerProcedure row, because row 0 is read without
        ''' a check and the constructor throws otherwise. The cached ids are set before
        ''' InitializeComponent, so they are ready before the page can load and call back.
        ''' </summary>
        Public Sub New(ByVal debtorId As Guid, ByVal manProcId As Guid)

            'Получим информацию по делу ДПМ
            Me.managProcId = manProcId

            Dim manItem = CType(ManagerProcedureBO.GetByManProcId(Me.managProcId).ManagerProcedure.Rows(0), ManagerProcedureDS.ManagerProcedureRow)
            Me.managerId = manItem.manager_id
            Me.procedureId = manItem.procedure_id

            Me.deptorId = debtorId

            'Наименование должника
            Me.notdebtorName = DeptorBO.GetDeptorName(debtorId, Nothing, Nothing)

            InitializeComponent()

            ' With ObjectForScripting set to this instance, script reaches the public members
            ' through window.external. Script errors are not suppressed, so they surface as
            ' browser error dialogs, while dropping files and the browser context menu are turned
            ' off for this embedded page.
            Me.wbTaskProps.ObjectForScripting = Me
            Me.wbTaskProps.AllowWebBrowserDrop = False
            Me.wbTaskProps.ScriptErrorsSuppressed = False
            Me.wbTaskProps.IsWebBrowserContextMenuEnabled = False
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' Возвращает список СРО в json формате
        ''' </summary>
        ''' <returns></returns>
        Public Function GetSroJson() As String Implements IManagerTaskPropsExternal.GetSroJson
            Dim result As IList(Of Object)

            ' GetSROList returns a list of dictionaries, each with at least a "stitle" entry; the
            ' loop below edits those dictionaries in place before the list is serialized.
            result = OBVEVO.Analytics.API.ContactAPI.Instance.GetSROList()

            ' Важный момент!
            ' Если ЕФРСБ обновят свой справочник СРО, то название нашего СРО может измениться и не совпасть с тем, что мы знаем
            ' В этом случае название нашего СРО и тестовых управляющих будут не найдены в списке и портальный процесс будет невозможно запустить
            ' По этой причине при подстановке полного названия СРО из связующего справочника мы должны заменять его на ссылку
            ' В некоторых других местах мы формируем список СРО, но это не критично
            For Each sro As IDictionary(Of String, Object) In result
                ' Example: "Некоммерческое Партнёрство «X»" becomes "НП «X»". Titles without that
                ' phrase are left as they are.
                sro("stitle") = Replace(CType(sro("stitle"), String), "Некоммерческое Партнёрство", "НП")

            Next

            ' JavaScriptSerializer writes the list of dictionaries as a JSON array of objects
            ' whose keys are the dictionary keys, which is the shape the page reads.
            Dim serializer As JavaScriptSerializer = New JavaScriptSerializer()

            Return serializer.Serialize(result)

        End Function

        ''' <summary>
        ''' Возвращает название СРО в дательном падеже
        ''' </summary>
        ''' <returns></returns>
        Public Function GetSroNameToPadezh(ByVal name As String) As String Implements IManagerTaskPropsExternal.GetSroNameToPadezh
            ' Only names starting with "Ассоциация" or "Союз" are declined; any other name is
            ' returned exactly as given. When the name holds a straight quote or a «, only the
            ' text before the first such mark is declined to the dative case and everything from
            ' the mark on is appended verbatim. Example: "Ассоциация «СРО»" declines "Ассоциация "
            ' and keeps "«СРО»" untouched.
            Dim targetPadezh As Padezh = Padezh.Dative
            Dim сroName As String = String.Empty
            If name.StartsWith("Ассоциация") OrElse name.StartsWith("Союз") Then
                ' A closing » alone passes this test but matches neither branch below, so сroName
                ' stays empty for such a name.
                If name.IndexOf(""""c) > -1 OrElse name.IndexOf("«") > -1 OrElse name.IndexOf("»") > -1 Then
                    ' A straight quote takes priority: if both kinds of quote appear, the split is
                    ' made at the first straight quote, not at «.
                    If name.IndexOf(""""c) > -1 Then
                        сroName = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(name.Substring(0, name.IndexOf(""""c)), targetPadezh)
                        сroName = сroName & name.Substring(name.IndexOf(""""c))
                    ElseIf name.IndexOf("«") > -1 Then
                        сroName = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(name.Substring(0, name.IndexOf("«")), targetPadezh)
                        сroName = сroName & name.Substring(name.IndexOf("«"))
                    End If
                Else
                    сroName = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(name, targetPadezh)
                End If
            Else
                сroName = name
            End If

            Return сroName
        End Function

        ''' <summary>
        ''' Получает Текущий дата
        ''' </summary>
        ''' <returns>Дата</returns>
        ''' <remarks></remarks>
        Public Function GetDateTimeNow() As String Implements IManagerTaskPropsExternal.GetDateTimeNow
            ' ToShortDateString follows the current culture, so the format the page receives
            ' depends on the machine's regional settings.
            Return DateTime.Now.ToShortDateString()

        End Function

        ''' <summary>
        ''' Сохраняет новое значение даты принятия заявления
        ''' </summary>
        ''' <param name="dateTimeAcceptance">Дата принятия заявления</param>
        ''' <remarks></remarks>
        Public Sub SaveDateAcceptanceApp(ByVal dateTimeAcceptance As String) Implements IManagerTaskPropsExternal.SaveDateAcceptanceApp
            ' Reloads the case row rather than reusing constructor data, so the update works on
            ' the current database state. The string from script is converted through SetDbValue
            ' as a Date before the dataset is written back with Update.
            Dim manproc As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(managProcId)

            Dim manItem = manproc.ManagerProcedure(0)
            DBCommon.SetDbValue(manItem, "declaration_date", dateTimeAcceptance, DBCommon.DBTypeEnum.Date)

            ManagerProcedureBO.Update(manproc, Nothing)

        End Sub

        ''' <summary>
        ''' Открывает копию определения о введении процедуры
        ''' </summary>
        Public Sub OpenProcedureDocCopy() Implements IManagerTaskPropsExternal.OpenProcedureDocCopy

            ' Without a procedure start date there is nothing to look up, so the method returns
            ' silently with no message to the user.
            Dim manProcRow = ManagerProcedureBO.GetByManProcId(managProcId).ManagerProcedure(0)


            If manProcRow.Isprocedure_startNull() Then
                Return
            End If

            'по возможности используем сохраненную привязку
            Dim startDate As DateTime = manProcRow.procedure_start
            Dim manprocId As Guid = manProcRow.manproc_id
            Dim crtDocInfo As CourtDocInfo = Nothing

            ' The court document saved on the case row is preferred; only if it is absent or
            ' cannot be loaded is the document searched by procedure start date and case id.
            If Not manProcRow.Isopen_proc_court_doc_idNull Then
                crtDocInfo = CourtDocumentsBO.GetCourtDocumentsInfoById(manProcRow.open_proc_court_doc_id)
            End If
            If IsNothing(crtDocInfo) Then
                crtDocInfo = CourtDocumentsBO.GetCourtDocByDateAndManProcId(startDate, manprocId)
            End If

            Dim imagePath As String
            imagePath = Nothing
            If crtDocInfo IsNot Nothing Then
                imagePath = CourtDocumentsBO.GetCourtDocFullPath(crtDocInfo)
            End If

            ' A missing path or a path to a file that no longer exists both end here with a
            ' warning naming the start date; nothing is opened.
            If String.IsNullOrEmpty(imagePath) OrElse (Not File.Exists(imagePath)) Then
                Alert.Warning(Me, "Файл определения суда о введении процедуры на дату " & startDate.ToShortDateString & " не найден диске.")
                Return
            End If

            ' Process.Start with a file path opens the file in whatever application the system
            ' associates with its extension.
            System.Diagnostics.Process.Start(imagePath)
        End Sub

        Private Sub Me_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
            ' Loading the local HTML page is what starts the script side; all calls into this
            ' class come from that page after it has loaded.
            Me.wbTaskProps.Navigate(PathHelper.ManagerTaskPropsHtmlPath)
        End Sub

        ''' <summary>
        ''' Пишет в лог ошибку, которая произошла при подготовке и запуске экшнов
        ''' </summary>
        ''' <param name="errorMessage">Текст ошибки</param>
        ''' <remarks></remarks>
        Public Sub LogError(ByVal errorMessage As String) Implements IManagerTaskPropsExternal.LogError
            ' The message is passed as a format argument rather than as the format itself, so
            ' braces inside it, such as "{1}", are logged literally instead of breaking
            ' formatting.
            _log_.ErrorFormat("{0}", errorMessage)

        End Sub

        ''' <summary>
        ''' Пишет в лог debug сообщение
        ''' </summary>
        ''' <param name="debugMessage">Текст ошибки</param>
        ''' <remarks></remarks>
        Public Sub LogDebug(ByVal debugMessage As String) Implements IManagerTaskPropsExternal.LogDebug
            ' Same pattern as LogError: the text is an argument of "{0}", so braces in it never
            ' act as placeholders.
            _log_.DebugFormat("{0}", debugMessage)

        End Sub


        ''' <summary>
        ''' Выполняет процесс обновления задач ДПМ (производит перерасчёт)
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub DoUpdateManagerTasks() Implements IManagerTaskPropsExternal.DoUpdateManagerTasks
            'Выполняем обновление данных в ДПМ
            AMAState.MainForm.RefreshCourtContent("")

        End Sub


        ''' <summary>
        '''  Добавляет сформированные запросы в банк в Исходящие
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub AddBankToMailOut(ByVal jsonString As String) Implements IManagerTaskPropsExternal.AddBankToMailOut
            ' Expects a JSON array of objects with the keys наименованиеБанка,
            ' краткоеНаименованиеБанка, адрес and номерИсходящего. Each element becomes one
            ' outgoing-mail row via the seven-argument AddMailOut, then the panel is closed and
            ' the main window is moved to the outgoing-mail section of this case.
            Try

                ' Rows are always attached to the case this panel was built for, not to whatever
                ' case the main window currently shows.
                Dim manualMailOutId As Guid = managProcId

                Dim srlzr As Object() = New JavaScriptSerializer().DeserializeObject(jsonString)

                Dim mailNumbers As String() = New String() {}

                ' Each element is committed by its own Create call, so if a later element fails,
                ' the rows already written stay in the database.
                For Each o As IDictionary(Of String, Object) In srlzr
                    Dim senderName = String.Empty
                    Dim shortSenderName = String.Empty
                    Dim senderAddress = String.Empty
                    Dim mailOutNumber = String.Empty

                    ' A missing or non-string key is only logged here; the row is still written
                    ' with whatever fields were read before the failure and empty strings for the
                    ' rest.
                    Try
                        senderName = CType(o("наименованиеБанка"), String)

                        ' When the short bank name is empty or absent, the full name is used as
                        ' the sender instead. Example: short name "" and full name "Банк X" gives
                        ' sender "Банк X".
                        If Not String.IsNullOrEmpty(CType(o("краткоеНаименованиеБанка"), String)) Then
                            shortSenderName = CType(o("краткоеНаименованиеБанка"), String)
                        Else
                            shortSenderName = CType(o("наименованиеБанка"), String)
                        End If
                        senderAddress = CType(o("адрес"), String)
                        mailOutNumber = CType(o("номерИсходящего"), String)
                    Catch ex As Exception
                        ' Возникла ошибка при получении параметров. Ничего существенного не произошло, но надо ее записать в лог
                        _log_.Error("Ошибка при получении данных о запросах в банк")
                    End Try


                    Array.Resize(mailNumbers, mailNumbers.Length + 1)
                    ' This read sits outside the inner Try, so an element without номерИсходящего
                    ' raises here and the outer handler ends the whole batch with a wrapped
                    ' exception.
                    mailNumbers(mailNumbers.Length - 1) = CType(o("номерИсходящего"), String)

                    AddMailOut(senderName, shortSenderName, senderAddress, "Запрос в банк", DateTime.Now, mailOutNumber, manualMailOutId)

                Next
                ' The panel is closed first; if the main window shows a different case, this case
                ' is selected before the mail commands run, so the refreshed mail list belongs to
                ' it.
                AMABaseController.Instance.DoCommand("ServiceCloseManagerTaskPropsPanel")

                If manualMailOutId <> CType(AMABaseController.Instance, MainController).AMAState.ManProcId Then
                    CType(AMABaseController.Instance, MainController).SelectManagerProcedure(managerId, deptorId, procedureId)
                End If

                ' Order matters: the mail section is opened, then its outgoing subsection, the
                ' current section name is recorded, and only then is the view refreshed.
                AMABaseController.Instance.DoCommand("MailSection")
                AMABaseController.Instance.DoCommand("MailOutSection")
                AMAState.CurrentSection = "MailOutSection"
                AMABaseController.Instance.DoCommand("Refresh")

            Catch ex As Exception
                Throw New Exception("Ошибка при получении номера исходящего", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Writes one bank-request row. Only the document name "Запрос в банк" gets request type 3;
        ''' any other name leaves the type at 0, which the type_request line below turns into an
        ''' empty value.
        ''' </summary>
        Private Sub AddMailOut(ByVal senderName As String, ByVal shortSenderName As String,
                                     ByVal senderAddress As String, ByVal documentName As String,
                                     ByVal sent As DateTime, ByVal mailOutNumber As String, ByVal manualMailOutId As Guid)
            Try
                Dim typeRequest As Integer = 0

                Select Case documentName
                    Case "Запрос в банк"
                        typeRequest = 3
                End Select

                Dim mailOutSet As MailOutDS = New MailOutDS()

                Dim mailOutRow As MailOutDS.MailOutRow = MailOutBO.NewMailOutRow(mailOutSet)
                ' The row is tied to the case through manproc_id; the Guid goes through
                ' Util.FormatGuid before SetDbValue converts it back.
                DBCommon.SetDbValue(mailOutRow, "manproc_id", Util.FormatGuid(manualMailOutId), DBCommon.DBTypeEnum.Guid)
                DBCommon.SetDbValue(mailOutRow, "is_list", "False", DBCommon.DBTypeEnum.Boolean)

                ' Only the date part of the send time is stored, formatted for SQL by
                ' Util.GetDate.
                DBCommon.SetDbValue(mailOutRow, "send_date", Util.GetDate(sent.Date, Util.DateFormat.ddtfSql), DBCommon.DBTypeEnum.Date)

                ' Empty or Nothing values are stored as empty strings, so a missing outgoing
                ' number gives an empty mail_number rather than a null.
                DBCommon.SetDbValue(mailOutRow, "mail_number", IIf(Not String.IsNullOrEmpty(mailOutNumber), mailOutNumber, String.Empty), DBCommon.DBTypeEnum.String)
                DBCommon.SetDbValue(mailOutRow, "receipt_date", String.Empty, DBCommon.DBTypeEnum.String)
                DBCommon.SetDbValue(mailOutRow, "sender", IIf(Not String.IsNullOrEmpty(shortSenderName), shortSenderName, String.Empty), DBCommon.DBTypeEnum.String)
                DBCommon.SetDbValue(mailOutRow, "sender_address", IIf(Not String.IsNullOrEmpty(senderAddress), senderAddress, String.Empty), DBCommon.DBTypeEnum.String)
                ' The sender's full name is appended to the document name. Example: "Запрос в
                ' банк" and sender "Банк X" give "Запрос в банк Банк X"; an empty document name
                ' falls back to "Запрос в банк" alone.
                DBCommon.SetDbValue(mailOutRow, "document_name", IIf(Not String.IsNullOrEmpty(documentName), documentName & " " & senderName, "Запрос в банк"), DBCommon.DBTypeEnum.String)
                ' With typeRequest 0 an empty string is passed, leaving the integer conversion to
                ' SetDbValue; with 3 the number is stored.
                DBCommon.SetDbValue(mailOutRow, "type_request", IIf(typeRequest > 0, typeRequest, String.Empty), DBCommon.DBTypeEnum.Integer)

                mailOutSet.MailOut.AddMailOutRow(mailOutRow)
                MailOutBO.Create(mailOutSet)
            Catch ex As Exception
                Throw New Exception("Произошла ошибка при создании исходящего запроса в банк", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the case's outgoing-number mask, or an empty string when the column is null or
        ''' holds only whitespace. A non-empty mask is returned untrimmed.
        ''' </summary>
        Public Function GetMaskMailOut() As String Implements IManagerTaskPropsExternal.GetMaskMailOut
            Try
                Dim manprocDs = ManagerProcedureBO.GetByManProcId(managProcId)
                Dim manProcRow = manprocDs.ManagerProcedure(0)

                If manProcRow.Ismask_mail_outNull OrElse String.IsNullOrEmpty(manProcRow.mask_mail_out.Trim()) Then
                    Return String.Empty
                End If

                Return manProcRow.mask_mail_out
            Catch ex As Exception
                ' The replacement exception carries no inner exception, so the original cause is
                ' not passed on to the caller.
                Throw New Exception("Ошибка при получении маски исходящих")
            End Try
        End Function

        ''' <summary>
        ''' Отправляет на печать пакет запросов в банк
        ''' </summary>
        ''' <param name="content">Контент для печати</param>
        ''' <remarks></remarks>
        Public Sub PrintBank(ByVal content As String) Implements IManagerTaskPropsExternal.PrintBank
            ' UTC ticks make each temporary file name unique between calls; characters not allowed
            ' in file names in the debtor name are replaced with underscores.
            Dim fileName = "Пакет_запросов_в_банк_для_" & PathHelper2.ReplaceInvalidFileNameChars(notdebtorName, "_"c) & "_" & DateTime.UtcNow.Ticks.ToString()

            Dim documentPath = Path.Combine(Path.GetTempPath(), String.Format("{0}.html", fileName))

            Using sw As New StreamWriter(documentPath, False, System.Text.Encoding.UTF8)
                sw.Write(content)
            End Using

            ' Runs on the calling thread with no progress window, unlike PrintRequest, so the page
            ' waits until printing returns.
            ComBO.PrintHtmlWordDocument(documentPath, Nothing, False, Nothing)

            ' передадим статистику по использованию
            Try
                ' Analytics failures are only logged so that they never affect the printing that
                ' has already happened.
                GoogleAnalytics.Instance.SendAction("Печать пакета запросов в банк", SECTION_ARBITRAL_DPM, fileName)
            Catch ex As Exception
                _log_.ErrorFormat("Ошибка при отправке статистики: {0}", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Отправляет на печать пакет запрросов
        ''' </summary>
        ''' <param name="requestTypesJson">Типы запросов в json-формате</param>
        ''' <param name="content">Контент для печати</param>
        Public Sub PrintRequestArgs(ByVal requestTypesJson As String, ByVal content As String) Implements IManagerTaskPropsExternal.PrintRequestArgs
            ' The first argument is a JSON array of request type strings used only for statistics.
            ' Whatever happens while reading it or sending the statistics, the empty Catch
            ' swallows it and the Finally block still prints the content.
            Try
                Dim serializer = New JavaScriptSerializer()
                Dim consultArr = serializer.Deserialize(Of String())(requestTypesJson)

                ' The statistics label joins every type with a trailing underscore. Example:
                ' ["ифнс","гибдд"] becomes "ифнс_гибдд_".
                If consultArr IsNot Nothing And consultArr.Length > 0 Then
                    Dim concatStr = New StringBuilder()
                    For Each consult As String In consultArr
                        concatStr.AppendFormat("{0}_", consult)
                    Next

                    ' передадим статистику по использованию
                    Try
                        GoogleAnalytics.Instance.SendAction("Печать пакета запросов", SECTION_ARBITRAL_DPM, concatStr.ToString())
                    Catch ex As Exception
                        _log_.ErrorFormat("Ошибка при отправке статистики: {0}", ex)
                    End Try
                End If
            Catch
            Finally
                ' Placing the print call in Finally guarantees it runs even when the JSON cannot
                ' be parsed.
                Me.PrintRequest(content)
            End Try
        End Sub

        ''' <summary>
        ''' Отправляет на печать пакет запросов
        ''' </summary>
        ''' <param name="content">Контент для печати</param>
        Public Sub PrintRequest(ByVal content As String) Implements IManagerTaskPropsExternal.PrintRequest
            ' Prints the HTML package on a background worker while this method waits. The form is
            ' disabled and a progress window is shown until the completion handler re-enables it.
            bw_editWordArgs = New BackgroundWorker()

            bw_editWordArgs.WorkerSupportsCancellation = True
            AddHandler bw_editWordArgs.DoWork, New DoWorkEventHandler(AddressOf bw_PrintRequest_DoWork)
            AddHandler bw_editWordArgs.RunWorkerCompleted, New RunWorkerCompletedEventHandler(AddressOf bw_PrintRequest_RunWorkerCompleted)

            ' The worker was created on the line above, so IsBusy is false here and the run always
            ' starts.
            If Not bw_editWordArgs.IsBusy Then
                Me.Enabled = False
                Progress.Start(Me, "Печать запросов", "Формируем название файла", True, False)
                bw_editWordArgs.RunWorkerAsync(content)
            End If

            ' DoEvents keeps the UI responsive while blocking this call, so the script call
            ' returns only after printing has finished.
            Do While bw_editWordArgs.IsBusy = True
                System.Windows.Forms.Application.DoEvents()
            Loop
        End Sub

        ''' <summary>
        ''' Runs after DoWork ends whether it succeeded or not; it does not read e.Error, since
        ''' DoWork reports its own errors through Progress.ShowError.
        ''' </summary>
        Private Sub bw_PrintRequest_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
            Progress.CloseP()
            Me.Enabled = True
        End Sub

        Public Function GetLastMailOutNumber() As String Implements IManagerTaskPropsExternal.GetLastMailOutNumber
            Try
                Dim manualMailOutId As Guid = managProcId

                Dim sysProvider As ITimeProvider = New SimpleTimeProvider()

                'Номер исходящего
                Dim mailOutLastNumber = MailOutBO.GetNextMailNumberSimply(manualMailOutId) - 1
                'Количество исходящих
                Dim countMail As Long = MailOutBO.GetCountMail(manualMailOutId)
                'Количество исходящих за текущий год
                Dim countMailCurrentYear As Long = MailOutBO.GetCountMailInYear(manualMailOutId, sysProvider)
                ' Serialized as a three-element JSON array: last number, total outgoing count, and
                ' outgoing count for the current year as counted with a SimpleTimeProvider.
                Return New JavaScriptSerializer().Serialize(New Long() {mailOutLastNumber, countMail, countMailCurrentYear})
            Catch ex As Exception
                Throw New Exception("Ошибка при получении последнего номера исходящего")
            End Try

        End Function

        ''' <summary>
        ''' Добавляет в таблицу MailOut сформированный запрос
        ''' </summary>
        ''' <param name="jsonString">Строка в json-формате</param>
        Public Sub AddToMailOut(ByVal jsonString As String) Implements IManagerTaskPropsExternal.AddToMailOut
            ' Expects a JSON array of objects with senderName, shortSenderName, address,
            ' mailOutNumber and title. Each element becomes a row via the six-argument AddMailOut,
            ' where title selects the request type; afterwards the panel is closed and the
            ' outgoing-mail section of this case is shown, with a wait cursor around the slow
            ' parts.
            Try
                Dim manualMailOutId As Guid = managProcId
                Me.Cursor = Cursors.WaitCursor

                Dim srlzr As Object() = New JavaScriptSerializer().DeserializeObject(jsonString)

                Dim mailNumbers As String() = New String() {}

                For Each o As IDictionary(Of String, Object) In srlzr

                    Dim senderName = String.Empty
                    Dim address = String.Empty
                    Dim mailOutNumber = String.Empty
                    Dim title = String.Empty
                    ' Failures are ignored silently. Fields are read in order, so if the
                    ' shortSenderName check throws, address, number and title all stay empty for
                    ' that row.
                    Try
                        senderName = CType(o("senderName"), String)
                        ' Long names are swapped for the short one only if the short one fits.
                        ' Example: a 160-character full name with a 40-character short name stores
                        ' the short name; if both exceed 145, the full name is kept.
                        If senderName.Length > 145 AndAlso CType(o("shortSenderName"), String).Length <= 145 Then
                            senderName = CType(o("shortSenderName"), String)
                        End If
                        address = CType(o("address"), String)
                        mailOutNumber = CType(o("mailOutNumber"), String)
                        title = CType(o("title"), String)
                    Catch ex As Exception
                        ' Возникла ошибка при получении параметров. Ничего существенного не произошло
                    End Try

                    Array.Resize(mailNumbers, mailNumbers.Length + 1)
                    ' Read outside the inner Try, so an element without mailOutNumber stops the
                    ' batch; the outer handler logs it and rethrows it wrapped.
                    mailNumbers(mailNumbers.Length - 1) = CType(o("mailOutNumber"), String)

                    AddMailOut(senderName, address, title, DateTime.Now, mailOutNumber, manualMailOutId)
                Next
                ' The cursor is reset before the panel is closed and set to waiting again for the
                ' section switch and refresh.
                Me.Cursor = Cursors.Default

                AMABaseController.Instance.DoCommand("ServiceCloseManagerTaskPropsPanel")
                Me.Cursor = Cursors.WaitCursor

                If manualMailOutId <> CType(AMABaseController.Instance, MainController).AMAState.ManProcId Then
                    CType(AMABaseController.Instance, MainController).SelectManagerProcedure(managerId, deptorId, procedureId)
                End If

                AMABaseController.Instance.DoCommand("MailSection")
                AMABaseController.Instance.DoCommand("MailOutSection")
                AMAState.CurrentSection = "MailOutSection"
                AMABaseController.Instance.DoCommand("Refresh")


                Me.Cursor = Cursors.Default

            Catch ex As Exception
                ' The cursor is restored before rethrowing so the form is not left with a wait
                ' cursor after a failure.
                Me.Cursor = Cursors.Default
                _log_.ErrorFormat("Ошибка при добавлении записей об исходящих при пакетной генерации запросов {0}", ex.Message)
                Throw New Exception("Ошибка при добавлении записей об исходящих при пакетной генерации запросов ", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Clears the grid selection, then selects each data row whose _mail_no cell text equals
        ''' one of the given numbers; numbers with no matching row are skipped.
        ''' </summary>
        Private Sub SelectCurrentRowsMailGrid(ByVal numbers As Object())
            Dim grid = AMAState.ContentView.ContentViewState.GridControl.Grid
            grid.SelectedRows.Clear()

            For Each n As String In numbers
                ' The loop value is copied to a local that the lambda below captures for its
                ' comparison.
                Dim tempN = n
                Dim row = grid.DataRows.Cast(Of Xceed.Grid.DataRow)().FirstOrDefault(Function(r) CType(r, Xceed.Grid.CellRow).Cells("_mail_no").Value.ToString() = tempN)
                If row IsNot Nothing Then
                    grid.SelectedRows.Add(row)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Writes one request row built from a target name passed in documentName, which ends up in
        ''' strSendDate. That name chooses the document name, a numeric request type, whether the
        ''' row appears in the report and its report wording; an entry is then written to the change
        ''' log.
        ''' </summary>
        Private Sub AddMailOut(ByVal senderName As String, ByVal senderAddress As Object, ByVal documentName As Object, ByVal sent As DateTime, ByVal mailOutNumber As Object, ByVal manualMailOutId As Guid)
            Dim strSenderName = String.Empty
            Dim strSenderAddress = String.Empty
            Dim strMailOutNumber = String.Empty
            Dim strSendDate = String.Empty
            ' Nothing arguments become empty strings so the later string comparisons and
            ' SetDbValue calls never see Nothing.
            If senderName IsNot Nothing Then
                strSenderName = senderName.ToString()
            End If

            If senderAddress IsNot Nothing Then
                strSenderAddress = senderAddress.ToString()
            End If

            If mailOutNumber IsNot Nothing Then
                strMailOutNumber = mailOutNumber.ToString()
            End If

            If documentName IsNot Nothing Then
                strSendDate = documentName.ToString()
            End If

            Dim mailOutSet As MailOutDS = New MailOutDS()

            Dim mailOutRow As MailOutDS.MailOutRow = MailOutBO.NewMailOutRow(mailOutSet)
            DBCommon.SetDbValue(mailOutRow, "manproc_id", Util.FormatGuid(manualMailOutId), DBCommon.DBTypeEnum.Guid)
            DBCommon.SetDbValue(mailOutRow, "is_list", "False", DBCommon.DBTypeEnum.Boolean)

            DBCommon.SetDbValue(mailOutRow, "send_date", Util.GetDate(sent.Date, Util.DateFormat.ddtfSql), DBCommon.DBTypeEnum.Date)

            DBCommon.SetDbValue(mailOutRow, "mail_number", strMailOutNumber, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(mailOutRow, "receipt_date", String.Empty, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(mailOutRow, "sender", strSenderName, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(mailOutRow, "sender_address", strSenderAddress, DBCommon.DBTypeEnum.String)
            ' The envelope type is set only when the setting is non-empty; otherwise the column
            ' keeps the default from NewMailOutRow.
            Dim registryType As String = Settings.Instance.AMailRegistryTypeEnvelope
            If Not String.IsNullOrEmpty(registryType) Then
                DBCommon.SetDbValue(mailOutRow, "type_envelope", registryType, DBCommon.DBTypeEnum.String)
            End If

            Dim typeRequest As Integer = 0
            Dim newDocumentName As String = String.Empty


            ' Exact, case-sensitive checks pick the document name prefix. Example: "Коммерсант"
            ' gives "Заявка-договор в Коммерсант", "ЕГРЮЛ" gives "Заявление в ЕГРЮЛ", and "ИФНС"
            ' gives "Запрос в ИФНС".
            If strSendDate.Equals("Коммерсант") Then
                newDocumentName = "Заявка-договор в " & strSendDate
            ElseIf strSendDate.Equals("ЕГРЮЛ") Then
                newDocumentName = "Заявление в " & strSendDate
            Else
                newDocumentName = "Запрос в " & strSendDate
            End If

            '#Region "Тип запроса из меню действий"
            Select Case strSendDate.ToLower()
                ' The lower-cased target picks the request type, and some cases also replace the
                ' document name. Example: "Росреестр" becomes "росреестр", giving type 12 and
                ' "Уведомление в Росреестр". A target that matches no case keeps type 0 and the
                ' name built above.
                Case "ифнс"
                    typeRequest = 1
                Case "гибдд"
                    typeRequest = 2
                Case "фсс"
                    typeRequest = 5
                Case "сфр"
                    typeRequest = 33
                    newDocumentName = "Запрос в СФР"
                Case "ссп"
                    typeRequest = 7
                Case "гимс"
                    typeRequest = 8
                Case "гостехнадзор"
                    typeRequest = 9
                Case "росимущество"
                    typeRequest = 10
                Case "руководителю"
                    newDocumentName = "Запрос руководителю должника"
                    typeRequest = 11
                Case "росреестр"
                    typeRequest = 12
                    newDocumentName = "Уведомление в " & strSendDate
                Case "должнику"
                    newDocumentName = "Запрос должнику"
                    typeRequest = 13
                Case "егрн"
                    typeRequest = 14
                Case "загс"
                    typeRequest = 15
                Case "бти"
                    typeRequest = 16
                Case "роспатент"
                    typeRequest = 17
                Case "ломбард"
                    typeRequest = 18
                Case "службу занятости"
                    typeRequest = 19
                Case "администрацию"
                    typeRequest = 20
                Case "работодателю"
                    newDocumentName = "Запрос работодателю"
                    typeRequest = 21
                Case "ростехнадзор"
                    typeRequest = 22
                Case "росавиацию"
                    typeRequest = 23
                Case "бки"
                    typeRequest = 24
                ' Matches the target АО "НСИС" including its straight quotes, once lower-cased.
                Case "ао ""нсис"""
                    typeRequest = 25
                Case "росгвардию"
                    typeRequest = 26
                Case "увм"
                    typeRequest = 27
                Case "егрюл"
                    typeRequest = 28
                Case "цкки через бки"
                    typeRequest = 31
                Case ""

            End Select

            '#End Region

            DBCommon.SetDbValue(mailOutRow, "type_request", typeRequest, DBCommon.DBTypeEnum.Integer)

            ' These types, plus the ЕГРЮЛ and Коммерсант targets, are kept out of the report;
            ' every other row is marked for the report and gets its wording from GetReportString,
            ' which may be an empty string.
            If typeRequest = 5 OrElse
                    typeRequest = 6 OrElse
                    typeRequest = 7 OrElse
                    typeRequest = 12 OrElse
                    typeRequest = 15 OrElse
                    typeRequest = 31 OrElse
                    typeRequest = 33 OrElse
                    strSendDate.Equals("ЕГРЮЛ") OrElse
                    strSendDate.Equals("Коммерсант") Then
                DBCommon.SetDbValue(mailOutRow, "include_report", "False", DBCommon.DBTypeEnum.Boolean)

            Else
                DBCommon.SetDbValue(mailOutRow, "include_report", "True", DBCommon.DBTypeEnum.Boolean)
                DBCommon.SetDbValue(mailOutRow, "report_string", GetReportString(typeRequest, strSenderName, newDocumentName), DBCommon.DBTypeEnum.String)
            End If
            DBCommon.SetDbValue(mailOutRow, "document_name", newDocumentName, DBCommon.DBTypeEnum.String)

            mailOutSet.MailOut.AddMailOutRow(mailOutRow)
            ' The row is logged only after Create has written it, so a failed insert leaves no log
            ' entry.
            MailOutBO.Create(mailOutSet)

            'Лог
            Dim logsControl As LogsController = New LogsController()
            ' The log records the current user, this case and a text built by DescribeMailOutRow
            ' from the stored row values.
            logsControl.AddLogsToRow(mailOutRow, "Создана запись ", DescribeMailOutRow(mailOutRow), WorkspaceState.CurrentUser.Id, managProcId)
            logsControl.SaveLogsToDB(Nothing)
        End Sub

        ''' <summary>
        ''' Получить шаблон информации о запросе для логирования
        ''' </summary>
        Public Function DescribeMailOutRow(ByVal mailRow As MailOutDS.MailOutRow) As String

            ' Builds a one-line summary: number, document name, recipient and short send date,
            ' plus the report wording in quotes when include_report is set. Example start: "Номер
            ' исх. 12, Запрос в ИФНС, получатель X, дата отправки ...".
            Dim text As String = String.Empty
            text += "Номер исх. " + mailRow.mail_number
            text += ", " + mailRow.document_name
            text += ", получатель " + mailRow.sender
            text += ", дата отправки " & mailRow.send_date.ToShortDateString
            If mailRow.include_report Then
                text += ", установлен признак отображения в отчёте"
                text += ", формулировка для отчёта: """ + mailRow.report_string + """"
            End If
            Return text
        End Function

        ''' <summary>
        ''' Получить шаблон текста для отчета
        ''' </summary>
        Private Function GetReportString(ByVal typeRequest As Integer, ByVal senderName As String, ByVal documentName As String) As String

            ' Returns fixed or declined wording for request types 17, 3, 11 and 13 only; every
            ' other type gets an empty string.
            Dim reportString As String = String.Empty


            Select Case typeRequest
                Case 17
                    ' The sender name is declined to the ablative case before being placed into
                    ' the sentence.
                    reportString = String.Format("Направлен запрос об имеющихся у должника исключительных правах на результаты интеллектуальной деятельности в {0}", GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(senderName, Padezh.Ablative))
                Case 3
                    reportString = String.Format("Направлен запрос в {0} о наличии денежных средств на счете", GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(senderName, Padezh.Ablative))
                Case 11
                    ' For type 11 the wording depends on the procedure kind: one fixed sentence
                    ' for the new observation procedure, another for the new competitive
                    ' proceedings, and for any other kind a generic sentence with the sender name
                    ' in the genitive case.
                    If procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew) Then
                        reportString = "Направлено уведомление органам управления должника об ограничениях и обязанностях должника в ходе наблюдения в соответствии со ст. 64 Федерального закона «О несостоятельности (банкротстве)» от 26.10.2002 г. № 127-ФЗ, а также запрошены сведения об имеющемся имуществе должника."
                    ElseIf procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew) Then
                        reportString = "Направлен запрос руководителю должника с требованием предоставить сведения об имеющемся имуществе должника и обеспечить передачу бухгалтерской и иной документации должника, печатей, штампов, материальных и иных ценностей конкурсному управляющему на основании абз. 2 п. 2 ст. 126 Федерального закона «О несостоятельности (банкротстве)» от 26.10.2002 г. № 127-ФЗ."

                    Else
                        reportString = String.Format("Направлен запрос об имеющемся имуществе должника руководителю должника {0}", GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(senderName, Padezh.Genitive))
                    End If
                Case 13
                    ' Type 13 gets wording only in the property realization procedure; in other
                    ' procedures it stays empty.
                    If procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization) Then
                        reportString = "Направлен запрос должнику с требованием предоставить сведения об имеющемся имуществе должника и обеспечить передачу финансовому управляющему всех имеющихся банковских карт, ценных бумаг, товарно-материальных и иных ценностей."
                    End If
                Case Else
            End Select


            Return reportString
        End Function

        ''' <summary>
        ''' Runs on the worker thread: writes the HTML passed as the argument to a uniquely named
        ''' UTF-8 file in the temp folder, reports progress, and prints it through ComBO with this
        ''' panel as owner. Any exception is shown through Progress.ShowError instead of reaching
        ''' the completion handler.
        ''' </summary>
        Private Sub bw_PrintRequest_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
            Try
                Dim fileName = "Пакет_запросов_для_" & PathHelper2.ReplaceInvalidFileNameChars(notdebtorName, "_"c) & "_" & DateTime.UtcNow.Ticks.ToString()


                Dim documentPath = Path.Combine(Path.GetTempPath(), String.Format("{0}.html", fileName))

                Progress.ShowMessage($"В файле{vbCrLf}""{documentPath}""")
                Progress.ShowMessage("Формируем HTML файл..")

                Using sw As New StreamWriter(documentPath, False, System.Text.Encoding.UTF8)
                    sw.Write(e.Argument.ToString())
                End Using

                Progress.ShowMessage("..Сформировали HTML файл.")

                ComBO.PrintHtmlWordDocument(documentPath, Me, True, Nothing)
            Catch ex As Exception
                Progress.ShowError(Me, ex.Message, ex)
            End Try
        End Sub

        ''' <summary>
        ''' Возвращает свойства задачи
        ''' </summary>
        Public Function GetTaskProps() As String Implements IManagerTaskPropsExternal.GetTaskProps
            Return Me._taskProps
        End Function

        ''' <summary>
        ''' Получить обрабатываемое сообщение ЕФРСБ
        ''' </summary>
        Public Function GetElrolorMessageText() As String Implements IManagerTaskPropsExternal.GetElrolorMessageText
            Return Me._elrolorMessageText
        End Function

        ''' <summary>
        ''' Отмечает задачу как выполненную
        ''' </summary>
        ''' <param name="taskId">Идентификатор задачи</param>
        ''' <param name="mailNumber">Номер исходящего</param>
        ''' <returns>Результат выполнения</returns>
        Public Function OnCompleteTask(ByVal taskId As String, ByVal mailNumber As String, ByVal refreshProp As Boolean, ByVal taskDate As String) As Boolean Implements IManagerTaskPropsExternal.OnCompleteTask
            ' An invalid task id throws here, before any statistics are sent or the task is
            ' touched.
            Dim id = New Guid(taskId)


            Try
                GoogleAnalytics.Instance.SendAction("Отметить задачу как выполнена", SECTION_ARBITRAL_DPM)

                ' The scan check parses the task properties inside the same Try, so a parse
                ' failure is only logged and does not stop marking the task done.
                If GetIsScan() Then
                    CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.dmssAutoReports, Nothing)
                End If
            Catch ex As Exception
                _log_.ErrorFormat("Ошибка при отправке статистики на Google: {0}", ex)
            End Try


            ' The task is marked done for the current user with the date string from the page.
            AMAState.MainForm.ManagerTaskController.MarkTaskDone(id, taskDate, WorkspaceState.CurrentUser.Id)

            ' The court content is refreshed only when the page asks for it; mailNumber is passed
            ' through to the refresh.
            If refreshProp Then
                AMAState.MainForm.RefreshCourtContent(mailNumber)
            End If


            ' Returns True whenever it gets this far; failures in MarkTaskDone propagate to the
            ' caller rather than producing False.
            Return True
        End Function

        ''' <summary>
        ''' Проверяет, относится ли задача к проведению собрания кредиторов
        ''' </summary>
        Private Function GetIsScan() As Boolean
            ' Deserializes the stored task properties and compares the lower-cased
            ' КраткаяФормулировка value. Example: "Провести СК" becomes "провести ск" and matches;
            ' without that key the result is False.
            Dim srlz = New JavaScriptSerializer()
            Dim taskProps As Dictionary(Of String, Object) = srlz.Deserialize(Of Dictionary(Of String, Object))(Me._taskProps)
            If taskProps.ContainsKey("КраткаяФормулировка") Then
                Dim formulationName As String = taskProps("КраткаяФормулировка").ToString()
                If IsNothing(formulationName) = False Then
                    formulationName = formulationName.ToLower()
                End If

                Return formulationName = "провести ск" OrElse formulationName = "провести 1ск"
            End If

            Return False
        End Function

        ''' <summary>
        ''' Отметить задачу как пропущенную
        ''' </summary>
        ''' <param name="taskId">Идентификатор задачи</param>
        ''' <returns>Результат выполнения</returns>
        Public Function OnForcedIgnoreTask(ByVal taskId As String, ByVal mailNumber As String, ByVal refreshProp As Boolean, ByVal taskDate As String) As Boolean Implements IManagerTaskPropsExternal.OnForcedIgnoreTask
            ' Same flow as OnCompleteTask, except that the task is recorded as ignored and no scan
            ' check is made; an invalid task id throws before anything else happens.
            Dim id = New Guid(taskId)


            Try
                GoogleAnalytics.Instance.SendAction("Пропустить задачу", SECTION_ARBITRAL_DPM)
            Catch ex As Exception
                _log_.ErrorFormat("Ошибка при отправке статистики на Google: {0}", ex)
            End Try

            AMAState.MainForm.ManagerTaskController.IgnoreTask(id, taskDate, WorkspaceState.CurrentUser.Id)

            If refreshProp Then
                AMAState.MainForm.RefreshCourtContent(mailNumber)
            End If

            Return True
        End Function

        Public Function CloseTaskPropsPanel() As Boolean Implements IManagerTaskPropsExternal.CloseTaskPropsPanel
            Try
                ' The stored panel index is reset to -1 before the close command is sent.
                Settings.Instance.AManagerTaskPropsIndex = -1


                Try
                    GoogleAnalytics.Instance.SendAction("Закрыть панель со свойствами задачи", SECTION_ARBITRAL_DPM)
                Catch ex As Exception
                    _log_.ErrorFormat("Ошибка при отправке статистики на Google: {0}", ex)
                End Try
                AMABaseController.Instance.DoCommand("ServiceCloseManagerTaskPropsPanel")

                Return True
            Catch ex As Exception
                ' Any failure outside the analytics call is logged, shown to the user and reported
                ' to the script as False.
                _log_.Error("Ошибка при закрытии окна с информацией по задаче " + ex.Message)

                Alert.Error("Ошибка при закрыти формы свойств задачи", ex)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Проверяет, можно ли запустить перенос данных
        ''' </summary>
        ''' <returns></returns>
        Public Function ShowWarningIfDataTransferCannotStart() As Boolean Implements IManagerTaskPropsExternal.ShowWarningIfDataTransferCannotStart
            Return AMAState.MainForm.ManagerTaskController.ShowBlockingMessageIfNeeded()
        End Function

        ''' <summary>
        ''' Проверяет сообщение в ЕФРСБ
        ''' </summary>
        ''' <param name="taskId">Идентификатор задачи</param>
        ''' <param name="debtorId">Идентификатор дела</param>
        ''' <returns>Возвращает текст сообщения</returns>
        Public Function CheckElrolorMessage(ByVal taskId As String, ByVal debtorId As String) As String Implements IManagerTaskPropsExternal.CheckElrolorMessage
            ' The debtorId argument is used as a case id: it is the key of the case lookup and is
            ' also passed as the case Guid to GetEfrsbMessagesJson. The debtor row is then loaded
            ' through the case's deptor_id.
            Dim id = New Guid(taskId)
            Dim manprocDs = ManagerProcedureBO.GetByManProcId(New Guid(debtorId))
            Dim manprocRow = manprocDs.ManagerProcedure(0)

            Dim debtorDs = DeptorBO.GetById(manprocRow.deptor_id)
            Dim debtorRow = debtorDs.Deptor(0)


            Try
                GoogleAnalytics.Instance.SendAction("Проверить и получить сообщение из ЕФРСБ", SECTION_ARBITRAL_DPM)
            Catch ex As Exception
                _log_.ErrorFormat("Ошибка при отправке статистики на Google: {0}", ex)
            End Try

            Return AMAState.MainForm.ManagerTaskController.GetEfrsbMessagesJson(id, New Guid(debtorId), debtorRow)
        End Function

        ''' <summary>
        ''' Возвращает информацию о задаче
        ''' </summary>
        ''' <returns></returns>
        Public Function GetViewContent() As String Implements IManagerTaskPropsExternal.GetViewContent
            ' Newtonsoft honors the JsonProperty names on the model, so the page receives Russian
            ' keys such as "должник" and "управляющий".
            Return JsonConvert.SerializeObject(GetPacketRequestContentModel())
        End Function

        ''' <summary>
        ''' Возвращает информацию о задаче
        ''' </summary>
        ''' <returns></returns>
        Public Function GetBankContent() As String Implements IManagerTaskPropsExternal.GetBankContent
            Return JsonConvert.SerializeObject(GetBankRequestContentModel())
        End Function

        ''' <summary>
        ''' Возвращает модель данных для пакета запросов
        ''' </summary>
        ''' <returns></returns>
        Private Function GetPacketRequestContentModel() As PacketRequestContentModel

            ' Gathers debtor, manager and procedure info plus the case fields the request
            ' templates need. Fields never assigned here, such as КДЛ, подписьАУ and
            ' selectedRequests, are serialized with their default values.
            Dim manprocDs = ManagerProcedureBO.GetByManProcId(managProcId)
            Dim manProcRow = manprocDs.ManagerProcedure(0)
            Dim maskMailOut As String = String.Empty

            ' The mask is passed on only when it has non-whitespace content; otherwise the page
            ' gets an empty string.
            If Not manProcRow.Ismask_mail_outNull() AndAlso Not String.IsNullOrEmpty(manProcRow.mask_mail_out.Trim()) Then
                maskMailOut = manProcRow.mask_mail_out
            End If

            Dim nowDate As DateTime = DateTime.Now

            ' DeclarationDate is empty when the column is DBNull, otherwise its date text from
            ' StringDBValue. ReportingAccountingType is always "1", and both now values come from
            ' one clock reading, e.g. "dd.MM.yyyy" and "dd.MM.yyyy HH:mm".
            Return New PacketRequestContentModel With {
                    .DebtorInfo = GetDebtorInfo(),
                    .ManagerInfo = GetManagerInfo(),
                    .ProcedureInfo = GetProcedureInfo(),
                    .DeclarationDate = IIf(IsDBNull(manProcRow("declaration_date")), String.Empty, DBCommon.StringDBValue(manProcRow, "declaration_date", DBCommon.DBTypeEnum.Date)),
                    .ReportingAccountingType = "1",
                    .IsSpouseRequest = _isSpouseRequest,
                    .MailOutMask = maskMailOut,
                    .NowDate = nowDate.ToString("dd.MM.yyyy"),
                    .NowDateTime = nowDate.ToString("dd.MM.yyyy HH:mm")
                }
        End Function

        ''' <summary>
        ''' Изменяет параметры управляющего
        ''' </summary>
        ''' <param name="jsonResult"></param>
        ''' <returns></returns>
        Public Function UpdateManagerParametrs(ByVal jsonResult As String) As String Implements IManagerTaskPropsExternal.UpdateManagerParametrs
            ' Applies the manager data edited on the page to the manager row and saves it. Empty
            ' strings never overwrite stored passport, tax, phone or email values. Any exception,
            ' including a JSON parse error, is caught and returned to the script as a failed
            ' result holding the message.
            Dim result As String
            Dim errString As String = String.Empty

            Dim managerInfo As ManagerFullInfo = New ManagerFullInfo()

            Try
                managerInfo = JsonConvert.DeserializeObject(Of ManagerFullInfo)(jsonResult)
                Dim managerSet As ManagerDS = ManagerBO.GetById(Me.managerId)
                Dim managerRow As ManagerDS.ManagerRow = managerSet.Manager(0)

                If Not String.IsNullOrEmpty(managerInfo.PassportGivenBy) Then
                    managerRow.passport_given = managerInfo.PassportGivenBy
                End If

                If Not String.IsNullOrEmpty(managerInfo.PassportNumber) Then
                    managerRow.passport_number = managerInfo.PassportNumber
                End If

                If Not String.IsNullOrEmpty(managerInfo.PassportSerial) Then
                    managerRow.passport_series = managerInfo.PassportSerial
                End If

                If Not String.IsNullOrEmpty(managerInfo.INN) Then
                    managerRow.inn = managerInfo.INN
                End If

                If Not String.IsNullOrEmpty(managerInfo.SNILS) Then
                    managerRow.snils = managerInfo.SNILS
                End If

                If Not String.IsNullOrEmpty(managerInfo.Phone) Then
                    managerRow.phone = managerInfo.Phone
                End If

                If Not String.IsNullOrEmpty(managerInfo.Email) Then
                    managerRow.email = managerInfo.Email
                End If

                ' The home address is written both as separate columns and as a JSON address
                ' model. The model's full address is filled only when AddressString is non-empty.
                If Not managerInfo.HomeAddressPart Is Nothing Then
                    Dim hAddressPart As ManagerAddressPart = managerInfo.HomeAddressPart
                    Dim hAddress As AddressModel = New AddressModel()
                    hAddress.субъект.text = hAddressPart.Region
                    hAddress.город.text = hAddressPart.City
                    hAddress.индекс = hAddressPart.PostIndex
                    hAddress.улица.text = hAddressPart.Street
                    hAddress.дом = hAddressPart.House
                    hAddress.корпус = hAddressPart.Building
                    hAddress.квартира = hAddressPart.Housing

                    managerRow.h_region = hAddressPart.Region
                    managerRow.h_city = hAddressPart.City
                    managerRow.h_index = hAddressPart.PostIndex
                    Dim hAddressList As String() = {hAddressPart.Street, hAddressPart.House, hAddressPart.Building, hAddressPart.Housing}
                    ' The street line joins only the non-blank parts. Example: Street "Ленина",
                    ' House "5", Building "" and Housing "12" give "Ленина, 5, 12"; if all are
                    ' blank, h_address is left unchanged.
                    If hAddressList.Any(Function(x) Not String.IsNullOrWhiteSpace(x)) Then
                        managerRow.h_address = String.Join(", ", hAddressList.Where(Function(x) Not String.IsNullOrWhiteSpace(x)))
                    End If

                    ' новый параметры адреса
                    If Not String.IsNullOrEmpty(hAddressPart.AddressString) Then
                        hAddress.полныйАдрес = hAddressPart.AddressString
                    End If

                    managerRow.h_address_json = JsonConvert.SerializeObject(hAddress)
                End If

                ' For the postal address AddressString is copied as given, so a null or empty
                ' value clears c_address and the model's full address.
                If Not managerInfo.PostAddressPart Is Nothing Then
                    Dim cAddressPart As ManagerAddressPart = managerInfo.PostAddressPart
                    Dim cAddress As AddressModel = New AddressModel()
                    cAddress.субъект.text = cAddressPart.Region
                    cAddress.город.text = cAddressPart.City
                    cAddress.индекс = cAddressPart.PostIndex
                    cAddress.улица.text = cAddressPart.Street
                    cAddress.дом = cAddressPart.House
                    cAddress.корпус = cAddressPart.Building
                    cAddress.квартира = cAddressPart.Housing
                    cAddress.полныйАдрес = cAddressPart.AddressString
                    managerRow.c_address = cAddressPart.AddressString
                    managerRow.corresp_address_json = JsonConvert.SerializeObject(cAddress)
                End If

                ' The legal address keeps region and city only when their objects are present; the
                ' null-conditional street read lets a missing street simply drop out of the joined
                ' line.
                If Not managerInfo.JuridicalAddress Is Nothing Then
                    Dim aAddress As ManagerAddress = managerInfo.JuridicalAddress
                    If Not aAddress.Subject Is Nothing Then
                        managerRow.a_region = aAddress.Subject.Text
                    End If

                    If Not aAddress.City Is Nothing Then
                        managerRow.a_city = aAddress.City.Text
                    End If

                    managerRow.a_index = aAddress.PostIndex
                    Dim aAddressList As String() = {aAddress.Street?.Text, aAddress.House, aAddress.Building, aAddress.Housing}
                    If aAddressList.Any(Function(x) Not String.IsNullOrWhiteSpace(x)) Then
                        managerRow.a_address = String.Join(", ", aAddressList.Where(Function(x) Not String.IsNullOrWhiteSpace(x)))
                    End If
                End If

                ' SRO fields are written only when both the SRO object and its Info are present;
                ' they then overwrite the stored values even if empty.
                If Not managerInfo.SRO Is Nothing AndAlso Not managerInfo.SRO.Info Is Nothing Then
                    Dim sroInfo As SroInfo = managerInfo.SRO.Info
                    managerRow.memberof = sroInfo.Title
                    managerRow.shortsro = sroInfo.ShortTitle
                    managerRow.sro_inn = sroInfo.INN
                    managerRow.sro_ogrn = sroInfo.OGRN
                    managerRow.member_no = sroInfo.RegNumber

                    If Not sroInfo.Address Is Nothing Then
                        Dim sroAddressModel As AddressModel = New AddressModel()
                        Dim sroAddr As SroAddress = sroInfo.Address
                        sroAddressModel.индекс = sroAddr.PostIndex
                        sroAddressModel.субъект.text = sroAddr.Subject
                        sroAddressModel.город.text = sroAddr.City
                        sroAddressModel.улица.text = sroAddr.Street
                        ' The SRO full address is composed from index, region, city and street and
                        ' stored both inside the JSON model and as plain text.
                        sroAddressModel.полныйАдрес = StringUtils.GetFullAddress(sroAddressModel.индекс, sroAddressModel.субъект.text, sroAddressModel.город.text, sroAddressModel.улица.text)

                        managerRow.sro_address_json = JsonConvert.SerializeObject(sroAddressModel)
                        managerRow.sro_address = sroAddressModel.полныйАдрес
                    End If
                End If

                ManagerBO.Update(managerSet)
            Catch ex As Exception
                errString = ex.Message
            End Try

            ' An empty error text means the save succeeded; otherwise the message goes back inside
            ' a ResultOrError with False.
            If String.IsNullOrEmpty(errString) Then
                result = JsonConvert.SerializeObject(New App.Interop.ResultHolder(Of Boolean)(True))
            Else
                result = JsonConvert.SerializeObject(New App.Messaging.ResultOrError(Of Boolean, String)(False, errString))
            End If

            Return result
        End Function

        ''' <summary>
        ''' Стратует публикацию на ЕФРСБ
        ''' </summary>
        ''' <param name="taskId">Идентификатор задачи</param>
        ''' <param name="manProdId">Идентификатор дела</param>
        Public Sub StartElrolorPublish(ByVal taskId As String, ByVal manProdId As String, ByVal elrolorClassName As String) Implements IManagerTaskPropsExternal.StartElrolorPublish
            ' Publishes a message for the task's case according to the task's secondary type;
            ' types with no automatic sending offer to open the account page instead. All errors
            ' are logged here and never reach the script.
            Try
                Dim id = New Guid(manProdId)
                Dim manprocDs = ManagerProcedureBO.GetByManProcId(id)
                Dim manprocRow = manprocDs.ManagerProcedure(0)
                Dim currentTask = AMAState.MainForm.ManagerTaskController.FindTaskByGuid(New Guid(taskId))

                Select Case currentTask.Тип.Второстепенный
                    Case "О_введении_процедуры"
                        OBVEVO.Interop.Elrolor.PostElrolorMessage(manprocRow.manager_id, manprocRow.procedure_id, manprocRow.deptor_id, Nothing, elrolorClassName)
                        ' After a procedure-start message, usage statistics are sent only for the
                        ' new competitive proceedings and property realization procedures.
                        If manprocRow.procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew) Then
                            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.dmssEditCourtBankKU, Nothing)
                        ElseIf manprocRow.procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization) Then
                            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.dmssEditCourtBankFU, Nothing)
                        End If
                    Case "О_собрании_кредиторов"
                        ' The current creditors' meeting is chosen by debtor kind: builder debtors
                        ' use the builder creditors meeting type, all others the ordinary one.
                        Dim assembly As AssemblyDS = AssemblyBO.GetCurrentAssemblyDS(id, CType(IIf(DeptorBO.IsBuilder(manprocRow.deptor_id, Nothing), AssemblyType.BuilderCreditors, AssemblyType.Creditors), AssemblyType))

                        GARTARO.Data.CS.CreditorMeeting.ElrolorMeetingMessages.AssemblyMessage(New GARTARO.Data.CS.CreditorMeeting.AssemblyAdapter(assembly), manprocRow.manager_id, manprocRow.procedure_id, manprocRow.deptor_id, Nothing, elrolorClassName)
                    Case "О_результатах_собрания_кредиторов"
                        Dim assembly As AssemblyDS = AssemblyBO.GetCurrentAssemblyDS(id, CType(IIf(DeptorBO.IsBuilder(manprocRow.deptor_id, Nothing), AssemblyType.BuilderCreditors, AssemblyType.Creditors), AssemblyType))
                        GARTARO.Data.CS.CreditorMeeting.ElrolorMeetingMessages.AssemlbyResultMessage(New GARTARO.Data.CS.CreditorMeeting.AssemblyAdapter(assembly), manprocRow.manager_id, manprocRow.procedure_id, manprocRow.deptor_id, Nothing, elrolorClassName)
                    Case Else
                        ' For any other task type the user is asked whether to open the personal
                        ' account; only a Yes answer opens it.
                        If System.Windows.Forms.MessageBox.Show("Автоматическая отправка сообщения " & currentTask.Тип.Второстепенный & " не реализована. Открыть личный кабинет на ЕФРСБ?", "Открыть личный кабинет на ЕФРСБ", System.Windows.Forms.MessageBoxButtons.YesNo) = System.Windows.Forms.DialogResult.Yes Then
                            OBVEVO.Interop.Elrolor.ElrolorAuth(manprocRow.manager_id)
                        End If
                End Select


                Try
                    GoogleAnalytics.Instance.SendAction("Запуск публикации сообщения в ЕФРСБ", SECTION_ARBITRAL_DPM)
                Catch ex As Exception
                    _log_.Error("Ошибка при отправке статистики", ex)
                End Try
            Catch ex As Exception
                _log_.Error("Произошла ошибка при публикации сообщения на ЕФРСБ из ДПМ", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Отправляет на редактирование пакет запросов в Word
        ''' </summary>
        ''' <param name="jsonText">Запросы</param>
        Public Sub OpenRequestWordArgs(ByVal jsonText As String, ByVal requestText As String) Implements IManagerTaskPropsExternal.OpenRequestWordArgs
            ' Same pattern as PrintRequestArgs: the JSON array of request types only labels the
            ' statistics, any failure there is swallowed, and the Finally block always opens the
            ' package in Word.
            Try
                Dim consultArr = New JavaScriptSerializer().Deserialize(Of String())(jsonText)
                If consultArr IsNot Nothing And consultArr.Length > 0 Then
                    Dim concatStr = New StringBuilder()
                    For Each consult As String In consultArr
                        concatStr.AppendFormat("{0}_", consult)
                    Next

                    ' передадим статистику по использованию
                    Try
                        GoogleAnalytics.Instance.SendAction("Открыть пакет запросов в MS Word", "Редактирование", concatStr.ToString())
                    Catch ex As Exception
                        _log_.ErrorFormat("Ошибка при отправке статистики: {0}", ex)
                    End Try
                End If
            Catch
            Finally
                OpenRequrestWord(requestText)
            End Try
        End Sub

        ''' <summary>
        ''' Проверяет и создает рабочую папку ДПМ. Возвращает название сгенерированного имени файла (сохраняется в рабочей папке)
        ''' </summary>
        ''' <param name="letterTitle">Тема отправки письма</param>
        ''' <returns></returns>
        Private Function CreateDMPFolderAndReturnFilePath(ByVal letterTitle As String) As String
            ' Returns a unique name, not a path: the title gets a numeric suffix that grows while
            ' a directory with that name exists in the case's outgoing-mail folder. Example: if
            ' "T_1" and "T_2" exist, "T_3" is returned. ProcessOpenWork later stores the document
            ' in a directory with this name, which is why directories are checked.
            Dim attention As Integer = 1
            Dim nameConcat = letterTitle + "_" + attention.ToString()
            'Получаем название рабочей папки в зависимости от текущего дела банкротства
            Dim ServerFolder As String = CorrespondenceFolders.GetMailTypeFolder(ManagerProcedureBO.GetByManProcId(managProcId).ManagerProcedure(0).manproc_id, DBCommon.MailTypeEnum.MailOut)
            ' проверяем есть ли он на сервере
            If Not Directory.Exists(ServerFolder) Then
                ' создаем его
                Directory.CreateDirectory(ServerFolder)
            End If

            Dim filePath As String = Path.Combine(ServerFolder, nameConcat)
            While Directory.Exists(filePath)
                attention += 1
                nameConcat = letterTitle + "_" + attention.ToString()
                filePath = Path.Combine(ServerFolder, nameConcat)
            End While

            Return nameConcat
        End Function

        ''' <summary>
        ''' Возвращает текст для тэга img
        ''' </summary>
        ''' <param name="origImgName">Имя оригинального файла</param>
        ''' <param name="newWidth">Длина</param>
        ''' <param name="newHight">Высота</param>
        ''' <returns></returns>
        Public Function BuildEmbeddedImageTag(ByVal origImgName As String, ByVal newWidth As Integer, ByVal newHight As Integer, ByVal prList As ArrayList, ByVal workFolder As String) As String
            ' Produces VML markup that Word reads and a plain img fallback for other readers, both
            ' pointing into the _files folder. The shape id is the list count before this call,
            ' padded to four digits, and the image name is appended to prList, which later feeds
            ' the image manifest. Example: with 1 entry in prList the id is "0001".
            Dim id As String = String.Format("{0:0000}", prList.Count)
            Dim barcodesHtml As StringBuilder = New StringBuilder()
            barcodesHtml.Append("<!--[if gte vml 1]>")
            barcodesHtml.Append(String.Concat("<v:shape id=""_x0000_i", id, """"))
            barcodesHtml.Append("type=""#_x0000_t75""")
            barcodesHtml.Append(String.Concat("style='width:", newWidth, "px; height:", newHight, "px; color: ffffff;'"))
            barcodesHtml.Append("o:allowoverlap=""f"">")
            barcodesHtml.Append(String.Concat("<v:imagedata src=""", workFolder, "\", origImgName, """ o:title=""img", id, """ />"))
            barcodesHtml.Append("</v:shape>")
            barcodesHtml.Append("<![endif]-->")
            barcodesHtml.Append("<![if !vml]>")
            barcodesHtml.Append(String.Concat("<img src=""", workFolder, "\", origImgName, """ v:shapes=""_x0000_i", id, """>"))
            barcodesHtml.Append("<![endif]>")
            prList.Add(origImgName)

            Return barcodesHtml.ToString()
        End Function

        ''' <summary>
        ''' Печать данных на конверт
        ''' </summary>
        ''' <param name="json">jsonData</param>
        Public Sub PrintEnvelopes(ByVal json As String) Implements IManagerTaskPropsExternal.PrintEnvelopes
            ' Expects a JSON array of objects with optional name, address and index keys; a
            ' missing key gives an empty field. An empty array shows nothing, and any failure is
            ' replaced by a generic exception without the original cause.
            Try
                Dim list As List(Of Dictionary(Of String, String)) = New JavaScriptSerializer().Deserialize(Of List(Of Dictionary(Of String, String)))(json)

                If list.Count > 0 Then
                    ' The array is sized to the list count up front, and index fills it in input
                    ' order.
                    Dim envelopeList As GALRIRIX.PrintEnvelope.Data() = New GALRIRIX.PrintEnvelope.Data(list.Count - 1) {}

                    Dim index As Integer = 0

                    For Each partnerProps As Dictionary(Of String, String) In list
                        Dim envelopeData As GALRIRIX.PrintEnvelope.Data = New GALRIRIX.PrintEnvelope.Data()

                        Dim deptorRow As DeptorDS.DeptorRow
                        If partnerProps.ContainsKey("name") Then
                            Dim name As String = partnerProps("name")
                            envelopeData.ToName = name
                            ' Declension runs only when the setting is on and the name has no
                            ' quotes of any kind; otherwise the name is printed as given.
                            If Settings.Instance.AUseMorpher AndAlso name.IndexOf(""""c) = -1 AndAlso name.IndexOf("«") = -1 AndAlso name.IndexOf("»") = -1 Then
                                Dim proc As New Склонятель
                                Dim Сущ As IСклоняемое = proc.Проанализировать(name, New Признак() {})
                                ' If the analyser cannot parse the name, the undeclined name stays
                                ' on the envelope.
                                If Сущ IsNot Nothing Then

                                    Dim isFio As Boolean = Сущ.ЯвляетсяФИО
                                    ' A non-zero РодЧисло is passed on as the male flag for
                                    ' declining personal names.
                                    Dim isMaleGender = CInt(Сущ.РодЧисло) <> 0

                                    ' Names starting with "ИП ", "ООО " or "ПАО " are treated as
                                    ' organization names even when the analyser reports a personal
                                    ' name.
                                    If name.StartsWith("ИП ") OrElse name.StartsWith("ООО ") OrElse name.StartsWith("ПАО ") Then
                                        isFio = False
                                    End If


                                    ' Personal names go to the accusative case through the
                                    ' exclusion-aware name routine; other names through the
                                    ' general text declension.
                                    envelopeData.ToName = IIf(isFio, ExclusionWordsName.GetFIOToPadezh(name, Padezh.Accusative, isMaleGender),
                                                             GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(name, Padezh.Accusative))

                                End If
                            End If
                        Else
                            envelopeData.ToName = String.Empty
                        End If

                        If partnerProps.ContainsKey("address") Then
                            envelopeData.ToAddr = partnerProps("address")
                        Else
                            envelopeData.ToAddr = String.Empty
                        End If

                        If partnerProps.ContainsKey("index") Then
                            envelopeData.ToIndex = partnerProps("index")
                        Else
                            envelopeData.ToIndex = String.Empty
                        End If

                        ' The debtor row is loaded again for every recipient and passed with the
                        ' manager and procedure ids to fill the sender side of the envelope.
                        deptorRow = DeptorBO.GetById(deptorId).Deptor(0)
                        EnvelopeBuilder.FillFromAddress(envelopeData, managerId, procedureId, AddressKind.DefaultAddress, deptorRow)


                        envelopeList(index) = envelopeData
                        index = index + 1
                    Next

                    GALRIRIX.PrintEnvelopeAPI.PrintEnvelope.ShowPrintPreview(Me, envelopeList)
                    Try
                        GoogleAnalytics.Instance.SendAction("Печать конвертов", "ДПМ")
                    Catch ex As Exception
                        _log_.ErrorFormat("Ошибка при отправки статистики: {0}", ex)
                    End Try
                End If
            Catch ex As Exception
                Throw New Exception("Ошибка при печати конвертов")
            End Try
        End Sub

        ''' <summary>
        ''' Runs on the worker thread: turns the request HTML into a Word document saved in the
        ''' case's outgoing-mail folder and opens it. Barcode images are written to a temp _files
        ''' folder and embedded, Word-specific head links are added, the HTML is converted, then a
        ''' logo and image manifest are written. Only PathTooLongException is caught here.
        ''' </summary>
        Public Sub ProcessOpenWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
            Try

                Dim requestsString = e.Argument.ToString()

                ' The generated name also names the final storage directory, so the suffix from
                ' CreateDMPFolderAndReturnFilePath keeps packages from sharing a directory.
                Dim fileName = CreateDMPFolderAndReturnFilePath("Пакет_запросов_для_" & PathHelper2.ReplaceInvalidFileNameChars(notdebtorName, "_"c) & "_" & DateTime.UtcNow.ToShortDateString())
                Dim documentPath = Path.Combine(Path.GetTempPath(), String.Format("{0}.html", fileName))
                ' The resources folder sits next to the temp HTML file and uses the "<name>_files"
                ' convention that the VML and link paths below refer to.
                Dim resDir = Path.Combine(Path.GetTempPath(), String.Format("{0}_files", fileName))

                If Not Directory.Exists(resDir) Then
                    Directory.CreateDirectory(resDir)
                End If

                'Дополнительные изображения
                Progress.ShowMessage("Подготавливаем изображения для шаблона..")
                Dim prList As New ArrayList()
                ' Any failure while preparing images is swallowed, so the package is still
                ' produced, only without some replaced images.
                Try
                    Dim imgList As New List(Of String) From {
                        "egrul_barcode_1.png", "egrul_barcode_2.png", "egrul_barcode_2-2.png",
                        "egrul_barcode_3.png", "egrul_barcode_4.png", "egrul_barcode_5.png",
                        "egrul_barcode_6.png", "egrul_barcode_7.png"
                    }

                    Dim newImg = IconList.GetImage("egrul_barcode_1.png")
                    For Each img As String In imgList
                        Select Case img
                            Case "egrul_barcode_1.png"
                                newImg = IconList.GetImage("egrul_barcode_1.png")
                            Case "egrul_barcode_2.png"
                                newImg = IconList.GetImage("egrul_barcode_2.png")
                            Case "egrul_barcode_2-2.png"
                                newImg = IconList.GetImage("egrul_barcode_2-2.png")
                            Case "egrul_barcode_3.png"
                                newImg = IconList.GetImage("egrul_barcode_3.png")
                            Case "egrul_barcode_4.png"
                                newImg = IconList.GetImage("egrul_barcode_4.png")
                            Case "egrul_barcode_5.png"
                                newImg = IconList.GetImage("egrul_barcode_5.png")
                            Case "egrul_barcode_6.png"
                                newImg = IconList.GetImage("egrul_barcode_6.png")
                            Case "egrul_barcode_7.png"
                                newImg = IconList.GetImage("egrul_barcode_7.png")
                        End Select

                        Dim imaPath = Path.Combine(resDir, img)
                        newImg.Save(imaPath, Imaging.ImageFormat.Png)

                        ' The name is added before BuildEmbeddedImageTag, which adds it again, so
                        ' shape ids advance by two. Example: the first image gets id "0001" and
                        ' the second "0003".
                        prList.Add(img)

                        Dim imgText = BuildEmbeddedImageTag(img, 115, 48, prList, fileName & "_files")

                        ' Replaces the placeholder img tag that carries the image name in data-src
                        ' with the embedded markup; all such tags for that image are replaced.
                        requestsString = Regex.Replace(requestsString, "<img data-src='" & img & "' src='.*?'/>", imgText)
                    Next
                Catch ex As Exception

                End Try
                Progress.ShowMessage("..Подготовили изображения для шаблона")
                'Конец доп изображений

                requestsString = Regex.Replace(requestsString, "<html", "<html xmlns:v=""urn:schemas-microsoft-com:vml"" xmlns:o=""urn:schemas-microsoft-com:office:office""")

                ' Links to filelist.xml and editdata.mso and the VML behavior style are inserted
                ' before each <style> tag, only when the page has a style block and no file list
                ' link yet.
                If Not requestsString.Contains("filelist.xml") AndAlso requestsString.Contains("<style>") Then
                    Dim HeadStyles As String = "<link rel=""File-List"" href=""" & fileName & "_files\filelist.xml"">"
                    HeadStyles = HeadStyles & "<link rel=""Edit-Time-Data"" href=""" & fileName & "_files\editdata.mso"">"
                    HeadStyles = HeadStyles & "<!--[if !mso]><style>v\:* {behavior:url(#default#VML);}</style><![endif]-->"
                    requestsString = Regex.Replace(requestsString, "<style>", HeadStyles & "<style>")
                End If

                Progress.ShowMessage("Формируем HTML файл..")
                Using sw As New StreamWriter(documentPath, False, System.Text.Encoding.UTF8)
                    sw.Write(requestsString)
                End Using

                Progress.ShowMessage("..Сформировали HTML файл.")

                ' The HTML is converted to a Word file, and its path is kept so it can be copied
                ' or opened directly.
                Dim tmpWordPath = ComBO.HtmlToWord(documentPath, True, False)

                GeneratorUtil.WriteLogo(managerId, resDir, prList)
                ' The manifest lists every name collected in prList, so images added through
                ' BuildEmbeddedImageTag and the logo are included.
                GeneratorUtil.WriteImageManifest(prList, Util.ConvertLongToGuid(166), resDir, resDir)

                Dim filePath As String = Path.Combine(Me.GetFolderPath(fileName), fileName + ".doc")
                ' Paths of up to 254 characters are copied into the case folder, which gets a
                ' hidden read-only copy as well; longer paths open the temp Word file directly, so
                ' nothing is stored in the case folder.
                If filePath.Length <= 254 Then
                    Dim dirPath As String = Path.GetDirectoryName(filePath)
                    If Not Directory.Exists(dirPath) Then
                        Directory.CreateDirectory(dirPath)
                    End If

                    ' An existing file at the target path is overwritten.
                    File.Copy(tmpWordPath, filePath, True)

                    SetAsReadOnly(filePath)
                    ComBO.OpenWordDocument(filePath, True, False, False, False, False, "")
                Else
                    ComBO.OpenWordDocument(tmpWordPath, True, False, False, False, False, "")
                End If

            Catch ex As PathTooLongException
                Alert.Warning(Me, ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Makes a hidden, read-only copy next to the file by putting "orig." before the last
        ''' extension. Example: "C:\mail\Пакет.doc" gets the copy "C:\mail\Пакет.orig.doc".
        ''' </summary>
        Private Sub SetAsReadOnly(FilePath As String)
            Dim arr As String() = FilePath.Split(New Char() {"."c})
            arr(arr.Count - 1) = "orig." + arr(arr.Count - 1)

            Dim copyFilePath As String = String.Join(".", arr)
            File.Copy(FilePath, copyFilePath)

            File.SetAttributes(copyFilePath, File.GetAttributes(copyFilePath) Or FileAttributes.ReadOnly Or FileAttributes.Hidden)
        End Sub

        ''' <summary>
        ''' Ensures the case's outgoing-mail folder exists and returns the path of a subfolder named
        ''' after the title; the subfolder itself is created by the caller.
        ''' </summary>
        Private Function GetFolderPath(letterTitle As String) As String

            Dim ServerFolder As String = CorrespondenceFolders.GetMailTypeFolder(ManagerProcedureBO.GetByManProcId(managProcId).ManagerProcedure(0).manproc_id, DBCommon.MailTypeEnum.MailOut)
            ' проверяем есть ли он на сервере
            If Not Directory.Exists(ServerFolder) Then
                Directory.CreateDirectory(ServerFolder)
            End If

            ServerFolder = Path.Combine(ServerFolder, letterTitle)
            Return ServerFolder
        End Function

        ''' <summary>
        ''' Same blocking-worker scheme as PrintRequest, but the work is ProcessOpenWork. The form
        ''' stays disabled with a progress window until OnOpenWorkCompleted runs, and the DoEvents
        ''' loop holds the script call until then.
        ''' </summary>
        Public Sub OpenRequrestWord(ByVal content As String) Implements IManagerTaskPropsExternal.OpenRequrestWord
            bw_editWordArgs = New BackgroundWorker()

            bw_editWordArgs.WorkerSupportsCancellation = True
            AddHandler bw_editWordArgs.DoWork, New DoWorkEventHandler(AddressOf ProcessOpenWork)
            AddHandler bw_editWordArgs.RunWorkerCompleted, New RunWorkerCompletedEventHandler(AddressOf OnOpenWorkCompleted)

            If Not bw_editWordArgs.IsBusy Then
                Me.Enabled = False
                Progress.Start(Me, "Редактирование шаблона", "Формируем название файла", True, False)
                bw_editWordArgs.RunWorkerAsync(content)
            End If

            Do While bw_editWordArgs.IsBusy = True
                System.Windows.Forms.Application.DoEvents()
            Loop
        End Sub

        ''' <summary>
        ''' Открывает сообщение ЕФРСБ для редактирования
        ''' </summary>
        Public Sub OpenFedresursMessageLink(ByVal id As String) Implements IManagerTaskPropsExternal.OpenFedresursMessageLink
            ' The message id is appended to the base link from settings without further checks.
            Process.Start(String.Format("{0}/MessageWindow.aspx?ID={1}", Settings.Instance.FedresursLink, id))
        End Sub

        ''' <summary>
        ''' Closes the progress window and re-enables the form whatever the outcome of
        ''' ProcessOpenWork.
        ''' </summary>
        Public Sub OnOpenWorkCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
            Progress.CloseP()
            Me.Enabled = True
        End Sub


        ''' <summary>
        ''' Thin wrappers that load full info for the cached debtor, manager and case ids; each call
        ''' queries again, so the models always reflect the current data.
        ''' </summary>
        Private Function GetDebtorInfo() As DebtorFullInfo
            Return DeptorBO.GetDebtorInfo(Me.deptorId)
        End Function

        Private Function GetManagerInfo() As ManagerFullInfo
            Return ManagerBO.GetManagerInfo(Me.managerId)
        End Function

        Private Function GetProcedureInfo() As ManagerProcedureInfo
            Return OBVEVO.Data.BO.ManagerProcedureBO.GetManagerProcedureInfo(Me.managProcId)
        End Function

        Private Function GetBankRequestContentModel() As BankRequestContentModel
            Dim procedure = GetProcedureInfo()

            ' OperationType is 0 when the procedure kind is "наблюдение" and 1 for every other
            ' kind; the accounts are cast to a list of objects for serialization.
            Return New BankRequestContentModel() With {
                    .DebtorInfo = GetDebtorInfo(),
                    .ManagerInfo = GetManagerInfo(),
                    .ProcedureInfo = procedure,
                    .Accounts = CType(DeptorAccountBO.GetDebtorAccountsInfo(deptorId), List(Of Object)),
                    .OperationType = (If(procedure.видПроцедуры = "наблюдение", 0, 1))
                }
        End Function
#End Region

#Region " Methods implemented from IManagerTaskPropsExternal "


        Public Function GetVersion() As String Implements IManagerTaskPropsExternal.GetVersion
            Return Settings.Instance.PRODUCT_VERSION_FULL
        End Function

        Public Sub OpenUrl(ByVal url As String) Implements IManagerTaskPropsExternal.OpenUrl
            ' Only http and https addresses are opened; anything else from script, including empty
            ' strings, is ignored.
            If Not String.IsNullOrEmpty(url) AndAlso (url.StartsWith("https://") OrElse url.StartsWith("http://")) Then
                System.Diagnostics.Process.Start(url)
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Resolves the workspace state through the controller singleton on every access instead of
        ''' caching it.
        ''' </summary>
        Protected ReadOnly Property AMAState() As WorkspaceState
            Get
                Return CType(AMABaseController.Instance, MainController).AMAState
            End Get
        End Property


        ''' <summary>
        ''' Payload for the packet request page, serialized by Newtonsoft using the JsonProperty
        ''' names; fields not filled by GetPacketRequestContentModel go out as null or false.
        ''' </summary>
        Private Class PacketRequestContentModel
            ''' <summary>
            ''' Должник
            ''' </summary>
            <Newtonsoft.Json.JsonProperty("должник")>
            Public DebtorInfo As DebtorFullInfo

            ''' <summary>
            ''' Управляющий
            ''' </summary>
            <Newtonsoft.Json.JsonProperty("управляющий")>
            Public ManagerInfo As ManagerFullInfo

            ''' <summary>
            ''' Процедура
            ''' </summary>
            <Newtonsoft.Json.JsonProperty("процедура")>
            Public ProcedureInfo As ManagerProcedureInfo

            ''' <summary>
            ''' Дата приема заявления
            ''' </summary>
            <Newtonsoft.Json.JsonProperty("датаПриемаЗаявления")>
            Public DeclarationDate As String

            ''' <summary>
            ''' Тип отчетной бух. документации
            ''' </summary>
            <Newtonsoft.Json.JsonProperty("отчетныйБухТип")>
            Public ReportingAccountingType As String

            ''' <summary>
            ''' Признак запросов по супруге
            ''' </summary>
            <Newtonsoft.Json.JsonProperty("запросыПоСупругам")>
            Public IsSpouseRequest As Boolean

            ''' <summary>
            ''' Признак запросов по субсидиарной ответственности
            ''' </summary>
            <Newtonsoft.Json.JsonProperty("запросыПоСубсидиарке")>
            Public IsSubsidiaryRequest As Boolean

            ''' <summary>
            ''' Маска номера исходящего
            ''' </summary>
            <Newtonsoft.Json.JsonProperty("mailOutMask")>
            Public MailOutMask As String

            ''' <summary>
            ''' Текущая дата
            ''' </summary>
            <Newtonsoft.Json.JsonProperty("nowDate")>
            Public NowDate As String

            ''' <summary>
            ''' Текущая дата и время
            ''' </summary>
            <Newtonsoft.Json.JsonProperty("nowDateTime")>
            Public NowDateTime As String

            ''' <summary>
            ''' Контролирующие лица
            ''' </summary>
            <Newtonsoft.Json.JsonProperty("КДЛ")>
            Public ControlPersonInfo As ArrayList

            ''' <summary>
            ''' Подпись АУ
            ''' </summary>
            <Newtonsoft.Json.JsonProperty("подписьАУ")>
            Public ManagerSign As String

            ''' <summary>
            ''' Выбранный запрос
            ''' </summary>
            <Newtonsoft.Json.JsonProperty("selectedRequests")>
            Public SelectedRequests As DBCommon.RequestTypeEnum()
        End Class

        ''' <summary>
        ''' Payload for the bank request page; its keys come from the JsonProperty names, and
        ''' ManagerSign is never assigned in this class.
        ''' </summary>
        Private Class BankRequestContentModel
            ''' <summary>
            ''' Должник
            ''' </summary>
            <Newtonsoft.Json.JsonProperty("должник")>
            Public DebtorInfo As DebtorFullInfo

            ''' <summary>
            ''' Управляющий
            ''' </summary>
            <Newtonsoft.Json.JsonProperty("управляющий")>
            Public ManagerInfo As ManagerFullInfo

            ''' <summary>
            ''' Процедура
            ''' </summary>
            <Newtonsoft.Json.JsonProperty("процедура")>
            Public ProcedureInfo As Object

            ''' <summary>
            ''' Счета должника
            ''' </summary>
            <Newtonsoft.Json.JsonProperty("счета")>
            Public Accounts As List(Of Object)

            ''' <summary>
            ''' Тип операции на запрос
            ''' </summary>
            <Newtonsoft.Json.JsonProperty("типОперации")>
            Public OperationType As Integer

            ''' <summary>
            ''' Подпись АУ
            ''' </summary>
            <Newtonsoft.Json.JsonProperty("подписьАУ")>
            Public ManagerSign As String
        End Class
    End Class
End Namespace
