' Hosts the packet-request HTML page in the form's embedded browser and answers the calls its
' script makes through the COM-visible interface methods. These calls build the page's initial
' JSON model, pick organizations and folders, save PDFs, print, open editable .doc packages, print
' envelopes and write manager and debtor edits back to the database. The constructors fix the
' procedure, debtor, manager and party kind (debtor, spouse or subsidiary), and every later call
' reads them. Printing, PDF saving and .doc building run on a BackgroundWorker held in
' _bwFormManager, and the calling method pumps messages until it finishes. The folder dialog
' instead returns a callback id at once and answers later through the page's success function.
Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization
Imports Accounting
Imports GARTARO.Data.CS.CustomMessageBox.Forms
Imports GARTARO.Data.CS.Debtor
Imports GARTARO.Data.CS.PassportDocument.Controller
Imports GARTARO.Data.CS.RegulationContacts.BO
Imports GARTARO.Domain
Imports GARTARO.NameDeclension.Core
Imports GARTARO.UserPermission
Imports App.Analytics.History
Imports Interop.Datamart
Imports DMStatisticSections = Interop.Datamart.DMStatisticSections
Imports log4net
Imports Newtonsoft.Json
Imports OBVEVO.Analytics
Imports OBVEVO.Analytics.API
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports WinAPIWrapper = OBVEVO.Common.CS.WinAPIWrapper
Imports OBVEVO.Common.CS.UI.Dialogs
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.DB
Imports OBVEVO.Data.ManagerProcedureDS
Imports OBVEVO.Data.ManagerProcedure.Controllers
Imports OBVEVO.Domain.Address
Imports OBVEVO.Domain.Debtor
Imports OBVEVO.Domain.Declension
Imports OBVEVO.Domain.Logs
Imports OBVEVO.Domain.Manager.ManagerData
Imports OBVEVO.Domain.Search
Imports OBVEVO.PacketRequestModels
Imports OBVEVO.Reports
Imports OBVEVO.Reports.BO
Imports OBVEVO.UIBase
Imports OBVEVO.UIBase.Lookup
Imports OBVEVO.UIBase.Lookup.StandartLookup
Imports OBVEVO.WebForms
Imports OBVEVO.WebForms.Browsers
Imports OBVEVO.WebForms.Interfaces
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.PassportDocument
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures
Imports OBVEVO.WebForms.Model
Imports Slepov.Russian.Morpher

Namespace ManagerProcedureForms

<System.Runtime.InteropServices.ComVisible(True)>
Partial Public Class PacketRequestForm
    Inherits WebBrowserFormBase
    Implements IExternalPacketRequest
    Implements IRegulationContactExternal
    Implements IUserPermissionChecker
    Implements IGoogleAnalyticsExternal
    Implements IExternalPassportProps

    ''' <summary>
    ''' The JSON model that GetViewContent hands to the page. The JsonProperty values, several of
    ''' them Cyrillic, are the keys the page script reads. Renaming a field here leaves the JSON
    ''' unchanged, but changing an attribute value changes the key the page has to look up.
    ''' </summary>
    Private Class PacketRequestContentModel
        <JsonProperty("должник")>
        Public DebtorInfo As DebtorData.DebtorFullInfo

        <JsonProperty("управляющий")>
        Public ManagerInfo As ManagerFullInfo

        <JsonProperty("процедура")>
        Public ProcedureInfo As Object

        <JsonProperty("датаПриемаЗаявления")>
        Public DeclarationDate As String

        ''' <summary>
        ''' InitializationReportFileds sets this to the fixed string "1".
        ''' </summary>
        <JsonProperty("отчетныйБухТип")>
        Public ReportingAccountingType As String

        ''' <summary>
        ''' Both flags are derived from _requestGroup, so at most one of this flag and the next is
        ''' true. A Debtor form sends both as false.
        ''' </summary>
        <JsonProperty("запросыПоСупругам")>
        Public IsSpouseRequest As Boolean

        <JsonProperty("запросыПоСубсидиарке")>
        Public IsSubsidiaryRequest As Boolean

        ''' <summary>
        ''' Empty unless the procedure row has a mask_mail_out value that is not blank after
        ''' trimming.
        ''' </summary>
        <JsonProperty("mailOutMask")>
        Public MailOutMask As String

        ''' <summary>
        ''' NowDate and NowDateTime are formatted from the same DateTime.Now instant, for example
        ''' "05.03.2024" and "05.03.2024 14:07", so the two values cannot disagree across midnight.
        ''' </summary>
        <JsonProperty("nowDate")>
        Public NowDate As String

        <JsonProperty("nowDateTime")>
        Public NowDateTime As String

        ''' <summary>
        ''' For Subsidiary forms this holds the control persons of the procedure. For other party
        ''' kinds it is an empty ArrayList rather than null, so the page always gets a JSON array.
        ''' </summary>
        <JsonProperty("КДЛ")>
        Public ControlPersonInfo As ArrayList

        ''' <summary>
        ''' Base64 of the manager's stored signature image, or an empty string when there is none or
        ''' it cannot be read.
        ''' </summary>
        <JsonProperty("подписьАУ")>
        Public ManagerSign As String

        ''' <summary>
        ''' The request types the form was opened with. When the form was opened without them, this
        ''' is an empty array.
        ''' </summary>
        <JsonProperty("selectedRequests")>
        Public SelectedRequests As DBCommon.RequestTypeEnum()

        <JsonProperty("isEmptyHeader")>
        Public IsEmptyHeader As Boolean
    End Class

    ''' <summary>
    ''' Argument of OpenRequestWordArgs, which the page sends as one JSON string. Spouse and
    ''' control-person names feed the names of the generated .doc files for Spouse and Subsidiary
    ''' forms.
    ''' </summary>
    Private Class DocumentEditArgs
        <JsonProperty("documentList")>
        Public Property DocumentList As IEnumerable(Of String)

        <JsonProperty("content")>
        Public Property Content As String

        <JsonProperty("spouseName")>
        Public Property SpouseName As String

        <JsonProperty("controlPersonName")>
        Public Property ControlPersonName As String
    End Class

    ''' <summary>
    ''' Casts the shared controller instance to MainController. If the instance is of another type,
    ''' CType throws InvalidCastException, so this property and everything that reads it depend on
    ''' the main controller being in place.
    ''' </summary>
    Private ReadOnly Property SessionState As WorkspaceState
        Get
            Return CType(AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

    Public SelectedDocuments As String()
    ''' <summary>
    ''' ImageWidth and ImageHeight are the bounds passed to GeneratorUtil.ProportionalScaleImage
    ''' when images are extracted for the .doc template.
    ''' </summary>
    Private Const ImageWidth As Integer = 110
    Private Const ImageHeight As Integer = 110
    ''' <summary>
    ''' MaxJsonLength raises the JavaScriptSerializer length limit, counted in characters, for the
    ''' serializer used by GetLastMailOutNumber, PrintRequestArgs, PrintEnvelopes and GetSroJson.
    ''' Larger payloads make that serializer throw.
    ''' </summary>
    Private Const MaxJsonLength As Integer = 4194304

    Private JSerializer As New JavaScriptSerializer With {.MaxJsonLength = MaxJsonLength}
    ''' <summary>
    ''' _requestLink is the manager-procedure id the form was opened for. It is the key for
    ''' procedure lookups, mail-out counters, court documents, the output folder and the
    ''' control-person list.
    ''' </summary>
    Private _requestLink As Guid
    Private _procedureId As Guid
    Private _deptorId As Guid
    Private _managerId As Guid
    Private _deptorShortName As String
    ''' <summary>
    ''' _spouseName and _controlPersonName are reset and refilled by each OpenRequestWordArgs call
    ''' before the worker starts. BuildWordDocument reads them from the worker thread to name the
    ''' file.
    ''' </summary>
    Private _spouseName As String
    Private _controlPersonName As String
    ''' <summary>
    ''' Папка для сохранения файлов
    ''' </summary>
    Private _saveFolder As String
    ''' <summary>
    ''' ReadOnly with a default of Debtor, but the parameterized constructors overwrite it. It
    ''' selects the window title, the file-name pattern, the statistics section of every completed
    ''' operation and the spouse/subsidiary flags of the page model.
    ''' </summary>
    Private ReadOnly _requestGroup As PartyKind = PartyKind.Debtor
    Private _deptorRow As DeptorDS.DeptorRow
    ''' <summary>
    ''' Only the two parameterized constructors create _lookupHelper. After the parameterless
    ''' constructor it stays Nothing, and PDF saving, folder checks, GetOutcomesFolder and
    ''' OpenFolder then fail.
    ''' </summary>
    Private ReadOnly _lookupHelper As RequestPackageGenerator

    Private ReadOnly _mailOutControlHelper As MailOutCreator

    ''' <summary>
    ''' Null means the caller passed no request list. InitializationReportFileds then substitutes
    ''' GetDefaultRequestList.
    ''' </summary>
    Private ReadOnly _requestTypes As DBCommon.RequestTypeEnum()
    ''' <summary>
    ''' Created lazily by GetSubdivisionByQuery on its first call and reused afterwards.
    ''' </summary>
    Private _PassportCTRL As PassportDocumentController

    ''' <summary>
    ''' Built in the base constructor from the global connection, the API link and the current
    ''' license id. The regulation-contact and KO methods at the end of the class all go through
    ''' this instance.
    ''' </summary>
    Private ReadOnly _bo As RegulationContactsBO
    Private ReadOnly _log As ILog = LogManager.GetLogger(GetType(PacketRequestForm))
    ''' <summary>
    ''' One field serves SaveAsPDF, PrintRequest and OpenRequrestWord. Each of them replaces it with
    ''' a fresh worker and its own handlers, so it refers to the most recently started operation.
    ''' </summary>
    Private _bwFormManager As BackgroundWorker
    ''' <summary>
    ''' These are the image names that may appear in the page HTML as "&lt;img data-src='name' ...
    ''' /&gt;" placeholders. PrepareImagesPacketReq and CreateWordTemplate walk the list in this
    ''' order, and it is passed to WriteLogo and WriteImageManifest. Because manager_sign.png is
    ''' last, the image size left by PrepareImagesPacketReq is the signature's whenever a signature
    ''' placeholder exists.
    ''' </summary>
    Private ReadOnly ListRequestFiles As List(Of String) = New List(Of String) From {
        "egrul_barcode_1.png",
        "egrul_barcode_2.png",
        "egrul_barcode_2-2.png",
        "egrul_barcode_3.png",
        "egrul_barcode_4.png",
        "egrul_barcode_5.png",
        "egrul_barcode_6.png",
        "egrul_barcode_7.png",
        "manager_sign.png"
    }

    ''' <summary>
    ''' Base constructor, which both other constructors chain to. It sizes the form, creates the
    ''' regulation-contacts BO and hooks OnFormLoad, so the page is loaded only when the form is
    ''' first shown, after the fields below have been set.
    ''' </summary>
    Public Sub New()
        InitializeFormLayout()
        Dim licenseID As String = LicenseManager2.CurrentLicense.license_id
        _bo = New RegulationContactsBO(g_Connection, APIStorageLinks.LinkUrl, licenseID)
        AddHandler Me.Load, AddressOf OnFormLoad
    End Sub

    ''' <summary>
    ''' Looks up the procedure record to get the debtor, manager and procedure ids.
    ''' ManagerProcedure(0) throws if no row exists for manProcId. currentManagerId.Value throws
    ''' InvalidOperationException when there is no current user, so a logged-in workspace is a
    ''' precondition. The package generator receives the current user's id, not the procedure's
    ''' manager id.
    ''' </summary>
    Public Sub New(manProcId As Guid, Optional requestGroup As PartyKind = PartyKind.Debtor, Optional requestTypes As DBCommon.RequestTypeEnum() = Nothing)
        Me.New()
        Dim requestInfo As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(manProcId)
        _requestLink = manProcId
        _deptorId = requestInfo.ManagerProcedure(0).deptor_id
        _managerId = requestInfo.ManagerProcedure(0).manager_id
        _procedureId = requestInfo.ManagerProcedure(0).procedure_id
        _deptorShortName = DeptorBO.GetDeptorName(_deptorId, Nothing, Nothing)
        _requestGroup = requestGroup
        Dim currentManagerId As Guid? = WorkspaceState.CurrentUser?.Id
        _lookupHelper = New RequestPackageGenerator(Me, manProcId, Me._deptorId, currentManagerId.Value, requestGroup, False)
        _mailOutControlHelper = New MailOutCreator(Me, manProcId)
        Me._requestTypes = requestTypes
        ' The title doubles as the analytics screen name sent at the end of the constructor, so it
        ' has to be set before that call.
        Select Case requestGroup
            Case PartyKind.Spouse
                Me.Text = "Пакетная генерация запросов — запросы по супругам"
            Case PartyKind.Subsidiary
                Me.Text = "Пакетная генерация запросов — субсидиарная ответственность"
            Case Else
                Me.Text = "Пакетная генерация запросов"
        End Select
        _deptorRow = DeptorBO.GetById(_deptorId).Deptor(0)
        ' Can show a one-time notice box during construction, before the form itself appears.
        ShowHideMessageWords(Me)
        GoogleAnalytics.Instance.SendScreen(Me.Text)
    End Sub

    ''' <summary>
    ''' Does the same setup as the constructor above, but takes the manager, debtor and procedure
    ''' ids from the caller instead of reading the procedure record. The caller is therefore
    ''' responsible for ids that match manProcId.
    ''' </summary>
    Public Sub New(manProcId As Guid, Manager As Guid, Deptor As Guid, procedureId As Guid, Optional requestGroup As PartyKind = PartyKind.Debtor, Optional requestTypes As DBCommon.RequestTypeEnum() = Nothing)
        Me.New()
        _requestLink = manProcId
        _deptorId = Deptor
        _managerId = Manager
        _procedureId = procedureId
        _deptorShortName = DeptorBO.GetDeptorName(_deptorId, Nothing, Nothing)
        _requestGroup = requestGroup
        Dim currentManagerId As Guid? = WorkspaceState.CurrentUser?.Id
        _lookupHelper = New RequestPackageGenerator(Me, manProcId, Me._deptorId, currentManagerId.Value, requestGroup, False)
        _mailOutControlHelper = New MailOutCreator(Me, manProcId)
        Me._requestTypes = requestTypes
        Select Case requestGroup
            Case PartyKind.Spouse
                Me.Text = "Пакетная генерация запросов — запросы по супругам"
            Case PartyKind.Subsidiary
                Me.Text = "Пакетная генерация запросов — субсидиарная ответственность"
            Case Else
                Me.Text = "Пакетная генерация запросов"
        End Select
        _deptorRow = DeptorBO.GetById(_deptorId).Deptor(0)
        ShowHideMessageWords(Me)
        GoogleAnalytics.Instance.SendScreen(Me.Text)
    End Sub

    ''' <summary>
    ''' Screens up to 1024 wide get the full working width. Screens up to 768 high get the working
    ''' height minus 20. Wider screens get a client area of 5/6 of the width and 3/4 of the height,
    ''' divided by DPI/96 above 96 DPI. Example: a 1920×1040 working area at 120 DPI gives 1600×780,
    ''' divided by 1.25 to 1280×624.
    ''' </summary>
    Public Sub InitializeFormLayout()
        Me.SuspendLayout()
        Me.AutoScaleDimensions = New Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = Windows.Forms.AutoScaleMode.Font

        Me.MinimumSize = New Size(860, 900)

        ' These two tests are independent of each other, so a 1024×768 screen matches both and the
        ' form fills the width and nearly all of the height.
        If Screen.FromControl(Me).WorkingArea.Width <= 1024 Then
            Me.Width = Screen.FromControl(Me).WorkingArea.Width
        End If

        If Screen.FromControl(Me).WorkingArea.Height <= 768 Then
            Me.Height = Screen.FromControl(Me).WorkingArea.Height - 20
        End If

        If Screen.FromControl(Me).WorkingArea.Width > 1024 Then
            Dim clientHeight As Integer = CInt(Screen.FromControl(Me).WorkingArea.Height * 0.75)
            Dim clientWidth As Integer = CInt(Screen.FromControl(Me).WorkingArea.Width * (5 / 6))
            'настройка в % масштабирования в Windows больше 100
            Using g As Drawing.Graphics = Me.CreateGraphics()
                ' At exactly 96 DPI the scale factor stays 1. Below 96 DPI no enlargement is
                ' applied, so the computed size is used unchanged.
                Dim currentDpi As Integer = CInt(g.DpiX)
                Dim scaleFactor As Double = 1
                If currentDpi > 96 Then
                    scaleFactor = currentDpi / 96
                End If
                clientHeight = CInt(clientHeight / scaleFactor)
                clientWidth = CInt(clientWidth / scaleFactor)
            End Using
            Me.ClientSize = New System.Drawing.Size(clientWidth, clientHeight)
        End If

        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ResumeLayout(False)

    End Sub

    ''' <summary>
    ''' Navigation starts loading the page, whose script then calls back into this object. The
    ''' context-menu setup and the analytics screen event run right after navigation is requested,
    ''' not after the page finishes loading.
    ''' </summary>
    Public Sub OnFormLoad(sender As Object, e As EventArgs)
        Me.WebBrowser.Navigate(OBVEVO.WebForms.Helpers.PathHelper.PacketRequestHtmlPath)
        SetContextMenuItemForInputElement()
        SendScreenToGoogleAnalitycs(Me.Text)
    End Sub

    Public Overrides Function GetFormName() As String
        Return "srequest"
    End Function

    Public Overrides Sub CloseForm()
        Close()
    End Sub

    Public Sub LogDebug(message As String) Implements IExternalPacketRequest.LogDebug
    End Sub

    Public Function GetViewName() As String Implements IExternalPacketRequest.GetViewName
        Return "SRequest"
    End Function

    ''' <summary>
    ''' Runs only when the procedure has a start date. The court decision is looked up first by the
    ''' stored open_proc_court_doc_id and, failing that, by the manager's assignment date. If no
    ''' document is found or its file is missing on disk, the user gets a warning. Otherwise the
    ''' file opens with its shell association.
    ''' </summary>
    Public Sub OpenProcedureDocCopy() Implements IExternalPacketRequest.OpenProcedureDocCopy
        Dim procRow As ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(_requestLink).ManagerProcedure(0)
        If Not procRow.Isprocedure_startNull Then
            Dim date1 = procRow.assigned_manager_date
            Dim id = procRow.manproc_id
            Dim doc1 As CourtDocInfo = Nothing
            If Not procRow.Isopen_proc_court_doc_idNull Then
                doc1 = CourtDocumentsBO.GetCourtDocumentsInfoById(procRow.open_proc_court_doc_id)
            End If
            If IsNothing(doc1) Then
                doc1 = CourtDocumentsBO.GetCourtDocByDateAndManProcId(date1, id)
            End If

            Dim tmpDocPath As String = Nothing
            If doc1 IsNot Nothing Then
                tmpDocPath = CourtDocumentsBO.GetCourtDocFullPath(doc1)
            End If

            If String.IsNullOrEmpty(tmpDocPath) OrElse Not File.Exists(tmpDocPath) Then
                Alert.Warning(Me, $"Файл определения суда об утверждении управляющего на дату {date1.ToShortDateString()} не найден на диске.")
                Return
            End If

            Process.Start(tmpDocPath)
        End If
    End Sub

    ''' <summary>
    ''' Serializes the model from InitializationReportFileds with Json.NET, so the JsonProperty
    ''' names become the keys the page receives.
    ''' </summary>
    Public Function GetViewContent() As String Implements IExternalPacketRequest.GetViewContent
        Return JsonConvert.SerializeObject(InitializationReportFileds())
    End Function

    ''' <summary>
    ''' An empty configured path throws with that path in the message. A missing file makes
    ''' File.ReadAllText throw FileNotFoundException instead.
    ''' </summary>
    Public Function LoadPacketRequestForm() As String Implements IExternalPacketRequest.LoadPacketRequestForm
        Dim packetFormFilePath As String
        packetFormFilePath = OBVEVO.WebForms.Helpers.PathHelper.PacketRequestHtmlPath
        Dim str As String
        If Not String.IsNullOrEmpty(packetFormFilePath) Then
            str = IO.File.ReadAllText(packetFormFilePath)
        Else
            Throw New Exception($"Не найден файл: {packetFormFilePath}")
        End If
        Return str
    End Function

    ''' <summary>
    ''' Returns a JSON array of three numbers: [last used outgoing number, all outgoing mail of the
    ''' procedure, outgoing mail in the current year]. The last number is the next free number minus
    ''' one, so a next number of 15 gives 14. Any failure is replaced by one generic exception that
    ''' does not carry the original as an inner exception.
    ''' </summary>
    Public Function GetLastMailOutNumber() As String Implements IExternalPacketRequest.GetLastMailOutNumber
        Dim str As String
        Try
            Dim lastMailNumber = MailOutBO.GetNextMailNumberSimply(_requestLink) - 1
            Dim allMailOutCount = MailOutBO.GetCountMail(_requestLink)
            Dim mailOutCountCurrentYear = MailOutBO.GetCountMailInYear(_requestLink, New SimpleTimeProvider)
            str = JSerializer.Serialize(New Long() {lastMailNumber, allMailOutCount, mailOutCountCurrentYear})
        Catch ex As Exception
            Throw New Exception("Ошибка при получении последнего номера исходящего")
        End Try
        Return str
    End Function

    ''' <summary>
    ''' documentList is a JSON array of document names. They are joined with a trailing underscore
    ''' for the analytics label, so ["a","b"] becomes "a_b_". Failures in parsing or analytics are
    ''' swallowed, and the Finally block prints the content in every case.
    ''' </summary>
    Public Sub PrintRequestArgs(documentList As String, content As String) Implements IExternalPacketRequest.PrintRequestArgs
        Try
            Dim bankCardNumsArray = JSerializer.Deserialize(Of String())(documentList)
            If bankCardNumsArray IsNot Nothing AndAlso bankCardNumsArray.Length > 0 Then
                Dim docs As New StringBuilder
                Dim arrayOfDocs As String() = bankCardNumsArray
                For Each doc As String In arrayOfDocs
                    docs.AppendFormat("{0}_", doc)
                Next
                GoogleAnalytics.Instance.SendAction("Пакетная генерация запросов", "Печать", docs.ToString)
            End If
        Catch ex As Exception

        Finally
            PrintRequest(content)
        End Try

    End Sub

    'сохранение ПДФ
    Public Sub SaveAsPDF(documentList As String, content As String, pathToSave As String, openAfterSave As Boolean, saveAsOne As Boolean, Optional SpouseFIO As String = "") Implements IExternalPacketRequest.SaveAsPDF
        ' Builds the generation request from the page arguments. When saveAsOne is set, content is
        ' one HTML string. Otherwise it is a JSON array with one string per document. The
        ' manager's passport and the court document are not attached on this path. The worker
        ' calls RequestPackageGenerator.Generate, the datamart statistic is sent as soon as the
        ' worker starts, and the method returns only once the worker has finished.
        _bwFormManager = New BackgroundWorker()
        _bwFormManager.WorkerSupportsCancellation = True
        AddHandler _bwFormManager.DoWork, AddressOf BwFormManagerDoWork

        Dim bwArg = New PacketDocumentRequest() With {
            .DocNames = JsonConvert.DeserializeObject(Of List(Of String))(documentList),
            .PathToSave = pathToSave,
            .OpenAfterSave = openAfterSave,
            .SaveAsOne = saveAsOne,
            .SpouseFIO = SpouseFIO
        }
        bwArg.AddManagerPassport = False
        bwArg.AddCourtDoc = False
        If saveAsOne Then
            bwArg.Content = content
        Else
            Dim _bankCardNumsArr = JsonConvert.DeserializeObject(Of List(Of String))(content)
            bwArg.ContentList = _bankCardNumsArr
        End If
        If Not _bwFormManager.IsBusy Then
            Progress.Start(Me, "Печать запросов", If(saveAsOne, "Сохраняем отдельными файлами", "Сохраняем отдельными файлами"), True, False)
            _bwFormManager.RunWorkerAsync(bwArg)
            SendStatisticToDatamart()
        End If
        ' The worker is brand new, so the IsBusy test above passes and the wait loop here pumps
        ' messages until generation ends. Script calls or UI events that arrive meanwhile are
        ' handled inside this loop, on the same thread.
        While _bwFormManager.IsBusy
            Application.DoEvents()
        End While
    End Sub

    ''' <summary>
    ''' Maps the party kind to its PDF-save statistic section. A party kind outside these three
    ''' sends nothing.
    ''' </summary>
    Private Sub SendStatisticToDatamart()
        Dim baseControler = CType(AMABaseController.Instance, MainController)
        Select Case _requestGroup
            Case PartyKind.Debtor
                baseControler.DoSendStatisticToDatamart(DMStatisticSections.DebtorPacketRequestSavePDF, Nothing)
            Case PartyKind.Spouse
                baseControler.DoSendStatisticToDatamart(DMStatisticSections.SpousePacketRequestSavePDF, Nothing)
            Case PartyKind.Subsidiary
                baseControler.DoSendStatisticToDatamart(DMStatisticSections.SubsidiaryPacketRequestSavePDF, Nothing)
        End Select
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. An argument that is not a PacketDocumentRequest is ignored, and
    ''' the worker then ends with no error.
    ''' </summary>
    Private Sub BwFormManagerDoWork(sender As Object, e As DoWorkEventArgs)
        Dim bwArg As PacketDocumentRequest = TryCast(e.Argument, PacketDocumentRequest)
        If bwArg IsNot Nothing Then
            Me._lookupHelper.Generate(bwArg)
        End If
    End Sub

    ''' <summary>
    ''' ValidatePath and AskAndCreateDirectory only delegate to the package generator, so they
    ''' depend on _lookupHelper having been created.
    ''' </summary>
    Public Function ValidatePath(path As String) As Boolean Implements IExternalPacketRequest.ValidatePath
        Return Me._lookupHelper.FolderExists(path)
    End Function

    Public Function AskAndCreateDirectory(path As String) As Boolean Implements IExternalPacketRequest.AskAndCreateDirectory
        Return Me._lookupHelper.EnsureFolderExists(path)
    End Function

    ''' <summary>
    ''' Follows the same pattern as SaveAsPDF, but the completion handler closes the progress
    ''' window, sends the print statistic and re-enables the form that PrintRequestWork disabled.
    ''' </summary>
    Public Sub PrintRequest(content As String) Implements IExternalPacketRequest.PrintRequest
        _bwFormManager = New BackgroundWorker()
        _bwFormManager.WorkerSupportsCancellation = True
        AddHandler _bwFormManager.DoWork, AddressOf PrintRequestWork
        AddHandler _bwFormManager.RunWorkerCompleted, AddressOf PrintRequestBwFormManagerRWC

        If Not _bwFormManager.IsBusy Then
            Progress.Start(Me, "Печать запросов", "Формируем название файла", True, False)
            _bwFormManager.RunWorkerAsync(content)
        End If
        While _bwFormManager.IsBusy
            Application.DoEvents()
        End While
    End Sub

    ''' <summary>
    ''' BackgroundWorker raises RunWorkerCompleted on the thread that started it, so the form can be
    ''' re-enabled here directly without Invoke.
    ''' </summary>
    Private Sub PrintRequestBwFormManagerRWC(sender As Object, e As RunWorkerCompletedEventArgs)
        Progress.CloseP()
        Dim baseControler = CType(AMABaseController.Instance, MainController)
        Select Case _requestGroup
            Case PartyKind.Debtor
                baseControler.DoSendStatisticToDatamart(DMStatisticSections.PacketRequestPrint, Nothing)
            Case PartyKind.Spouse
                baseControler.DoSendStatisticToDatamart(DMStatisticSections.SpousePacketRequestPrint, Nothing)
            Case PartyKind.Subsidiary
                baseControler.DoSendStatisticToDatamart(DMStatisticSections.SubsidiaryPacketRequestPrint, Nothing)
        End Select
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Runs on the worker thread, so changes to the cursor and to Enabled go through Invoke. The
    ''' temp file name ends in UtcNow.Ticks, which keeps successive print jobs from overwriting each
    ''' other's HTML file or image folder. Errors are shown through Progress.ShowError and not
    ''' rethrown, so the completion handler always sees e.Error as Nothing.
    ''' </summary>
    Private Sub PrintRequestWork(sender As Object, e As DoWorkEventArgs)
        Invoke(Sub() Cursor = Cursors.WaitCursor)
        Dim imageSize As Size
        Try
            Invoke(Sub() Me.Enabled = False)
            Dim tmpFileName As String = "Пакет_запросов_для_" & PathHelper2.ReplaceInvalidChars(_deptorShortName, "_"c) & "_" & DateTime.UtcNow.Ticks.ToString()
            Dim wordPath As String = IO.Path.Combine(IO.Path.GetTempPath(), String.Format("{0}.html", tmpFileName))
            Progress.ShowMessage($"В файле{vbCrLf}""{wordPath}""")
            Progress.ShowMessage("Формируем HTML файл..")

            Dim foldeWithFiles As String = IO.Path.Combine(IO.Path.GetTempPath(), String.Format("{0}_files", tmpFileName))
            If Not IO.Directory.Exists(foldeWithFiles) Then
                IO.Directory.CreateDirectory(foldeWithFiles)
            End If

            ' The images must be written into the "_files" folder before CreateWordTemplate runs,
            ' because the shape tags it inserts point at "<name>_files\<image>" next to the HTML
            ' file.
            Dim s As String = e.Argument.ToString()
            Progress.ShowMessage("Подготавливаем изображения для шаблона..")
            PrepareImagesPacketReq(s, foldeWithFiles, imageSize)
            s = CreateWordTemplate(s, tmpFileName, foldeWithFiles, imageSize)

            ' Regex.Replace changes every "<html" occurrence and declares the v: and o: prefixes
            ' that the inserted shape markup uses.
            s = Regex.Replace(s, "<html", "<html xmlns:v=""urn:schemas-microsoft-com:vml"" xmlns:o=""urn:schemas-microsoft-com:office:office""")

            ' Runs only when the HTML does not already reference filelist.xml and has a "<style>"
            ' tag. The links are inserted before every "<style>" occurrence. They use relative
            ' "<name>_files" paths, so the HTML file and its folder must stay side by side in the
            ' temp directory.
            If Not s.Contains("filelist.xml") AndAlso s.Contains("<style>") Then
                'Инструкция взята отсюда http://word-blog.ru/internet/sozdanie-html-dokumentov
                'и опробована только на Word 2007
                Dim xmlDocs As String
                xmlDocs = $"<link rel=""File-List"" href=""{$"{tmpFileName}_files"}\filelist.xml"">"
                xmlDocs = xmlDocs & $"<link rel=""Edit-Time-Data"" href=""{tmpFileName}_files\editdata.mso"">"
                'Иначе пропадают водяные знаки

                xmlDocs = xmlDocs & "<!--[if !mso]><style>v\:* {behavior:url(#default#VML);}</style><![endif]-->"
                s = Regex.Replace(s, "<style>", xmlDocs + "<style>")
            End If

            'Записать наш документ в файл
            Using sw As StreamWriter = New StreamWriter(wordPath, False, System.Text.Encoding.UTF8)
                sw.Write(s)
            End Using
            Progress.ShowMessage("..Сформировали HTML файл.")
            ComBO.PrintHtmlWordDocument(wordPath, Me, True, Nothing)
        Catch ex As Exception
            Progress.ShowError(Me, ex.Message, ex)
        Finally
            Invoke(Sub() Cursor = Cursors.Default)
        End Try
    End Sub

    ''' <summary>
    ''' Returns a path inside the procedure's outgoing-mail folder, named after fileName. Only the
    ''' parent mail folder is created here. BuildWordDocument places the .doc inside this returned
    ''' path and creates it as a directory just before copying.
    ''' </summary>
    Private Function CreateFolderForNewFile(fileName As String) As String
        Dim folderWithFile As String = Global.App.Interop.CorrespondenceFolders.GetMailTypeFolder(ManagerProcedureBO.GetByManProcId(_requestLink).ManagerProcedure(0).manproc_id, DBCommon.MailTypeEnum.MailOut)
        If Not Directory.Exists(folderWithFile) Then
            Directory.CreateDirectory(folderWithFile)
        End If
        folderWithFile = Path.Combine(folderWithFile, fileName)
        Return folderWithFile
    End Function

    ''' <summary>
    ''' Inserts "orig." before the last dot-separated piece: "C:\m\Пакет_1.doc" becomes
    ''' "C:\m\Пакет_1.orig.doc". The caller must pass a path ending in an extension. File.Copy does
    ''' not overwrite, so an existing copy with that name makes it throw IOException. The copy is
    ''' then marked Hidden.
    ''' </summary>
    Private Sub CreateHideCopy(path As String)
        Dim fileSplits As String() = path.Split(CType(".", Char))
        fileSplits(fileSplits.Count - 1) = $"orig.{fileSplits(fileSplits.Count - 1)}"
        Dim destinationFilename = String.Join(".", fileSplits)
        System.IO.File.Copy(path, destinationFilename)
        File.SetAttributes(destinationFilename, File.GetAttributes(destinationFilename) Or FileAttributes.Hidden)
    End Sub

    ''' <summary>
    ''' Appends a counter starting at 1 and raises it while either the mail-out subfolder or the
    ''' temp .doc of that name exists. If "X_1" is taken and "X_2" is free, the result is "X_2".
    ''' Only the name is returned; the caller builds all paths from it.
    ''' </summary>
    Private Function CreateNewFileName(fileName As String) As String
        Dim countFile As Integer = 1
        Dim newFileName As String = $"{fileName}_{countFile.ToString()}"
        Dim tempFolder = Global.App.Interop.CorrespondenceFolders.GetMailTypeFolder(ManagerProcedureBO.GetByManProcId(_requestLink).ManagerProcedure(0).manproc_id, DBCommon.MailTypeEnum.MailOut)
        If Not Directory.Exists(tempFolder) Then
            Directory.CreateDirectory(tempFolder)
        End If
        Dim folderPath = Path.Combine(tempFolder, newFileName)
        Dim wordPath As String = Path.Combine(IO.Path.GetTempPath(), $"{newFileName}.doc")
        While Directory.Exists(folderPath) OrElse File.Exists(wordPath)
            countFile += 1
            newFileName = $"{fileName}_{countFile.ToString()}"
            folderPath = Path.Combine(tempFolder, newFileName)
            wordPath = Path.Combine(IO.Path.GetTempPath(), $"{newFileName}.doc")
        End While
        Return newFileName
    End Function

    'открыть запросы в ворде на редактирование
    Public Sub OpenRequestWordArgs(jsonArgs As String) Implements IExternalPacketRequest.OpenRequestWordArgs
        ' Both names are cleared before being read, so a spouse or control-person name from an
        ' earlier call cannot reach a later file name. The document is opened from the Finally
        ' block only when Content was read. A JSON parse failure is logged and nothing opens,
        ' while a later failure such as analytics still lets it open.
        Dim content As String = String.Empty
        Try
            Dim sendArgs As DocumentEditArgs = JsonConvert.DeserializeObject(Of DocumentEditArgs)(jsonArgs)
            content = sendArgs.Content
            _spouseName = String.Empty
            If Not String.IsNullOrEmpty(sendArgs.SpouseName) Then
                _spouseName = sendArgs.SpouseName
            End If
            _controlPersonName = String.Empty
            If Not String.IsNullOrEmpty(sendArgs.ControlPersonName) Then
                _controlPersonName = sendArgs.ControlPersonName
            End If
            If sendArgs.DocumentList IsNot Nothing AndAlso sendArgs.DocumentList.Any() Then
                Dim docs = String.Join("_", sendArgs.DocumentList)
                GoogleAnalytics.Instance.SendAction("Пакетная генерация запросов", "Редактирование", docs)
            End If
        Catch ex As Exception
            _log.Error("Ошибка при формировании пакета запросов на редактирование", ex)
        Finally
            If Not String.IsNullOrEmpty(content) Then
                OpenRequrestWord(content)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The form is disabled before the worker starts, and only OnOpenWordCompleted re-enables it,
    ''' so the completion handler must stay attached.
    ''' </summary>
    Public Sub OpenRequrestWord(content As String) Implements IExternalPacketRequest.OpenRequrestWord
        _bwFormManager = New BackgroundWorker()
        _bwFormManager.WorkerSupportsCancellation = True
        AddHandler _bwFormManager.DoWork, AddressOf BuildWordDocument
        AddHandler _bwFormManager.RunWorkerCompleted, AddressOf OnOpenWordCompleted
        If Not _bwFormManager.IsBusy Then
            Me.Enabled = False
            Progress.Start(Me, "Редактирование шаблона", "Формируем название файла", True, False)
            _bwFormManager.RunWorkerAsync(content)
        End If
        While _bwFormManager.IsBusy
            Application.DoEvents()
        End While
    End Sub

    ''' <summary>
    ''' An exception that BuildWordDocument lets through reaches this handler through e.Error and is
    ''' logged and shown. The edit statistic is sent whether or not an error occurred.
    ''' </summary>
    Public Sub OnOpenWordCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
        Progress.CloseP()
        If e.Error IsNot Nothing Then
            _log.Error("Ошибка при формировании пакета запросов на редактирование", e.Error)
            Alert.Warning(Me, e.Error.Message)
        End If
        Dim baseController = CType(AMABaseController.Instance, MainController)
        Select Case _requestGroup
            Case PartyKind.Debtor
                baseController.DoSendStatisticToDatamart(DMStatisticSections.PacketRequestEdit, Nothing)
            Case PartyKind.Spouse
                baseController.DoSendStatisticToDatamart(DMStatisticSections.SpousePacketRequestEdit, Nothing)
            Case PartyKind.Subsidiary
                baseController.DoSendStatisticToDatamart(DMStatisticSections.SubsidiaryPacketRequestEdit, Nothing)
        End Select
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' The base name depends on the party kind. Spouse gives
    ''' "Пакет_запросов_для_&lt;spouse&gt;_(&lt;debtor&gt;)_&lt;date&gt;", Subsidiary gives
    ''' "Пакет_запросов_по_КДЛ_&lt;person&gt;_(&lt;debtor&gt;)_&lt;date&gt;", and everything else
    ''' gives "Пакет_запросов_для_&lt;debtor&gt;_&lt;date&gt;". CreateNewFileName then appends "_1",
    ''' "_2" and so on. The same name is used for the temp HTML, its "_files" folder, the mail-out
    ''' subfolder and the final .doc.
    ''' </summary>
    Public Sub BuildWordDocument(sender As Object, e As DoWorkEventArgs)
        Dim s As String
        Dim wordPath As String
        Dim imageSize As Size
        Try
            s = e.Argument.ToString()
            Cursor = Cursors.WaitCursor
            If _requestGroup = PartyKind.Spouse Then
                wordPath = CreateNewFileName("Пакет_запросов_для_" & PathHelper2.ReplaceInvalidChars(_spouseName, "_"c) & "_(" & PathHelper2.ReplaceInvalidChars(_deptorShortName, "_"c) & ")_" & DateTime.UtcNow.ToShortDateString)
            ElseIf _requestGroup = PartyKind.Subsidiary Then
                wordPath = $"Пакет_запросов_по_КДЛ_{PathHelper2.ReplaceInvalidChars(_controlPersonName, "_"c)}_({PathHelper2.ReplaceInvalidChars(_deptorShortName, "_"c)})_{DateTime.UtcNow.ToShortDateString}"

                wordPath = CreateNewFileName(wordPath)
            Else
                wordPath = CreateNewFileName("Пакет_запросов_для_" & PathHelper2.ReplaceInvalidChars(_deptorShortName, "_"c) & "_" & DateTime.UtcNow.ToShortDateString)
            End If
            Dim docHtmlPath = IO.Path.Combine(IO.Path.GetTempPath(), $"{wordPath}.html")
            ' A temp HTML path of 255 characters or more is replaced by a random name taken from
            ' Path.GetTempFileName, which also creates an empty .tmp file. The "_files" folder and
            ' the links inside the HTML still use wordPath.
            If docHtmlPath.Length >= 255 Then
                docHtmlPath = IO.Path.Combine(IO.Path.GetTempPath(), $"{Path.GetFileNameWithoutExtension(Path.GetTempFileName())}.html")
            End If
            Dim foderWithFiles As String = IO.Path.Combine(IO.Path.GetTempPath(), String.Format("{0}_files", wordPath))
            If Not Directory.Exists(foderWithFiles) Then
                Directory.CreateDirectory(foderWithFiles)
            End If
            'ЭТАП 1 подготавливаем изображения
            Progress.ShowMessage("Подготавливаем изображения для шаблона..")
            PrepareImagesPacketReq(s, foderWithFiles, imageSize)
            'ЭТАП 2 подготовка html из самого макета
            s = CreateWordTemplate(s, wordPath, foderWithFiles, imageSize)
            Progress.ShowMessage("..Подготовили изображения для шаблона")
            'ЭТАП 3 подготовка к изменению docx
            s = Regex.Replace(s, "<html", "<html xmlns:v=""urn:schemas-microsoft-com:vml"" xmlns:o=""urn:schemas-microsoft-com:office:office""")

            If Not s.Contains("filelist.xml") AndAlso s.Contains("<style>") Then
                'Инструкция взята отсюда http://word-blog.ru/internet/sozdanie-html-dokumentov
                'и опробована только на Word 2007
                Dim xmlDocs As String
                xmlDocs = $"<link rel=""File-List"" href=""{wordPath}_files\filelist.xml"">"
                xmlDocs = xmlDocs & $"<link rel=""Edit-Time-Data"" href=""{wordPath}_files\editdata.mso"">"
                'Иначе пропадают водяные знаки

                xmlDocs = xmlDocs & "<!--[if !mso]><style>v\:* {behavior:url(#default#VML);}</style><![endif]-->"
                s = Regex.Replace(s, "<style>", xmlDocs + "<style>")
            End If

            'ЭТАП 4 запись файла html
            Progress.ShowMessage("Формируем HTML файл..")
            Using sw As StreamWriter = New StreamWriter(docHtmlPath, False, System.Text.Encoding.UTF8)
                sw.Write(s)
            End Using
            Progress.ShowMessage("..Сформировали HTML файл.")
            ' The logo and the image manifest are written into the "_files" folder after the HTML
            ' and before conversion, because the conversion reads that folder through the links.
            GeneratorUtil.WriteLogo(_managerId, foderWithFiles, New ArrayList(ListRequestFiles))
            GeneratorUtil.WriteImageManifest(New ArrayList(ListRequestFiles), Util.ConvertLongToGuid(166), foderWithFiles, foderWithFiles)
            ' The converted document lives at a temporary location. What follows copies it into a
            ' subfolder of the procedure's outgoing-mail folder.
            Dim docWord As String = ComBO.HtmlToWord(docHtmlPath, True, False)
            Dim fileFolder As String = CreateFolderForNewFile(wordPath)
            Dim wordPath2 As String = IO.Path.Combine(fileFolder, $"{wordPath}.doc")
            ' Loops while the destination path is longer than 254 characters. The question and the
            ' save dialog are shown through Invoke because this runs on the worker thread, and a
            ' chosen path that is still too long asks again. Declining or cancelling opens the
            ' temporary document and returns, skipping the saved copy, the hidden original and the
            ' generation log entry.
            While wordPath2.Length > 254
                Dim messageResult As Boolean = False
                Invoke(Sub() messageResult = Alert.YesNo(Me, "Путь до файла при сохранении слишком длинный. Вы можете указать путь вручную или создать временный файл без сохранения. Указать путь вручную?"))
                If messageResult Then
                    Using dlg As New SaveFileDialog
                        dlg.FileName = wordPath
                        dlg.CheckPathExists = False
                        dlg.Filter = "Документ .doc |*.doc"
                        dlg.InitialDirectory = fileFolder

                        Dim dlgResult As DialogResult = DialogResult.Cancel
                        Invoke(Sub() dlgResult = dlg.ShowDialog(Me))
                        If dlgResult = DialogResult.OK Then
                            wordPath2 = dlg.FileName
                        Else
                            ComBO.OpenWordDocument(docWord, True, False, False, False, False, "")
                            Return
                        End If
                    End Using
                Else
                    'Если пользователь согашается не сохранять, открываем файл временный
                    ComBO.OpenWordDocument(docWord, True, False, False, False, False, "")
                    Return
                End If
            End While
            If Not Directory.Exists(Path.GetDirectoryName(wordPath2)) Then
                Directory.CreateDirectory(Path.GetDirectoryName(wordPath2))
            End If
            ' The copy overwrites an existing .doc, but CreateHideCopy does not overwrite its
            ' "orig" file. Exceptions other than PathTooLongException go past the Catch and reach
            ' OnOpenWordCompleted through e.Error.
            IO.File.Copy(docWord, wordPath2, True)
            CreateHideCopy(wordPath2)
            ComBO.OpenWordDocument(wordPath2, True, False, False, False, False, "")
            Dim currentManagerId As Guid? = WorkspaceState.CurrentUser?.Id
            ' The log entry records the base name and the final .doc path. It takes the procedure
            ' id from the workspace session, not from _requestLink, and needs a current user for
            ' currentManagerId.Value.
            LogsController.AddInfoToLogAboutGenerationDocument(SessionState.ManProcId, currentManagerId.Value, wordPath, wordPath2, Guid.Empty, ActionType.GenerateDocument, SectionType.PacketRequest, "Document")

        Catch ex As PathTooLongException
            Alert.Warning(Me, ex.Message)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Only manager_sign.png is converted into VML shape markup. Barcode placeholders are left as
    ''' they are after PrepareWordTags. Sign container divs are matched lazily up to the first
    ''' "&lt;/div&gt;", so a container holding its own nested div would be cut at the inner closing
    ''' tag. Every shape gets tag number "0". Errors are logged and the text replaced so far is
    ''' returned.
    ''' </summary>
    Private Function CreateWordTemplate(html As String, fileName As String, tmpFolderName As String, imageSize As Size) As String
        Dim docXml As String = PrepareWordTags(html)
        Try
            Dim numTag As Integer = 0
            For Each numberPic As String In ListRequestFiles
                If numberPic = "manager_sign.png" Then
                    ' Without Singleline, ".*?" does not cross "\n". The container still matches
                    ' across lines because PrepareWordTags has already turned each CRLF into a
                    ' space, but a bare LF inside the div would prevent the match.
                    Dim signRegex As New Regex("(<div class=""manager-sign-img-container"")(.*?)(</div>)", RegexOptions.IgnoreCase Or RegexOptions.Multiline)
                    If signRegex.IsMatch(docXml) Then
                        For Each signMatch As Match In signRegex.Matches(docXml)
                            docXml = docXml.Replace(signMatch.Value, GeneratorUtil.CreateShapeTagById(numberPic, imageSize.Width, imageSize.Height, CStr(numTag), fileName & "_files"))
                        Next
                    End If
                    ' The img placeholder is tested against the original html but replaced in
                    ' docXml. The pattern needs the exact form "<img
                    ' data-src='manager_sign.png'... />" with single quotes and " />". The shape
                    ' is preceded by "<br/>" so that it starts on a new line.
                    Dim tagForExplorer As String = "<img data-src='" & numberPic & "'(.*?) />"
                    Dim rgTagsEx As New Regex(tagForExplorer)
                    If rgTagsEx.Match(html).Success Then
                        Dim shapeTag As String = "<br/>" & GeneratorUtil.CreateShapeTagById(numberPic, imageSize.Width, imageSize.Height, CStr(numTag), fileName & "_files")
                        docXml = Regex.Replace(docXml, tagForExplorer, shapeTag)
                    End If
                End If
            Next
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при замене html-тэгов на word-тэги: {0}", ex)
        End Try
        Return docXml
    End Function

    Private Function GetSignLeftMargin(html As String) As String
        Return "0pt"
    End Function

    ''' <summary>
    ''' Turns each CRLF into a space and trims the ends. A lone LF or CR is kept.
    ''' </summary>
    Private Function PrepareWordTags(html As String) As String
        Return html.Replace(vbCrLf, " ").Trim()
    End Function

    ''' <summary>
    ''' For every name in ListRequestFiles that has a placeholder in content, it loads the image and
    ''' saves it as PNG into the folder under the same name. Barcodes come from IconList, and the
    ''' signature comes from the manager's stored bytes. imageSize is overwritten for each saved
    ''' image, so it ends as the scaled size of the last one. Failures are logged, and the images
    ''' saved before the failure stay in the folder.
    ''' </summary>
    Private Sub PrepareImagesPacketReq(content As String, foderWithFiles As String, Optional ByRef imageSize As Size = Nothing)
        Try
            For Each number As String In ListRequestFiles
                Dim pic As Image = Nothing
                Dim signStream As MemoryStream = Nothing
                Dim tagForExplorer As String = $"<img data-src='{number}'(.*?) />"
                Dim rgTagsEx As New Regex(tagForExplorer)
                If rgTagsEx.Match(content).Success Then
                    Select Case number
                        Case "egrul_barcode_1.png"
                            pic = IconList.GetImage("egrul_barcode_1.png")
                        Case "egrul_barcode_2.png"
                            pic = IconList.GetImage("egrul_barcode_2.png")
                        Case "egrul_barcode_2-2.png"
                            pic = IconList.GetImage("egrul_barcode_2-2.png")
                        Case "egrul_barcode_3.png"
                            pic = IconList.GetImage("egrul_barcode_3.png")
                        Case "egrul_barcode_4.png"
                            pic = IconList.GetImage("egrul_barcode_4.png")
                        Case "egrul_barcode_5.png"
                            pic = IconList.GetImage("egrul_barcode_5.png")
                        Case "egrul_barcode_6.png"
                            pic = IconList.GetImage("egrul_barcode_6.png")
                        Case "egrul_barcode_7.png"
                            pic = IconList.GetImage("egrul_barcode_7.png")
                        Case "manager_sign.png"
                            Dim manInfo = ManagerBO.GetById(_managerId).Manager(0)
                            If Not manInfo.Issign_imageNull() Then
                                ' Image.FromStream needs its stream to stay open while the image
                                ' is used, so the stream is disposed only after pic.Save below.
                                ' Only this signature path creates a stream, so only the signature
                                ' image is disposed here.
                                signStream = New MemoryStream(manInfo.sign_image)
                                pic = Image.FromStream(signStream)
                            End If
                    End Select
                    If Not IsNothing(pic) Then
                        Dim saveFilePath As String = Path.Combine(foderWithFiles, number)
                        If Not IsNothing(imageSize) Then
                            imageSize = GeneratorUtil.ProportionalScaleImage(pic, ImageWidth, ImageHeight, 0)
                        End If
                        pic.Save(saveFilePath, System.Drawing.Imaging.ImageFormat.Png)
                    End If
                    If signStream IsNot Nothing Then
                        pic?.Dispose()
                        signStream.Dispose()
                    End If
                End If
            Next
        Catch exception As Exception
            _log.ErrorFormat("Ошибка при сохранении изображений во временную папку: {0}", exception)
        End Try
    End Sub

    Private Function ShapeTagFill(numberPic As String, imgWidth As Integer, imgHeight As Integer, numTag As Integer, wordPath As String, Optional signLeft As String = "0pt") As String
        Dim numString As String = String.Format("{0:0000}", numTag.ToString())
        Dim resultTag As StringBuilder = New StringBuilder()

        If numberPic = "manager_sign.png" Then
            resultTag.Append("<!--[if gte vml 1]>")
            resultTag.Append("<v:shapetype id=""_x0000_t75"" coordsize=""21600, 21600"" o:spt=""75"" o:preferrelative=""t"" path=""m@4@5L@4@11@9@11@9@5xe"" filled=""f"" stroked=""f"">")
            resultTag.Append("<v:stroke joinstyle=""miter""/>")
            resultTag.Append("<v:formulas>")
            resultTag.Append("<v:f eqn=""If lineDrawn pixelLineWidth 0""/>")
            resultTag.Append("<v:f eqn = ""sum @0 1 0""/>")
            resultTag.Append("<v:f eqn=""sum 0 0 @1""/>")
            resultTag.Append("<v:f eqn = ""prod @2 1 2""/>")
            resultTag.Append("<v:f eqn=""prod @3 21600 pixelWidth""/>")
            resultTag.Append("<v:f eqn = ""prod @3 21600 pixelHeight""/>")
            resultTag.Append("<v:f eqn=""sum @0 0 1""/>")
            resultTag.Append("<v:f eqn = ""prod @6 1 2""/>")
            resultTag.Append("<v:f eqn=""prod @7 21600 pixelWidth""/>")
            resultTag.Append("<v:f eqn = ""sum @8 21600 0""/>")
            resultTag.Append("<v:f eqn=""prod @7 21600 pixelHeight""/>")
            resultTag.Append("<v:f eqn = ""sum @10 21600 0""/>")
            resultTag.Append("</v:formulas>")
            resultTag.Append("<v:path o:extrusionok=""f"" gradientshapeok=""t"" o:connecttype=""rect""/>")
            resultTag.Append("<o:lock v:ext=""edit"" aspectratio=""t""/>")
            resultTag.Append("</v:shapetype>")
            resultTag.Append("<v:shape id=""_x0000_i" + $"{numString}""" + $" o:spid=""_x0000_s1026"" type=""#_x0000_t75"" style='position:absolute;left:0;text-align:left;")
            resultTag.Append("margin-left:" + signLeft + ";margin-top:3.35pt;width:86.25pt;height:36pt;z-index:251659264;visibility:visible; mso-position-horizontal-relative:text;mso-position-vertical-relative:text; mso-width-relative:page;mso-height-relative:page'>")
            resultTag.Append($"<v:imagedata src=""{wordPath}\{numberPic}"" o:title=""img""/>")
            resultTag.Append("</v:shape>")
            resultTag.Append("<![endif]-->")

            resultTag.Append("<![if !vml]>")
            resultTag.Append("<span style='mso-ignore:vglayout; position:absolute;z-index:251659264;left:0px;margin-left:154px;margin-top: 5px;width:115px;height:48px'><img width=115 height=48 " + $"src=""{wordPath}\{numberPic}"" v:shapes=""_x0000_i{numString}""></span>")

            resultTag.Append("<![endif]>")
        Else
            resultTag.Append("<!--[if gte vml 1]>")
            resultTag.Append("<v:shape id=""_x0000_i" + $"{numString}""")
            resultTag.Append("type=""#_x0000_t75""")
            resultTag.Append($"style='width:{imgWidth}px; height:{imgHeight}px; color: ffffff;'")
            resultTag.Append($"o:allowoverlap=""f"">")
            resultTag.Append($"<v:imagedata src=""{wordPath}\{numberPic}"" o:title=""img{numString}"" />")
            resultTag.Append("</v:shape>")
            resultTag.Append("<![endif]-->")
            resultTag.Append("<![if !vml]>")
            resultTag.Append($"<img src=""{wordPath}\{numberPic}"" v:shapes=""_x0000_i{numString}"">")
            resultTag.Append("<![endif]>")
        End If


        Return resultTag.ToString()
    End Function

    ''' <summary>
    ''' The page sends recipients and a measure report type as JSON. MailOutCreator creates
    ''' outgoing-mail records for those recipients under this form's party kind.
    ''' </summary>
    Public Sub AddToMailOut(mailInfo As String) Implements IExternalPacketRequest.AddToMailOut
        Dim objPacketRequestMailOutModel = JsonConvert.DeserializeObject(Of PacketRequestMailOutModel)(mailInfo)
        _mailOutControlHelper.CreateRecipientMailOuts(objPacketRequestMailOutModel.Recipients, True, False, String.Empty, _requestGroup, objPacketRequestMailOutModel.MeasureReportType, Nothing, Guid.Empty)
    End Sub

    Public Function GetDataFromLookup(organizationType As String) As String Implements IExternalPacketRequest.GetDataFromLookup
        Return SelectOrganization(organizationType)
    End Function

    ''' <summary>
    ''' The organization lookup, shared with the bank request pages (PacketRequestBankForm, RequestBankForm).
    ''' </summary>
    Friend Shared Function SelectOrganization(organizationType As String) As String
        ' "ifns", "court" and "gibdd" open the lookup with tax, court or commissioner contact
        ' filters, and any other value opens the general contact lookup. Cancelling returns "{}".
        ' On OK the first selected contact is returned as name and address JSON. Any failure,
        ' including an OK with no row selected, becomes one generic exception with no inner
        ' exception.
        Dim str As String
        Try
            Dim lookupSettings As LookupSettings
            Select Case organizationType
                Case "ifns"
                    lookupSettings = New LookupSettings("Выбор ИФНС", New LookupFilter() {LFilters.ContactsTax, LFilters.Contacts}, TypeLookup.Lookup)
                Case "court"
                    lookupSettings = New LookupSettings("Выбор суда", New LookupFilter() {LFilters.ContactsJudg, LFilters.Contacts}, TypeLookup.Lookup)
                Case "gibdd"
                    lookupSettings = New LookupSettings("Выбор ГИБДД", New LookupFilter() {LFilters.ContactsCommissioner, LFilters.Contacts}, TypeLookup.Lookup)
                Case Else
                    lookupSettings = New LookupSettings("Выбор контрагента", New LookupFilter() {LSuiteFilters.ContactsAndChildren}, TypeLookup.Lookup)
            End Select
            Using lookupForm As New FormLookup(lookupSettings)
            If lookupForm.ShowDialog() = DialogResult.OK Then
                Dim rows = lookupForm.MyState.SelectRows(True).Cast(Of ContactDS.ContactRow)()
                str = ProcessContactData(rows)
            Else
                str = "{}"
            End If
            End Using
        Catch ex As Exception
            Throw New Exception("Ошибка при выборе организации")
        End Try
        Return str
    End Function

    ''' <summary>
    ''' The incoming procedure JSON is parsed untyped and returned with two added keys once the user
    ''' confirms a session date. The date is first saved to the procedure as next_session_date. For
    ''' example, a session at 10:30 on 14 March sets "датаЗаседания" to the short date and
    ''' "времяЗаседания" to Util.GetTime's text for 10:30. Cancelling or leaving the date empty
    ''' returns an empty string.
    ''' </summary>
    Public Function GetDateCourtDateTime(modelProcedure As String) As String Implements IExternalPacketRequest.GetDateCourtDateTime
        Dim str As String
        Dim jsonArgs = JsonConvert.DeserializeObject(modelProcedure)
        Dim manProc As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(_requestLink)
        Dim entryData = New FormEntryData(manProc.ManagerProcedure(0).procedure_start, manProc.ManagerProcedure(0).manproc_id)
        entryData.ShowDialog()
        If (entryData.DialogResult = DialogResult.OK) AndAlso (entryData.DateTimeCourt <> Nothing) Then
            manProc.ManagerProcedure(0).next_session_date = entryData.DateTimeCourt
            ManagerProcedureBO.Update(manProc, Nothing)
            Dim Str3 As String = String.Empty
            Dim sDateCourt As DateTime
            If DateTime.TryParse(entryData.DateTimeCourt.ToString(), sDateCourt) Then
                Str3 = Util.GetTime(sDateCourt)
            End If
            jsonArgs("датаЗаседания") = sDateCourt.ToShortDateString
            jsonArgs("времяЗаседания") = Str3
            str = JsonConvert.SerializeObject(jsonArgs)
        Else
            str = String.Empty
        End If
        Return str
    End Function

    ''' <summary>
    ''' envelopeData is a JSON array of objects with optional "name", "address" and "index" keys,
    ''' and typeAddress is cast to AddressKind with -1 as the default. Each recipient becomes one
    ''' envelope record, with the name put in the dative case and the sender filled from the
    ''' manager, procedure and debtor. An empty array shows no preview. Failures reset the cursor
    ''' and are rethrown wrapped with the original as inner exception.
    ''' </summary>
    Public Sub PrintEnvelopes(envelopeData As String, Optional typeAddress As Integer = -1) Implements IExternalPacketRequest.PrintEnvelopes
        Try
            Dim bankCardNumsEnum = CType(typeAddress, AddressKind)

            Cursor = Cursors.WaitCursor

            Dim debtorRow As DeptorDS.DeptorRow = DeptorBO.GetById(_deptorId).Deptor(0)
            Dim arrayRecepientsValue As List(Of Dictionary(Of String, String)) = JSerializer.Deserialize(Of List(Of Dictionary(Of String, String)))(envelopeData)

            If arrayRecepientsValue.Count > 0 Then
                Dim dataArray(arrayRecepientsValue.Count - 1) As GALRIRIX.PrintEnvelope.Data

                Dim indexData = 0
                Dim hasFourOrLongerWordInName As Boolean = False
                For Each recepientData As Dictionary(Of String, String) In arrayRecepientsValue
                    Dim data = New GALRIRIX.PrintEnvelope.Data()
                    Dim value As String
                    If recepientData.ContainsKey("name") Then
                        value = recepientData("name")
                        data.ToName = value

                        ' When morphological analysis returns Nothing, the name stays as given.
                        ' The debtor's own name is declined as plain text when it begins with "ИП
                        ' ", "ООО " or "ПАО ", and otherwise from the debtor's stored name
                        ' declension. Other names first try the exclusion list, where the
                        ' nominative prefix is replaced by its dative form, and fall back to
                        ' general text declension.
                        Dim morphValue As IСклоняемое = (New Склонятель).Проанализировать(value)
                        If morphValue IsNot Nothing Then
                            Dim falind As Boolean = False
                            If SessionState.DebtorName = value Then
                                If value.StartsWith("ИП ") OrElse value.StartsWith("ООО ") OrElse value.StartsWith("ПАО ") Then
                                    data.ToName = DeclensionUtils.GetTextToPadezh(value, Padezh.Dative)
                                Else
                                    Dim nameDeclension = DebtorDeclension.GetNameDeclension(debtorRow, Nothing, Nothing)
                                    data.ToName = DeclensionUtils.GetFullName(nameDeclension, Padezh.Dative)
                                End If
                            Else
                                For Each exclusion In MorpherDeclension.ExclusionWordsName.ExclusionKONames()
                                    If value.Equals(exclusion.Nominative) OrElse value.StartsWith(exclusion.Nominative) Then
                                        data.ToName = value.Replace(exclusion.Nominative, exclusion.Dative)
                                        falind = True
                                        Exit For
                                    End If
                                Next
                                If falind = False Then
                                    data.ToName = DeclensionUtils.GetTextToPadezh(value, Padezh.Dative)
                                End If
                            End If
                        End If
                    Else
                        data.ToName = String.Empty
                    End If

                    'Проверяем наличие в адресе строительный объекты, разделяющие улицу и номер дома
                    If recepientData.ContainsKey("address") AndAlso Not String.IsNullOrEmpty(recepientData("address")) Then

                        data.ToAddr = recepientData("address")
                        ' When the check says the address needs a request, the address service
                        ' normalizes it for the envelope. If the service returns no full address,
                        ' the raw address is kept and the warning flag is set. When no request is
                        ' needed but the new-address-form setting is on, the flag is set as well.
                        ' A set flag shows one address warning after all envelopes are built.
                        If Interop.Mimelio.MimelioClient.MimelioAddressRequest.CheckNeedRequest(
                            recepientData("address"), OBVEVO.Common.Settings.Instance.ANewPostAddressForm) Then
                            Dim apiMimelioWebService As Interop.Mimelio.MimelioClient.MimelioAddressRequest = New Interop.Mimelio.MimelioClient.MimelioAddressRequest(
                        OBVEVO.Common.Settings.Instance.ALinkAnalytics, LicenseManager2.CurrentLicense.license_id, Nothing)
                            Dim mimelioAddress = apiMimelioWebService.RequestAddressModel(recepientData("address"))
                            If Not String.IsNullOrEmpty(mimelioAddress.FullAddress) Then
                                data.ToAddr = apiMimelioWebService.GetInverseAddressForEnvelope(mimelioAddress)
                            Else
                                hasFourOrLongerWordInName = True
                            End If
                        ElseIf OBVEVO.Common.Settings.Instance.ANewPostAddressForm Then
                            hasFourOrLongerWordInName = True
                        End If
                        ' Removes six digits plus the next character and an optional space, since
                        ' the index is printed in its own field. For example, "101000, Москва, ул.
                        ' Ленина" becomes "Москва, ул. Ленина".
                        Dim regexPostAddress = New Regex("([0-9]{6}(.|,)\s?)")
                        data.ToAddr = regexPostAddress.Replace(If(data.ToAddr, String.Empty), String.Empty)
                    Else
                        data.ToAddr = String.Empty
                    End If

                    If recepientData.ContainsKey("index") Then
                        data.ToIndex = recepientData("index")
                    Else
                        data.ToIndex = String.Empty
                    End If

                    EnvelopeBuilder.FillSenderEnvelope(data, _managerId, _procedureId, bankCardNumsEnum, debtorRow)

                    dataArray(indexData) = data
                    indexData += 1
                Next
                If hasFourOrLongerWordInName Then
                    EnvelopeBuilder.ShowAddressWarning(Nothing)
                End If
                GALRIRIX.PrintEnvelopeAPI.PrintEnvelope.ShowPrintPreview(Me, dataArray)
            End If
            Cursor = Cursors.Default
        Catch ex As Exception
            Cursor = Cursors.Default
            Throw New Exception("Ошибка при печати конвертов", ex)
        End Try
    End Sub

    Public Function Ajax(url As String) As String Implements IExternalPacketRequest.Ajax
        Return AjaxRequest(url)
    End Function

    ''' <summary>
    ''' Only absolute http or https links are opened, through the shell. Anything else is logged and
    ''' ignored.
    ''' </summary>
    Public Sub OpenTemplateInfoPage(url As String) Implements IExternalPacketRequest.OpenTemplateInfoPage
        If Not String.IsNullOrEmpty(url) Then
            Dim pageUri As Uri = Nothing
            If Uri.TryCreate(url, UriKind.Absolute, pageUri) AndAlso
                (pageUri.Scheme = Uri.UriSchemeHttp OrElse pageUri.Scheme = Uri.UriSchemeHttps) Then
                Process.Start(pageUri.AbsoluteUri)
            Else
                _log.ErrorFormat("Некорректная ссылка на страницу шаблона: {0}", url)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the manager fields the page sent to the stored manager record. Empty passport, INN,
    ''' SNILS, phone and email values keep the stored ones. Addresses are rewritten when their part
    ''' is present, and the SRO block when SRO and its Info are present. Nothing is saved until
    ''' ManagerBO.Update at the end, so an exception before it leaves the record unchanged. The
    ''' result is JSON, either a true result holder or false with the error message.
    ''' </summary>
    Public Function UpdateManagerParametrs(json As String) As String Implements IExternalPacketRequest.UpdateManagerParametrs
        Dim message As String = String.Empty
        Dim manager As New ManagerFullInfo
        Try
            manager = JsonConvert.DeserializeObject(Of ManagerFullInfo)(json)
            Dim ManagerDS = ManagerBO.GetById(_managerId)
            Dim managerRow = ManagerDS.Manager(0)
            If Not String.IsNullOrEmpty(manager.PassportGivenBy) Then
                managerRow.passport_given = manager.PassportGivenBy
            End If
            If Not String.IsNullOrEmpty(manager.PassportNumber) Then
                managerRow.passport_number = manager.PassportNumber
            End If
            If Not String.IsNullOrEmpty(manager.PassportSerial) Then
                managerRow.passport_series = manager.PassportSerial
            End If
            If Not String.IsNullOrEmpty(manager.INN) Then
                managerRow.inn = manager.INN
            End If
            If Not String.IsNullOrEmpty(manager.SNILS) Then
                managerRow.snils = manager.SNILS
            End If
            If Not String.IsNullOrEmpty(manager.Phone) Then
                managerRow.phone = manager.Phone
            End If
            If Not String.IsNullOrEmpty(manager.Email) Then
                managerRow.email = manager.Email
            End If
            ' Region, city and index of the home address are copied even when they are empty.
            ' h_address changes only if at least one street-level part is filled. Street "ул.
            ' Ленина", house "5", building "" and flat "12" give "ул. Ленина, 5, 12".
            If manager.HomeAddressPart IsNot Nothing Then
                Dim address = manager.HomeAddressPart
                Dim manAddrModel = New AddressModel()
                manAddrModel.субъект.text = address.Region
                manAddrModel.город.text = address.City
                manAddrModel.индекс = address.PostIndex
                manAddrModel.улица.text = address.Street
                manAddrModel.дом = address.House
                manAddrModel.корпус = address.Building
                manAddrModel.квартира = address.Housing
                managerRow.h_region = address.Region
                managerRow.h_city = address.City
                managerRow.h_index = address.PostIndex
                If {address.Street, address.House, address.Building, address.Housing}.Any(Function(x) Not String.IsNullOrWhiteSpace(x)) Then
                    managerRow.h_address = String.Join(", ", {address.Street, address.House, address.Building, address.Housing}.Where(Function(x) Not String.IsNullOrWhiteSpace(x)))
                End If
                If Not String.IsNullOrEmpty(address.AddressString) Then
                    manAddrModel.полныйАдрес = address.AddressString
                End If
                managerRow.h_address_json = JsonConvert.SerializeObject(manAddrModel)
            End If
            If manager.PostAddressPart IsNot Nothing Then
                Dim address = manager.PostAddressPart
                Dim manAddrModel = New AddressModel()
                manAddrModel.субъект.text = address.Region
                manAddrModel.город.text = address.City
                manAddrModel.индекс = address.PostIndex
                manAddrModel.улица.text = address.Street
                manAddrModel.дом = address.House
                manAddrModel.корпус = address.Building
                manAddrModel.квартира = address.Housing
                ' Unlike the home address, c_address and the full address of the JSON model are
                ' overwritten here even when AddressString is empty.
                manAddrModel.полныйАдрес = address.AddressString
                managerRow.c_address = address.AddressString
                managerRow.corresp_address_json = JsonConvert.SerializeObject(manAddrModel)
            End If

            If manager.JuridicalAddress IsNot Nothing Then
                Dim address = manager.JuridicalAddress
                If address.Subject IsNot Nothing Then
                    managerRow.a_region = address.Subject.Text
                End If
                If address.City IsNot Nothing Then
                    managerRow.a_city = address.City.Text
                End If
                ' The legal-address index is assigned unconditionally, and region and city are set
                ' only when their objects are present. A missing street object is read as blank
                ' through "?.".
                managerRow.a_index = address.PostIndex
                ' A missing street counts as blank text.
                If {address.Street?.Text, address.House, address.Building, address.Housing}.Any(Function(x) Not String.IsNullOrWhiteSpace(x)) Then
                    managerRow.a_address = String.Join(", ", {address.Street?.Text, address.House, address.Building, address.Housing}.Where(Function(x) Not String.IsNullOrWhiteSpace(x)))
                End If
            End If


            ' SRO name, short name, INN, OGRN and registration number are copied as received. The
            ' SRO address string is rebuilt from index, subject, city and street by
            ' StringUtils.GetFullAddress, and the same text goes into sro_address and into the
            ' JSON model.
            If manager.SRO IsNot Nothing AndAlso manager.SRO.Info IsNot Nothing Then
                Dim info = manager.SRO.Info
                managerRow.memberof = info.Title
                managerRow.shortsro = info.ShortTitle
                managerRow.sro_inn = info.INN
                managerRow.sro_ogrn = info.OGRN
                managerRow.member_no = info.RegNumber
                If info.Address IsNot Nothing Then
                    Dim manAddrModel = New AddressModel
                    Dim subLegal = info.Address
                    manAddrModel.индекс = subLegal.PostIndex
                    manAddrModel.субъект.text = subLegal.Subject
                    manAddrModel.город.text = subLegal.City
                    manAddrModel.улица.text = subLegal.Street
                    manAddrModel.полныйАдрес = StringUtils.GetFullAddress(manAddrModel.индекс, manAddrModel.субъект.text, manAddrModel.город.text, manAddrModel.улица.text)
                    managerRow.sro_address_json = JsonConvert.SerializeObject(manAddrModel)
                    managerRow.sro_address = manAddrModel.полныйАдрес
                End If
            End If

            ManagerBO.Update(ManagerDS)
        Catch ex As Exception
            message = ex.Message
        End Try
        Dim returnValue As String
        If String.IsNullOrEmpty(message) Then
            returnValue = JsonConvert.SerializeObject(New App.Interop.ResultHolder(Of Boolean)(True))
        Else
            returnValue = JsonConvert.SerializeObject(New App.Messaging.ResultOrError(Of Boolean, String)(False, message))
        End If
        Return returnValue

    End Function

    ''' <summary>
    ''' Shortens the two spellings of "Некоммерческое партнерство" in each SRO title to "НП" before
    ''' the list is serialized for the page.
    ''' </summary>
    Public Function GetSroJson() As String Implements IExternalPacketRequest.GetSroJson
        Dim res = ContactAPI.Instance.GetSROList()
        For Each sro As IDictionary(Of String, Object) In res
            sro("stitle") = Replace(Replace(CStr(sro("stitle")), "Некоммерческое партнерство", "НП"), "Некоммерческое Партнёрство", "НП")
        Next
        Return JSerializer.Serialize(res)

    End Function

    ''' <summary>
    ''' Declension applies only to names starting with "Ассоциация" or "Союз", and the target case
    ''' is nominative. When the name contains a quote, only the text before the first straight
    ''' quote, or failing that before "«", is declined, and the quoted remainder is appended
    ''' unchanged. Other names are returned as given.
    ''' </summary>
    Public Function GetSroNameToPadezh(sroName As String) As String Implements IExternalPacketRequest.GetSroNameToPadezh
        Dim targetCase = Padezh.Nominative
        Dim res As String = String.Empty
        If sroName.StartsWith("Ассоциация") OrElse sroName.StartsWith("Союз") Then
            If sroName.IndexOf(""""c) > -1 OrElse sroName.IndexOf("«") > -1 OrElse sroName.IndexOf("»") > -1 Then
                If sroName.IndexOf(""""c) > -1 Then
                    res = DeclensionUtils.GetTextToPadezh(sroName.Substring(0, sroName.IndexOf(""""c)), targetCase)
                    res += sroName.Substring(sroName.IndexOf(""""c))
                ElseIf sroName.IndexOf("«") > -1 Then
                    res = DeclensionUtils.GetTextToPadezh(sroName.Substring(0, sroName.IndexOf("«")), targetCase)
                    res += sroName.Substring(sroName.IndexOf("«"))
                End If
            Else
                res = DeclensionUtils.GetTextToPadezh(sroName, targetCase)
            End If
        Else
            res = sroName
        End If
        Return res
    End Function

    Public Function LoadContacts() As String Implements IExternalPacketRequest.LoadContacts
        Return CreditorMapper.SerializeContacts(ContactBO.GetNotPhysical(Guid.Empty))
    End Function

    Public Function SearchContacts(inputText As String, Optional isPhysical As Boolean = False) As String Implements IExternalPacketRequest.SearchContacts
        Return CreditorMapper.FindContactJson(inputText, isPhysical)
    End Function

    ''' <summary>
    ''' Applies the page's debtor properties to the stored debtor. In Pro mode with a debtor limit,
    ''' the last, first and middle names and the INN are forced back to the stored values, and so
    ''' are name and fullname after filling. If the normalized display name changed, the debtor's
    ''' folders are renamed. A failed rename restores the old names through
    ''' DebtorFolderRenameHandler and rethrows, and the outer Catch turns it into error JSON.
    ''' Success returns fresh debtor info.
    ''' </summary>
    Public Function UpdateDebtorParameters(json As String) As String Implements IExternalPacketRequest.UpdateDebtorParameters
        Dim debtorDS = DeptorBO.GetById(_deptorId)
        Dim debtorRow = debtorDS.Deptor(0)
        Dim debtorName = debtorRow.name
        Dim debtorLastName = debtorRow.last_name
        Dim debtorFirtsName = debtorRow.first_name
        Dim debtorMiddleName = debtorRow.middle_name
        Dim debtorFullName = debtorRow.fullname
        Dim currentName = String.Empty
        Dim message As String = String.Empty
        Dim backupDeptor = New DebtorFolderRenameHandler(Me)
        Try

            Dim debtorProp = JsonConvert.DeserializeObject(Of OBVEVO.Domain.Debtor.DebtorProps.DebtorPropsInfo)(json)
            If OBVEVO.Common.Common.g_IsPro AndAlso Launcher.Host.MaxDebtors > 0 Then
                debtorProp.LastName = debtorLastName
                debtorProp.FirstName = debtorFirtsName
                debtorProp.MiddleName = debtorMiddleName
                debtorProp.INN = debtorRow.inn
            End If
            DebtorPropsUtils.FillByDebtorInfo(debtorRow, debtorProp)
            If OBVEVO.Common.Common.g_IsPro AndAlso Launcher.Host.MaxDebtors > 0 Then
                debtorRow.name = debtorName
                debtorRow.fullname = debtorFullName
            End If
            DeptorBO.Update(debtorDS, DeptorBO.NeedUseNewMethod(Launcher.Host.ContractNumber))

            ' The new name is built from the trimmed last, first and middle names, for example
            ' "Иванов Иван Иванович". In Pro mode with a debtor limit, the stored name is used
            ' instead, so no folder rename happens there.
            currentName = $"{debtorRow.last_name.Trim} {debtorRow.first_name.Trim} {debtorRow.middle_name.Trim}"
            currentName = currentName.Trim()

            If OBVEVO.Common.Common.g_IsPro AndAlso Launcher.Host.MaxDebtors > 0 Then
                'Проверка на ПРО-версию и на лицензию при сохранении должника
                currentName = debtorRow.name
            End If

            If Util.NormalizeFileName(debtorName) <> Util.NormalizeFileName(currentName) Then
                Dim oldName = Util.NormalizeFileName(debtorName)
                Dim newName = Util.NormalizeFileName(currentName)
                Try
                    FileStorageBO.RenameDebtorFolders(debtorRow.deptor_id, oldName, newName, Nothing)
                Catch ex As Exception
                    backupDeptor.UpdateDebtorNames(debtorLastName, debtorFirtsName, debtorMiddleName, debtorName, debtorDS)
                    Throw
                End Try
            End If
        Catch ex As Exception
            _log.ErrorFormat("Произошла ошибка при сохранении данных должника: {0}", ex.Message)
            message = ex.Message
        End Try
        Dim result As String
        If String.IsNullOrEmpty(message) Then
            result = JsonConvert.SerializeObject(New With {.result = True, .debtorInfo = GetDebtorFullInfo()})
        Else
            result = JsonConvert.SerializeObject(New App.Messaging.ResultOrError(Of Boolean, String)(False, message))
        End If

        Return result
    End Function

    ''' <summary>
    ''' Asks the package generator for the output folder. The folder dialog also uses it as its
    ''' start path when the page sends a folder that does not exist.
    ''' </summary>
    Public Function GetOutcomesFolder() As String Implements IExternalPacketRequest.GetOutcomesFolder
        Return _lookupHelper.CreateOutputFolder()
    End Function

    ''' <summary>
    ''' A separate worker from _bwFormManager, so an open folder dialog does not replace or wait on
    ''' a running print or generation job.
    ''' </summary>
    Private _bwFormDialogManager As BackgroundWorker

    Private Sub PrapareBgWorker(bwArg As BwFormArgs)
        _bwFormDialogManager = New BackgroundWorker
        AddHandler _bwFormDialogManager.DoWork, AddressOf BwFormDialogManagerDoWork
        AddHandler _bwFormDialogManager.RunWorkerCompleted, AddressOf BwFormDialogManagerRWC
        _bwFormDialogManager.RunWorkerAsync(bwArg)
    End Sub

    ''' <summary>
    ''' The whole body runs on the UI thread through Invoke, because the folder dialog needs it; the
    ''' worker thread only waits. The result is the selected path, or the incoming path if the
    ''' dialog returns an empty one. Cancelling gives an empty string and an unknown FormName also
    ''' gives an empty string. An exception gives "error".
    ''' </summary>
    Private Sub BwFormDialogManagerDoWork(sender As Object, e As DoWorkEventArgs)
        Dim bwArg As BwFormArgs = CType(e.Argument, BwFormArgs)
        Dim retBwArg As New BwFormArgs(bwArg.CallbackId, bwArg.FormName, bwArg.FormOperation, String.Empty)
        Dim result = String.Empty
        Try
            Invoke(Sub()
                       Select Case bwArg.FormName
                           Case "OpenFolderDialog"
                               Dim dlg As New FolderBrowserDialogEx
                               dlg.ShowEditbox = True
                               dlg.Title = "Выбор папки"
                               dlg.RootFolder = Environment.SpecialFolder.MyComputer
                               If IO.Directory.Exists(bwArg.Data) Then
                                   dlg.SelectedPath = bwArg.Data
                               Else
                                   dlg.SelectedPath = GetOutcomesFolder()
                               End If
                               dlg.StartPosition = FormStartPosition.CenterParent
                               If dlg.ShowDialog(Me) = DialogResult.OK Then
                                   If Not String.IsNullOrEmpty(dlg.SelectedPath) Then
                                       result = dlg.SelectedPath
                                   Else
                                       result = bwArg.Data
                                   End If
                               End If
                       End Select
                       retBwArg.Data = result
                       e.Result = retBwArg
                   End Sub)
        Catch ex As Exception
            retBwArg.Data = "error"
            e.Result = retBwArg
        End Try
    End Sub

    ''' <summary>
    ''' Calls the page's "window.externalObj.success" with the callback id and result, but only when
    ''' the browser handle still exists. The handlers are removed and the field cleared in every
    ''' case, so the next dialog starts with a new worker.
    ''' </summary>
    Private Sub BwFormDialogManagerRWC(sender As Object, e As RunWorkerCompletedEventArgs)
        Try
            Dim data As BwFormArgs = CType(e.Result, BwFormArgs)
            If WebBrowser.IsHandleCreated Then
                WebBrowser.InvokeScript("window.externalObj.success", data.CallbackId, data.Data)
            End If
        Catch ex As Exception
            _log.ErrorFormat("Во время завершения фоновой операции произошла ошибка: {0}", ex)
        End Try
        RemoveHandler _bwFormDialogManager.DoWork, AddressOf BwFormDialogManagerDoWork
        RemoveHandler _bwFormDialogManager.RunWorkerCompleted, AddressOf BwFormDialogManagerRWC
        _bwFormDialogManager = Nothing
    End Sub

    ''' <summary>
    ''' Returns at once with a new GUID. The page matches it to the later success callback, which
    ''' carries the chosen folder.
    ''' </summary>
    Public Function OpenFolderDialog(path As String) As String Implements IExternalPacketRequest.OpenFolderDialog
        Dim callBackId As Guid = Guid.NewGuid
        Dim sendArg = New BwFormArgs(callBackId, "OpenFolderDialog", String.Empty, path)
        PrapareBgWorker(sendArg)
        Return callBackId.ToString()
    End Function

    Public Sub OpenFolder(path As String) Implements IExternalPacketRequest.OpenFolder
        Me._lookupHelper.OpenPath(path)
    End Sub

    ''' <summary>
    ''' Builds the page model from the procedure, debtor, manager, control persons and signature.
    ''' When the procedure row has its own manager_email, it replaces the email from the manager
    ''' record.
    ''' </summary>
    Private Function InitializationReportFileds() As Object
        Dim manprocRow = ManagerProcedureBO.GetByManProcId(_requestLink).ManagerProcedure(0)
        Dim maskMailOut As String = String.Empty
        If Not manprocRow.Ismask_mail_outNull AndAlso Not String.IsNullOrEmpty(manprocRow.mask_mail_out.Trim) Then
            maskMailOut = manprocRow.mask_mail_out
        End If

        Dim tmpNow As DateTime = DateTime.Now
        Dim selectedRequests As DBCommon.RequestTypeEnum() = _requestTypes
        If selectedRequests Is Nothing Then
            selectedRequests = GetDefaultRequestList()
        End If
        Dim objPacketRequestContentModel = New PacketRequestContentModel With {
            .DebtorInfo = GetDebtorFullInfo(),
            .ManagerInfo = GetManagerFullInfo(),
            .ProcedureInfo = GetProcedureInfo(),
            .DeclarationDate = CStr(IIf(IsDBNull(manprocRow.Item("declaration_date")), String.Empty, DBCommon.StringDBValue(manprocRow, "declaration_date", DBCommon.DBTypeEnum.DateTime))),
            .ReportingAccountingType = "1",
            .IsSpouseRequest = _requestGroup = PartyKind.Spouse,
            .IsSubsidiaryRequest = _requestGroup = PartyKind.Subsidiary,
            .MailOutMask = maskMailOut,
            .NowDate = tmpNow.ToString("dd.MM.yyyy"),
            .NowDateTime = tmpNow.ToString("dd.MM.yyyy HH:mm"),
            .ControlPersonInfo = GetControlPersonInfo(),
            .ManagerSign = GetManagerSignature(),
            .SelectedRequests = selectedRequests,
            .IsEmptyHeader = Global.[Assembly].Views.HeaderDataProvider.IsSpecialHeaderDocument(_managerId)
            }
        If Not String.IsNullOrEmpty(manprocRow.manager_email) Then
            objPacketRequestContentModel.ManagerInfo.Email = manprocRow.manager_email
        End If
        Return objPacketRequestContentModel
    End Function

    ''' <summary>
    ''' Shows the passport-details notice once and then clears the setting, so later forms skip it
    ''' for as long as that setting stays false.
    ''' </summary>
    Private Shared Sub ShowHideMessageWords(Optional owner As IWin32Window = Nothing)
        If OBVEVO.Common.Settings.Instance.ShowInfoAboutPassportInfoInGIBDD Then
            Alert.Info(owner, String.Format("В Запрос в ГИБДД добавлены серия, номер паспорта, а также дата и место рождения АУ.{0}" & vbCrLf &
                "Обоснование: пункт 17 постановления Правительства  Российской Федерации от 27 декабря 2019 № 1874 «Об утверждении правил ведения  государственного реестра транспортных средств».", vbCrLf))
            OBVEVO.Common.Settings.Instance.ShowInfoAboutPassportInfoInGIBDD = False
        End If
    End Sub

    Private Function GetDebtorFullInfo() As DebtorData.DebtorFullInfo
        Return DeptorBO.GetDebtorInfo(_deptorId)
    End Function

    Private Function GetManagerFullInfo() As ManagerFullInfo
        Return ManagerBO.GetManagerInfo(_managerId)
    End Function

    ''' <summary>
    ''' The requests ticked on the page when the form was opened without a list of its own: none,
    ''' so the user picks them there.
    ''' </summary>
    Private Function GetDefaultRequestList() As DBCommon.RequestTypeEnum()
        Return New DBCommon.RequestTypeEnum() {}
    End Function

    Private Function GetProcedureInfo() As Object
        Return OBVEVO.Data.BO.ManagerProcedureBO.GetManagerProcedureInfo(_requestLink)
    End Function

    ''' <summary>
    ''' Only Subsidiary forms load control persons, keyed by the procedure id.
    ''' </summary>
    Private Function GetControlPersonInfo() As ArrayList
        Dim arrayOfPersons As ArrayList
        If _requestGroup = PartyKind.Subsidiary Then
            arrayOfPersons = CType(ControlPersonBO.GetControlPersonInfo(_requestLink), ArrayList)
        Else
            arrayOfPersons = New ArrayList
        End If
        Return arrayOfPersons
    End Function

    ''' <summary>
    ''' Returns the stored signature bytes as Base64, or an empty string when there is no image or
    ''' the lookup throws.
    ''' </summary>
    Private Function GetManagerSignature() As String
        Dim base64Pic As String
        Try
            Dim manInfo = ManagerBO.GetById(_managerId).Manager(0)
            If Not manInfo.Issign_imageNull() Then
                base64Pic = Convert.ToBase64String(New MemoryStream((manInfo.sign_image)).ToArray)
            Else
                Return String.Empty
            End If
        Catch
            Return String.Empty
        End Try
        Return base64Pic
    End Function

    ''' <summary>
    ''' Returns the name in the genitive case. A name recognised as a full personal name goes
    ''' through the exclusion-aware full-name declension with the analysed gender/number flag. Other
    ''' text goes through plain text declension, and a name the analyser rejects is returned
    ''' unchanged.
    ''' </summary>
    Public Function MorphSpouseName(deptorName As String) As String Implements IExternalPacketRequest.MorphSpouseName
        Dim morphValue As IСклоняемое = (New Склонятель).Проанализировать(deptorName)
        Dim result As String
        If morphValue IsNot Nothing Then
            Dim flagFIO As Boolean = morphValue.ЯвляетсяФИО
            Dim hasGenderGeneric As Boolean = CBool(morphValue.РодЧисло)
            If flagFIO Then
                result = MorpherDeclension.ExclusionWordsName.GetFIOToPadezh(deptorName, Padezh.Genitive, hasGenderGeneric)
            Else
                result = DeclensionUtils.GetTextToPadezh(deptorName, Padezh.Genitive)
            End If
        Else
            result = deptorName
        End If
        Return result
    End Function

    ''' <summary>
    ''' Uses the first selected row. With no selection the row is Nothing and SetupContactData
    ''' throws, which SelectOrganization turns into its generic error.
    ''' </summary>
    Private Shared Function ProcessContactData(rows As IEnumerable(Of ContactDS.ContactRow)) As String
        Return New JavaScriptSerializer().Serialize(SetupContactData(rows.ElementAtOrDefault(0)))
    End Function

    ''' <summary>
    ''' Joins post index, region, city and address with ", ", skipping only leading empty parts.
    ''' Index "", region "Тверская обл.", city "Тверь" and address "ул. Советская" give "Тверская
    ''' обл., Тверь, ул. Советская". An empty part after a filled one still adds a separator. The
    ''' nested object names, including "valu", are the keys the page reads.
    ''' </summary>
    Private Shared Function SetupContactData(lookupRow As ContactDS.ContactRow) As Object
        Dim job As String = GetCheckedValue(lookupRow, "post_index")
        Dim region As String = GetCheckedValue(lookupRow, "region1")
        Dim city As String = GetCheckedValue(lookupRow, "city")
        Dim address As String = GetCheckedValue(lookupRow, "a_address")

        Dim fullAddr As New StringBuilder()
        fullAddr.Append(job)
        fullAddr.Append(IIf(String.IsNullOrEmpty(fullAddr.ToString()), region, ", " + region))
        fullAddr.Append(IIf(String.IsNullOrEmpty(fullAddr.ToString()), city, ", " + city))
        fullAddr.Append(IIf(String.IsNullOrEmpty(fullAddr.ToString()), address, ", " + address))
        Return New With {
            .name = lookupRow.ContactFullName,
            .address = New With {
                .indexCity = job,
                .region = New With {.text = "", .valu = region},
                .administrative1 = New With {.text = "", .valu = ""},
                .city = New With {.text = "", .valu = city},
                .address = New With {.text = "", .valu = address},
                .house = String.Empty,
                .corpus = String.Empty,
                .apartment = String.Empty,
                .sString = fullAddr.ToString()
            }
        }
    End Function

    ''' <summary>
    ''' DBNull columns become an empty string. Other values are converted with CStr.
    ''' </summary>
    Private Shared Function GetCheckedValue(lookupRow As ContactDS.ContactRow, columnName As String) As String
        Return CStr(IIf(IsDBNull(lookupRow.Item(columnName)), String.Empty, lookupRow.Item(columnName)))
    End Function

    Private Sub SetCheckedValueInGrid(mailNumbers As Object())
        Dim gridControl As Xceed.Grid.GridControl = SessionState.ContentView.ContentViewState.GridControl.Grid
        gridControl.SelectedRows.Clear()
        For Each mailNumber As Object In mailNumbers
            'Получаем ид строки
            Dim link As String = CStr(mailNumber)
            'Ищем строку с таким же ид
            Dim rowInGridControl As Xceed.Grid.DataRow = gridControl.DataRows.Cast(Of Xceed.Grid.DataRow)().FirstOrDefault(Function(f) CType(f, Xceed.Grid.CellRow).Cells("_mail_no").Value.ToString() = link)
            If rowInGridControl IsNot Nothing Then
                'Выделяем строку
                gridControl.SelectedRows.Add(rowInGridControl)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The regulation-contact methods all pass this form's debtor id to the BO and return its JSON
    ''' unchanged. The type-filtered variants differ only in the interface they implement.
    ''' </summary>
    Public Function GetRegulationContactsByDebtor() As String Implements IRegulationContactExternal.GetRegulationContactsByDebtor
        Return _bo.GetContactListByDebtor(_deptorId)
    End Function

    Public Function GetRegulationContactsByDebtorByType(koType As String) As String Implements IRegulationContactExternal.GetRegulationContactsByDebtorByType
        Return _bo.GetContactListByDebtorByType(_deptorId, koType)
    End Function

    Public Function CreateRegulationContact(rContactData As String, debtorData As String) As String Implements IRegulationContactExternal.CreateRegulationContact
        Return _bo.CreateRegulationContact(rContactData, debtorData, _deptorId, _managerId)
    End Function

    Public Function GetRegulationContactsByType(koType As String) As String Implements IRegulationContactExternal.GetRegulationContactsByType
        Return _bo.GetContactListByDebtorByType(_deptorId, koType)
    End Function

    ''' <summary>
    ''' The bodies of the region are those listed for this form's debtor.
    ''' </summary>
    Public Function GetRegulationContactsByRegion(regionCode As Integer) As String Implements IRegulationContactExternal.GetRegulationContactsByRegion
        Return _bo.GetContactListByDebtor(_deptorId)
    End Function

    ''' <summary>
    ''' A failure to read the license id only marks search as unavailable. SupportIsActive is true
    ''' while the support date has not passed. Any other failure returns empty settings apart from
    ''' the product version.
    ''' </summary>
    Public Function GetSearchOptions() As String
        Dim result As String
        Try

            Dim tariffToken As String = String.Empty
            Dim hasLicenseInfo As Boolean = True
            Try
                tariffToken = LicenseManager2.CurrentLicense.license_id
            Catch ex As Exception
                hasLicenseInfo = False
            End Try
            Dim searchUrl = $"{OBVEVO.Common.Settings.Instance.ALinkAnalytics}"
            Dim hasUpdate = WorkspaceState.MaxSupportDate >= DateTime.Now
            result = JsonConvert.SerializeObject(New SearchSettings() With {.Token = tariffToken, .SearchUrl = searchUrl, .SupportIsActive = hasUpdate, .SearchAvailable = hasLicenseInfo, .Version = OBVEVO.Common.Settings.Instance.PRODUCT_VERSION_FULL})
        Catch
            result = JsonConvert.SerializeObject(New SearchSettings() With {.Token = String.Empty, .SearchUrl = String.Empty, .SupportIsActive = String.Empty, .SearchAvailable = String.Empty, .Version = OBVEVO.Common.Settings.Instance.PRODUCT_VERSION_FULL})
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Both interfaces declare GetSearchOptions, so each gets its own private implementation that
    ''' forwards to the one public method.
    ''' </summary>
    Private Function GetPacketReqSearchOptions() As String Implements IExternalPacketRequest.GetSearchOptions
        Return GetSearchOptions()
    End Function

    Private Function GetPassportSearchOptions() As String Implements IExternalPassportProps.GetSearchOptions
        Return GetSearchOptions()
    End Function

    Public Overrides Function GetToken() As String
        Return LicenseManager2.CurrentLicense.license_id
    End Function

    ''' <summary>
    ''' Outside ProPlus every operation is allowed. In ProPlus the current user's rights in the
    ''' session's project group decide.
    ''' </summary>
    Public Function IsOperationAvailable(operation As String) As Boolean Implements IUserPermissionChecker.IsOperationAvailable
        If Not OBVEVO.Common.Common.g_IsProPlus Then
            Return True
        Else
            Return PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, SessionState.ProjectGroup, operation)
        End If
    End Function

    ''' <summary>
    ''' Errors are logged and not rethrown, so a failing analytics call does not raise an error back
    ''' to the page.
    ''' </summary>
    Public Sub SendAction(categoryName As String, eventName As String, labelName As String) Implements IGoogleAnalyticsExternal.SendAction
        Try
            GoogleAnalytics.Instance.SendAction(categoryName, eventName, labelName)
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при отправки статистики: {0}", ex)
        End Try
    End Sub

    Public Sub OnAttachSign() Implements IExternalPacketRequest.OnAttachSign
        Dim baseController = CType(AMABaseController.Instance, MainController)
        baseController.DoSendStatisticToDatamart(DMStatisticSections.PacketRequestAddManagerSignImage, Nothing)
    End Sub

    Public Sub OnAddCopyOfMarriageCertificate() Implements IExternalPacketRequest.OnAddCopyOfMarriageCertificate
        Dim baseController = CType(AMABaseController.Instance, MainController)
        baseController.DoSendStatisticToDatamart(DMStatisticSections.PacketRequestAddMarriageDocumentChecked, Nothing)
    End Sub

    ''' <summary>
    ''' Opens the instruction link through the shell. If that throws, the error is logged and a
    ''' browser process is started directly with the same link.
    ''' </summary>
    Public Sub OpenRegulationContactInstruction() Implements IExternalPacketRequest.OpenRegulationContactInstruction
        Dim link As String = Interop.Instruction.InstructionUrlHelper.GetUrl(14)
        Try
            WinAPIWrapper.ShellExecute(link)
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при открытии сайта dordador.ru. URL: {0}, Сообщение об ошибке: {1}", link, ex.Message)
            Process.Start("iexplore.exe", link)
        End Try
    End Sub

    Public Sub AlertInfo(message As String) Implements IExternalPacketRequest.AlertInfo
        Alert.Info(Me, message)
    End Sub

    Public Function GetKO(debtor As String) As String Implements IExternalPacketRequest.GetKO
        Return _bo.GetRegulationContactFromMimelio(debtor)
    End Function

    Public Function GetKOByType(debtor As String, koType As String) As String Implements IExternalPacketRequest.GetKOByType
        Return _bo.GetRegulationContactByTypeFromMimelio(debtor, koType)
    End Function

    ''' <summary>
    ''' The passport controller is created on the first call with the license token and reused for
    ''' later queries. Results are returned as JSON.
    ''' </summary>
    Public Function GetSubdivisionByQuery(query As String, Optional code As String = Nothing) As String Implements IExternalPassportProps.GetSubdivisionByQuery
        If _PassportCTRL Is Nothing Then
            _PassportCTRL = New PassportDocumentController(GetToken())
        End If
        Return JsonConvert.SerializeObject(_PassportCTRL.FindSubdivisionsByQuery(query, code))
    End Function

    ''' <summary>
    ''' Returns false under the same Pro-with-debtor-limit condition under which
    ''' UpdateDebtorParameters restores the stored INN, so the page and the save logic agree.
    ''' </summary>
    Public Function IsEnableToEditDebtorInn() As Boolean Implements IExternalPacketRequest.IsEnableToEditDebtorInn
        If OBVEVO.Common.Common.g_IsPro AndAlso Launcher.Host.MaxDebtors > 0 Then
            Return False
        End If
        Return True
    End Function
End Class

End Namespace
