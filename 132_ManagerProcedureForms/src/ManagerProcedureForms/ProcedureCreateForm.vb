' Drives the dialog that registers a court procedure, usually starting from a court document in
' PDF form. An HTML page hosted in the form's web browser calls the public interface methods to do
' its work. Through them it loads procedure types, costs and lookup choices, parses a chosen PDF,
' and finally submits the edited procedure as JSON to UpdateProcedureInfo. Parsing and the
' start-document check run on BackgroundWorkers. ParsePdf and AsyncCheckAndGetProcedureInfo return
' a request id at once, and the result comes back later through window.externalObj.success or
' fail. The procedure data lives in _courtProcedure, which the constructor seeds and
' UpdateProcedureInfo replaces. The caller reads _exitAction together with DialogResult to learn
' how the dialog ended. A close requested while a worker runs is put off through _closeRequested
' until that worker completes.
Imports System.Web.Script.Serialization
Imports log4net
Imports OBVEVO.Controls.CS.PassportDocument.Subdivision
Imports GARTARO.Data.CS.ProcedureRegister.BO
Imports OBVEVO.Data
Imports OBVEVO.Domain.Debtor
Imports OBVEVO.Domain.Procedures
Imports GARTARO.Data.CS.PassportDocument.Controller
Imports GARTARO.Data.CS.UserPermission
Imports GARTARO.Domain
Imports OBVEVO.Analytics
Imports OBVEVO.Analytics.API
Imports OBVEVO.Analytics.Serialization
Imports OBVEVO.Common
Imports OBVEVO.Common.Message
Imports OBVEVO.Controls.CS.ProcedureRegister.CreditorClaim
Imports OBVEVO.Domain.Address
Imports OBVEVO.PDF.Utils.Parser
Imports OBVEVO.UIBase.Lookup
Imports OBVEVO.Data.BO
Imports OBVEVO.UIBase.Lookup.StandartLookup
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Interfaces
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures
Imports GARTARO.Domain.Documents
Imports GARTARO.Data.CS.DocTemplate.Controller
Imports OBVEVO.WebForms.Forms
Imports GARTARO.Documents.CommonInterfaces
Imports GARTARO.Data.CS.DocTemplate.Entities
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Print
Imports GARTARO.Data.CS.PrintDocuments.Controller
Imports OBVEVO.Common.DAL.Actions
Imports OBVEVO.Common.DAL.DBInterfaces
Imports OBVEVO.Common.DAL.FileStore
Imports OBVEVO.WebForms
Imports OBVEVO.WebForms.Browsers
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Debtor
Imports OBVEVO.Common.DAL.Groups
Imports GARTARO.Data.CS.UserPermission.PermissionEnum
Imports OBVEVO.Domain.Search
Imports Newtonsoft.Json
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.PassportDocument
Imports OBVEVO.Domain.DocumentTemplate
Imports GARTARO.Data.CS.ProcedureRegister.BO.Entities
Imports GARTARO.Common.CS.Debtor
Imports System.Runtime.InteropServices

Namespace ManagerProcedureForms
    ''' <summary>
    ''' Exposes the class to COM so the hosted page's script can call the IExternalCreateProcedure
    ''' and IExternalPassportProps methods on this form.
    ''' </summary>
    <ComVisible(True)>
    Public Class ProcedureCreateForm
        Inherits WebBrowserFormBase
        Implements IExternalCreateProcedure, IExternalPassportProps

        ''' <summary>
        ''' Read by the caller after the dialog closes. Depending on the button path, the methods
        ''' below set it to Cancel, StandartForm, BackToSelectProcedure or RegisterProcedure.
        ''' </summary>
        Public _exitAction As RegistrationChoice
        ''' <summary>
        ''' Assigned only in the constructor. It is True when the manager's data-exchange record
        ''' accepts access or the data mart. It stays False when the access check is skipped or
        ''' initialisation fails.
        ''' </summary>
        Private ReadOnly _hasDataExchangeAccess As Boolean
        ''' <summary>
        ''' Passed in by the caller. IsCreateWithDataExchange reports it together with
        ''' _hasDataExchangeAccess.
        ''' </summary>
        Private ReadOnly _fromDataExchange As Boolean = False
        ''' <summary>
        ''' Created lazily by GetSubdivisionByQuery on its first call, then reused.
        ''' </summary>
        Private _passportController As PassportDocumentController
        Private Shared _log As log4net.ILog = LogManager.GetLogger(GetType(ProcedureCreateForm))
        Private _courtProcedure As CourtProcedureInfo
        ''' <summary>
        ''' Set by FormClosing while a worker is still running. The worker's completed handler
        ''' clears it and closes the form again.
        ''' </summary>
        Private _closeRequested As Boolean = False
        ''' <summary>
        ''' Path of the last parsed PDF. ShowAndMovePDF opens this file.
        ''' </summary>
        Public _pdfPath As String
        ''' <summary>
        ''' Court-act id that CheckAndGetProcedureInfo finds for an existing procedure. While it
        ''' stays Guid.Empty, that method returns the current data without re-parsing.
        ''' </summary>
        Private _startDocumentId As Guid
        Private _managerId As Guid
        ''' <summary>
        ''' These two are set only while ParseCourtDocumentAsync waits for a result. CancelParsePdf
        ''' needs both to cancel the running parse.
        ''' </summary>
        Private _asyncParser As AsyncCourtProcedureParser = Nothing
        Private _parseId As Guid = Guid.Empty
        ''' <summary>
        ''' The parse worker is created per ParsePdf call and released in its completed handler. Its
        ''' being non-Nothing is what FormClosing treats as a parse in progress.
        ''' </summary>
        Private _parseWorker As System.ComponentModel.BackgroundWorker = Nothing
        ''' <summary>
        ''' The check worker is created per AsyncCheckAndGetProcedureInfo call and set to Nothing on
        ''' completion. FormClosing also checks this field.
        ''' </summary>
        Private _checkWorker As System.ComponentModel.BackgroundWorker

        ''' <summary>
        ''' Win32 window move used by ShowAndMovePDF to place the PDF viewer's main window on the
        ''' right half of the screen.
        ''' </summary>
        <DllImport("user32.dll", EntryPoint:="MoveWindow", CharSet:=CharSet.Auto, SetLastError:=True)>
        Private Shared Function MoveWindow(hWnd As IntPtr, x As Integer, y As Integer, nWidth As Integer, nHeight As Integer, bRepaint As Boolean) As Boolean
        End Function

        ''' <summary>
        ''' Takes the procedure data to edit and the manager who owns it. skipAccessCheck bypasses
        ''' the data-exchange lookup, so access stays False. fromDataExchange only affects
        ''' IsCreateWithDataExchange.
        ''' </summary>
        Public Sub New(courtProcedure As CourtProcedureInfo, managerId As Guid, skipAccessCheck As Boolean, fromDataExchange As Boolean)
            _fromDataExchange = fromDataExchange
            _managerId = managerId

            Try
                Me.InitializeForm()

                If skipAccessCheck = False Then
                    ' Reads row 0 of the manager's exchange record. If no row exists, the
                    ' exception lands in the Catch below, which falls back to the plain
                    ' registration state.
                    Dim dataExchange = ManagerDataExchangeBO.GetByManagerId(managerId, Nothing, Nothing)
                    Dim isAcceptAccess As Boolean = dataExchange.ManagerDataExchange(0).is_accept_access
                    Dim isAcceptDataMart As Boolean = dataExchange.ManagerDataExchange(0).is_accept_data_mart

                    ' Either flag is enough to grant access. Non-short-circuit Or reads both
                    ' values, which are already plain Booleans.
                    If (isAcceptAccess Or isAcceptDataMart) Then
                        _hasDataExchangeAccess = True
                    Else
                        _hasDataExchangeAccess = False
                    End If

                End If

                Dim tempBO As RegisterTempBO = New RegisterTempBO(DB.g_Connection)
                ' Every branch stores the supplied procedure. Only the window title differs: with
                ' exchange access the title speaks of data taken from the founding document,
                ' otherwise it is the court-document registration title.
                If _hasDataExchangeAccess Then
                    _courtProcedure = courtProcedure
                    Text = "Данные из документа - основания для введения процедуры"
                Else
                    If _hasDataExchangeAccess = False And fromDataExchange Then
                        _courtProcedure = courtProcedure
                        Text = "Регистрация процедуры на основе документа суда"
                    Else
                        Text = "Регистрация процедуры на основе документа суда"
                        _courtProcedure = courtProcedure
                    End If
                End If

                ' Blanks the order, session, finish and resolution dates, so the page starts with
                ' them empty even when the caller passed values in.
                If Not _courtProcedure Is Nothing Then
                    _courtProcedure.OrderDate = String.Empty
                    _courtProcedure.NextSessionDate = String.Empty
                    _courtProcedure.NextSessionTimeHours = String.Empty
                    _courtProcedure.NextSessionTimeMinutes = String.Empty
                    _courtProcedure.FinishDate = String.Empty
                    _courtProcedure.DateResolution = String.Empty
                End If
            Catch ex As Exception
                ' On any failure the form still opens without exchange access and with the
                ' supplied procedure. The dates are then not blanked if the failure came before
                ' the clearing step.
                _log.Error("Ошибка при инициализации формы создания процедуры", ex)
                Text = "Регистрация процедуры на основе документа суда"
                _hasDataExchangeAccess = False
                _courtProcedure = courtProcedure
            End Try
        End Sub

        ''' <summary>
        ''' Never returns Nothing. When the field is empty it stores a new empty CourtProcedureInfo
        ''' in _courtProcedure itself, so the first read changes the form's state.
        ''' </summary>
        Public ReadOnly Property CourtProcInfo As CourtProcedureInfo
            Get
                If IsNothing(_courtProcedure) Then
                    _courtProcedure = New CourtProcedureInfo
                End If
                Return _courtProcedure
            End Get
        End Property

        ''' <summary>
        ''' Fixed-border dialog of 634 by 745 client pixels, centred on screen. FitToOwnerScreen may
        ''' shrink it on Load.
        ''' </summary>
        Public Sub InitializeForm()
            SuspendLayout()
            ClientSize = New Size(634, 745)
            MaximizeBox = False
            MinimizeBox = False
            FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
            Name = "Создание процедуры"
            StartPosition = FormStartPosition.CenterScreen
            ResumeLayout(False)
        End Sub

        ''' <summary>
        ''' Gives the page the procedure types from ProcedureBO as a JSON array built with
        ''' JavaScriptSerializer.
        ''' </summary>
        Public Function GetProceduresType() As String Implements IExternalCreateProcedure.GetProceduresType
            Dim listOfProcedureTypes As List(Of Object)
            listOfProcedureTypes = ProcedureBO.GetProceduresType()
            Dim serializerProcesdureType = New JavaScriptSerializer()
            Return serializerProcesdureType.Serialize(listOfProcedureTypes)
        End Function

        'Загрзка и парсинг акта
        Private Function LoadAndParseCourtDocument(documentId As Guid) As CourtProcedureInfo
            ' Looks up the stored court document by id, resolves the full path of its first row
            ' and parses it synchronously. Returns Nothing when there is no row or when anything
            ' throws; errors are logged.
            Try
                Dim dsCourtDocuments = CourtDocumentsBO.GetCourtDocumentsById(documentId)
                If dsCourtDocuments.CourtDocuments.Count = 0 Then
                    Return Nothing
                End If
                Dim path = CourtDocumentsBO.GetCourtDocFullPath(dsCourtDocuments.CourtDocuments(0))
                Return ParseCourtDocument(path)
            Catch ex As Exception
                _log.Error("Произошла ошибка при парсинге судебного акта.", ex)
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Synchronous parse that passes the current debtor's INN from CourtProcInfo as a hint, so
        ''' CourtProcInfo.Debtor must already be set. On success it records _pdfPath. On failure it
        ''' shows the message box and returns Nothing.
        ''' </summary>
        Private Function ParseCourtDocument(fileName As String) As CourtProcedureInfo
            Dim courtProc As New CourtProcedureInfo
            Try
                Dim mainParser = New CourtProcedureParser(PdfHelper.OpenPDF(fileName))
                courtProc = mainParser.ParseCourtDocument(CourtProcInfo.Debtor.Inn)
                courtProc.ManagerId = _managerId
                courtProc.FileName = IO.Path.GetFileName(fileName)
                courtProc.FullFileName = fileName

                _pdfPath = fileName

                _log.InfoFormat("Определение распознано")

            Catch ex As Exception

                _log.ErrorFormat("Произошла ошибка в  процессе распознавания определения {0}, сообщение: {1}", IO.Path.GetFileName(fileName), ex)
                System.Windows.Forms.MessageBox.Show(ex.Message)
                Return Nothing
            End Try

            Return courtProc
        End Function

        ''' <summary>
        ''' Runs on the parse worker's thread, called from ParseWorker_DoWork. It parses through
        ''' AsyncCourtProcedureParser so CancelParsePdf can stop it, then enriches the debtor from
        ''' the database or a contragent search.
        ''' </summary>
        Private Function ParseCourtDocumentAsync(fileName As String) As CourtProcedureInfo
            Dim courtProc As New CourtProcedureInfo
            Dim mainParser As CourtProcedureParser = Nothing

            Try
                mainParser = New CourtProcedureParser(PdfHelper.OpenPDF(fileName))

                _asyncParser = New AsyncCourtProcedureParser()

                ' Starts the parse with an empty hint instead of the debtor INN that
                ' ParseCourtDocument passes. The returned id is kept so CancelParsePdf can address
                ' this parse.
                Dim id = _asyncParser.BeginParse(mainParser, "")
                _parseId = id

                ' Polls until the parser reports completion. This loop is the only wait, so
                ' cancellation takes effect through IsCompleted turning True.
                While _asyncParser.IsCompleted(id) = False
                    Application.DoEvents()
                End While

                courtProc = _asyncParser.GetResult(id)

                ' Cleared after the result is taken, so a later CancelParsePdf returns False
                ' rather than addressing a finished parse.
                _asyncParser = Nothing
                _parseId = Guid.Empty

            Catch ex As Exception
                _log.ErrorFormat("Произошла ошибка в  процессе распознавания определения {0}, сообщение: {1}", IO.Path.GetFileName(fileName), ex)
                System.Windows.Forms.MessageBox.Show(ex.Message)
                Return Nothing
            End Try

            ' A Nothing result, such as after a cancel, becomes OperationCanceledException.
            ' ParseWorker_DoWork maps that exception to the "cancel" status.
            If courtProc Is Nothing Then
                Throw New OperationCanceledException()
            End If

            Try 'Проверить на наличие субъекта в базе. 
                courtProc.ManagerId = _managerId
                ' Enrichment order. A debtor this manager already has by INN and short name
                ' replaces the parsed debtor completely. Failing that, for non-individual
                ' procedure types the first contragent search hit fills in INN, OGRN, names and
                ' address. Individual procedures with no stored debtor keep the parsed data.
                If DebtorExistsForManager(_managerId, courtProc.Debtor.Inn, courtProc.Debtor.ShortName) = True Then 'Проверить на существование должника в базе
                    courtProc.Debtor = FindDebtorByNameAndInn(courtProc.Debtor.Inn, courtProc.Debtor.ShortName)
                ElseIf IsProcedureForPhysical(courtProc.ProcedureType.ToString()) = False Then
                    Dim contactData = FindContact(courtProc.Debtor.ShortName, courtProc.Debtor.Inn, courtProc.Debtor.Ogrn)
                    If contactData IsNot Nothing Then
                        courtProc.Debtor.Inn = contactData.inn
                        courtProc.Debtor.Ogrn = contactData.ogrn
                        courtProc.Debtor.ShortName = contactData.stitle
                        courtProc.Debtor.FullName = contactData.title
                        Dim postIndex As String = String.Empty
                        Dim region As String = String.Empty
                        Dim city As String = String.Empty
                        Dim street As String = String.Empty
                        ' Only the parts SplitAddress finds are filled. The rest stay String.Empty
                        ' in the new Address.
                        Me.SplitAddress(contactData.address, postIndex, region, city, street)

                        courtProc.Debtor.Address = New Address With {.PostIndex = postIndex, .Subject = region, .City = city, .Street = street}

                    End If
                End If

                ' Set only when enrichment succeeds. An exception there returns Nothing, and
                ' ParseWorker_DoWork then serializes that Nothing instead of reporting "cancel" or
                ' "error".
                courtProc.FileName = IO.Path.GetFileName(fileName)
                courtProc.FullFileName = fileName

                _pdfPath = fileName

                _log.InfoFormat("Определение распознано")

            Catch ex As Exception

                _log.Error("Произошла ошибка после распознавания определения", ex)
                System.Windows.Forms.MessageBox.Show(ex.Message)
                Return Nothing
            End Try

            Return courtProc
        End Function

        'Получение пути до судебного акта
        Public Function BrowsePdfFile() As String
            ' Must run on the UI thread, which is why ParseWorker_DoWork marshals it with
            ' BeginInvoke. Returns Nothing when the user cancels the dialog.
            Dim dialogCourtDoc As New OpenFileDialog
            dialogCourtDoc.Filter = "pdf files (*.pdf)|*.pdf"
            dialogCourtDoc.FilterIndex = 1
            dialogCourtDoc.RestoreDirectory = True
            dialogCourtDoc.Multiselect = False
            If dialogCourtDoc.ShowDialog = DialogResult.OK Then
                Return dialogCourtDoc.FileName
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns a fresh request id at once. The parsed JSON, or a "cancel" or "error" status,
        ''' later reaches the page through window.externalObj.success or fail carrying the same id.
        ''' </summary>
        Public Function ParsePdf() As String Implements IExternalCreateProcedure.ParsePdf

            Dim result As ParseState = New ParseState
            result.RequestId = Guid.NewGuid

            _parseWorker = New System.ComponentModel.BackgroundWorker

            AddHandler _parseWorker.DoWork, AddressOf Me.ParseWorker_DoWork
            AddHandler _parseWorker.RunWorkerCompleted, AddressOf Me.ParseWorker_RunWorkerCompleted
            ' The F5 handler is attached only for the duration of a parse and is removed in
            ' ParseWorker_RunWorkerCompleted.
            AddHandler WebBrowser.PreviewKeyDown, AddressOf Me.WebBrowser_PreviewKeyDown

            _parseWorker.RunWorkerAsync(result)

            Return result.RequestId.ToString
        End Function

        ''' <summary>
        ''' Runs on a pool thread. EndInvoke blocks it until the file dialog on the UI thread
        ''' closes, and only then does parsing start.
        ''' </summary>
        Private Sub ParseWorker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
            Dim result = DirectCast(e.Argument, ParseState)
            Dim f As Func(Of String)
            Dim fileName As String = Nothing
            f = AddressOf Me.BrowsePdfFile
            Dim asyncResult As IAsyncResult
            asyncResult = MyBase.BeginInvoke(f)
            fileName = CStr(MyBase.EndInvoke(asyncResult))

            ' A cancelled dialog yields Nothing, which becomes the "cancel" status without any
            ' parsing.
            If String.IsNullOrEmpty(fileName) Then
                result.ResultStatus = "cancel"
                e.Result = result
                Return
            End If

            Try
                Dim courtProcInfo = Me.ParseCourtDocumentAsync(fileName)

                ' On success the status carries the whole procedure as JSON. The literal strings
                ' "cancel" and "error" are the only values the completed handler treats as
                ' failure.
                result.ResultStatus = StringHelpers.ToJsonString(courtProcInfo)

            Catch ex As OperationCanceledException
                result.ResultStatus = "cancel"
            Catch ex As Exception
                _log.ErrorFormat("Произошла ошибка в  процессе распознавания определения {0}, сообщение: {1}", IO.Path.GetFileName(fileName), ex)
                System.Windows.Forms.MessageBox.Show(ex.Message)
                result.ResultStatus = "error"

            End Try

            e.Result = result
        End Sub

        ''' <summary>
        ''' Raised on the thread that called RunWorkerAsync, here the UI thread that ran ParsePdf.
        ''' That is why it can call the page script and Close directly.
        ''' </summary>
        Private Sub ParseWorker_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
            Dim result = DirectCast(e.Result, ParseState)

            ' Skips the script callback when the browser's handle is already gone. Without this,
            ' InvokeScript would run against a destroyed control.
            If WebBrowser.IsHandleCreated Then
                If result.ResultStatus = "cancel" OrElse result.ResultStatus = "error" Then
                    WebBrowser.InvokeScript("window.externalObj.fail", result.RequestId, result.ResultStatus)
                Else
                    WebBrowser.InvokeScript("window.externalObj.success", result.RequestId, result.ResultStatus)
                End If
            End If

            ' Removes the handlers added in ParsePdf and drops the worker. FormClosing then sees
            ' no running parse.
            RemoveHandler WebBrowser.PreviewKeyDown, AddressOf Me.WebBrowser_PreviewKeyDown
            RemoveHandler _parseWorker.DoWork, AddressOf Me.ParseWorker_DoWork
            RemoveHandler _parseWorker.RunWorkerCompleted, AddressOf Me.ParseWorker_RunWorkerCompleted

            _parseWorker.Dispose()
            _parseWorker = Nothing

            ' The flag is reset before closing so FormClosing judges the close afresh. If the
            ' check worker is still running, FormClosing sets the flag again and cancels once
            ' more.
            If _closeRequested = True Then
                _closeRequested = False
                Me.Invoke(Sub() Me.Close())
            End If

        End Sub

        'Отмена парсинга
        Public Function CancelParsePdf() As Boolean Implements IExternalCreateProcedure.CancelParsePdf
            ' Returns whatever the parser reports for the current parse id. Returns False when no
            ' parse is in progress.
            If Not _asyncParser Is Nothing Then
                Return _asyncParser.Cancel(_parseId)
            End If

            Return False
        End Function

        Private Sub WebBrowser_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs)
            ' The KeyData text equals "F5" only for the bare key; Shift+F5, for example, formats
            ' as "F5, Shift". Only unmodified F5 is marked as an input key for the browser.
            If e.KeyData.ToString = "F5" Then
                e.IsInputKey = True
            End If
        End Sub

        ''' <summary>
        ''' Проверить наличие контакта в базе
        ''' </summary>
        ''' <param name="fullname">Полное наименование компании</param>
        ''' <param name="inn">инн</param>
        ''' <param name="ogrn">огрн</param>
        ''' <returns>найденный контакт из первого поиска или Nothing если контакт в базе не найден</returns>
        ''' <remarks></remarks>
        Private Function FindContact(fullname As String, inn As String, ogrn As String) As ContactLite
            ' Needs at least one of name, INN or OGRN. With all three empty there is nothing to
            ' search on.
            If String.IsNullOrEmpty(fullname) And String.IsNullOrEmpty(inn) And String.IsNullOrEmpty(ogrn) Then
                Return Nothing
            End If

            Dim mSearchOptions As New SearchOptions
            If Not String.IsNullOrEmpty(inn) Then
                mSearchOptions.INN = inn
            End If
            If Not String.IsNullOrEmpty(ogrn) Then
                mSearchOptions.OGRN = ogrn
            End If

            ' The search text is the OGRN when one is given, otherwise the company name. INN and
            ' OGRN are also passed as search options when present.
            Dim searchString As String = fullname
            If Not String.IsNullOrEmpty(ogrn) Then
                searchString = ogrn
            End If

            Dim foundContacts = ContactAPI.Instance.SearchContragents(searchString, mSearchOptions).ToList()

            If foundContacts.Count > 0 Then
                ' Picks an exact match only when exactly one identifier was given. With ogrn
                ' "1027700" and no INN, a contact whose ogrn is "1027700" wins. When both are
                ' given, or neither, the predicate is False for every contact, so the first hit is
                ' used.
                Dim cont = foundContacts.FirstOrDefault(Function(contact) If(String.IsNullOrEmpty(inn), If(String.IsNullOrEmpty(ogrn), False, contact.ogrn = ogrn), If(String.IsNullOrEmpty(ogrn), If(String.IsNullOrEmpty(inn), False, contact.inn = inn), False)))
                If IsNothing(cont) Then
                    Return foundContacts(0)
                Else
                    Return cont
                End If
            Else
                Return Nothing
            End If

        End Function

        ''' <summary>
        ''' Returns JSON with "courtID" and "courtName", where the name comes from the contact's
        ''' lastname column. Returns Nothing when the lookup is cancelled or nothing is selected.
        ''' The non-short-circuit And reads IsSelected even when the dialog did not return OK.
        ''' </summary>
        Public Function SelectCourt() As String Implements IExternalCreateProcedure.SelectCourt
            Dim StandartLookupSettings As New LookupSettings("Выбор суда", {LFilters.ContactsJudg}, 0)
            Using formLookup As New FormLookup(StandartLookupSettings)

            If formLookup.ShowDialog = DialogResult.OK And formLookup.MyState.IsSelected Then
                Dim courtInfo As New Dictionary(Of String, String)
                Dim rowResult = formLookup.MyState.SelectItem

                courtInfo.Add("courtID", rowResult("contact_id").ToString)
                courtInfo.Add("courtName", rowResult("lastname").ToString)

                Return SerializeToJson(courtInfo)
            Else
                Return Nothing
            End If
            End Using

        End Function

        ''' <summary>
        ''' The judge's name is built as "last first middle" joined by single spaces. Empty parts
        ''' leave doubled or trailing spaces.
        ''' </summary>
        Public Function SelectJudgeName() As String Implements IExternalCreateProcedure.SelectJudgeName
            Dim StandartLookupSettings As New LookupSettings("Выбор судьи", {LFilters.ContactsPerson}, 0)
            Using formLookup As New FormLookup(StandartLookupSettings)

            If formLookup.ShowDialog = DialogResult.OK And formLookup.MyState.IsSelected Then
                Dim judgeInfo As New Dictionary(Of String, String)
                Dim rowResult = formLookup.MyState.SelectItem

                judgeInfo.Add("judgeId", rowResult("contact_id").ToString)
                judgeInfo.Add("judge", String.Join(" ", {rowResult("lastname").ToString, rowResult("firstName").ToString, rowResult("middlename").ToString}))

                Return SerializeToJson(judgeInfo)
            Else
                Return Nothing
            End If
            End Using
        End Function

        ''' <summary>
        ''' ProcedureId must be a Guid string; any other text throws FormatException. Unlike the
        ''' other lookups, this one returns "" rather than Nothing on cancel.
        ''' </summary>
        Public Function SelectDebtor(ProcedureId As String) As String Implements IExternalCreateProcedure.SelectDebtor

            Dim IdProcedure As Guid = New Guid(ProcedureId)

            ' The individual marker text, "Физическое лицо", is passed both to the DebtorList
            ' filter and to the title choice below. Legal-entity procedures pass String.Empty.
            Dim isPhysical As String = IIf(DBCommon.ProcedureForPhysical(IdProcedure), "Физическое лицо", String.Empty).ToString()

            Dim filter As LookupFilter = New DebtorList(IdProcedure, _managerId, isPhysical)
            Dim StandartLookupSettings As LookupSettings

            If isPhysical = "Физическое лицо" Then
                StandartLookupSettings = New LookupSettings("Выбор гражданина", {filter}, 0)
            Else
                StandartLookupSettings = New LookupSettings("Выбор предприятия", {filter}, 0)
            End If

            ' Hides the create button so only debtors already in the list can be chosen.
            StandartLookupSettings.IsBtnCreateVisible = False

            Using formLookup As FormLookup = New FormLookup(StandartLookupSettings)

            If formLookup.ShowDialog = DialogResult.OK And formLookup.MyState.IsSelected Then
                Dim rowResult = formLookup.MyState.SelectItem
                ' Reads the chosen debtor's row 0 by column name. ToString turns DBNull columns
                ' into empty strings, so missing fields reach the page as "".
                Dim idDeptor As Guid = New Guid(rowResult("deptor_id").ToString)
                Dim dsDeptor = DeptorBO.GetById(idDeptor)

                Dim debtorInfo As New CourtDebtorInfo
                debtorInfo.Id = idDeptor
                debtorInfo.FullName = dsDeptor.Deptor(0)("fullname").ToString
                debtorInfo.ShortName = dsDeptor.Deptor(0)("name").ToString
                debtorInfo.Inn = dsDeptor.Deptor(0)("inn").ToString
                debtorInfo.Ogrn = dsDeptor.Deptor(0)("ogrn").ToString
                debtorInfo.Address = New Address() With {.PostIndex = dsDeptor.Deptor(0)("post_index").ToString, .Subject = dsDeptor.Deptor(0)("region1").ToString, .City = dsDeptor.Deptor(0)("city").ToString, .Street = dsDeptor.Deptor(0)("a_address").ToString}
                debtorInfo.LeaderFirstName = dsDeptor.Deptor(0)("manager_firstname").ToString
                debtorInfo.LeaderLastName = dsDeptor.Deptor(0)("manager_lastname").ToString
                debtorInfo.LeaderMiddleName = dsDeptor.Deptor(0)("manager_middlename").ToString

                Return StringHelpers.ToJsonString(debtorInfo)

            Else
                Return ""
            End If
            End Using
        End Function

        ''' <summary>
        ''' Returns JSON with "managerId" and "managerName", the name joined as last, first and
        ''' middle. Returns Nothing on cancel.
        ''' </summary>
        Public Function SelectManager() As String Implements IExternalCreateProcedure.SelectManager
            Dim StandartLookupSettings As New LookupSettings("Выбор АУ", {LFilters.Managers}, 0)
            StandartLookupSettings.IsBtnCreateVisible = False

            Using formLookup As New FormLookup(StandartLookupSettings)

            If formLookup.ShowDialog = DialogResult.OK And formLookup.MyState.IsSelected Then
                Dim managerInfo As New Dictionary(Of String, String)
                Dim rowResult = formLookup.MyState.SelectItem
                managerInfo.Add("managerId", rowResult("manager_id").ToString)
                managerInfo.Add("managerName", String.Join(" ", {rowResult("lastname").ToString, rowResult("firstName").ToString, rowResult("middlename").ToString}))

                Return SerializeToJson(managerInfo)
            Else
                Return Nothing
            End If
            End Using

        End Function

        ''' <summary>
        ''' Turns a flat string dictionary into a JSON object. Used for the court, judge and manager
        ''' lookups and for GetCurrentManager.
        ''' </summary>
        Public Function SerializeToJson(passports As Dictionary(Of String, String)) As String
            Dim serializer As JavaScriptSerializer = New JavaScriptSerializer()
            Return serializer.Serialize(passports)
        End Function

        ''' <summary>
        ''' Puts the integer into the first Guid field and zeros the rest. For example, 5 gives
        ''' 00000005-0000-0000-0000-000000000000.
        ''' </summary>
        Public Function ToGuid(type As Integer) As Guid
            Return New Guid(type, CType(0, Short), CType(0, Short), CType(0, Byte), CType(0, Byte), CType(0, Byte), CType(0, Byte), CType(0, Byte), CType(0, Byte), CType(0, Byte), CType(0, Byte))
        End Function

        ''' <summary>
        ''' Same query as FindDebtorByNameAndInn. A True here means that function finds a row.
        ''' </summary>
        Private Function DebtorExistsForManager(managerId As Guid, inn As String, debtorName As String) As Boolean
            Dim ds = DeptorBO.GetByNameByInnByManager(managerId, inn, debtorName, Guid.Empty)
            Return ds.Deptor.Count > 0
        End Function

        ''' <summary>
        ''' With no Launcher.Host, or MaxDebtors of 0 or less, there is no limit. With MaxDebtors 10
        ''' and 10 debtor rows for the manager, it shows the limit message and returns False.
        ''' </summary>
        Private Function CheckDebtorLimit() As Boolean

            If Launcher.Host IsNot Nothing Then
                Dim countProc As Integer = Launcher.Host.MaxDebtors

                If countProc > 0 Then
                    Dim ds As DeptorDS = DeptorBO.GetByManagerId(_managerId, True)

                    If ds.Deptor.Count >= countProc Then
                        LicenseManager3.ShowDebtorLimitReached(Me)
                        Return False
                    Else
                        Return True
                    End If
                Else
                    Return True
                End If
            End If

            Return True
        End Function

        ''' <summary>
        ''' Returns True when this manager has no procedure of the given type for the debtor.
        ''' Malformed JSON returns False, the same answer as when a procedure exists.
        ''' </summary>
        Public Function CheckProcedureForDebtor(procedureInfo As String) As Boolean Implements IExternalCreateProcedure.CheckProcedureForDebtor 'Проверка процедуры на существование (сравниваем процедуры, а не дела по должнику)
            Dim serializer As JavaScriptSerializer = New JavaScriptSerializer()
            Dim courtProc As CourtProcedureInfo = Nothing

            Try
                courtProc = serializer.Deserialize(Of CourtProcedureInfo)(procedureInfo)
            Catch ex As Exception
                Return False
            End Try

            Dim managerId = courtProc.ManagerId
            Dim procedyreType = courtProc.ProcedureType
            Dim deptorId = courtProc.Debtor.Id
            Return NoProcedureExists(managerId, procedyreType, deptorId)

        End Function

        ''' <summary>
        ''' Any database error also returns False, so the page sees failure the same way as
        ''' "procedure exists".
        ''' </summary>
        Public Function NoProcedureExists(managerId As Guid, procedureTypeId As Guid, debtorId As Guid) As Boolean
            Try
                Dim ds As ManagerProcedureDS = ManagerProcedureBO.GetById(managerId, procedureTypeId, debtorId)
                Return ds.ManagerProcedure.Count <= 0
            Catch ex As Exception
                Return False
            End Try
        End Function

        Private Function FindDebtorByNameAndInn(inn As String, debtorName As String) As CourtDebtorInfo
            Dim ds As DeptorDS = DeptorBO.GetByNameByInnByManager(_managerId, inn, debtorName, Guid.Empty)
            ' Takes the first matching row and returns Nothing when none exists. The search is by
            ' name and INN for the form's manager.
            If ds.Deptor.Count > 0 Then
                Me.FormatDebtorAddress(ds.Deptor(0))

                Dim debtorInfo As New CourtDebtorInfo
                debtorInfo.Id = ds.Deptor(0).deptor_id
                debtorInfo.FullName = ds.Deptor(0).fullname
                debtorInfo.ShortName = ds.Deptor(0).name
                debtorInfo.Inn = ds.Deptor(0).inn
                debtorInfo.Ogrn = ds.Deptor(0).ogrn
                debtorInfo.Address = New Address() With {.PostIndex = ds.Deptor(0).post_index, .Subject = ds.Deptor(0).region1, .City = ds.Deptor(0).city, .Street = ds.Deptor(0).a_address}
                debtorInfo.LeaderFirstName = ds.Deptor(0).manager_firstname
                debtorInfo.LeaderLastName = ds.Deptor(0).manager_lastname
                debtorInfo.LeaderMiddleName = ds.Deptor(0).manager_middlename

                Return debtorInfo
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Only sets the result and exit action. For a form shown modally, assigning DialogResult
        ''' is what closes it.
        ''' </summary>
        Public Overrides Sub CloseForm() Implements IExternalCreateProcedure.CloseForm
            DialogResult = DialogResult.Cancel
            _exitAction = RegistrationChoice.Cancel
        End Sub

        ''' <summary>
        ''' Fixed view name and an empty JSON object that the page asks for on start.
        ''' </summary>
        Public Function GetViewName() As String Implements IExternalCreateProcedure.GetViewName
            Return "SProcedures"
        End Function

        Public Function GetViewContent() As String Implements IExternalCreateProcedure.GetViewContent
            Return "{}"
        End Function

        ''' <summary>
        ''' Always False for this form.
        ''' </summary>
        Public Function IsEnterprise() As Boolean Implements IExternalCreateProcedure.IsEnterprise
            Return False
        End Function

        ''' <summary>
        ''' Ignore, together with StandartForm, tells the caller to open the standard creation form
        ''' instead.
        ''' </summary>
        Public Sub StandartProcedureCreate() Implements IExternalCreateProcedure.StandartProcedureCreate
            _exitAction = RegistrationChoice.StandartForm
            DialogResult = DialogResult.Ignore
            Close()
        End Sub

        ''' <summary>
        ''' Opens the file with its shell-associated program. Failures are only logged, and the page
        ''' gets no error.
        ''' </summary>
        Public Sub ShowPDF(fileName As String) Implements IExternalCreateProcedure.ShowPDF
            Try
                Diagnostics.Process.Start(fileName)
            Catch ex As Exception
                _log.ErrorFormat("Произошла ошибка при открытии документа PDF: {0}", ex.Message)
            End Try
        End Sub

        Public Sub ShowAndMovePDF() Implements IExternalCreateProcedure.ShowAndMovePDF
            ' Centres the form in the left half of the primary working area. With width 1920 and a
            ' form width of 634, Left is (960 − 634) / 2 = 163. The Double results are converted
            ' to Integer on assignment.
            Me.Left = ((Screen.PrimaryScreen.WorkingArea.Width / 2) - Me.Width) / 2
            Me.Top = (Screen.PrimaryScreen.WorkingArea.Height / 2) - (Me.Height / 2)
            Try
                ' The viewer's main window gets the right half: x = width / 2, top 0, half the
                ' width and the full height. Any failure here is only logged.
                MoveWindow(Diagnostics.Process.Start(_pdfPath).MainWindowHandle, (Screen.PrimaryScreen.WorkingArea.Width / 2), 0, (Screen.PrimaryScreen.WorkingArea.Width / 2), Screen.PrimaryScreen.WorkingArea.Height, True)
            Catch ex As Exception
                _log.ErrorFormat("Произошла ошибка при открытии и перемещении документа PDF: {0}", ex.Message)
            End Try
        End Sub


        ''' <summary>
        ''' The manager name is fetched before the empty-id test. A Guid.Empty manager still causes
        ''' the lookup, then returns Nothing.
        ''' </summary>
        Public Function GetCurrentManager() As String Implements IExternalCreateProcedure.GetCurrentManager
            Dim managerId = _managerId
            Dim nameManager As String = ManagerBO.GetManagerName(managerId, False, Nothing, False, Nothing)

            If managerId = Guid.Empty Then
                Return Nothing
            Else
                Dim managerInfo As New Dictionary(Of String, String)
                managerInfo.Add("managerId", managerId.ToString)
                managerInfo.Add("managerName", nameManager)

                Return SerializeToJson(managerInfo)
            End If
        End Function

        ''' <summary>
        ''' Для физика или нет
        ''' </summary>
        ''' <param name="ProcedureId">Id процедуры</param>
        ''' <returns>
        ''' True - Физическое лицо
        ''' False - Юридическое лицо
        ''' </returns>
        Public Function IsProcedureForPhysical(ProcedureId As String) As Boolean Implements IExternalCreateProcedure.IsProcedureForPhysical
            ' The id must be a Guid string; anything else throws FormatException.
            Return DBCommon.ProcedureForPhysical(New Guid(ProcedureId))
        End Function

        ''' <summary>
        ''' Потребуется ли пакет запросов 
        ''' </summary>
        ''' <param name="ProcedureId">Id процедуры</param>
        ''' <returns></returns>
        Public Function IsProcedureWithPacketRequest(ProcedureId As String) As Boolean Implements IExternalCreateProcedure.IsProcedureWithPacketRequest
            Return DBCommon.ProcedureWithPacketRequest(New Guid(ProcedureId))
        End Function

        ''' <summary>
        ''' Returns the cost as text. An empty or unparsable id becomes Guid.Empty, and so does any
        ''' type outside the list. Those get the default from GetCostByProcedureType's Case Else.
        ''' </summary>
        Public Function GetProcedureCost(procId As String) As String Implements IExternalCreateProcedure.GetProcedureCost

            Dim procGuid As Guid = Guid.Empty

            If Not String.IsNullOrEmpty(procId) Then
                Try
                    procGuid = New Guid(procId)
                Catch ex As FormatException
                End Try

            End If

            ' Listed types keep their own id, yet for competitive proceedings and external
            ' management that still ends in the default "30000", because GetCostByProcedureType
            ' has no case for them.
            Select Case procGuid
                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew),
                     DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedings),
                     DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew),
                     DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagement),
                     DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew),
                     DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtor),
                     DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization),
                     DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring),
                     DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew),
                     DBCommon.GetGuid(DBCommon.ManagerProcedureType.Observation),
                     DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor)
                    Return GetCostByProcedureType(procGuid)
                Case Else
                    Return GetCostByProcedureType(Guid.Empty)
            End Select

        End Function

        ''' <summary>
        ''' 25000 for restructuring, property realisation and deceased debtor; 45000 for
        ''' observation; 10000 for absent debtor; 30000 for everything else, including Guid.Empty.
        ''' </summary>
        Public Function GetCostByProcedureType(ProcedureId As Guid) As String
            Select Case ProcedureId
                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring),
                     DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization),
                     DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor)
                    Return "25000"
                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew),
                     DBCommon.GetGuid(DBCommon.ManagerProcedureType.Observation)
                    Return "45000"
                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew),
                     DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtor)
                    Return "10000"
                Case Else
                    Return "30000"
            End Select
        End Function

        ''' <summary>
        ''' Получаем Id судебного органа по названию
        ''' </summary>
        ''' <param name="court">название судебного органа</param>
        ''' <returns>id судебного органа</returns>
        Private Function GetOrCreateCourtId(court As String) As Guid
            ' Looks up a court contact by exact name and court type, and returns the first match.
            Dim ds As ContactDS = ContactBO.GetContactByNameByType(court, DBCommon.ContactType.[Court])

            'Контакт найден, возвращаем его
            If ds IsNot Nothing AndAlso ds.Contact.Count > 0 Then
                Return ds.Contact(0).contact_id
            Else
                ' With no match, it creates a court contact whose type_id comes from ToGuid of the
                ' enum value and whose lastname holds the court name. Any failure is replaced with
                ' a generic exception; UpdateProcedureInfo catches it and shows a warning.
                Try
                    ds = New ContactDS()
                    Dim row = ContactBO.NewContactRow(ds)
                    ds.Contact.AddContactRow(row)
                    DBCommon.SetDbValue(row, "type_id", ToGuid(DBCommon.ContactType.[Court]).ToString(), DBCommon.DBTypeEnum.Guid)
                    DBCommon.SetDbValue(row, "lastname", court, DBCommon.DBTypeEnum.String)
                    Return ContactBO.Create(ds, Nothing)
                Catch ex As Exception
                    Throw New Exception("Ошибка при создании записи о суде")
                End Try
            End If
        End Function


        ''' <summary>
        ''' Joins the non-empty parts in the order index, region, city, street with ", ". For
        ''' example, index "101000", empty region, city "City" and empty street give "101000, City,
        ''' " with the trailing separator.
        ''' </summary>
        Private Function FormatDebtorAddress(contact As DeptorDS.DeptorRow) As String

            Dim index As String = contact.post_index
            Dim region As String = contact.region1
            Dim city As String = contact.city
            Dim address As String = contact.a_address

            Dim resultAddress As String = String.Empty

            If index <> String.Empty Then
                resultAddress = resultAddress & index
                resultAddress = resultAddress & ", "
            End If

            If region <> String.Empty Then
                resultAddress = resultAddress & region
                resultAddress = resultAddress & ", "
            End If

            If city <> String.Empty Then
                resultAddress = resultAddress & city
                resultAddress = resultAddress & ", "
            End If

            If address <> String.Empty Then
                resultAddress = resultAddress & address
            End If

            Return resultAddress
        End Function

        ''' <summary>
        ''' Splits on commas and drops empty pieces. A leading numeric piece becomes postIndex,
        ''' otherwise that piece becomes region. Only pieces from the second onward fill city and
        ''' street, and parts it cannot find keep the caller's values.
        ''' </summary>
        Private Sub SplitAddress(fullAddress As String, ByRef postIndex As String, ByRef region As String, ByRef city As String, ByRef street As String)

            If String.IsNullOrEmpty(fullAddress) Then
                Return
            End If

            ' CType of a one-character string to Char() yields a single comma separator.
            Dim words As String() = fullAddress.Split(CType(",", Char()), StringSplitOptions.RemoveEmptyEntries)
            Dim procID As Integer
            ' TryParse accepts surrounding spaces but loses leading zeros, so "012345" becomes
            ' postIndex "12345".
            If Integer.TryParse(words(0), procID) Then
                postIndex = procID.ToString()
            Else
                region = words(0)
            End If
            ' With five or more pieces, such as "123456, Reg, Town, Str, 1", region is " Reg",
            ' city is " Town" and street is " Str 1". The remaining pieces are joined without
            ' separators and keep their leading spaces.
            If words.Length > 4 Then
                region = words(1)
                city = words(2)
                For j = 3 To words.Length - 1
                    street += words(j)
                Next
            ElseIf words.Length > 1 Then
                city = words(1)
                For j = 2 To words.Length - 1
                    street += words(j)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Builds the JSON the page shows for the current procedure. For an existing procedure it
        ''' re-parses the start court act. Returns String.Empty on any exception.
        ''' </summary>
        Public Function CheckAndGetProcedureInfo() As String Implements IExternalCreateProcedure.CheckAndGetProcedureInfo
            Try
                ' An unset type with a 12-character INN defaults to property realisation. Count
                ' here counts the INN's characters.
                If _courtProcedure.ProcedureType = Guid.Empty AndAlso _courtProcedure.Debtor.Inn.Count = 12 Then
                    _courtProcedure.ProcedureType = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)
                End If

                ' Only an existing procedure has a start document to find. For new procedures
                ' _startDocumentId stays Guid.Empty.
                If Not _courtProcedure.ManProcId = Guid.Empty Then
                    _startDocumentId = GetProcedureStartDocumentId(_courtProcedure.ManProcId)
                End If

                ' With no start document, the current data is returned as is.
                If _startDocumentId = Guid.Empty Then
                    Return StringHelpers.ToJsonString(_courtProcedure)
                Else
                    Dim physicalDebtor As New CourtDebtorInfo()
                    ' Unlike the check above, this sets property realisation for a 12-character
                    ' INN even when a type is already set.
                    If Me.CourtProcInfo.Debtor.Inn.Count = 12 Then
                        Me.CourtProcInfo.ProcedureType = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)
                    End If
                    Dim isPhysic As Boolean = DBCommon.ProcedureForPhysical(Me.CourtProcInfo.ProcedureType)
                    ' For individual procedures the current debtor is kept and later put back over
                    ' the re-parsed one.
                    If isPhysic Then
                        physicalDebtor = Me.CourtProcInfo.Debtor
                    End If

                    ' The re-parse uses the current debtor's INN as the parser hint. Its result
                    ' keeps the current debtor Id and ManProcId. If re-parsing fails, the current
                    ' data is returned instead.
                    Dim courtProcedure As CourtProcedureInfo = Me.LoadAndParseCourtDocument(_startDocumentId)
                    If Not courtProcedure Is Nothing Then
                        If isPhysic Then
                            courtProcedure.Debtor = physicalDebtor
                        End If
                        courtProcedure.Debtor.Id = _courtProcedure.Debtor.Id
                        courtProcedure.ManProcId = _courtProcedure.ManProcId
                        Return StringHelpers.ToJsonString(courtProcedure)
                    Else
                        Return StringHelpers.ToJsonString(CourtProcInfo)
                    End If

                End If


            Catch ex As Exception
                _log.Error("Произошла ошибка проверке и получении данных по процедуре,", ex)
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Runs CheckAndGetProcedureInfo on a worker and returns the request id at once. The result
        ''' always reaches the page through success, even when it is an empty string.
        ''' </summary>
        Public Function AsyncCheckAndGetProcedureInfo() As String Implements IExternalCreateProcedure.AsyncCheckAndGetProcedureInfo
            _checkWorker = New System.ComponentModel.BackgroundWorker

            Dim requestId As Guid = Guid.NewGuid

            AddHandler _checkWorker.DoWork, AddressOf Me.CheckWorker_DoWork
            AddHandler _checkWorker.RunWorkerCompleted, AddressOf Me.CheckWorker_RunWorkerCompleted

            _checkWorker.RunWorkerAsync(New ParseState(requestId, String.Empty))

            Return requestId.ToString()
        End Function

        ''' <summary>
        ''' Runs on a pool thread and reads and writes _courtProcedure through
        ''' CheckAndGetProcedureInfo.
        ''' </summary>
        Private Sub CheckWorker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)

            Dim result = DirectCast(e.Argument, ParseState)

            Dim id = result.RequestId
            Dim procInfo = CheckAndGetProcedureInfo()

            e.Result = New ParseState(id, procInfo)

        End Sub

        ''' <summary>
        ''' Raised on the UI thread that started the worker. It reports the result, unhooks the
        ''' handlers, drops the worker and carries out a close that was put off.
        ''' </summary>
        Private Sub CheckWorker_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)

            Dim result = DirectCast(e.Result, ParseState)

            If WebBrowser.IsHandleCreated Then
                WebBrowser.InvokeScript("window.externalObj.success", result.RequestId, result.ResultStatus)
            End If

            RemoveHandler _checkWorker.DoWork, AddressOf Me.CheckWorker_DoWork
            RemoveHandler _checkWorker.RunWorkerCompleted, AddressOf Me.CheckWorker_RunWorkerCompleted

            _checkWorker = Nothing

            ' Same deferred close as the parse worker. FormClosing re-sets the flag if the parse
            ' worker is still running.
            If _closeRequested = True Then
                _closeRequested = False
                Me.Invoke(Sub() Me.Close())
            End If
        End Sub

        ''' <summary>
        ''' Uses OK, the same result a successful registration sets, so the caller tells them apart
        ''' only by _exitAction.
        ''' </summary>
        Public Sub BackToSelectForm() Implements IExternalCreateProcedure.BackToSelectForm
            DialogResult = DialogResult.OK
            _exitAction = RegistrationChoice.BackToSelectProcedure
            Close()
        End Sub

        ''' <summary>
        ''' Final submit from the page. It resolves the court, reuses or blocks an existing debtor,
        ''' completes the debtor names, and then stores the data and closes with OK. Any exception
        ''' shows a warning and leaves the dialog open with the previous data.
        ''' </summary>
        Public Sub UpdateProcedureInfo(procedureInfo As String) Implements IExternalCreateProcedure.UpdateProcedureInfo

            Try
                Dim serializer As JavaScriptSerializer = New JavaScriptSerializer()
                Dim courtProc As CourtProcedureInfo = serializer.Deserialize(Of CourtProcedureInfo)(procedureInfo)

                ' The court name is resolved or created first. A failure here aborts the whole
                ' submit through the Catch.
                courtProc.CourtID = GetOrCreateCourtId(courtProc.CourtName)

                If courtProc.ManagerId = Guid.Empty Then
                    courtProc.ManagerId = _managerId
                End If

                ' When the current procedure already has a debtor Id and the submitted debtor
                ' matches by INN and name, that Id is kept. For a new registration, any procedure
                ' already on that debtor blocks the submit with a warning.
                If Not CourtProcInfo.Debtor Is Nothing AndAlso Not _courtProcedure.Debtor.Id = Guid.Empty AndAlso Me.IsSameDebtor(_courtProcedure.Debtor, courtProc.Debtor) Then
                    courtProc.Debtor.Id = _courtProcedure.Debtor.Id
                    If _courtProcedure.ManProcId = Guid.Empty Then
                        Dim dsProceduresDebtor As ManagerProcedureDS = ManagerProcedureBO.GetByDeptorId(courtProc.Debtor.Id, Nothing, Nothing)

                        If dsProceduresDebtor.ManagerProcedure.Count > 0 Then
                            WarnDebtorExists(dsProceduresDebtor.ManagerProcedure(0), courtProc.ManagerId)
                            Return
                        End If
                    End If
                Else
                    'Check Deptor by name
                    Dim ds As DeptorDS = DeptorBO.GetByNameAndInn(Me.GetDebtorNameString(courtProc.Debtor), courtProc.Debtor.Inn)
                    If ds.Deptor().Any Then
                        For Each row In ds.Deptor()
                            Dim dsProceduresDebtor As ManagerProcedureDS = ManagerProcedureBO.GetByDeptorId(row.deptor_id, Nothing, Nothing)

                            If dsProceduresDebtor.ManagerProcedure.Count > 0 Then
                                WarnDebtorExists(dsProceduresDebtor.ManagerProcedure(0), courtProc.ManagerId)
                                Return
                            End If
                        Next
                        Dim rowDeptor As DeptorDS.DeptorRow = ds.Deptor().Last
                        courtProc.Debtor.Id = rowDeptor.deptor_id
                    Else
                        ' With no matching debtor a new one will be created, so only this path
                        ' checks the debtor limit. When the limit is reached the submit stops and
                        ' the dialog stays open.
                        If Not CheckDebtorLimit() Then
                            Return
                        End If
                    End If
                End If

                ' Chooses name rules by the system procedure type. For the three individual types,
                ' FullName is built from first, middle and last name when it is missing. For other
                ' types, whichever of ShortName or FullName is set fills the other.
                Dim guidProc As Guid = ProcedureBO.GetSystemProcedureIdById(courtProc.ProcedureType)
                Select Case guidProc
                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization), DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring), DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor)
                        If Not String.IsNullOrEmpty(courtProc.Debtor.LastName) AndAlso Not String.IsNullOrEmpty(courtProc.Debtor.FirstName) AndAlso String.IsNullOrEmpty(courtProc.Debtor.FullName) Then
                            If Not String.IsNullOrEmpty(courtProc.Debtor.MiddleName) Then
                                courtProc.Debtor.FullName = StringUtils.FullName(courtProc.Debtor.FirstName, courtProc.Debtor.MiddleName, courtProc.Debtor.LastName)
                            Else
                                courtProc.Debtor.FullName = StringUtils.FullName2(courtProc.Debtor.FirstName, courtProc.Debtor.LastName)
                            End If
                        End If
                    Case Else
                        If Not String.IsNullOrEmpty(courtProc.Debtor.ShortName) AndAlso String.IsNullOrEmpty(courtProc.Debtor.FullName) Then
                            courtProc.Debtor.FullName = courtProc.Debtor.ShortName
                        End If
                        If Not String.IsNullOrEmpty(courtProc.Debtor.FullName) AndAlso String.IsNullOrEmpty(courtProc.Debtor.ShortName) Then
                            courtProc.Debtor.ShortName = courtProc.Debtor.FullName
                        End If
                End Select


                ' Gender is derived from FullName only for individuals whose middle name is empty.
                If courtProc.Debtor.IsPhysical AndAlso String.IsNullOrEmpty(courtProc.Debtor.MiddleName) Then
                    courtProc.Debtor.Sex = StringUtils.GetGenderByMiddleName(courtProc.Debtor.FullName)
                End If

                ' Keeps the existing procedure id when the page sent none, so an edit is not taken
                ' for a new registration.
                If Not _courtProcedure.ManProcId = Guid.Empty AndAlso courtProc.ManProcId = Guid.Empty Then
                    courtProc.ManProcId = _courtProcedure.ManProcId
                End If

                ' The data is stored before DialogResult closes the dialog, so the caller reads
                ' the submitted values through CourtProcInfo.
                _courtProcedure = courtProc
                _exitAction = RegistrationChoice.RegisterProcedure
                Me.DialogResult = DialogResult.OK
            Catch ex As Exception
                _log.Error("Ошибка при сохранении данных по процедуре", ex)
                Alert.Warning(Me, "Ошибка при сохранении данных по процедуре")
            End Try
        End Sub

        ''' <summary>
        ''' Warns only. If the blocking procedure is this manager's own, it gives a short message;
        ''' otherwise it names the other manager, read from row 0 of that manager's record.
        ''' </summary>
        Private Sub WarnDebtorExists(procedureRow As ManagerProcedureDS.ManagerProcedureRow, managerId As Guid)
            If procedureRow.manager_id = managerId Then
                Alert.Warning(Me, "Должник с таким именем уже существует")
            Else
                Dim nameManager As String = ManagerBO.GetManagerName(ManagerBO.GetById(procedureRow.manager_id).Manager(0), False)
                Alert.Warning(Me, $"Должник с таким именем создан ранее, в списке процедур, арбитражного управляющего ""{nameManager}"".")
            End If
        End Sub


        'последовательность сравнения должников:
        '1) инн не совпадает -> не тот человек
        '2) инн совпадает, фио пусто -> это одна организация
        '3) инн совпадает, сравниваем фио
        Private Function IsSameDebtor(existDebtor As CourtDebtorInfo, debtor As CourtDebtorInfo) As Boolean
            ' Two Nothing debtors count as the same, and exactly one Nothing counts as different.
            If existDebtor Is Nothing AndAlso debtor Is Nothing Then Return True
            If existDebtor Is Nothing AndAlso debtor IsNot Nothing Then Return False
            If existDebtor IsNot Nothing AndAlso debtor Is Nothing Then Return False

            ' Different INN means a different debtor, including when only one of them is empty.
            If existDebtor.Inn <> debtor.Inn Then
                Return False
            End If

            ' Names are compared as built strings, so a debtor stored with short-name text and one
            ' submitted with name parts may differ even for the same person.
            Dim existDebtorNameString = Me.GetDebtorNameString(existDebtor)
            Dim newDebtorNameString = Me.GetDebtorNameString(debtor)

            'Проверка сравнения строк ФИО
            If existDebtorNameString <> newDebtorNameString Then Return False
            Return True
        End Function

        ''' <summary>
        ''' When last, first and middle names are all empty, it uses ShortName, or FullName if
        ''' ShortName is empty too. Otherwise it uses StringUtils.FullName of the three parts.
        ''' </summary>
        Private Function GetDebtorNameString(debtor As CourtDebtorInfo) As String

            Dim nameString As String
            If String.IsNullOrEmpty(debtor.LastName) AndAlso String.IsNullOrEmpty(debtor.FirstName) AndAlso String.IsNullOrEmpty(debtor.MiddleName) Then
                If Not String.IsNullOrEmpty(debtor.ShortName) Then
                    nameString = debtor.ShortName
                Else
                    nameString = debtor.FullName
                End If
            Else
                nameString = StringUtils.FullName(debtor.FirstName, debtor.MiddleName, debtor.LastName)
            End If

            Return nameString
        End Function

        Public Function IsCreateWithDataExchange() As Boolean Implements IExternalCreateProcedure.IsCreateWithDataExchange

            ' True when either the manager has exchange access or the caller opened the form from
            ' data exchange.
            Return _hasDataExchangeAccess Or _fromDataExchange
        End Function

        'Получение id судебного акта возбуждения
        Private Function GetProcedureStartDocumentId(procedureId As Guid) As Guid
            ' Among the procedure's documents whose names mark the procedure start, it prefers the
            ' newest of type factual materials or petition, and otherwise the newest of any type.
            ' With no such names it takes the first document; with no documents it returns
            ' Guid.Empty.
            Dim docs As List(Of CourtDocInfo) = CourtDocumentsBO.GetCourtDocList(procedureId, False)
            Dim query As IEnumerable(Of CourtDocInfo) = docs.Where(Function(d) CourtDocNameParser.IsAboutProcedureStart(d.Name))
            If Not query.Any Then
                If docs.Count > 0 Then
                    Return docs.First.ID
                End If
            Else
                Dim doc As CourtDocInfo = query.OrderByDescending(Function(x) x.PublishDate).FirstOrDefault()

                Dim emptyList As IEnumerable(Of CourtDocInfo) = query.Where(Function(x) x.Type = DBEnums.ManagerCourtDocumentType.FactualMaterials Or x.Type = DBEnums.ManagerCourtDocumentType.Petition)
                Dim factualMaterial = emptyList.OrderByDescending(Function(x) x.PublishDate).FirstOrDefault()
                If factualMaterial Is Nothing Then
                    Return doc.ID
                Else
                    Return factualMaterial.ID
                End If
            End If

            Return Guid.Empty
        End Function

        ''' <summary>
        ''' Parses an already stored court document by id string. A bad id, a missing document or a
        ''' parse failure all return String.Empty.
        ''' </summary>
        Public Function ParseLoadedDocument(documentId As String) As String Implements IExternalCreateProcedure.ParseLoadedDocument

            Try
                Dim courtDocGuid As Guid = New Guid(documentId)
                Dim courtProcedure = LoadAndParseCourtDocument(courtDocGuid)
                If Not courtProcedure Is Nothing Then
                    Return StringHelpers.ToJsonString(courtProcedure)
                End If
            Catch ex As Exception
                _log.Error("Произошла ошибка при парсинге судебного акта.", ex)
            End Try

            Return String.Empty
        End Function

        Public Overrides Function GetToken() As String
            ' The current license id serves as the token for the passport search settings and the
            ' subdivision lookup.
            Return LicenseManager2.CurrentLicense.license_id
        End Function

        ''' <summary>
        ''' Returns the user's groups allowed to start procedures as a JSON array. Errors are logged
        ''' and return "[]".
        ''' </summary>
        Public Function GetAvailableProjectGroup() As String Implements IExternalCreateProcedure.GetAvailableProjectGroup
            Try
                Dim js = New JavaScriptSerializer
                Dim controller = New UserPermissionController(DB.g_Connection)
                Return js.Serialize(controller.GetAvailableProjectGroup(WorkspaceState.CurrentUser, PermissionType.InitProcedure))
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при получении списка доступных пользователю рабочих групп: {0}", ex)
                Return "[]"
            End Try
        End Function

        Public Function IsTrial() As Boolean Implements IExternalCreateProcedure.IsTrial
            Return Launcher.Host.IsTrial
        End Function

        Public Function GetSearchOptions() As String Implements IExternalPassportProps.GetSearchOptions
            Dim token As String = GetToken()

            ' Search counts as available only with a non-empty token, and support counts as active
            ' while MaxSupportDate has not passed. SearchUrl is sent empty.
            Dim search As SearchSettings = New SearchSettings() With {
                .SearchUrl = "",
                .Token = token,
                .SupportIsActive = WorkspaceState.MaxSupportDate >= Date.Now,
                .SearchAvailable = If(String.IsNullOrEmpty(token), False, True)
            }

            Return JsonConvert.SerializeObject(search)
        End Function

        Public Function GetSubdivisionByQuery(query As String, Optional ProcId As String = Nothing) As String Implements IExternalPassportProps.GetSubdivisionByQuery

            If _passportController Is Nothing Then
                ' Created on the first query with the token current at that moment, then reused
                ' for the form's lifetime.
                _passportController = New PassportDocumentController(GetToken())
            End If

            Return JsonConvert.SerializeObject(_passportController.FindSubdivisionsByQuery(query, ProcId))
        End Function

        ''' <summary>
        ''' Fixed list of 21 arbitration appeal courts and 10 circuit arbitration courts, returned
        ''' as a JSON string array for the page's court selection.
        ''' </summary>
        Public Function GetCourtsForAforemention() As String Implements IExternalCreateProcedure.GetCourtsForAforemention
            Return JsonConvert.SerializeObject(New String() {
                "Первый арбитражный апелляционный суд",
                "Второй арбитражный апелляционный суд",
                "Третий арбитражный апелляционный суд",
                "Четвертый арбитражный апелляционный суд",
                "Пятый арбитражный апелляционный суд",
                "Шестой арбитражный апелляционный суд",
                "Седьмой арбитражный апелляционный суд",
                "Восьмой арбитражный апелляционный суд",
                "Девятый арбитражный апелляционный суд",
                "Десятый арбитражный апелляционный суд",
                "Одиннадцатый арбитражный апелляционный суд",
                "Двенадцатый арбитражный апелляционный суд",
                "Тринадцатый арбитражный апелляционный суд",
                "Четырнадцатый арбитражный апелляционный суд",
                "Пятнадцатый арбитражный апелляционный суд",
                "Шестнадцатый арбитражный апелляционный суд",
                "Семнадцатый арбитражный апелляционный суд",
                "Восемнадцатый арбитражный апелляционный суд",
                "Девятнадцатый арбитражный апелляционный суд",
                "Двадцатый арбитражный апелляционный суд",
                "Двадцать первый арбитражный апелляционный суд",
                "Арбитражный суд Волго-Вятского округа",
                "Арбитражный суд Восточно-Сибирского округа",
                "Арбитражный суд Дальневосточного округа",
                "Арбитражный суд Западно-Сибирского округа",
                "Арбитражный суд Московского округа",
                "Арбитражный суд Поволжского округа",
                "Арбитражный суд Северо-Западного округа",
                "Арбитражный суд Северо-Кавказского округа",
                "Арбитражный суд Уральского округа",
                "Арбитражный суд Центрального округа"})
        End Function

        ''' <summary>
        ''' Any close while a worker runs is cancelled and marked for later. A running parse is also
        ''' cancelled, while the check worker is simply waited for. The completed handlers close the
        ''' form again.
        ''' </summary>
        Private Sub ProcedureCreateForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

            If Not Me._checkWorker Is Nothing Then
                _closeRequested = True
            End If

            If Not _parseWorker Is Nothing Then
                _closeRequested = True
                Me.CancelParsePdf()
            End If

            If _closeRequested = True Then
                e.Cancel = True
            End If
        End Sub

        ''' <summary>
        ''' Loads the creation page without scrollbars, adds the input context menu, reports the
        ''' screen title through the base class's tracking call, and then fits the form to the
        ''' owner's screen.
        ''' </summary>
        Private Sub ProcedureCreateForm_Load(sender As Object, e As EventArgs) Handles Me.Load
            WebBrowser.ScrollBarsEnabled = False
            WebBrowser.Navigate(PathHelper.CreateProcedureHtmlPath)
            SetContextMenuItemForInputElement()

            Me.SendScreenToGoogleAnalitycs(Me.Text)

            FitToOwnerScreen()
        End Sub

        ''' <summary>
        ''' Clamps the size to the owner screen's working area; position is left alone. For example,
        ''' a 745-pixel-high form on a 720-pixel work area becomes 720 high. Without an owner
        ''' nothing changes.
        ''' </summary>
        Private Sub FitToOwnerScreen()

            If Not Me.Owner Is Nothing Then
                Dim workArea As Rectangle = Screen.FromControl(Me.Owner).WorkingArea
                Dim formHeight As Integer = Me.Size.Height
                Dim formWidth As Integer = Me.Size.Width
                If formHeight > workArea.Height Then
                    formHeight = workArea.Height
                End If
                If formWidth > workArea.Width Then
                    formWidth = workArea.Width
                End If
                Me.Size = New System.Drawing.Size(formWidth, formHeight)
            End If

        End Sub

        ''' <summary>
        ''' Carried as a worker's argument and result. RequestId matches the id the page received,
        ''' and ResultStatus holds JSON or one of the "cancel" and "error" statuses.
        ''' </summary>
        Private Structure ParseState
            Public RequestId As Guid
            Public ResultStatus As String

            Public Sub New(requestId As Guid, resultStatus As String)
                Me.RequestId = requestId
                Me.ResultStatus = resultStatus
            End Sub
        End Structure

    End Class

End Namespace
