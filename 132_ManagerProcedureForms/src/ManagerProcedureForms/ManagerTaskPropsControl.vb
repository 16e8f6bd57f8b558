' Hosts an embedded browser page and hands itself to that page as its scripting object, so the
' page's script calls the public IManagerTaskPropsExternal methods to read data and to start
' desktop actions. The constructor takes the manager, procedure and debtor ids from one procedure
' row, and every later callback reads those fields instead of asking the page again. Data reaches
' the page as JSON strings, such as content models, the SRO list and mail counters. The page sends
' JSON back, such as mail-out batches, manager parameters and envelope lists, which is saved
' through the BO classes or turned into print and Word jobs. Printing and Word building run on the
' shared worker field while the calling method pumps messages until the job ends. After mail-out
' rows are saved, the control closes its panel, reselects its own procedure if the main window
' shows another one, and switches to the outgoing mail section.
Option Explicit On

Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports OBVEVO.Analytics
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports OBVEVO.Common.Util
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.ManagerProcedure.Controllers
Imports OBVEVO.Domain.Address
Imports OBVEVO.Domain.Manager
Imports OBVEVO.Domain.ManagerProcedure
Imports OBVEVO.Reports
Imports OBVEVO.Reports.BO
Imports OBVEVO.UIBase
Imports ErrorEventArgs = OBVEVO.UIBase.ErrorEventArgs

Namespace ManagerProcedureForms
    <System.Runtime.InteropServices.ComVisible(True)>
    Partial Public Class ManagerTaskPropsControl
        Implements OBVEVO.WebForms.Interfaces.IManagerTaskPropsExternal

        Public RequestArgs As String()
        ''' <summary>
        ''' JSON text of the current task, set by the hosting code. GetTaskProps returns it to the
        ''' page unchanged, and IsDatamartStatisticEnabled parses it as a dictionary on every call.
        ''' </summary>
        Public TaskProps As String = Nothing
        ''' <summary>
        ''' Returned as is to the page by GetElrolorMessageText. Nothing in this class writes it, so
        ''' the page only sees what the host assigned.
        ''' </summary>
        Public ElrolorMessageText As String = Nothing
        ''' <summary>
        ''' Read once in the constructor and used only to build packet file names, after invalid
        ''' path characters are replaced with "_". A rename of the debtor after construction does
        ''' not reach those names.
        ''' </summary>
        Private _deptorName As String
        Private _manProcId As Guid
        Private _managerId As Guid
        Private _deptorId As Guid
        Private _procedureId As Guid
        ''' <summary>
        ''' Nothing here assigns it, so it keeps its initial False and goes to the page as the
        ''' запросыПоСупругам flag of the packet model.
        ''' </summary>
        Private ReadOnly _isSpouseRequest As Boolean = False
        ''' <summary>
        ''' Label passed with the analytics actions sent from this panel, so they can be grouped
        ''' together.
        ''' </summary>
        Private Const TASKBOX_GOOGLE_LABEL As String = "ДПМ"
        Private ReadOnly _logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(ManagerTaskPropsControl))
        ''' <summary>
        ''' Shared by PrintRequest and OpenRequrestWord. Each of those calls replaces it with a
        ''' fresh BackgroundWorker before starting a job.
        ''' </summary>
        Private worker As BackgroundWorker

        ''' <summary>
        ''' Reads row 0 of the procedure, so an unknown manProcId throws before the control is built.
        ''' The ids are set before InitializeComponent and before the page can call back.
        ''' </summary>
        Public Sub New(deptorId As Guid, manProcId As Guid)
            _manProcId = manProcId
            Dim managerProcedure As ManagerProcedureDS.ManagerProcedureRow = CType(ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure.Rows(0), ManagerProcedureDS.ManagerProcedureRow)
            _managerId = managerProcedure.manager_id
            _procedureId = managerProcedure.procedure_id
            _deptorId = deptorId
            ' Fetched once here and kept for the control's lifetime. Only the packet file names in
            ' PrintBank, worker_DoWork and BuildWordDocumentAsync use it.
            _deptorName = DeptorBO.GetDeptorName(deptorId, Nothing, Nothing)

            InitializeComponent()

            ' Lets the page's script reach this control's public methods. The WebBrowser control
            ' requires the scripting object to be COM-visible, which is why the class carries
            ' ComVisible(True).
            wbTaskProps.ObjectForScripting = Me
            ' Blocks dropping a file onto the browser, which would otherwise navigate away from
            ' the task page and lose the script's state.
            wbTaskProps.AllowWebBrowserDrop = False
            ' Script errors on the page are not suppressed, so the browser can show its own error
            ' dialog for them.
            wbTaskProps.ScriptErrorsSuppressed = False
            wbTaskProps.IsWebBrowserContextMenuEnabled = False
        End Sub

        Public Function GetSroJson() As String Implements OBVEVO.WebForms.Interfaces.IManagerTaskPropsExternal.GetSroJson
            ' Each list item is handled as a string-keyed dictionary and must have an "stitle"
            ' entry. The title is shortened in place, so the serialized list carries the altered
            ' titles.
            Dim lst = OBVEVO.Analytics.API.ContactAPI.Instance.GetSROList()

            For Each item In lst
                Dim sro = CType(item, IDictionary(Of String, Object))
                ' Example: "Некоммерческое Партнёрство «Альфа»" becomes "НП «Альфа»". Titles
                ' without that exact phrase pass through unchanged.
                Dim x = Replace(CStr(sro("stitle")), "Некоммерческое Партнёрство", "НП")
                sro("stitle") = x
            Next
            Dim json As New System.Web.Script.Serialization.JavaScriptSerializer()
            Return json.Serialize(lst)
        End Function

        Public Function GetSroNameToPadezh(text As String) As String Implements OBVEVO.WebForms.Interfaces.IManagerTaskPropsExternal.GetSroNameToPadezh
            ' The case is fixed at Nominative, so the only effect is the normalisation done by
            ' GetTextToPadezh on the unquoted part of the name.
            Dim padezhValue As OBVEVO.Domain.Declension.Padezh = OBVEVO.Domain.Declension.Padezh.Nominative
            Dim temp As String = String.Empty
            ' Only names that begin with "Ассоциация" or "Союз" go through declension; any other
            ' text comes back exactly as given. A Nothing argument throws here, on StartsWith.
            If text.StartsWith("Ассоциация") OrElse text.StartsWith("Союз") Then
                ' When quotes are present, only the text before the first quote is declined and
                ' the quoted tail is appended unchanged. A straight double quote takes precedence,
                ' then «, then ». Example: "Союз «Бета»" is split into "Союз " (declined) and
                ' "«Бета»" (kept).
                If text.IndexOf(""""c) > -1 OrElse text.IndexOf("«") > -1 OrElse text.IndexOf("»") > -1 Then
                    If text.IndexOf(""""c) > -1 Then
                        temp = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(text.Substring(0, text.IndexOf(""""c)), padezhValue)
                        temp &= text.Substring(text.IndexOf(""""c))
                    ElseIf text.IndexOf("«") > -1 Then

                        temp = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(text.Substring(0, text.IndexOf("«")), padezhValue)
                        temp &= text.Substring(text.IndexOf("«"))

                    Else
                        temp = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(text.Substring(0, text.IndexOf("»")), padezhValue)
                        temp &= text.Substring(text.IndexOf("»"))
                    End If
                Else
                    ' With no quote characters at all, the whole name is passed to the declension
                    ' routine.
                    temp = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(text, padezhValue)
                End If
            Else
                temp = text
            End If
            Return temp
        End Function

        Public Function GetDateTimeNow() As String Implements OBVEVO.WebForms.Interfaces.IManagerTaskPropsExternal.GetDateTimeNow
            ' Uses the local clock and the current culture's short date format, so the page
            ' receives the date in the same format the desktop application shows.
            Return DateTime.Now.ToShortDateString()
        End Function

        ''' <summary>
        ''' Сохраняем дату приема заявления в БД
        ''' </summary>
        ''' <param name="dateTimeAcceptance"></param>
        Public Sub SaveDateAcceptanceApp(dateTimeAcceptance As String) Implements OBVEVO.WebForms.Interfaces.IManagerTaskPropsExternal.SaveDateAcceptanceApp

            ' The procedure dataset is loaded fresh on every call. The page's string is handed to
            ' SetDbValue typed as Date, so any parsing or null handling of the text is left to
            ' DBCommon.
            Dim managerProcedure As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(_manProcId)

            DBCommon.SetDbValue(managerProcedure.ManagerProcedure(0), "declaration_date", dateTimeAcceptance, DBCommon.DBTypeEnum.Date)

            ManagerProcedureBO.Update(managerProcedure, Nothing)
        End Sub

        Public Sub OpenProcedureDocCopy() Implements OBVEVO.WebForms.Interfaces.IManagerTaskPropsExternal.OpenProcedureDocCopy
            Dim manProcRow = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)
            ' When procedure_start is not set, the method does nothing and shows no message.
            If Not manProcRow.Isprocedure_startNull Then
                Dim dateStart = manProcRow.procedure_start
                Dim manProcId = manProcRow.manproc_id

                'открываем копию документа, открывающего процедуру
                Dim doc As Global.GARTARO.Domain.CourtDocInfo = Nothing
                ' The document linked directly to the procedure is preferred. The lookup by start
                ' date and procedure id at the next step only runs when there is no link or the
                ' linked document is not found.
                If Not manProcRow.Isopen_proc_court_doc_idNull Then
                    doc = CourtDocumentsBO.GetCourtDocumentsInfoById(manProcRow.open_proc_court_doc_id)
                End If

                If IsNothing(doc) Then
                    doc = CourtDocumentsBO.GetCourtDocByDateAndManProcId(dateStart, manProcId)
                End If

                Dim docfullpath As String = Nothing
                If doc IsNot Nothing Then
                    docfullpath = CourtDocumentsBO.GetCourtDocFullPath(doc)
                End If
                ' Both a missing path and a path whose file is gone from disk lead to the same
                ' warning, which names the procedure start date, and then to an early return.
                If String.IsNullOrEmpty(docfullpath) OrElse Not File.Exists(docfullpath) Then
                    Alert.Warning(Me, "Файл определения суда о введении процедуры на дату " & dateStart.ToShortDateString & " не найден диске.")
                    Return
                End If
                ' Opens the court document with whatever application the shell associates with its
                ' file type.
                Process.Start(docfullpath)
            End If

        End Sub

        Private Sub MyBase_Load(sender As Object, e As EventArgs) Handles Me.Load
            ' The page is loaded only when the control is shown, so every page callback runs after
            ' the constructor has already set the ids.
            wbTaskProps.Navigate(OBVEVO.WebForms.Helpers.PathHelper.ManagerTaskPropsHtmlPath)
        End Sub

        Public Sub LogError(message As String) Implements OBVEVO.WebForms.Interfaces.IManagerTaskPropsExternal.LogError
            ' The message is passed as an argument to "{0}" rather than as the format string, so
            ' braces inside text sent by the page cannot break the formatting.
            _logger.ErrorFormat("{0}", message)
        End Sub

        Public Sub LogDebug(message As String) Implements OBVEVO.WebForms.Interfaces.IManagerTaskPropsExternal.LogDebug
            _logger.DebugFormat("{0}", message)
        End Sub

        Public Sub DoUpdateManagerTasks() Implements OBVEVO.WebForms.Interfaces.IManagerTaskPropsExternal.DoUpdateManagerTasks
            ' An empty string is passed here, while OnCompleteTask and OnForcedIgnoreTask pass the
            ' page's ga value to the same refresh.
            AMAState.MainForm.RefreshCourtContent("")
        End Sub

        Public Sub AddBankToMailOut(arg As String) Implements OBVEVO.WebForms.Interfaces.IManagerTaskPropsExternal.AddBankToMailOut
            Try
                Dim manProcId As Guid = _manProcId
                ' arg must be a JSON array of objects using the Russian keys read below. A
                ' non-array top level fails this cast and is rethrown by the outer handler under
                ' the generic outgoing-number message.
                Dim obj = DirectCast(New System.Web.Script.Serialization.JavaScriptSerializer().DeserializeObject(arg), Object())
                Dim arrays = New String() {}
                Dim ManagerProcedureGuid As Guid

                For Each elem As IDictionary(Of String, Object) In obj

                    Dim bankName As String = String.Empty
                    Dim senderName As String = String.Empty
                    Dim address As String = String.Empty
                    Dim mailOutNumber As String = String.Empty

                    ' A missing key stops reading at that point, but the row is still created with
                    ' whatever fields were filled before it. For example, if "адрес" is absent,
                    ' the bank and sender names are kept while the address and outgoing number
                    ' stay empty.
                    Try
                        bankName = CStr(elem("наименованиеБанка"))

                        ' The short bank name becomes the sender when it is non-empty, otherwise
                        ' the full name is used. The document name always uses the full name.
                        If Not String.IsNullOrEmpty(CStr(elem("краткоеНаименованиеБанка"))) Then
                            senderName = CStr(elem("краткоеНаименованиеБанка"))
                        Else
                            senderName = CStr(elem("наименованиеБанка"))
                        End If

                        address = CStr(elem("адрес"))
                        mailOutNumber = CStr(elem("номерИсходящего"))

                    Catch parseEx As Exception
                        _logger.Error("Ошибка при получении данных о запросах в банк")
                    End Try

                    Array.Resize(arrays, arrays.Length + 1)

                    arrays(arrays.Length - 1) = mailOutNumber

                    ' Each element becomes its own database insert with today's date. Rows saved
                    ' before a later failure stay in the database.
                    AddBankRequestRow(bankName, senderName, address, "Запрос в банк", DateTime.Now, mailOutNumber, manProcId)
                Next

                ' The panel is closed first. The main window's current procedure is then compared
                ' with this control's own, and the main window is switched back if the user has
                ' selected a different procedure meanwhile, so the new rows show in the list.
                AMABaseController.Instance.DoCommand("ServiceCloseManagerTaskPropsPanel")
                ManagerProcedureGuid = DirectCast(AMABaseController.Instance, MainController).AMAState.ManProcId
                If manProcId <> ManagerProcedureGuid Then
                    DirectCast(AMABaseController.Instance, MainController).SelectManagerProcedure(_managerId, _deptorId, _procedureId, Nothing)
                End If

                ' The sections are opened in this order, the current section is recorded, and only
                ' then is Refresh issued, so the refresh repaints the outgoing mail list.
                AMABaseController.Instance.DoCommand("MailSection")
                AMABaseController.Instance.DoCommand("MailOutSection")

                AMAState.CurrentSection = "MailOutSection"
                AMABaseController.Instance.DoCommand("Refresh")

            Catch ex As Exception
                Throw New Exception("Ошибка при получении номера исходящего", ex)
            End Try
        End Sub

        Private Sub AddBankRequestRow(bankName As String, senderName As String, address As String, documentType As String, sendDate As Date, mailOutNumber As String, manProcId As Guid)
            Try
                Dim typeRequest As Integer = 0
                Dim mailOutRow As MailOutDS.MailOutRow

                ' Only the "Запрос в банк" type maps to a code (3). Any other type leaves 0, which
                ' is written as an empty value for type_request further down.
                Select Case documentType
                    Case "Запрос в банк"
                        typeRequest = 3
                End Select

                ' Each call builds its own dataset holding one row and creates it at once, so a
                ' batch of banks produces one insert per bank.
                Dim mailOutDs As New MailOutDS()
                mailOutRow = MailOutBO.NewMailOutRow(mailOutDs)

                DBCommon.SetDbValue(mailOutRow, "manproc_id", FormatGuid(manProcId), DBCommon.DBTypeEnum.Guid)
                DBCommon.SetDbValue(mailOutRow, "is_list", "False", DBCommon.DBTypeEnum.Boolean)
                ' Only the date part of sendDate is stored. The time of day from DateTime.Now is
                ' dropped.
                DBCommon.SetDbValue(mailOutRow, "send_date", GetDate(sendDate.Date), DBCommon.DBTypeEnum.Date)
                DBCommon.SetDbValue(mailOutRow, "mail_number", CStr(IIf(Not String.IsNullOrEmpty(mailOutNumber), mailOutNumber, String.Empty)), DBCommon.DBTypeEnum.String)
                DBCommon.SetDbValue(mailOutRow, "receipt_date", String.Empty, DBCommon.DBTypeEnum.String)
                DBCommon.SetDbValue(mailOutRow, "sender", CStr(IIf(Not String.IsNullOrEmpty(senderName), senderName, String.Empty)), DBCommon.DBTypeEnum.String)
                DBCommon.SetDbValue(mailOutRow, "sender_address", CStr(IIf(Not String.IsNullOrEmpty(address), address, String.Empty)), DBCommon.DBTypeEnum.String)
                ' Example: the type "Запрос в банк" with the bank "Банк Гамма" gives the document
                ' name "Запрос в банк Банк Гамма". The fallback applies only when the type is
                ' empty.
                DBCommon.SetDbValue(mailOutRow, "document_name", CStr(IIf(Not String.IsNullOrEmpty(documentType), documentType & " " & bankName, "Запрос в банк")), DBCommon.DBTypeEnum.String)
                DBCommon.SetDbValue(mailOutRow, "type_request", CStr(IIf(typeRequest > 0, typeRequest, String.Empty)), DBCommon.DBTypeEnum.Integer)

                mailOutDs.MailOut.AddMailOutRow(mailOutRow)

                MailOutBO.Create(mailOutDs)
            Catch ex As Exception
                Throw New Exception("Произошла ошибка при создании исходящего запроса в банк", ex)
            End Try
        End Sub

        Public Function GetMaskMailOut() As String Implements OBVEVO.WebForms.Interfaces.IManagerTaskPropsExternal.GetMaskMailOut
            Try
                Dim manProcRow = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)
                ' A mask made only of whitespace counts as no mask and gives an empty string. A
                ' real mask is returned untrimmed.
                If manProcRow.Ismask_mail_outNull OrElse String.IsNullOrEmpty(manProcRow.mask_mail_out.Trim()) Then
                    Return String.Empty
                End If
                Return manProcRow.mask_mail_out
            Catch ex As Exception
                ' The new exception does not carry the original one, so the page receives only
                ' this generic text.
                Throw New Exception("Ошибка при получении маски исходящих")
            End Try
        End Function

        Public Sub PrintBank(content As String) Implements OBVEVO.WebForms.Interfaces.IManagerTaskPropsExternal.PrintBank
            ' The UTC tick count makes each print use a distinct temporary file name, even for the
            ' same debtor.
            Dim docName = "Пакет_запросов_в_банк_для_" & PathHelper2.ReplaceInvalidChars(_deptorName, "_"c) & "_" & DateTime.UtcNow.Ticks.ToString
            Dim FilePath = System.IO.Path.Combine(System.IO.Path.GetTempPath(), String.Format("{0}.html", docName))
            ' The page's HTML is written as UTF-8 to the temp folder and printed synchronously on
            ' the calling thread, unlike PrintRequest, which prints on the worker.
            Using writer As New StreamWriter(FilePath, False, System.Text.Encoding.UTF8)

                writer.Write(content)
            End Using

            ComBO.PrintHtmlWordDocument(FilePath, Nothing, False, Nothing)

            Try
                ' A failure to send statistics is only logged, because the print job has already
                ' been handed over at this point.
                GoogleAnalytics.Instance().SendAction("Печать пакета запросов в банк", TASKBOX_GOOGLE_LABEL, docName)
            Catch ex As Exception
                _logger.ErrorFormat("Ошибка при отправке статистики: {0}", ex)
            End Try

        End Sub

        Public Sub PrintRequestArgs(getJson As String, content As String) Implements OBVEVO.WebForms.Interfaces.IManagerTaskPropsExternal.PrintRequestArgs
            Try
                ' getJson is a JSON array of strings. Example: ["ИФНС","ГИБДД"] becomes the
                ' analytics label "ИФНС_ГИБДД_", with a trailing "_" after every entry.
                Dim list = New System.Web.Script.Serialization.JavaScriptSerializer().Deserialize(Of String())(getJson)
                If list IsNot Nothing And list.Length > 0 Then
                    Dim sb As New StringBuilder
                    For Each doc As String In list
                        sb.AppendFormat("{0}_", doc)
                    Next
                    Try
                        GoogleAnalytics.Instance().SendAction("Печать пакета запросов", TASKBOX_GOOGLE_LABEL, sb.ToString)
                    Catch ex As Exception
                        _logger.ErrorFormat("Ошибка при отправке статистики: {0}", ex)
                    End Try
                End If
            Catch ex As Exception
            Finally
                ' Runs in Finally so that printing happens even when the list cannot be parsed or
                ' the statistics fail. Errors from those steps are discarded by the empty Catch
                ' above.
                PrintRequest(content)

            End Try

        End Sub

        Public Sub PrintRequest(content As String) Implements OBVEVO.WebForms.Interfaces.IManagerTaskPropsExternal.PrintRequest
            ' A new worker is created on every call. Its IsBusy is therefore False, and the job
            ' always starts once the progress window is open.
            worker = New BackgroundWorker()
            worker.WorkerSupportsCancellation = True
            AddHandler worker.DoWork, AddressOf worker_DoWork
            AddHandler worker.RunWorkerCompleted, AddressOf worker_RunWorkerCompleted
            If Not worker.IsBusy Then
                Progress.Start(Me, "Печать запросов", "Формируем название файла", True, False)
                worker.RunWorkerAsync(content)

            End If
            ' Keeps the UI responsive while the worker prints, and makes this method return to the
            ' page only after the job has finished.
            While worker.IsBusy
                Application.DoEvents()
            End While

        End Sub

        ''' <summary>
        ''' Raised on the UI thread once worker_DoWork ends. It closes the progress window and
        ''' re-enables the control that worker_DoWork disabled.
        ''' </summary>
        Private Sub worker_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
            Progress.CloseP()
            Me.Enabled = True
        End Sub

        ''' <summary>
        ''' Получаем номер последнего исходящего
        ''' </summary>
        ''' <returns></returns>
        Public Function GetLastMailOutNumber() As String Implements OBVEVO.WebForms.Interfaces.IManagerTaskPropsExternal.GetLastMailOutNumber
            Try
                Dim manProcId As Guid = _manProcId
                Dim timeProvider As ITimeProvider = New SimpleTimeProvider()
                ' The last number is the next free number minus one. Example: if the next number
                ' would be 15, the page receives 14.
                Dim lastMailOutNumber As Long = MailOutBO.GetNextMailNumberSimply(manProcId) - 1
                Dim totalCountMail As Long = MailOutBO.GetCountMail(manProcId)
                Dim yearCountMail As Long = MailOutBO.GetCountMailInYear(manProcId, timeProvider)
                ' The page receives the JSON array [last number, total count, count in the current
                ' year], and reads the three values by position.
                Return New System.Web.Script.Serialization.JavaScriptSerializer().Serialize(New Long() {lastMailOutNumber, totalCountMail, yearCountMail})
            Catch ex As Exception
                Throw New Exception("Ошибка при получении последнего номера исходящего")
            End Try

        End Function

        Public Sub AddToMailOut(arg As String) Implements OBVEVO.WebForms.Interfaces.IManagerTaskPropsExternal.AddToMailOut
            Try
                Dim manProcId As Guid = _manProcId
                Me.Cursor = Cursors.WaitCursor
                Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer()
                ' arg is a JSON array of objects with the keys senderName, shortSenderName,
                ' address, mailOutNumber and title. Each element becomes one mail-out row through
                ' the private overload.
                Dim obj = DirectCast(serializer.DeserializeObject(arg), Object())
                Dim arrays = New String() {}
                Dim ManagerProcedureGuid As Guid

                For Each elem As IDictionary(Of String, Object) In obj

                    Dim senderName As String = String.Empty
                    Dim address As String = String.Empty

                    Dim mailOutNumber As String = String.Empty
                    Dim documentName As String = String.Empty

                    Try
                        senderName = CStr(elem("senderName"))

                        'Замена длинного названия банка на коророткое, если оно есть
                        If senderName.Length > 145 AndAlso CStr(elem("shortSenderName")).Length <= 145 Then
                            senderName = CStr(elem("shortSenderName"))
                        End If

                        address = CStr(elem("address"))
                        mailOutNumber = CStr(elem("mailOutNumber"))
                        documentName = CStr(elem("title"))

                    Catch parseEx As Exception

                    End Try

                    Array.Resize(arrays, arrays.Length + 1)

                    arrays(arrays.Length - 1) = mailOutNumber

                    AddToMailOut(senderName, address, documentName, DateTime.Now, mailOutNumber, manProcId)
                Next

                ' The default cursor is restored while the panel-closing command runs. The wait
                ' cursor then returns for the procedure reselection and the section switch that
                ' follow.
                Me.Cursor = Cursors.Default
                AMABaseController.Instance.DoCommand("ServiceCloseManagerTaskPropsPanel")
                Me.Cursor = Cursors.WaitCursor
                ManagerProcedureGuid = DirectCast(AMABaseController.Instance, MainController).AMAState.ManProcId
                ' Same reselection as in AddBankToMailOut. The main window's procedure is brought
                ' back to this control's procedure before the outgoing mail section is opened.
                If manProcId <> ManagerProcedureGuid Then
                    DirectCast(AMABaseController.Instance, MainController).SelectManagerProcedure(_managerId, _deptorId, _procedureId, Nothing)
                End If

                AMABaseController.Instance.DoCommand("MailSection")
                AMABaseController.Instance.DoCommand("MailOutSection")

                AMAState.CurrentSection = "MailOutSection"
                AMABaseController.Instance.DoCommand("Refresh")

                Me.Cursor = Cursors.Default

            Catch ex As Exception
                ' The cursor is reset before rethrowing, so a failure does not leave the wait
                ' cursor on. The wrapped exception still carries the original one.
                Me.Cursor = Cursors.Default
                _logger.ErrorFormat("Ошибка при добавлении записей об исходящих при пакетной генерации запросов {0}", ex.Message)
                Throw New Exception("Ошибка при добавлении записей об исходящих при пакетной генерации запросов ", ex)
            End Try
        End Sub

        Private Sub ActivateItemInGridMailOut(mailIds As Object())
            ' Works on whatever grid the main content view currently shows, and expects that grid
            ' to have a "_mail_no" cell.
            Dim grid As Xceed.Grid.GridControl = AMAState.ContentView.ContentViewState.GridControl.Grid

            ' The selection is cleared first, so only the rows matching the given ids end up
            ' selected. Ids with no matching row are skipped.
            grid.SelectedRows.Clear()

            For Each n1 In mailIds
                Dim selectLoc As String = CStr(n1)
                ' Matching compares the string form of the cell with the string form of the id,
                ' and only the first matching row is taken for each id.
                Dim row = grid.DataRows.Cast(Of Xceed.Grid.DataRow)().FirstOrDefault(Function(r) CType(r.Cells("_mail_no").Value, Object).ToString = selectLoc)
                If row IsNot Nothing Then
                    grid.SelectedRows.Add(row)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Добавляем запись об исходящем в БД.
        ''' </summary>
        ''' <param name="senderName"></param>
        ''' <param name="address"></param>
        ''' <param name="documentName"></param>
        ''' <param name="sendDate"></param>
        ''' <param name="mailOutNumber"></param>
        ''' <param name="manProcId"></param>
        Private Sub AddToMailOut(senderName As String, address As Object, documentName As Object, sendDate As Date, mailOutNumber As Object, manProcId As Guid)
            ' Arguments that are Nothing become empty strings, so every column below receives a
            ' string value.
            Dim senderNameStr = String.Empty
            Dim addressStr = String.Empty
            Dim mailOutNumberStr = String.Empty
            Dim documentNameStr = String.Empty

            If Not senderName Is Nothing Then
                senderNameStr = senderName.ToString
            End If
            If Not address Is Nothing Then
                addressStr = address.ToString
            End If
            If Not mailOutNumber Is Nothing Then
                mailOutNumberStr = mailOutNumber.ToString
            End If
            If Not documentName Is Nothing Then
                documentNameStr = documentName.ToString
            End If

            Dim mailOutDs As New MailOutDS
            Dim mailOutRow As MailOutDS.MailOutRow = MailOutBO.NewMailOutRow(mailOutDs)

            DBCommon.SetDbValue(mailOutRow, "manproc_id", FormatGuid(manProcId), DBCommon.DBTypeEnum.Guid)
            DBCommon.SetDbValue(mailOutRow, "is_list", "False", DBCommon.DBTypeEnum.Boolean)
            DBCommon.SetDbValue(mailOutRow, "send_date", GetDate(sendDate.Date), DBCommon.DBTypeEnum.Date)
            DBCommon.SetDbValue(mailOutRow, "mail_number", mailOutNumberStr, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(mailOutRow, "receipt_date", String.Empty, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(mailOutRow, "sender", senderNameStr, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(mailOutRow, "sender_address", addressStr, DBCommon.DBTypeEnum.String)

            ' The envelope type comes from the user's settings. When that setting is empty, the
            ' column keeps whatever NewMailOutRow put there.
            Dim typeEnvelope = Settings.Instance.AMailRegistryTypeEnvelope
            If Not String.IsNullOrEmpty(typeEnvelope) Then
                DBCommon.SetDbValue(mailOutRow, "type_envelope", typeEnvelope, DBCommon.DBTypeEnum.String)
            End If


            Dim typeRequest = 0
            Dim docName As String = String.Empty
            ' These two comparisons are case-sensitive, unlike the lower-cased Select below.
            ' Example: "ИФНС" gives "Запрос в ИФНС", and "ЕГРЮЛ" gives "Заявление в ЕГРЮЛ".
            If documentNameStr.Equals("Коммерсант") Then
                docName = "Заявка-договор в " & documentNameStr
            ElseIf documentNameStr.Equals("ЕГРЮЛ") Then
                docName = "Заявление в " & documentNameStr
            Else
                docName = "Запрос в " & documentNameStr
            End If


            ' The recipient title is matched in lower case, so "Росреестр" and "росреестр" both
            ' give 12. Some cases also replace the document name, for example "Уведомление в
            ' Росреестр". Titles that match no case, including an empty one, keep the code 0.
            Select Case documentNameStr.ToLower
                Case "ифнс"
                    typeRequest = 1
                Case "гибдд"
                    typeRequest = 2
                Case "фсс"
                    typeRequest = 5
                Case "сфр"
                    typeRequest = 33
                    docName = "Запрос в СФР"
                Case "ссп"
                    typeRequest = 7
                Case "гимс"
                    typeRequest = 8
                Case "гостехнадзор"
                    typeRequest = 9
                Case "росимущество"
                    typeRequest = 10
                Case "руководителю"
                    docName = "Запрос руководителю должника"
                    typeRequest = 11
                Case "росреестр"
                    typeRequest = 12
                    docName = "Уведомление в " & documentNameStr
                Case "должнику"
                    docName = "Запрос должнику"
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
                    docName = "Запрос работодателю"
                    typeRequest = 21
                Case "ростехнадзор"
                    typeRequest = 22
                Case "росавиацию"
                    typeRequest = 23
                Case "бки"
                    typeRequest = 24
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

            ' Unlike AddBankRequestRow, a zero code is stored here as "0" rather than as an empty
            ' value.
            DBCommon.SetDbValue(mailOutRow, "type_request", CStr(typeRequest), DBCommon.DBTypeEnum.Integer)

            ' Rows with these codes, and titles exactly equal to "ЕГРЮЛ" or "Коммерсант", are kept
            ' out of the report. Every other row is marked for the report.
            If typeRequest = 5 OrElse typeRequest = 6 OrElse typeRequest = 7 OrElse typeRequest = 12 OrElse typeRequest = 15 OrElse typeRequest = 31 OrElse typeRequest = 33 OrElse documentNameStr.Equals("ЕГРЮЛ") OrElse documentNameStr.Equals("Коммерсант") Then
                DBCommon.SetDbValue(mailOutRow, "include_report", "False", DBCommon.DBTypeEnum.Boolean)
            Else
                DBCommon.SetDbValue(mailOutRow, "include_report", "True", DBCommon.DBTypeEnum.Boolean)
                ' GetReportString returns text only for codes 3, 11, 13 and 17. Example: "ИФНС"
                ' maps to code 1, so the row is marked for the report with an empty report string.
                DBCommon.SetDbValue(mailOutRow, "report_string", GetReportString(typeRequest, senderNameStr, docName), DBCommon.DBTypeEnum.String)
            End If

            DBCommon.SetDbValue(mailOutRow, "document_name", docName, DBCommon.DBTypeEnum.String)


            mailOutDs.MailOut.AddMailOutRow(mailOutRow)

            MailOutBO.Create(mailOutDs)

            ' The log entry is written after the insert. Its description is built from the row's
            ' stored values, and it is tied to the current user and this control's procedure.
            Dim logsController = New LogsController()
            logsController.AddLogsToRow(mailOutRow, "Создана запись ", DescribeMailOut(mailOutRow), CreditorClaims.WorkspaceState.CurrentUser.Id, _manProcId)
            logsController.SaveLogsToDB(Nothing)

        End Sub

        Public Function DescribeMailOut(infoMail As MailOutDS.MailOutRow) As String
            Dim l As String = String.Empty

            l &= "Номер исх. " & infoMail.mail_number
            l &= ", " & infoMail.document_name
            l &= ", получатель " & infoMail.sender
            l &= ", дата отправки " & infoMail.send_date.ToShortDateString

            If infoMail.include_report Then
                l &= ", установлен признак отображения в отчёте"
                l &= ", формулировка для отчёта: """ & infoMail.report_string & """"
            End If

            Return l
        End Function

        Private Function GetReportString(typeRequest As Integer, sroName As String, docName As String) As String
            Dim r = String.Empty

            ' sroName receives the recipient name from the caller. It is declined into the case
            ' each branch asks for, and any code not listed here gives an empty string.
            Select Case typeRequest
                Case 17
                    r = String.Format("Направлен запрос об имеющихся у должника исключительных правах на результаты интеллектуальной деятельности в {0}", GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(sroName, OBVEVO.Domain.Declension.Padezh.PrepositionalNoPreposition))
                Case 3
                    r = String.Format("Направлен запрос в {0} о наличии денежных средств на счете", GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(sroName, OBVEVO.Domain.Declension.Padezh.PrepositionalNoPreposition))
                Case 11
                    ' For code 11, the procedure type decides the text. Observation and
                    ' competitive proceedings get fixed wording, and any other procedure gets a
                    ' generic sentence naming the recipient.
                    If _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew) Then
                        r = "Направлено уведомление органам управления должника об ограничениях и обязанностях должника в ходе наблюдения в соответствии со ст. 64 Федерального закона «О несостоятельности (банкротстве)» от 26.10.2002 г. № 127-ФЗ, а также запрошены сведения об имеющемся имуществе должника."
                    ElseIf _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew) Then
                        r = "Направлен запрос руководителю должника с требованием предоставить сведения об имеющемся имуществе должника и обеспечить передачу бухгалтерской и иной документации должника, печатей, штампов, материальных и иных ценностей конкурсному управляющему на основании абз. 2 п. 2 ст. 126 Федерального закона «О несостоятельности (банкротстве)» от 26.10.2002 г. № 127-ФЗ."
                    Else
                        r = String.Format("Направлен запрос об имеющемся имуществе должника руководителю должника {0}", GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(sroName, OBVEVO.Domain.Declension.Padezh.Nominative))
                    End If
                Case 13
                    ' For code 13, only the property-realization procedure gets wording. Any other
                    ' procedure leaves the report string empty.
                    If _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization) Then
                        r = "Направлен запрос должнику с требованием предоставить сведения об имеющемся имуществе должника и обеспечить передачу финансовому управляющему всех имеющихся банковских карт, ценных бумаг, товарно-материальных и иных ценностей."
                    End If
            End Select

            Return r
        End Function

        Private Sub worker_DoWork(sender As Object, e As DoWorkEventArgs)
            Try
                ' This method runs on the worker thread, so disabling the control goes through
                ' Invoke on the UI thread. worker_RunWorkerCompleted re-enables it.
                Me.Invoke(New MethodInvoker(Sub() Me.Enabled = False))
                ' The UTC tick count keeps each temporary packet file name distinct.
                Dim docName = "Пакет_запросов_для_" & PathHelper2.ReplaceInvalidChars(_deptorName, "_"c) & "_" & DateTime.UtcNow.Ticks.ToString
                Dim FilePath = System.IO.Path.Combine(System.IO.Path.GetTempPath(), String.Format("{0}.html", docName))
                Progress.ShowMessage(String.Format("В файле" & vbCrLf & """{0}""", FilePath))
                Progress.ShowMessage("Формируем HTML файл..")
                Using writer As New StreamWriter(FilePath, False, System.Text.Encoding.UTF8)
                    writer.Write(e.Argument.ToString())
                End Using
                Progress.ShowMessage("..Сформировали HTML файл.")

                ComBO.PrintHtmlWordDocument(FilePath, Me, True, Nothing)
            Catch ex As Exception
                ' Errors are shown through the progress window here and do not travel to
                ' worker_RunWorkerCompleted, which closes that window afterwards.
                Progress.ShowError(Me, ex.Message, ex)
            End Try

        End Sub

        Public Function GetTaskProps() As String Implements OBVEVO.WebForms.Interfaces.IManagerTaskPropsExternal.GetTaskProps
            Return TaskProps
        End Function

        Public Function GetElrolorMessageText() As String Implements OBVEVO.WebForms.Interfaces.IManagerTaskPropsExternal.GetElrolorMessageText
            Return ElrolorMessageText
        End Function

        Public Function OnCompleteTask(_taskId As String, ga As String, REMOVE_FROM_CONTENT As Boolean, comment As String) As Boolean Implements OBVEVO.WebForms.Interfaces.IManagerTaskPropsExternal.OnCompleteTask
            ' An id that is not a GUID throws here, before any statistics are sent or the task is
            ' changed.
            Dim taskId As Guid = New Guid(_taskId)

            Try
                GoogleAnalytics.Instance().SendAction("Отметить задачу как выполнена", TASKBOX_GOOGLE_LABEL)

                ' Datamart statistics are sent only for tasks whose short wording is a creditors'
                ' meeting task. A failure in either statistics call is logged and does not stop
                ' the task from being marked.
                If IsDatamartStatisticEnabled() Then
                    DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Global.Interop.Datamart.DMStatisticSections.ManagerTaskCompleteCreditorMeeting, Nothing)
                End If

            Catch exc As Exception
                _logger.ErrorFormat("Ошибка при отправке статистики на Google: {0}", exc)
            End Try

            ' The task is marked done with the page's comment and the current user, whether or not
            ' the statistics succeeded.
            AMAState.MainForm.ManagerTaskController.MarkTaskDone(taskId, comment, CreditorClaims.WorkspaceState.CurrentUser.Id)

            ' The page decides through REMOVE_FROM_CONTENT whether the main window's content is
            ' refreshed, passing ga along. The method returns True whenever no exception escapes.
            If REMOVE_FROM_CONTENT Then
                AMAState.MainForm.RefreshCourtContent(ga)
            End If

            Return True
        End Function

        Private Function IsDatamartStatisticEnabled() As Boolean
            Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer()
            ' TaskProps is parsed again on every call. The check only looks at the
            ' "КраткаяФормулировка" entry.
            Dim props As Dictionary(Of String, Object) = serializer.Deserialize(Of Dictionary(Of String, Object))(TaskProps)
            If props.ContainsKey("КраткаяФормулировка") Then
                Dim shortText As String = props("КраткаяФормулировка").ToString()
                If shortText IsNot Nothing Then
                    shortText = shortText.ToLower()
                End If
                ' The comparison is done in lower case. Example: "Провести СК" gives True, while
                ' "Провести собрание кредиторов" gives False.
                Return shortText = "провести ск" OrElse shortText = "провести 1ск"
            Else
                Return False
            End If
        End Function

        Public Function OnForcedIgnoreTask(_taskId As String, ga As String, REMOVE_FROM_CONTENT As Boolean, comment As String) As Boolean Implements OBVEVO.WebForms.Interfaces.IManagerTaskPropsExternal.OnForcedIgnoreTask
            ' Same order as OnCompleteTask: parse the id, send statistics that may fail, record
            ' the change, then refresh if asked. No datamart statistics are sent here.
            Dim taskId As Guid = New Guid(_taskId)

            Try
                GoogleAnalytics.Instance().SendAction("Пропустить задачу", TASKBOX_GOOGLE_LABEL)
            Catch exc As Exception
                _logger.ErrorFormat("Ошибка при отправке статистики на Google: {0}", exc)
            End Try

            AMAState.MainForm.ManagerTaskController.IgnoreTask(taskId, comment, CreditorClaims.WorkspaceState.CurrentUser.Id)

            If REMOVE_FROM_CONTENT Then
                AMAState.MainForm.RefreshCourtContent(ga)
            End If

            Return True
        End Function

        Public Function CloseTaskPropsPanel() As Boolean Implements OBVEVO.WebForms.Interfaces.IManagerTaskPropsExternal.CloseTaskPropsPanel
            Try
                ' The stored panel index is reset to -1 before the close command runs.
                Settings.Instance.AManagerTaskPropsIndex = -1
                Try
                    GoogleAnalytics.Instance().SendAction("Закрыть панель со свойствами задачи", TASKBOX_GOOGLE_LABEL)
                Catch ex As Exception
                    _logger.ErrorFormat("Ошибка при отправке статистики на Google: {0}", ex)
                End Try

                AMABaseController.Instance.DoCommand("ServiceCloseManagerTaskPropsPanel")
                Return True
            Catch ex As Exception
                _logger.Error("Ошибка при закрытии окна с информацией по задаче " & ex.Message)
                Alert.Error("Ошибка при закрыти формы свойств задачи", ex, Nothing)
                Return False
            End Try

        End Function

        Public Function ShowWarningIfDataTransferCannotStart() As Boolean Implements OBVEVO.WebForms.Interfaces.IManagerTaskPropsExternal.ShowWarningIfDataTransferCannotStart
            Return AMAState.MainForm.ManagerTaskController.ShowBlockingMessageIfNeeded()
        End Function

        Public Function CheckElrolorMessage(sDoc As String, mProcId As String) As String Implements OBVEVO.WebForms.Interfaces.IManagerTaskPropsExternal.CheckElrolorMessage
            Dim id As Guid = New Guid(sDoc)
            Dim mpid = New Guid(mProcId)
            ' The debtor is looked up through the procedure id sent by the page, not through this
            ' control's own procedure id.
            Dim deptorRow As DeptorDS.DeptorRow = DeptorBO.GetById(CType(ManagerProcedureBO.GetByManProcId(mpid).ManagerProcedure.Rows(0), ManagerProcedureDS.ManagerProcedureRow).deptor_id).Deptor(0)


            Try
                GoogleAnalytics.Instance().SendAction("Проверить и получить сообщение из ЕФРСБ", TASKBOX_GOOGLE_LABEL)
            Catch ex As Exception
                _logger.ErrorFormat("Ошибка при отправке статистики на Google: {0}", ex)
            End Try
            ' Returns the controller's JSON as is. The statistics call before it never blocks this
            ' result.
            Return AMAState.MainForm.ManagerTaskController.GetEfrsbMessagesJson(id, mpid, deptorRow)
        End Function

        Public Function GetViewContent() As String Implements OBVEVO.WebForms.Interfaces.IManagerTaskPropsExternal.GetViewContent
            ' The keys in the JSON come from the JsonProperty names on the model classes below,
            ' and those are the names the page's script reads.
            Return Newtonsoft.Json.JsonConvert.SerializeObject(GetPacketRequestContentModel)
        End Function

        Public Function GetBankContent() As String Implements OBVEVO.WebForms.Interfaces.IManagerTaskPropsExternal.GetBankContent
            Return Newtonsoft.Json.JsonConvert.SerializeObject(GetBankRequestContentModel)
        End Function

        Private Function GetPacketRequestContentModel() As PacketRequestContentModel
            Dim manProcRow = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)

            Dim maskMailOut As String = String.Empty

            ' Same blank-mask rule as GetMaskMailOut: a mask made only of whitespace is sent as an
            ' empty string.
            If Not manProcRow.Ismask_mail_outNull AndAlso Not String.IsNullOrEmpty(manProcRow.mask_mail_out.Trim()) Then
                maskMailOut = manProcRow.mask_mail_out
            End If

            ' Both date strings come from one reading of the clock, so the date and the date-time
            ' always agree.
            Dim dateTimeNow = DateTime.Now
            Return New PacketRequestContentModel() With {
                .DebtorInfo = GetDebtorInfo(),
                .ManagerInfo = GetManagerInfo(),
                .ProcedureInfo = GetProcedureInfo(),
                .DeclarationDate = CStr(IIf(IsDBNull(manProcRow("declaration_date")), String.Empty, DBCommon.StringDBValue(manProcRow, "declaration_date", DBCommon.DBTypeEnum.Date))),
                .ReportingAccountingType = "1",
                .IsSpouseRequest = _isSpouseRequest,
                .MailOutMask = maskMailOut,
                .NowDate = dateTimeNow.ToString("dd.MM.yyyy"),
                .NowDateTime = dateTimeNow.ToString("dd.MM.yyyy HH:mm")
            }
        End Function

        Public Function UpdateManagerParametrs(arg As String) As String Implements OBVEVO.WebForms.Interfaces.IManagerTaskPropsExternal.UpdateManagerParametrs
            Dim result As String
            Dim validationMessage As String = String.Empty
            Dim managerInfo As New ManagerData.ManagerFullInfo

            Try
                ' The page sends a ManagerFullInfo JSON object. Any exception from here to the
                ' update is turned into a failed result carrying the exception message.
                managerInfo = Newtonsoft.Json.JsonConvert.DeserializeObject(Of ManagerData.ManagerFullInfo)(arg)
                Dim manadgerDs As ManagerDS = ManagerBO.GetById(_managerId)
                Dim manager As ManagerDS.ManagerRow = manadgerDs.Manager(0)

                ' Plain text fields are updated only when the page sends a non-empty value. An
                ' empty or missing value keeps what is stored.
                If Not String.IsNullOrEmpty(managerInfo.PassportGivenBy) Then
                    manager.passport_given = managerInfo.PassportGivenBy
                End If

                If Not String.IsNullOrEmpty(managerInfo.PassportNumber) Then
                    manager.passport_number = managerInfo.PassportNumber
                End If

                If Not String.IsNullOrEmpty(managerInfo.PassportSerial) Then
                    manager.passport_series = managerInfo.PassportSerial
                End If

                If Not String.IsNullOrEmpty(managerInfo.INN) Then
                    manager.inn = managerInfo.INN
                End If

                If Not String.IsNullOrEmpty(managerInfo.SNILS) Then
                    manager.snils = managerInfo.SNILS
                End If

                If Not String.IsNullOrEmpty(managerInfo.Phone) Then
                    manager.phone = managerInfo.Phone
                End If

                If Not String.IsNullOrEmpty(managerInfo.Email) Then
                    manager.email = managerInfo.Email
                End If

                If managerInfo.HomeAddressPart IsNot Nothing Then
                    Dim address As ManagerData.ManagerAddressPart = managerInfo.HomeAddressPart
                    Dim addressModel As New AddressModel()
                    addressModel.субъект.text = address.Region
                    addressModel.город.text = address.City
                    addressModel.индекс = address.PostIndex
                    addressModel.улица.text = address.Street
                    addressModel.дом = address.House
                    addressModel.корпус = address.Building
                    addressModel.квартира = address.Housing
                    ' Unlike the text fields above, region, city and index are overwritten
                    ' whenever a home address part is present, even with empty values.
                    manager.h_region = address.Region
                    manager.h_city = address.City
                    manager.h_index = address.PostIndex

                    Dim califa As String() = {address.Street, address.House, address.Building, address.Housing}

                    ' Example: street "Ленина", house "5", an empty building and housing "12" give
                    ' "Ленина, 5, 12". When all four parts are blank, h_address keeps its stored
                    ' value.
                    If califa.Any(Function(x) (Not String.IsNullOrWhiteSpace(x))) Then
                        manager.h_address = String.Join(", ", califa.Where(Function(x) (Not String.IsNullOrWhiteSpace(x))))
                    End If


                    If Not String.IsNullOrEmpty(address.AddressString) Then addressModel.полныйАдрес = address.AddressString
                    manager.h_address_json = Newtonsoft.Json.JsonConvert.SerializeObject(addressModel)

                End If

                If managerInfo.PostAddressPart IsNot Nothing Then
                    Dim address As ManagerData.ManagerAddressPart = managerInfo.PostAddressPart
                    Dim addressModel As New AddressModel()
                    addressModel.субъект.text = address.Region
                    addressModel.город.text = address.City
                    addressModel.индекс = address.PostIndex
                    addressModel.улица.text = address.Street
                    addressModel.дом = address.House
                    addressModel.корпус = address.Building
                    addressModel.квартира = address.Housing
                    addressModel.полныйАдрес = address.AddressString
                    ' The postal address string replaces c_address even when it is empty.
                    manager.c_address = address.AddressString
                    manager.corresp_address_json = Newtonsoft.Json.JsonConvert.SerializeObject(addressModel)
                End If

                If managerInfo.JuridicalAddress IsNot Nothing Then
                    Dim address As ManagerData.ManagerAddress = managerInfo.JuridicalAddress
                    If address.Subject IsNot Nothing Then
                        manager.a_region = address.Subject.Text
                    End If
                    If address.City IsNot Nothing Then
                        manager.a_city = address.City.Text
                    End If
                    ' Region and city change only when their objects are present, while the index
                    ' is always overwritten.
                    manager.a_index = address.PostIndex

                    Dim addressParts As String() = {If(address.Street IsNot Nothing, address.Street.Text, Nothing), address.House, address.Building, address.Housing}

                    If addressParts.Any(Function(x) (Not String.IsNullOrWhiteSpace(x))) Then
                        manager.a_address = String.Join(", ", addressParts.Where(Function(x) (Not String.IsNullOrWhiteSpace(x))))
                    End If

                End If

                If Not managerInfo.SRO Is Nothing AndAlso Not managerInfo.SRO.Info Is Nothing Then
                    Dim sro As ManagerData.SroInfo = managerInfo.SRO.Info
                    ' When SRO info is present, all five SRO fields are overwritten, including
                    ' with empty or missing values.
                    manager.memberof = sro.Title
                    manager.shortsro = sro.ShortTitle
                    manager.sro_inn = sro.INN
                    manager.sro_ogrn = sro.OGRN
                    manager.member_no = sro.RegNumber

                    If sro.Address IsNot Nothing Then
                        Dim addressModel As New AddressModel()
                        Dim address As ManagerData.SroAddress = sro.Address
                        addressModel.индекс = address.PostIndex
                        addressModel.субъект.text = address.Subject
                        addressModel.город.text = address.City
                        addressModel.улица.text = address.Street
                        ' The full SRO address is built from index, region, city and street only.
                        ' That same string goes into both the JSON model and sro_address.
                        addressModel.полныйАдрес = StringUtils.GetFullAddress(addressModel.индекс, addressModel.субъект.text, addressModel.город.text, addressModel.улица.text)

                        manager.sro_address_json = Newtonsoft.Json.JsonConvert.SerializeObject(addressModel)
                        manager.sro_address = addressModel.полныйАдрес
                    End If
                End If

                ' Nothing is written before this single update, so an exception earlier in the
                ' method leaves the stored manager unchanged.
                ManagerBO.Update(manadgerDs)

            Catch ex As Exception
                validationMessage = ex.Message
            End Try

            ' The page receives either a success holder with True, or a result with False and the
            ' exception message.
            If String.IsNullOrEmpty(validationMessage) Then
                result = Newtonsoft.Json.JsonConvert.SerializeObject(New Global.App.Interop.ResultHolder(Of Boolean)(True))
            Else
                result = Newtonsoft.Json.JsonConvert.SerializeObject(New Global.App.Messaging.ResultOrError(Of Boolean, String)(False, validationMessage))
            End If

            Return result
        End Function

        Public Sub StartElrolorPublish(tID As String, manProcId As String, outMessage As String) Implements OBVEVO.WebForms.Interfaces.IManagerTaskPropsExternal.StartElrolorPublish
            Try
                Dim mpid = New Guid(manProcId)
                ' Uses the procedure named by the page's manProcId argument rather than this
                ' control's own procedure.
                Dim manProc As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(mpid).ManagerProcedure(0)

                Dim taskDescription As Global.GARTARO.Robot.IЗадача = AMAState.MainForm.ManagerTaskController.FindTaskByGuid(New Guid(tID))

                ' The secondary type name of the task chooses how the message is published.
                Dim taskName As String = taskDescription.Тип.Второстепенный

                Select Case taskName
                    Case "О_введении_процедуры"
                        OBVEVO.Interop.Elrolor.PostElrolorMessage(manProc.manager_id, manProc.procedure_id, manProc.deptor_id, Nothing, outMessage)
                        ' Datamart statistics are sent only for competitive proceedings and
                        ' property realization. Other procedure types publish the message without
                        ' them.
                        If manProc.procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew) Then
                            DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Global.Interop.Datamart.DMStatisticSections.ManagerTaskPublishElrolorCreateKP, Nothing)
                        ElseIf manProc.procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization) Then
                            DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Global.Interop.Datamart.DMStatisticSections.ManagerTaskPublishElrolorCreateRI, Nothing)
                        End If
                    Case "О_собрании_кредиторов"
                        ' A builder debtor uses the BuilderCreditors assembly type; any other debtor uses
                        ' Creditors.
                        Dim assembly = AssemblyBO.GetCurrentAssemblyDS(mpid, CType(IIf(DeptorBO.IsBuilder(manProc.deptor_id, Nothing), AssemblyType.BuilderCreditors, AssemblyType.Creditors), AssemblyType))
                        Global.GARTARO.Data.CS.CreditorMeeting.ElrolorMeetingMessages.AssemblyMessage(New Global.GARTARO.Data.CS.CreditorMeeting.AssemblyAdapter(assembly), manProc.manager_id, manProc.procedure_id, manProc.deptor_id, Nothing, outMessage)

                    Case "О_результатах_собрания_кредиторов"
                        ' Same assembly choice as the previous case, but the results message is
                        ' built from it instead of the meeting notice.
                        Dim assembly = AssemblyBO.GetCurrentAssemblyDS(mpid, CType(IIf(DeptorBO.IsBuilder(manProc.deptor_id, Nothing), AssemblyType.BuilderCreditors, AssemblyType.Creditors), AssemblyType))
                        Global.GARTARO.Data.CS.CreditorMeeting.ElrolorMeetingMessages.AssemlbyResultMessage(New Global.GARTARO.Data.CS.CreditorMeeting.AssemblyAdapter(assembly), manProc.manager_id, manProc.procedure_id, manProc.deptor_id, Nothing, outMessage)
                    Case Else
                        ' For any other task type, the user is asked whether to open their
                        ' personal cabinet, and authorisation starts only on Yes.
                        If MessageBox.Show("Автоматическая отправка сообщения " & taskDescription.Тип.Второстепенный & " не реализована. Открыть личный кабинет на ЕФРСБ?", "Открыть личный кабинет на ЕФРСБ", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                            OBVEVO.Interop.Elrolor.ElrolorAuth(manProc.manager_id)
                        End If

                End Select

                ' Sent after every branch, including a declined dialog.
                Try
                    GoogleAnalytics.Instance().SendAction("Запуск публикации сообщения в ЕФРСБ", TASKBOX_GOOGLE_LABEL)
                Catch exc As Exception
                    _logger.Error("Ошибка при отправке статистики", exc)
                End Try
            Catch ex As Exception
                _logger.Error("Произошла ошибка при публикации сообщения на ЕФРСБ из ДПМ", ex)
            End Try
        End Sub


        Public Sub OpenRequestWordArgs(getJson As String, content As String) Implements OBVEVO.WebForms.Interfaces.IManagerTaskPropsExternal.OpenRequestWordArgs
            Try
                ' Same flow as PrintRequestArgs, but the statistics go under "Редактирование" and
                ' the Finally step opens the packet for editing instead of printing it.
                Dim list = New System.Web.Script.Serialization.JavaScriptSerializer().Deserialize(Of String())(getJson)
                If list IsNot Nothing And list.Length > 0 Then
                    Dim sb As New StringBuilder
                    For Each sent As String In list
                        sb.AppendFormat("{0}_", sent)
                    Next

                    Try
                        GoogleAnalytics.Instance().SendAction("Открыть пакет запросов в MS Word", "Редактирование", sb.ToString)
                    Catch ex As Exception
                        _logger.ErrorFormat("Ошибка при отправке статистики: {0}", ex)
                    End Try
                End If
            Catch ex As Exception
            Finally
                OpenRequrestWord(content)

            End Try
        End Sub

        ''' <summary>
        ''' Returns typedoc plus "_N", where N is the smallest number from 1 up whose directory does
        ''' not yet exist in the outgoing mail folder. Example: with "X_1" and "X_2" present, the
        ''' result is "X_3".
        ''' </summary>
        Private Function GetFileDirectoryNumberName(typedoc As String) As String
            Dim currentNumber As Integer = 1
            Dim numberstring As String = typedoc & "_" & currentNumber.ToString
            Dim packetPath As String = Global.App.Interop.CorrespondenceFolders.GetMailTypeFolder(ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0).manproc_id, DBCommon.MailTypeEnum.MailOut)

            ' The outgoing mail folder is created if missing, so the existence checks below run
            ' against a real folder.
            If Not Directory.Exists(packetPath) Then
                Directory.CreateDirectory(packetPath)
            End If

            Dim fullPathDirectory As String = System.IO.Path.Combine(packetPath, numberstring)

            ' Only directories are checked. BuildWordDocumentAsync creates a directory with the
            ' returned name, so the next packet of the same day gets the next number.
            While System.IO.Directory.Exists(fullPathDirectory)
                'Увлечение номера на +1 при существовании директории 
                currentNumber = currentNumber + 1
                numberstring = typedoc & "_" & currentNumber.ToString
                fullPathDirectory = System.IO.Path.Combine(packetPath, numberstring)

            End While
            Return numberstring
        End Function

        Public Overloads Function BuildImageMarkup(imgName As String, WidthImage As Integer, HeightImage As Integer, images As ArrayList, strDirectory As String) As String
            ' The id suffix is the list's size before the call, padded to four digits. Example: 3
            ' gives "0003".
            Dim count As String = String.Format("{0:0000}", images.Count)

            Dim htmlImg As StringBuilder = New StringBuilder
            ' The VML shape is read only by Word, through the conditional comment. Other renderers
            ' get the plain img tag with the same source.
            htmlImg.Append("<!--[if gte vml 1]>")
            htmlImg.Append("<v:shape id=""_x0000_i" & count & """")
            htmlImg.Append("type=""#_x0000_t75""")
            htmlImg.Append("style='width:" & WidthImage & "px; height:" & HeightImage & "px; color: ffffff;'")
            htmlImg.Append("o:allowoverlap=""f"">")
            htmlImg.Append("<v:imagedata src=""" & strDirectory & "\" & imgName & """ o:title=""img" & count & """ />")
            htmlImg.Append("</v:shape>")
            htmlImg.Append("<![endif]-->")
            htmlImg.Append("<![if !vml]>")
            htmlImg.Append("<img src=""" & strDirectory & "\" & imgName & """ v:shapes=""_x0000_i" & count & """>")
            htmlImg.Append("<![endif]>")
            ' The name is added to the caller's list. BuildWordDocumentAsync also adds the name
            ' before calling, so each image adds two entries and the ids go 0001, 0003 and so on.
            images.Add(imgName)
            Return htmlImg.ToString
        End Function

        Public Sub PrintEnvelopes(arg As String) Implements OBVEVO.WebForms.Interfaces.IManagerTaskPropsExternal.PrintEnvelopes
            Try
                Dim json As New System.Web.Script.Serialization.JavaScriptSerializer()
                ' arg is a JSON array of string dictionaries. The keys name, address and index are
                ' optional, and any missing key gives an empty field.
                Dim items = json.Deserialize(Of List(Of Dictionary(Of String, String)))(arg)

                If items.Count > 0 Then
                    Dim datas(items.Count - 1) As GALRIRIX.PrintEnvelope.Data

                    Dim i = 0
                    For Each item In items
                        Dim data As New GALRIRIX.PrintEnvelope.Data()
                        If item.ContainsKey("name") Then
                            Dim name = item("name")
                            data.ToName = name
                            ' Declension into the dative case is tried only when the morpher
                            ' setting is on and the name has no quote characters. Otherwise the
                            ' name is printed as given.
                            If Settings.Instance.AUseMorpher AndAlso name.IndexOf(""""c) = -1 AndAlso name.IndexOf("«") = -1 AndAlso name.IndexOf("»") = -1 Then
                                Dim ism = New Slepov.Russian.Morpher.Склонятель().Проанализировать(name)
                                If ism IsNot Nothing Then
                                    Dim f = ism.ЯвляетсяФИО
                                    Dim r = ism.РодЧисло <> Slepov.Russian.Morpher.РодЧисло.Муж
                                    ' Names that begin with "ИП ", "ООО " or "ПАО " are treated as
                                    ' organisations, even if the analyser took them for a person.
                                    If name.StartsWith("ИП ") OrElse name.StartsWith("ООО ") OrElse name.StartsWith("ПАО ") Then
                                        f = False
                                    End If
                                    ' Personal names are declined by the name routine, which
                                    ' receives whether the gender and number are not masculine.
                                    ' Other names use the general text declension.
                                    data.ToName = CStr(IIf(f, Global.GARTARO.NameDeclension.Core.MorpherDeclension.ExclusionWordsName.GetFIOToPadezh(name, OBVEVO.Domain.Declension.Padezh.Dative, r),
                                    GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(name, OBVEVO.Domain.Declension.Padezh.Dative)))
                                End If
                            End If
                        Else
                            data.ToName = String.Empty
                        End If

                        If item.ContainsKey("address") Then
                            data.ToAddr = item("address")
                        Else
                            data.ToAddr = String.Empty
                        End If

                        If item.ContainsKey("index") Then
                            data.ToIndex = item("index")
                        Else
                            data.ToIndex = String.Empty
                        End If

                        ' The debtor row is loaded again for each envelope. The sender side is
                        ' filled from this control's manager and procedure.
                        Dim deptorRow As DeptorDS.DeptorRow = DeptorBO.GetById(_deptorId).Deptor(0)
                        EnvelopeBuilder.FillSenderEnvelope(data, _managerId, _procedureId, AddressKind.DefaultAddress, deptorRow)

                        datas(i) = data

                        i = i + 1

                    Next

                    ' One preview window shows all the envelopes together. An empty list shows
                    ' nothing and sends no statistics.
                    GALRIRIX.PrintEnvelopeAPI.PrintEnvelope.ShowPrintPreview(Me, datas)

                    Try
                        GoogleAnalytics.Instance().SendAction("Печать конвертов", TASKBOX_GOOGLE_LABEL)
                    Catch ex As Exception
                        _logger.ErrorFormat("Ошибка при отправки статистики: {0}", ex)
                    End Try
                End If
            Catch ex As Exception
                ' The original exception is not attached, so only this generic text reaches the
                ' page.
                Throw New Exception("Ошибка при печати конвертов")
            End Try
        End Sub

        Public Sub BuildWordDocumentAsync(sender As Object, e As DoWorkEventArgs)
            Try
                Dim html = e.Argument.ToString
                ' The name carries only the UTC date, not the time. GetFileDirectoryNumberName
                ' adds a "_N" suffix so packets made on the same day do not clash.
                Dim docName = GetFileDirectoryNumberName("Пакет_запросов_для_" & PathHelper2.ReplaceInvalidChars(_deptorName, "_"c) & "_" & DateTime.UtcNow.ToShortDateString)

                Dim strFilePath = System.IO.Path.Combine(System.IO.Path.GetTempPath(), String.Format("{0}.html", docName))
                Dim filesPath = System.IO.Path.Combine(System.IO.Path.GetTempPath(), String.Format("{0}_files", docName))

                If Not Directory.Exists(filesPath) Then
                    Directory.CreateDirectory(filesPath)
                End If

                'Images
                Progress.ShowMessage("Подготавливаем изображения для шаблона..")
                Dim OriginalInlineImages As New ArrayList()

                Try

                    ' картинки
                    Dim list = New List(Of String)
                    list.Add("egrul_barcode_1.png")
                    list.Add("egrul_barcode_2.png")
                    list.Add("egrul_barcode_2-2.png")
                    list.Add("egrul_barcode_3.png")
                    list.Add("egrul_barcode_4.png")
                    list.Add("egrul_barcode_5.png")
                    list.Add("egrul_barcode_6.png")
                    list.Add("egrul_barcode_7.png")

                    Dim image As Image = IconList.GetImage("egrul_barcode_1.png")
                    ' Each case loads the image of the same name. Every image is saved as a PNG in
                    ' the files folder.
                    For Each imageName In list
                        Select Case imageName
                            Case "egrul_barcode_1.png"
                                image = IconList.GetImage("egrul_barcode_1.png")
                            Case "egrul_barcode_2.png"
                                image = IconList.GetImage("egrul_barcode_2.png")
                            Case "egrul_barcode_2-2.png"
                                image = IconList.GetImage("egrul_barcode_2-2.png")
                            Case "egrul_barcode_3.png"
                                image = IconList.GetImage("egrul_barcode_3.png")
                            Case "egrul_barcode_4.png"
                                image = IconList.GetImage("egrul_barcode_4.png")
                            Case "egrul_barcode_5.png"
                                image = IconList.GetImage("egrul_barcode_5.png")
                            Case "egrul_barcode_6.png"
                                image = IconList.GetImage("egrul_barcode_6.png")
                            Case "egrul_barcode_7.png"
                                image = IconList.GetImage("egrul_barcode_7.png")
                        End Select

                        Dim imagePath = System.IO.Path.Combine(filesPath, imageName)

                        ' Сохраняем картинку на диск
                        image.Save(imagePath, System.Drawing.Imaging.ImageFormat.Png)

                        OriginalInlineImages.Add(imageName)

                        ' Создаем тэг изображения
                        Dim strImg = BuildImageMarkup(imageName, 115, 48, OriginalInlineImages, docName & "_files")
                        ' Заменяем тэг изображения на новый (для вордовского формата)
                        html = System.Text.RegularExpressions.Regex.Replace(html, "<img data-src='" & imageName & "' src='.*?'/>", strImg)
                    Next
                Catch
                End Try

                Progress.ShowMessage("..Подготовили изображения для шаблона")

                'Html
                html = System.Text.RegularExpressions.Regex.Replace(html, "<html", "<html xmlns:v=""urn:schemas-microsoft-com:vml"" xmlns:o=""urn:schemas-microsoft-com:office:office""")
                ' The Word header links are added only when the HTML has no filelist reference yet
                ' and contains a <style> tag. They are inserted before each <style> tag.
                If Not html.Contains("filelist.xml") AndAlso html.Contains("<style>") Then
                    Dim addIntoHeader = "<link rel=""File-List"" href=""" & docName & "_files\filelist.xml"">"
                    addIntoHeader &= "<link rel=""Edit-Time-Data"" href=""" & docName & "_files\editdata.mso"">"

                    addIntoHeader &= "<!--[if !mso]><style>v\:* {behavior:url(#default#VML);}</style><![endif]-->"

                    html = System.Text.RegularExpressions.Regex.Replace(html, "<style>", addIntoHeader & "<style>")
                End If

                Progress.ShowMessage("Формируем HTML файл..")
                Using writer As New StreamWriter(strFilePath, False, System.Text.Encoding.UTF8)
                    writer.Write(html)
                End Using
                Progress.ShowMessage("..Сформировали HTML файл.")

                'Получаем преобразованный Word файл.
                Dim tempWordFile = ComBO.HtmlToWord(strFilePath, True, False)

                ' The logo and the image manifest are written into the same files folder, using
                ' the list of image names built above.
                GeneratorUtil.WriteLogo(_managerId, filesPath, OriginalInlineImages)

                GeneratorUtil.WriteImageManifest(OriginalInlineImages, ConvertLongToGuid(166), filesPath, filesPath)

                Dim docPath = System.IO.Path.Combine(GetMailDirectoryName(docName), docName & ".doc")
                ' Example: when the outgoing-folder path to the .doc is 260 characters long,
                ' nothing is copied, and the temporary Word file is opened instead.
                If docPath.Length <= 254 Then
                    If Not Directory.Exists(System.IO.Path.GetDirectoryName(docPath)) Then
                        Directory.CreateDirectory(System.IO.Path.GetDirectoryName(docPath))
                    End If
                    ' The copy overwrites any file of that name. A hidden read-only original is
                    ' then kept beside it before the document is opened.
                    System.IO.File.Copy(tempWordFile, docPath, True)
                    CreateOriginalFileCopy(docPath)
                    ComBO.OpenWordDocument(docPath, True, False, False, False, False, "")
                Else
                    ComBO.OpenWordDocument(tempWordFile, True, False, False, False, False, "")
                End If

            Catch exw As IO.PathTooLongException
                Alert.Warning(Me, exw.Message)
            End Try
        End Sub

        Private Sub CreateOriginalFileCopy(docname As String)
            ' The whole path is split on dots, and only the last segment is changed. Example:
            ' "Пакет_1.doc" becomes "Пакет_1.orig.doc".
            Dim parts As String() = docname.Split(New Char() {"."c})

            parts(parts.Count() - 1) = "orig." & parts(parts.Count() - 1)

            Dim orig As String = String.Join(".", parts)

            ' The copy does not overwrite, so an existing original with that name makes this call
            ' throw.
            System.IO.File.Copy(docname, orig)

            'Устанавливаем доп. атрибуты
            System.IO.File.SetAttributes(orig,
            System.IO.File.GetAttributes(orig) Or
            FileAttributes.ReadOnly Or
            FileAttributes.Hidden)

        End Sub

        Private Function GetMailDirectoryName(onlyFirstLevel As String) As String
            Dim managerProcedure = ManagerProcedureBO.GetByManProcId(_manProcId)

            ' Only the procedure's outgoing mail folder is created here. The packet subfolder
            ' named by the argument is created by the caller.
            Dim defaultFolder As String = Global.App.Interop.CorrespondenceFolders.GetMailTypeFolder(managerProcedure.ManagerProcedure(0).manproc_id, DBCommon.MailTypeEnum.MailOut)

            If Not Directory.Exists(defaultFolder) Then
                Directory.CreateDirectory(defaultFolder)
            End If

            Return System.IO.Path.Combine(defaultFolder, onlyFirstLevel)
        End Function

        Public Sub OpenRequrestWord(content As String) Implements OBVEVO.WebForms.Interfaces.IManagerTaskPropsExternal.OpenRequrestWord
            ' Same worker pattern as PrintRequest. The difference is that the control is disabled
            ' here on the UI thread, and the completion handler reports errors.
            worker = New BackgroundWorker()
            worker.WorkerSupportsCancellation = True
            AddHandler worker.DoWork, AddressOf BuildWordDocumentAsync
            AddHandler worker.RunWorkerCompleted, AddressOf OnWordBuildCompleted
            If Not worker.IsBusy Then

                Me.Enabled = False
                Progress.Start(Me, "Редактирование шаблона", "Формируем название файла", True, False)
                worker.RunWorkerAsync(content)

            End If
            ' Pumps UI messages until the Word document has been built and opened, so the page's
            ' call returns only after that.
            While worker.IsBusy
                Application.DoEvents()
            End While

        End Sub

        Public Sub OpenFedresursMessageLink(x As String) Implements OBVEVO.WebForms.Interfaces.IManagerTaskPropsExternal.OpenFedresursMessageLink
            ' The page's value is placed into the message link's ID parameter unchanged.
            System.Diagnostics.Process.Start($"{Settings.Instance.FedresursLink}/MessageWindow.aspx?ID={x}")
        End Sub

        Public Sub OnWordBuildCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
            Progress.CloseP()
            Me.Enabled = True
            ' BuildWordDocumentAsync catches only path-length errors. Every other failure arrives
            ' here, and is logged and shown to the user.
            If e.Error IsNot Nothing Then
                _logger.Error("Ошибка при формировании пакета запросов", e.Error)
                Alert.Error("Ошибка при формировании пакета запросов", e.Error, Nothing)
            End If
        End Sub

        Private Function GetDebtorInfo() As OBVEVO.Domain.Debtor.DebtorData.DebtorFullInfo
            Return DeptorBO.GetDebtorInfo(_deptorId)
        End Function

        Private Function GetManagerInfo() As ManagerData.ManagerFullInfo
            Return ManagerBO.GetManagerInfo(_managerId)
        End Function

        Private Function GetProcedureInfo() As ManagerProcedureInfo
            Return OBVEVO.Data.BO.ManagerProcedureBO.GetManagerProcedureInfo(_manProcId)
        End Function

        Private Function GetBankRequestContentModel() As BankRequestContentModel
            ' The procedure info is fetched once and used both in the model and to choose the
            ' operation type.
            Dim procedureInfo = GetProcedureInfo()
            Return New BankRequestContentModel() With {
                .DebtorInfo = GetDebtorInfo(),
                .ManagerInfo = GetManagerInfo(),
                .ProcedureInfo = procedureInfo,
                .Accounts = DeptorAccountBO.GetDebtorAccountsInfo(_deptorId),
                .OperationType = If(procedureInfo.видПроцедуры = "наблюдение", 0, 1)
            }
        End Function

        Public Function GetVersion() As String Implements OBVEVO.WebForms.Interfaces.IManagerTaskPropsExternal.GetVersion
            Return Settings.Instance.PRODUCT_VERSION_FULL
        End Function

        Public Sub OpenUrl(url As String) Implements OBVEVO.WebForms.Interfaces.IManagerTaskPropsExternal.OpenUrl
            If Not String.IsNullOrEmpty(url) AndAlso (url.StartsWith("https://") OrElse url.StartsWith("http://")) Then
                Process.Start(url)
            End If
        End Sub

        Protected ReadOnly Property AMAState As CreditorClaims.WorkspaceState
            Get
                ' Resolved through the controller singleton on every access. DirectCast throws
                ' InvalidCastException if that instance is not a MainController.
                Return DirectCast(AMABaseController.Instance, MainController).AMAState
            End Get
        End Property

        ''' <summary>
        ''' Data sent to the page for the request packet, keyed by the JsonProperty names. Fields
        ''' that GetPacketRequestContentModel leaves unset are serialized as null or false.
        ''' </summary>
        Private Class PacketRequestContentModel
            <Newtonsoft.Json.JsonProperty("должник")>
            Public DebtorInfo As OBVEVO.Domain.Debtor.DebtorData.DebtorFullInfo
            <Newtonsoft.Json.JsonProperty("управляющий")>
            Public ManagerInfo As ManagerData.ManagerFullInfo
            <Newtonsoft.Json.JsonProperty("процедура")>
            Public ProcedureInfo As ManagerProcedureInfo
            <Newtonsoft.Json.JsonProperty("датаПриемаЗаявления")>
            Public DeclarationDate As String
            <Newtonsoft.Json.JsonProperty("отчетныйБухТип")>
            Public ReportingAccountingType As String
            <Newtonsoft.Json.JsonProperty("запросыПоСупругам")>
            Public IsSpouseRequest As Boolean
            <Newtonsoft.Json.JsonProperty("запросыПоСубсидиарке")>
            Public IsSubsidiaryRequest As Boolean
            <Newtonsoft.Json.JsonProperty("mailOutMask")>
            Public MailOutMask As String
            <Newtonsoft.Json.JsonProperty("nowDate")>
            Public NowDate As String
            <Newtonsoft.Json.JsonProperty("nowDateTime")>
            Public NowDateTime As String
            <Newtonsoft.Json.JsonProperty("КДЛ")>
            Public ControlPersonInfo As ArrayList
            <Newtonsoft.Json.JsonProperty("подписьАУ")>
            Public ManagerSign As String
            <Newtonsoft.Json.JsonProperty("selectedRequests")>
            Public SelectedRequests As DBCommon.RequestTypeEnum()
        End Class

        ''' <summary>
        ''' Data sent to the page for the bank request packet. ManagerSign is not set by
        ''' GetBankRequestContentModel and is serialized as null.
        ''' </summary>
        Private Class BankRequestContentModel
            <Newtonsoft.Json.JsonProperty("должник")>
            Public DebtorInfo As OBVEVO.Domain.Debtor.DebtorData.DebtorFullInfo
            <Newtonsoft.Json.JsonProperty("управляющий")>
            Public ManagerInfo As ManagerData.ManagerFullInfo
            <Newtonsoft.Json.JsonProperty("процедура")>
            Public ProcedureInfo As Object
            <Newtonsoft.Json.JsonProperty("счета")>
            Public Accounts As List(Of Object)
            <Newtonsoft.Json.JsonProperty("типОперации")>
            Public OperationType As Integer
            <Newtonsoft.Json.JsonProperty("подписьАУ")>
            Public ManagerSign As String
        End Class

    End Class
End Namespace
