' A WebBrowser-hosted form for batch generation of request letters in a debtor's procedure. It
' loads an HTML page and answers that page's script through the COM-visible interface members,
' mostly with JSON strings built from the procedure, debtor and manager records. Printing, saving
' and editing each run on a BackgroundWorker kept in the shared _backgroundWorker field, while the
' calling method pumps messages with DoEvents until the worker finishes, so worker code can Invoke
' onto the UI thread. For print and edit, the page's HTML is rewritten into a Word-readable HTML
' file in the temp folder, with its images saved in a sibling "<name>_files" folder and the
' signature turned into a VML shape. The folder picker instead returns a callback id at once and
' answers later through window.externalObj.success. The party group chosen at construction
' (debtor, spouse or subsidiary liability) sets the window title, the file names, extra page data
' and the statistic section each action reports.
Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization
Imports GARTARO.Data.CS.PassportDocument.Controller
Imports GARTARO.Data.CS.RegulationContacts.BO
Imports GARTARO.Domain
Imports GARTARO.NameDeclension.Core.MorpherDeclension
Imports log4net
Imports OBVEVO.Analytics
Imports OBVEVO.Analytics.API
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports WinAPIWrapper = OBVEVO.Common.CS.WinAPIWrapper
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.Address
Imports OBVEVO.Domain.Debtor.DebtorData
Imports OBVEVO.Domain.Declension
Imports OBVEVO.Domain.Logs
Imports OBVEVO.Domain.Manager.ManagerData
Imports OBVEVO.PacketRequestModels
Imports OBVEVO.Reports.BO
Imports OBVEVO.UIBase
Imports OBVEVO.UIBase.Lookup
Imports OBVEVO.WebForms
Imports OBVEVO.WebForms.Browsers
Imports OBVEVO.WebForms.Interfaces
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.PassportDocument
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures
Imports OBVEVO.WebForms.Model
Imports GALRIRIX.PrintEnvelopeAPI
Imports Slepov.Russian.Morpher
Imports GeneratorUtil = OBVEVO.Reports.GeneratorUtil

Namespace CreditorClaims
<System.Runtime.InteropServices.ComVisible(True)>
Partial Public Class PacketRequestForm
    Inherits WebBrowserFormBase
    Implements IExternalPacketRequest
    Implements IRegulationContactExternal
    Implements IUserPermissionChecker
    Implements IGoogleAnalyticsExternal
    Implements IExternalPassportProps

    Public _supplementaryFiles As String()

    ''' <summary>
    ''' Bounding box passed to GeneratorUtil.ProportionalScaleImage when a template image is saved;
    ''' the scaled size it returns is what the signature's VML shape is built with.
    ''' </summary>
    Private Const cropWidth As Integer = 110
    Private Const cropHeight As Integer = 110

    ''' <summary>
    ''' 4194304 is 4 × 1024 × 1024; it raises the JavaScriptSerializer length limit, which applies
    ''' to both Serialize and Deserialize, and input or output beyond it throws.
    ''' </summary>
    Private Const MaxSerializerLenght As Integer = 4194304 ' 4МБ
    ''' <summary>
    ''' Used by the endpoints that exchange plain arrays, dictionaries and anonymous objects; the
    ''' others use Newtonsoft.Json, which is the one that honours the JsonProperty names on the
    ''' nested model classes.
    ''' </summary>
    Private AMAJSON As JavaScriptSerializer = New JavaScriptSerializer With {.MaxJsonLength = MaxSerializerLenght}

    ''' <summary>
    ''' Identifiers fixed by the constructor and used as the keys for the record lookups below.
    ''' </summary>
    Private _man_proc_id As Guid
    Private _manager_id As Guid
    Private _deptor_id As Guid
    Private _procedure_id As Guid
    ''' <summary>
    ''' The debtor's display name, used in generated file names after invalid file-name characters
    ''' are replaced with underscores.
    ''' </summary>
    Private _strDeptorName As String
    ''' <summary>
    ''' _spouseName and _controlPerson are set by OpenRequestWordArgs just before the edit worker
    ''' starts, and read by BuildEditRequestWord to name spouse and subsidiary packets.
    ''' </summary>
    Private _spouseName As String
    Private _controlPerson As String
    Private _page_number_template As String

    ''' <summary>
    ''' Группа, к которой относится форма (Субсидиарка, супруги и т.д.)
    ''' </summary>
    Private ReadOnly _requestGroup As PartyKind = PartyKind.Debtor
    Private _DeptorRow As DeptorDS.DeptorRow

    ''' <summary>
    ''' _formLogic does the package generation and folder work, _formMailOut creates outgoing-mail
    ''' records; both are assigned only in the id-taking constructors, so they stay Nothing on an
    ''' instance built with the parameterless one alone.
    ''' </summary>
    Private ReadOnly _formLogic As RequestPackageGenerator
    Private ReadOnly _formMailOut As MailOutManager
    ''' <summary>
    ''' Requests to preselect on the page; Nothing means the page gets an empty list through
    ''' GetRequestsToSelect.
    ''' </summary>
    Private ReadOnly _requestTypes As DBCommon.RequestTypeEnum()

    ''' <summary>
    ''' Created on the first GetSubdivisionByQuery call and reused afterwards.
    ''' </summary>
    Private _passportController As PassportDocumentController

    Private ReadOnly _regulationContactsBO As RegulationContactsBO

    Private ReadOnly _log As ILog = LogManager.GetLogger(GetType(PacketRequestForm))
    ''' <summary>
    ''' One field shared by print, save and edit; each of those calls replaces it with a fresh
    ''' worker, so it refers only to the most recent of those operations.
    ''' </summary>
    Private _backgroundWorker As BackgroundWorker

    ''' <summary>
    ''' Names a template may reference as &lt;img data-src='name' ... /&gt;. SaveTemplateImages
    ''' writes each referenced one into the _files folder, and the edit path passes the same list on
    ''' when writing the logo and the image manifest.
    ''' </summary>
    Private ReadOnly _staticImagesList As List(Of String) = New List(Of String)() From
        {
            "egrul_barcode_1.png", "egrul_barcode_2.png", "egrul_barcode_2-2.png", "egrul_barcode_3.png",
            "egrul_barcode_4.png",
            "egrul_barcode_5.png", "egrul_barcode_6.png", "egrul_barcode_7.png", "manager_sign.png"
        }

    ''' <summary>
    ''' Kept apart from _backgroundWorker, so opening a folder dialog does not replace the print,
    ''' save or edit worker; its completion handler clears it.
    ''' </summary>
    Private _browserFormBackgroundWorker As BackgroundWorker

    ''' <summary>
    ''' Workspace state read through the application's main controller; the CType throws if that
    ''' controller instance is of another type.
    ''' </summary>
    Private ReadOnly Property AMAState As WorkspaceState
        Get
            Return CType(AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

    ''' <summary>
    ''' Shared setup that the other two constructors run first through Me.New(): layout, the
    ''' regulation-contacts service and the Load handler that opens the page.
    ''' </summary>
    Public Sub New()
        InitializeFormLayout()

        ' The regulation-contacts service is bound here to the connection, storage link and
        ' license id, and reused by every regulation-contact call below.
        Dim licenseId = LicenseManager2.CurrentLicense.license_id
        _regulationContactsBO = New RegulationContactsBO(DB.g_Connection, API.APIStorageLinks.LinkUrl, licenseId)

        AddHandler Load, AddressOf OnFormLoaded
    End Sub

    ''' <summary>
    ''' Reads manager, debtor and procedure ids from the first row returned for man_proc_id, so an
    ''' id with no row fails on the (0) index before anything else is set.
    ''' </summary>
    Public Sub New(ByVal man_proc_id As Guid,
                   Optional ByVal requestGroup As PartyKind = PartyKind.Debtor,
                   Optional ByVal requestTypes As DBCommon.RequestTypeEnum() = Nothing)
        Me.New()

        Dim manProcDS = BO.ManagerProcedureBO.GetByManProcId(man_proc_id)
        _man_proc_id = man_proc_id
        _deptor_id = manProcDS.ManagerProcedure(0).deptor_id
        _manager_id = manProcDS.ManagerProcedure(0).manager_id
        _procedure_id = manProcDS.ManagerProcedure(0).procedure_id
        _strDeptorName = BO.DeptorBO.GetDeptorName(_deptor_id, Nothing, Nothing)
        _requestGroup = requestGroup

        ' The generator gets the form, the procedure and debtor, the current user's id (Nothing
        ' when no user is set, through ?.) and the party group.
        _formLogic = New RequestPackageGenerator(Me, man_proc_id, _deptor_id, WorkspaceState.CurrentUser?.Id, requestGroup, False)
        _formMailOut = New MailOutManager(Me, man_proc_id)
        _requestTypes = requestTypes

        ' The window title depends on the party group, and it is also the screen name sent to
        ' analytics here and again when the page loads.
        Select Case requestGroup
            Case PartyKind.Spouse
                Text = "Пакетная генерация запросов — запросы по супругам"

            Case PartyKind.Subsidiary
                Text = "Пакетная генерация запросов — субсидиарная ответственность"

            Case Else
                Text = "Пакетная генерация запросов"

        End Select

        _DeptorRow = BO.DeptorBO.GetById(_deptor_id).Deptor(0)

        GoogleAnalytics.Instance().SendScreen(Text)
    End Sub

    ''' <summary>
    ''' Same as the other constructor, except the caller supplies the ids instead of having them
    ''' read from the procedure record; ReadOnly fields can only be assigned inside a constructor,
    ''' so the assignments are repeated here rather than shared through a method.
    ''' </summary>
    Public Sub New(ByVal man_proc_id As Guid, ByVal manager_id As Guid, ByVal deptor_id As Guid,
                   ByVal procedure_id As Guid,
                   Optional ByVal requestGroup As PartyKind = PartyKind.Debtor,
                   Optional ByVal requestTypes As DBCommon.RequestTypeEnum() = Nothing)
        Me.New()

        _man_proc_id = man_proc_id
        _deptor_id = deptor_id
        _manager_id = manager_id
        _procedure_id = procedure_id
        _strDeptorName = BO.DeptorBO.GetDeptorName(_deptor_id, Nothing, Nothing)
        _requestGroup = requestGroup
        _formLogic = New RequestPackageGenerator(Me, man_proc_id, _deptor_id, WorkspaceState.CurrentUser?.Id, requestGroup, False)
        _formMailOut = New MailOutManager(Me, man_proc_id)
        _requestTypes = requestTypes
        Select Case requestGroup
            Case PartyKind.Spouse
                Text = "Пакетная генерация запросов — запросы по супругам"
            Case PartyKind.Subsidiary
                Text = "Пакетная генерация запросов — субсидиарная ответственность"

            Case Else
                Text = "Пакетная генерация запросов"
        End Select

        _DeptorRow = BO.DeptorBO.GetById(_deptor_id).Deptor(0)
        GoogleAnalytics.Instance().SendScreen(Text)
    End Sub

    ''' <summary>
    ''' Sizes the form from the working area of the screen it is on, with a fixed 860×900 minimum.
    ''' </summary>
    Public Sub InitializeFormLayout()
        Me.SuspendLayout()
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.MinimumSize = New System.Drawing.Size(860, 900)

        ' On narrow screens the form takes the full working width; on short ones it takes the
        ' working height less 20.
        If Screen.FromControl(Me).WorkingArea.Width <= 1024 Then
            Me.Width = Screen.FromControl(Me).WorkingArea.Width
        End If

        If Screen.FromControl(Me).WorkingArea.Height <= 768 Then
            Me.Height = Screen.FromControl(Me).WorkingArea.Height - 20
        End If

        ' On wider screens the target is 75% of the working height and 10/12 of its width, divided
        ' by DPI/96 above 96 DPI. Example: a 1920×1040 working area at 144 DPI gives 1600×780,
        ' which becomes a 1067×520 ClientSize after dividing by 1.5.
        If Screen.FromControl(Me).WorkingArea.Width > 1024 Then
            Dim newHeight As Integer = CInt(Screen.FromControl(Me).WorkingArea.Height * 0.75)
            Dim newWidth As Integer = CInt(Screen.FromControl(Me).WorkingArea.Width * (10 / 12))
            Using g = Me.CreateGraphics()
                Dim dpiX As Integer = CInt(g.DpiX)
                Dim scaleScreen As Double = 1
                If dpiX > 96 Then
                    scaleScreen = dpiX / 96.0
                End If
                newHeight = CInt(newHeight / scaleScreen)
                newWidth = CInt(newWidth / scaleScreen)
            End Using

            Me.ClientSize = New System.Drawing.Size(newWidth, newHeight)
        End If

        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ResumeLayout(False)
    End Sub


    ''' <summary>
    ''' Runs on Load. The page is loaded from its file path, and from then on its script drives the
    ''' form through the interface members below.
    ''' </summary>
    Public Sub OnFormLoaded(sender As Object, e As EventArgs)
        WebBrowser.Navigate(Helpers.PathHelper.PacketRequestHtmlPath)
        SetContextMenuItemForInputElement()
        SendScreenToGoogleAnalitycs(Text)
    End Sub

    Public Overrides Function GetFormName() As String
        Return "srequest"
    End Function

    Public Overrides Sub CloseForm()
        Close()
    End Sub

    Public Sub LogDebug(ByVal [error] As String) Implements IExternalPacketRequest.LogDebug

    End Sub

    Public Function GetViewName() As String Implements IExternalPacketRequest.GetViewName
        Return "SRequest"
    End Function

    ''' <summary>
    ''' Opens, with the shell's default program, the court document appointing the manager. Nothing
    ''' happens when the procedure has no start date. When no document record or no file on disk is
    ''' found, a warning names the appointment date instead.
    ''' </summary>
    Public Sub OpenProcedureDocCopy() Implements IExternalPacketRequest.OpenProcedureDocCopy
        Dim manProcRow = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(_man_proc_id).ManagerProcedure(0)

        If manProcRow.Isprocedure_startNull() Then Return

        Dim managerAssignedDate As Date = manProcRow.assigned_manager_date
        Dim manProcId As Guid = manProcRow.manproc_id

        'если номер протокола вынесения сама не нашли так получим по дате и проц. идентификатору
        Dim courtDoc As CourtDocInfo = Nothing
        If Not manProcRow.Isopen_proc_court_doc_idNull() Then
            courtDoc = OBVEVO.Data.CourtDocumentsBO.GetCourtDocumentsInfoById(manProcRow.open_proc_court_doc_id)
        End If

        If IsNothing(courtDoc) Then
            courtDoc = OBVEVO.Data.CourtDocumentsBO.GetCourtDocByDateAndManProcId(managerAssignedDate, manProcId)
        End If

        Dim fullPath As String = Nothing
        If Not IsNothing(courtDoc) Then
            fullPath = OBVEVO.Data.CourtDocumentsBO.GetCourtDocFullPath(courtDoc)
        End If

        If String.IsNullOrEmpty(fullPath) OrElse Not IO.File.Exists(fullPath) Then
            Alert.Warning(Me, String.Format("Файл определения суда об утверждении управляющего на дату {0} не найден на диске.", managerAssignedDate.ToShortDateString()))
            Return
        End If

        Process.Start(fullPath)
    End Sub

    ''' <summary>
    ''' Serialises the page's start-up data with Newtonsoft.Json, so the JSON keys are the names
    ''' declared on PacketRequestContentModel.
    ''' </summary>
    Function GetViewContent() As String Implements IExternalPacketRequest.GetViewContent
        Dim contentModel = GetPacketRequestContentModel()

        Return Newtonsoft.Json.JsonConvert.SerializeObject(contentModel)
    End Function

    ''' <summary>
    ''' Returns the page template's text. An empty configured path throws here, and a missing file
    ''' throws from File.ReadAllText.
    ''' </summary>
    Function LoadPacketRequestForm() As String Implements IExternalPacketRequest.LoadPacketRequestForm
        Dim templateContent As String

        Dim templatePath = Helpers.PathHelper.PacketRequestHtmlPath
        If Not String.IsNullOrEmpty(templatePath) Then
            templateContent = File.ReadAllText(templatePath)
        Else
            Throw New Exception(String.Format("Не найден файл: {0}", templatePath))
        End If

        Return templateContent
    End Function

    ''' <summary>
    ''' Returns a JSON array of three numbers: the next outgoing number minus one (the last number
    ''' used), the total outgoing-mail count and the count within the year. Example: a next number
    ''' of 15 gives [14, total, inYear]. Any failure becomes an exception with a fixed message that
    ''' does not carry the cause.
    ''' </summary>
    Public Function GetLastMailOutNumber() As String Implements IExternalPacketRequest.GetLastMailOutNumber
        Try

            Dim nextMailNumber = BO.MailOutBO.GetNextMailNumberSimply(_man_proc_id) - 1
            Dim mailProgress = New SimpleTimeProvider()

            Dim countMailOut = BO.MailOutBO.GetCountMail(_man_proc_id)
            Dim countMailOutInYear = BO.MailOutBO.GetCountMailInYear(_man_proc_id, mailProgress)

            Dim mailOutData = New Long() {nextMailNumber, countMailOut, countMailOutInYear}
            Return AMAJSON.Serialize(mailOutData)

        Catch ex As Exception
            Throw New Exception("Ошибка при получении последнего номера исходящего")
        End Try
    End Function

    ''' <summary>
    ''' Sends the printed item names to analytics as one label, then always prints from the Finally
    ''' block. Items ["a","b"] give the label "a_b_". A deserialisation or analytics failure only
    ''' skips the label.
    ''' </summary>
    Public Sub PrintRequestArgs(printItems As String, openTemplate As String) Implements IExternalPacketRequest.PrintRequestArgs
        Try
            Dim argsValue As String() = AMAJSON.Deserialize(Of String())(printItems)
            If Not argsValue Is Nothing And argsValue.Length > 0 Then
                Dim str = New StringBuilder
                For Each item In argsValue
                    str.AppendFormat("{0}_", item)
                Next
                GoogleAnalytics.Instance().SendAction("Пакетная генерация запросов",
                                                      "Печать", str.ToString)
            End If
        Catch ex As Exception
            'ничего не делаем, просто не пишем аналитику
        Finally
            PrintRequest(openTemplate)
        End Try
    End Sub

    ''' <summary>
    ''' Starts package generation on a new worker with the page's document names and contents, then
    ''' waits in a DoEvents loop, so the call from the page returns only after generation has
    ''' finished. With saveAsOneFile the content string is passed as it is; otherwise it must be a
    ''' JSON array with one content per document. This path never asks for the manager's passport or
    ''' the court document to be attached.
    ''' </summary>
    Public Sub SaveAsPDF(printedNamesArray As String, printedContentArray As String, pathToSave As String,
                         openAfterSave As Boolean,
                         saveAsOneFile As Boolean, Optional spouseFIO As String = "") _
        Implements IExternalPacketRequest.SaveAsPDF
        _backgroundWorker = New ComponentModel.BackgroundWorker()
        ' A separate reference for the wait loop below, because another print, save or edit call
        ' made while DoEvents pumps messages can replace the shared field.
        Dim saveWorker As BackgroundWorker = _backgroundWorker
        _backgroundWorker.WorkerSupportsCancellation = True

        AddHandler _backgroundWorker.DoWork, AddressOf _backgroundWorker_PrintSavePDFDoWork

        Dim fileArgs As New PacketDocumentRequest With {
            .DocNames = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of String))(printedNamesArray),
            .PathToSave = pathToSave,
            .OpenAfterSave = openAfterSave,
            .SaveAsOne = saveAsOneFile,
            .SpouseFIO = spouseFIO,
            .AddManagerPassport = False,
            .AddCourtDoc = False
        }

#Region "Приведение типов"
        If saveAsOneFile Then
            fileArgs.Content = printedContentArray
        Else
            fileArgs.ContentList = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of String))(printedContentArray)
        End If
#End Region

        ' A freshly created worker is not busy, so work starts here each time; the save statistic
        ' is sent as soon as the work is queued, not after it succeeds.
        If Not _backgroundWorker.IsBusy Then
            Progress.Start(Me, "Печать запросов",
                           If(saveAsOneFile, "Сохраняем отдельными файлами", "Сохраняем отдельными файлами"), True, False)
            _backgroundWorker.RunWorkerAsync(fileArgs)
            TransitStatisticToDatamart()
        End If

        ' Pumping messages keeps the window responsive and lets any Invoke from the worker reach
        ' the UI thread while this method waits.
        While saveWorker.IsBusy
            System.Windows.Forms.Application.DoEvents()
        End While
    End Sub

    ''' <summary>
    ''' Reports the save to the statistics section that matches the party group; a group outside
    ''' these three cases reports nothing.
    ''' </summary>
    Private Sub TransitStatisticToDatamart()
        Dim curViewModel = CType(AMABaseController.Instance, MainController)
        Select Case _requestGroup
            Case PartyKind.Debtor
                curViewModel.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.PacketRequest, Nothing)
            Case PartyKind.Spouse
                curViewModel.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.SpousePacketRequest, Nothing)
            Case PartyKind.Subsidiary
                curViewModel.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.SubsidiaryPacketRequest, Nothing)
        End Select
    End Sub

    ''' <summary>
    ''' Worker body for SaveAsPDF; an argument of any other type does nothing.
    ''' </summary>
    Private Sub _backgroundWorker_PrintSavePDFDoWork(ByVal sender As Object, ByVal e As _
                                                                    ComponentModel.DoWorkEventArgs)
        Dim fileArgs = TryCast(e.Argument, PacketDocumentRequest)
        If fileArgs IsNot Nothing Then
            _formLogic.GenerateRequests(fileArgs)
        End If
    End Sub

    ''' <summary>
    ''' ValidatePath and AskAndCreateDirectory both go to the generator: one checks that the folder
    ''' exists, the other asks the user whether a missing folder should be created.
    ''' </summary>
    Public Function ValidatePath(folderPath As String) As Boolean Implements IExternalPacketRequest.ValidatePath
        Return _formLogic.FolderExists(folderPath)
    End Function

    Function AskAndCreateDirectory(folderPath As String) As Boolean Implements IExternalPacketRequest.AskAndCreateDirectory
        Return _formLogic.ConfirmCreateFolder(folderPath)
    End Function

    ''' <summary>
    ''' Print path. It starts a worker that turns the page's HTML into a Word-readable file and
    ''' prints it, then waits with DoEvents as SaveAsPDF does. The worker disables the form, and the
    ''' completion handler closes the progress window, reports the statistic and enables the form
    ''' again.
    ''' </summary>
    Sub PrintRequest(openTemplate As String) Implements IExternalPacketRequest.PrintRequest
        _backgroundWorker = New ComponentModel.BackgroundWorker()
        _backgroundWorker.WorkerSupportsCancellation = True

        AddHandler _backgroundWorker.DoWork, AddressOf _backgroundWorker_DoWork
        AddHandler _backgroundWorker.RunWorkerCompleted, AddressOf _backgroundWorker_RunWorkerCompleted

        If Not _backgroundWorker.IsBusy Then
            Progress.Start(Me, "Печать запросов", "Формируем название файла", True, False)
            _backgroundWorker.RunWorkerAsync(openTemplate)
        End If

        While _backgroundWorker.IsBusy
            System.Windows.Forms.Application.DoEvents()
        End While
    End Sub

    ''' <summary>
    ''' Runs on the UI thread after the print worker, whether it succeeded or failed; failures were
    ''' already shown by the worker's own catch.
    ''' </summary>
    Private Sub _backgroundWorker_RunWorkerCompleted(sender As Object, e As ComponentModel.RunWorkerCompletedEventArgs)
        Progress.CloseP()

        Dim curViewModel = CType(AMABaseController.Instance, MainController)
        Select Case _requestGroup
            Case PartyKind.Debtor
                curViewModel.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.PacketRequestPrint, Nothing)
            Case PartyKind.Spouse
                curViewModel.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.SpousePacketRequestPrint, Nothing)
            Case PartyKind.Subsidiary
                curViewModel.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.SubsidiaryPacketRequestPrint,
                                                       Nothing)
        End Select

        Enabled = True
    End Sub

    ''' <summary>
    ''' Runs on the worker thread, so cursor and Enabled changes go through Invoke. It writes
    ''' "Пакет_запросов_для_&lt;debtor&gt;_&lt;ticks&gt;.html" to the temp folder with its images in
    ''' a matching "_files" folder, then hands the file to the print call. Any error is shown in the
    ''' progress window, and the cursor is reset in every case.
    ''' </summary>
    Private Sub _backgroundWorker_DoWork(sender As Object, e As ComponentModel.DoWorkEventArgs)
        Invoke(Sub() Cursor = Cursors.WaitCursor)
        Dim signImageSize As Size
        Try
            Invoke(Sub() Enabled = False)

            ' UTC ticks make the name different on each call, so an earlier temp file for the same
            ' debtor is not overwritten.
            Dim sFileName As String = "Пакет_запросов_для_" & PathHelper2.ReplaceInvalidFileNameChars(_strDeptorName, "_"c) & "_" & DateTime.UtcNow.Ticks.ToString
            Dim filePath As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(),
                                                            String.Format("{0}.html", sFileName))

            Progress.ShowMessage(String.Format("В файле" & vbCrLf & """{0}""", filePath))
            Progress.ShowMessage("Формируем HTML файл..")

            ' Word's HTML format keeps a document's images in a sibling folder named after the
            ' file plus "_files", and the shape tags built below point into it.
            Dim folderName As String = Path.Combine(Path.GetTempPath(), String.Format("{0}_files", sFileName))
            If Not Directory.Exists(folderName) Then
                Directory.CreateDirectory(folderName)
            End If

            Dim content As String = e.Argument.ToString()

            Progress.ShowMessage("Подготавливаем изображения для шаблона..")
            ' Images are saved before the tags are rewritten, because the rewrite uses the
            ' signature size measured while saving.
            SaveTemplateImages(content, folderName, signImageSize)
            content = ReplaceTemplateTagsToWordAttachTags(content, sFileName, folderName, signImageSize)

            ' Declares the v: and o: prefixes used by the VML shape tags, on every "<html"
            ' occurrence.
            content = System.Text.RegularExpressions.Regex.Replace(content, "<html",
                                                                   "<html xmlns:v=""urn:schemas-microsoft-com:vml"" xmlns:o=""urn:schemas-microsoft-com:office:office""")

            ' Adds Word's file-list and edit-data links and the VML behaviour rule only when the
            ' template has no file list yet and has a <style> tag to anchor them to; Regex.Replace
            ' inserts them before every <style> occurrence.
            If Not content.Contains("filelist.xml") Then
                If content.Contains("<style>") Then
                    Dim linkListStr As String = String.Format("<link rel=""File-List"" href=""{0}_files\filelist.xml"">", sFileName)
                    linkListStr += String.Format("<link rel=""Edit-Time-Data"" href=""{0}_files\editdata.mso"">", sFileName)
                    linkListStr += "<!--[if !mso]><style>v\:* {behavior:url(#default#VML);}</style><![endif]-->"
                    content = System.Text.RegularExpressions.Regex.Replace(content, "<style>", String.Concat(linkListStr, "<style>"))
                End If
            End If

            ' Encoding.UTF8 writes a byte-order mark at the start of the file.
            Using writer As New StreamWriter(filePath, False, Encoding.UTF8)
                writer.Write(content)
            End Using
            Progress.ShowMessage("..Сформировали HTML файл.")

            ComBO.PrintHtmlWordDocument(filePath, Me, True, Nothing)

        Catch ex As Exception
            Progress.ShowError(Me, ex.Message, ex)
        Finally
            Invoke(Sub() Cursor = Cursors.Default)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the procedure's outgoing-mail folder combined with fileName. It creates the mail
    ''' folder when missing, but not the combined path.
    ''' </summary>
    Private Function GetSaveDirectory(fileName As String) As String
        Dim saveDirectory As String = App.Interop.CorrespondenceFolders.GetMailTypeFolder(BO.ManagerProcedureBO.GetByManProcId(_man_proc_id).ManagerProcedure(0).manproc_id, DBCommon.MailTypeEnum.MailOut)
        If Not Directory.Exists(saveDirectory) Then
            Directory.CreateDirectory(saveDirectory)
        End If
        saveDirectory = Path.Combine(saveDirectory, fileName)
        Return saveDirectory
    End Function

    ''' <summary>
    ''' Copies the file to a hidden sibling with "orig." before the last extension, so
    ''' "C:\Mail\Req.doc" becomes "C:\Mail\Req.orig.doc". File.Copy does not overwrite here, so an
    ''' existing backup with that name makes it throw.
    ''' </summary>
    Private Sub BackupFile(filePath As String)
        Dim parts As String() = filePath.Split("."c)
        parts(parts.Count() - 1) = "orig." & parts(parts.Count() - 1)
        Dim backupPath As String = String.Join(".", parts)
        File.Copy(filePath, backupPath)
        File.SetAttributes(backupPath, File.GetAttributes(backupPath) Or FileAttributes.Hidden)
    End Sub

    ''' <summary>
    ''' Finds the first "&lt;fileName&gt;_&lt;n&gt;", counting n from 1, that is neither a folder in
    ''' the outgoing-mail folder nor a .doc file in the temp folder, and returns only that name.
    ''' Example: if "X_1" already exists as a folder, "X_2" is returned.
    ''' </summary>
    Private Function GetSaveFolder(fileName As String) As String
        Dim index As Integer = 1
        Dim uniqueName As String = fileName & "_" & index.ToString()
        Dim mailFolder As String = App.Interop.CorrespondenceFolders.GetMailTypeFolder(BO.ManagerProcedureBO.GetByManProcId(_man_proc_id).ManagerProcedure(0).manproc_id, DBCommon.MailTypeEnum.MailOut)
        If Not Directory.Exists(mailFolder) Then
            Directory.CreateDirectory(mailFolder)
        End If
        Dim folderPath As String = Path.Combine(mailFolder, uniqueName)
        Dim tempDocPath As String = Path.Combine(Path.GetTempPath(), String.Format("{0}.doc", uniqueName))
        While Directory.Exists(folderPath) OrElse File.Exists(tempDocPath)
            index += 1
            uniqueName = fileName & "_" & index.ToString()
            folderPath = Path.Combine(mailFolder, uniqueName)
            tempDocPath = Path.Combine(Path.GetTempPath(), String.Format("{0}.doc", uniqueName))
        End While
        Return uniqueName
    End Function

    ''' <summary>
    ''' Rewrites the page HTML for Word. Line breaks become spaces; then, for the signature entry
    ''' only, each signature container div and each &lt;img data-src='manager_sign.png' ... /&gt; is
    ''' replaced with a VML shape pointing into "&lt;fileName&gt;_files". Other listed images pass
    ''' through unchanged. Errors are logged, and the content rewritten so far is returned.
    ''' </summary>
    Private Function ReplaceTemplateTagsToWordAttachTags(htmlContent As String, fileName As String,
                                                         folderName As String, signImageSize As Size) As String
        Dim resultContent As String = RemoveNewLineCombinations(htmlContent)

        Try
            Dim iCount As Integer = 0
            For Each imageName As String In _staticImagesList
                If imageName = "manager_sign.png" Then
                    Const divExpr1 As String = "<div class=""manager-sign-img-container"""
                    Const divExpr2 As String = "</div>"
                    ' Non-greedy, so each match ends at the first </div> after the container's
                    ' opening tag.
                    Dim divRegex = New Regex("(" & divExpr1 & ")(.*?)(" & divExpr2 & ")", CType(1 & 2, RegexOptions))
                    If divRegex.IsMatch(resultContent) Then
                        ' Each matched text is replaced everywhere by String.Replace, so identical
                        ' containers are all handled by the first such match.
                        For Each divMatch As Match In divRegex.Matches(resultContent)
                            Const divLeftPosExpr As String = "(?<=(<div\sclass=)(.*?)(left:\s))(.*?)(?=;)"
                            Dim divLeftRegex = New Regex(divLeftPosExpr, CType(1 & 2, RegexOptions))
                            resultContent = resultContent.Replace(divMatch.Value,
                                                              GeneratorUtil.CreateShapeTagById(imageName,
                                                                                               signImageSize.Width,
                                                                                               signImageSize.Height,
                                                                                               iCount,
                                                                                               String.Concat(fileName,
                                                                                                             "_files")))
                        Next
                    End If


                    Dim imgExpr As String = "<img data-src='" & imageName & "'(.*?) />"
                    Dim imgRegex As New Regex(imgExpr)
                    Dim imgMatch As Match = imgRegex.Match(htmlContent)

                    If imgMatch.Success Then
                        Dim newElement As String =
                                "<br/>" & GeneratorUtil.CreateShapeTagById(imageName, signImageSize.Width, signImageSize.Height, iCount, String.Concat(fileName, "_files"))

                        resultContent =
                            Regex.Replace(
                                resultContent,
                                imgExpr,
                                newElement
                                )
                    End If
                End If
            Next
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при замене html-тэгов на word-тэги: {0}", ex)
        End Try




        Return resultContent
    End Function

    Private Function GetMarginString(marginLeft As String) As String
        Return "0pt"
    End Function

    ''' <summary>
    ''' Turns each CRLF pair into a space and trims both ends; a lone LF or CR is left in place.
    ''' </summary>
    Private Function RemoveNewLineCombinations(ByVal content As String) As String
        Return content.Replace(vbCrLf, " ").Trim()
    End Function

    ''' <summary>
    ''' Saves each listed image that the content references into folderName as PNG. Barcodes come
    ''' from the embedded icon list and the signature from the manager record's bytes; a manager
    ''' without a signature gets no file. signImageSize is recomputed for each saved image, so
    ''' afterwards it holds the size of the last one saved, which is the signature when present
    ''' because it is last in the list. Errors are logged and swallowed, so generation goes on
    ''' without the images.
    ''' </summary>
    Private Sub SaveTemplateImages(ByVal content As String, ByVal folderName As String,
                                   Optional ByRef signImageSize As Size = Nothing)
        Try
            Dim sourceImage As Image = Nothing
            Dim signStream As MemoryStream = Nothing
            For Each imageName As String In _staticImagesList
                ' Templates mark a placeholder with a data-src attribute that holds one of the
                ' list's names; ReplaceTemplateTagsToWordAttachTags matches the same pattern.
                Dim imgExpr As String = "<img data-src='" & imageName & "'(.*?) />"
                Dim imgRegex As New Regex(imgExpr)

                If imgRegex.Match(content).Success Then
                    sourceImage = Nothing
                    Select Case imageName
                        Case "egrul_barcode_1.png"
                            sourceImage = IconList.GetImage("egrul_barcode_1.png")
                        Case "egrul_barcode_2.png"
                            sourceImage = IconList.GetImage("egrul_barcode_2.png")
                        Case "egrul_barcode_2-2.png"
                            sourceImage = IconList.GetImage("egrul_barcode_2-2.png")
                        Case "egrul_barcode_3.png"
                            sourceImage = IconList.GetImage("egrul_barcode_3.png")
                        Case "egrul_barcode_4.png"
                            sourceImage = IconList.GetImage("egrul_barcode_4.png")
                        Case "egrul_barcode_5.png"
                            sourceImage = IconList.GetImage("egrul_barcode_5.png")
                        Case "egrul_barcode_6.png"
                            sourceImage = IconList.GetImage("egrul_barcode_6.png")
                        Case "egrul_barcode_7.png"
                            sourceImage = IconList.GetImage("egrul_barcode_7.png")
                        Case "manager_sign.png"
                            Dim manager As ManagerDS.ManagerRow = OBVEVO.Data.BO.ManagerBO.GetById(_manager_id).Manager(0)
                            If Not manager.Issign_imageNull Then
                                ' GDI+ needs the source stream to stay open for the lifetime of an
                                ' Image created with FromStream, so both are disposed after the
                                ' image is saved.
                                signStream = New MemoryStream(manager.sign_image)
                                sourceImage = Image.FromStream(signStream)
                            End If
                    End Select

                    If Not IsNothing(sourceImage) Then
                        Dim fileName As String = Path.Combine(folderName, imageName)
                        If Not IsNothing(signImageSize) Then
                            signImageSize = GeneratorUtil.ProportionalScaleImage(sourceImage, cropWidth, cropHeight, 0)
                        End If
                        sourceImage.Save(fileName, System.Drawing.Imaging.ImageFormat.Png)
                    End If
                    ' Only the signature has a stream, so only that image is disposed here, once
                    ' it has been saved.
                    If signStream IsNot Nothing Then
                        sourceImage?.Dispose()
                        signStream.Dispose()
                        sourceImage = Nothing
                        signStream = Nothing
                    End If
                End If
            Next
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при сохранении изображений во временную папку: {0}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds Word VML markup for one image file in pathToSave. The signature gets a full shape
    ''' type and a fixed 86.25pt×36pt absolutely positioned shape with a 115×48 image fallback; at
    ''' 0.75pt per 96-DPI pixel, 115 and 48 pixels are 86.25pt and 36pt. Any other image gets an
    ''' inline shape of width×height pixels. The "[if gte vml 1]" block is for renderers that read
    ''' VML, and the "[if !vml]" block is for the rest.
    ''' </summary>
    Private Function CreateShapeTag(ByVal historyItemId As String, ByVal width As Integer, ByVal height As Integer, ByVal index As Integer, ByVal pathToSave As String, Optional ByVal leftMargin As String = "0pt") As String
        Dim strIndex As String = String.Format("{0:0000}", index.ToString)
        Dim strShapeTagBuilder As New StringBuilder
        If (String.Equals(historyItemId, "manager_sign.png")) Then

            strShapeTagBuilder.Append("<!--[if gte vml 1]>")

            strShapeTagBuilder.Append(
                    "<v:shapetype id=""_x0000_t75"" coordsize=""21600, 21600"" o:spt=""75"" o:preferrelative=""t"" path=""m@4@5L@4@11@9@11@9@5xe"" filled=""f"" stroked=""f"">")
            strShapeTagBuilder.Append("<v:stroke joinstyle=""miter""/>")
            strShapeTagBuilder.Append("<v:formulas>")
            strShapeTagBuilder.Append("<v:f eqn=""If lineDrawn pixelLineWidth 0""/>")
            strShapeTagBuilder.Append("<v:f eqn = ""sum @0 1 0""/>")
            strShapeTagBuilder.Append("<v:f eqn=""sum 0 0 @1""/>")
            strShapeTagBuilder.Append("<v:f eqn = ""prod @2 1 2""/>")
            strShapeTagBuilder.Append("<v:f eqn=""prod @3 21600 pixelWidth""/>")
            strShapeTagBuilder.Append("<v:f eqn = ""prod @3 21600 pixelHeight""/>")
            strShapeTagBuilder.Append("<v:f eqn=""sum @0 0 1""/>")
            strShapeTagBuilder.Append("<v:f eqn = ""prod @6 1 2""/>")
            strShapeTagBuilder.Append("<v:f eqn=""prod @7 21600 pixelWidth""/>")
            strShapeTagBuilder.Append("<v:f eqn = ""sum @8 21600 0""/>")
            strShapeTagBuilder.Append("<v:f eqn=""prod @7 21600 pixelHeight""/>")
            strShapeTagBuilder.Append("<v:f eqn = ""sum @10 21600 0""/>")
            strShapeTagBuilder.Append("</v:formulas>")
            strShapeTagBuilder.Append("<v:path o:extrusionok=""f"" gradientshapeok=""t"" o:connecttype=""rect""/>")

            strShapeTagBuilder.Append("<o:lock v:ext=""edit"" aspectratio=""t""/>")
            strShapeTagBuilder.Append("</v:shapetype>")

            ' The shape id ends with the index, and the fallback image refers back to it through
            ' v:shapes, which links the two blocks.
            strShapeTagBuilder.Append("<v:shape id=""_x0000_i" & strIndex &
                                      """ o:spid=""_x0000_s1026"" type=""#_x0000_t75"" style='position:absolute;left:0;text-align:left;")
            strShapeTagBuilder.Append(
                    "margin-left:" & leftMargin &
                    ";margin-top:3.35pt;width:86.25pt;height:36pt;z-index:251659264;visibility:visible; mso-position-horizontal-relative:text;mso-position-vertical-relative:text; mso-width-relative:page;mso-height-relative:page'>")

            strShapeTagBuilder.Append("<v:imagedata src=""" & pathToSave & "\" & historyItemId & """ o:title=""img""/>")
            strShapeTagBuilder.Append("</v:shape>")
            strShapeTagBuilder.Append("<![endif]-->")

            strShapeTagBuilder.Append("<![if !vml]>")
            strShapeTagBuilder.Append(
                    "<span style='mso-ignore:vglayout; position:absolute;z-index:251659264;left:0px;margin-left:154px;margin-top: 5px;width:115px;height:48px'><img width=115 height=48 src=""" & pathToSave _
                    & "\" & historyItemId & """ v:shapes=""_x0000_i" & strIndex & """></span>")
            strShapeTagBuilder.Append("<![endif]>")
        Else
            strShapeTagBuilder.Append("<!--[if gte vml 1]>")
            strShapeTagBuilder.Append("<v:shape id=""_x0000_i" & strIndex & """")
            strShapeTagBuilder.Append(
                    "type=""#_x0000_t75""")
            strShapeTagBuilder.Append(
                        "style='width:" & width.ToString & "px; height:" & height.ToString & "px; color: ffffff;'")
            strShapeTagBuilder.Append("o:allowoverlap=""f"">")
            strShapeTagBuilder.Append("<v:imagedata src=""" & pathToSave & "\" & historyItemId & """ o:title=""img" & strIndex & """ />")
            strShapeTagBuilder.Append("</v:shape>")
            strShapeTagBuilder.Append("<![endif]-->")
            strShapeTagBuilder.Append("<![if !vml]>")
            strShapeTagBuilder.Append(
                    "<img src=""" & pathToSave & "\" & historyItemId & """ v:shapes=""_x0000_i" & strIndex & """>")
            strShapeTagBuilder.Append("<![endif]>")
        End If

        Return strShapeTagBuilder.ToString
    End Function

    ''' <summary>
    ''' Deserialises the page's recipients and report type, and creates outgoing-mail records for
    ''' them under this form's party group.
    ''' </summary>
    Public Sub AddToMailOut(packetRequestMailOutModel As String) Implements IExternalPacketRequest.AddToMailOut
        Dim mailoutModel As PacketRequestMailOutModel = Newtonsoft.Json.JsonConvert.DeserializeObject(Of PacketRequestMailOutModel)(packetRequestMailOutModel)
        _formMailOut.CreateMailOuts(mailoutModel.Recipients, True, False, String.Empty, _requestGroup,
                            mailoutModel.MeasureReportType, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Opens a modal contact picker filtered by the requested kind ("ifns", "court", "gibdd", or
    ''' anything else for all counterparties). It returns the first selected contact as JSON, or
    ''' "{}" when the picker is not confirmed. Any failure becomes an exception with a fixed
    ''' message.
    ''' </summary>
    Function GetDataFromLookup(lookupType As String) As String Implements IExternalPacketRequest.GetDataFromLookup

        Try
            Dim lookupOptions As LookupSettings
            Select Case lookupType
                Case "ifns"
                    lookupOptions = New LookupSettings("Выбор ИФНС",
                                                        New LookupFilter() {LFilters.ContactsTax, LFilters.Contacts}, TypeLookup.Lookup)
                Case "court"
                    lookupOptions = New LookupSettings("Выбор суда",
                                                        New LookupFilter() {LFilters.ContactsJudg, LFilters.Contacts}, TypeLookup.Lookup)
                Case "gibdd"
                    lookupOptions = New LookupSettings("Выбор ГИБДД",
                                                        New LookupFilter() {LFilters.ContactsCommissioner, LFilters.Contacts}, TypeLookup.Lookup)
                Case Else
                    lookupOptions = New LookupSettings("Выбор контрагента", New LookupFilter() {LSuiteFilters.ContactsAndChildren}, TypeLookup.Lookup)
            End Select

            Dim formLookup = New StandartLookup.FormLookup(lookupOptions)
            If formLookup.ShowDialog() = DialogResult.OK Then
                Dim contacts =
                        formLookup.MyState.SelectRows(True).Cast(Of ContactDS.ContactRow)()
                Return GetParamsOfContact(contacts)

            End If

            Return "{}"
        Catch ex As Exception
            Throw New Exception("Ошибка при выборе организации")
        End Try

    End Function

    ''' <summary>
    ''' Shows the court-session entry dialog for this procedure. On OK with a date, it stores that
    ''' date as the next session date and returns the page's JSON object with "датаЗаседания" (short
    ''' date) and "времяЗаседания" set. Cancelling, or confirming without a date, returns an empty
    ''' string and stores nothing.
    ''' </summary>
    Function GetDateCourtDateTime(additionalJson As String) As String Implements IExternalPacketRequest.GetDateCourtDateTime

        Dim manProcId = _man_proc_id

        ' Untyped deserialisation of a JSON object yields a JObject, whose string indexer is
        ' reached below through late binding.
        Dim additionalData = Newtonsoft.Json.JsonConvert.DeserializeObject(additionalJson)

        Dim manProcDS = BO.ManagerProcedureBO.GetByManProcId(manProcId)


        Dim entryForm As New GARTARO.Data.CS.CustomMessageBox.Forms.FormEntryData(manProcDS.ManagerProcedure(0).procedure_start,
                                                                          manProcDS.ManagerProcedure(0).manproc_id)

        entryForm.ShowDialog()

        Dim returnObj As String

        If entryForm.DialogResult = DialogResult.OK AndAlso Not entryForm.DateTimeCourt = Nothing Then
            manProcDS.ManagerProcedure(0).next_session_date = entryForm.DateTimeCourt
            BO.ManagerProcedureBO.Update(manProcDS, Nothing)
            Dim timeStr = String.Empty
            Dim courtDate As DateTime
            ' The date is parsed back from its string form; if parsing fails, the time stays empty
            ' and the default date is written.
            If DateTime.TryParse(entryForm.DateTimeCourt.ToString(), courtDate) Then
                timeStr = Util.GetTime(courtDate)
            End If
            additionalData("датаЗаседания") = courtDate.ToShortDateString()
            additionalData("времяЗаседания") = timeStr
            returnObj = Newtonsoft.Json.JsonConvert.SerializeObject(additionalData)
        Else
            returnObj = String.Empty
        End If


        Return returnObj
    End Function

    ''' <summary>
    ''' Shadows hides any inherited member with this name. Only the first selected row is used.
    ''' </summary>
    Private Shadows Function GetParamsOfContact(rowContact As IEnumerable(Of ContactDS.ContactRow)) As String

        Dim contactRow As ContactDS.ContactRow = rowContact(0)

        Dim contact = GetLookupContact(contactRow)

        Return AMAJSON.Serialize(contact)
    End Function

    ''' <summary>
    ''' Builds the address shape the page expects; each Value field is left empty and only Text is
    ''' filled. fullAddress puts ", " before a part only once the text is non-empty, so index "",
    ''' region "R", city "C" and address "A" give "R, C, A".
    ''' </summary>
    Private Function GetLookupContact(contactRow As ContactDS.ContactRow) As Object

        Dim indexContact As String = getValueFromContact(contactRow, "post_index")

        Dim regionContact As String = getValueFromContact(contactRow, "region1")

        Dim cityContact As String = getValueFromContact(contactRow, "city")

        Dim addressContact As String = getValueFromContact(contactRow, "a_address")

        Dim strBuilder As New StringBuilder()
        strBuilder.Append(indexContact)
        strBuilder.Append(IIf(String.IsNullOrEmpty(strBuilder.ToString), regionContact, ", " & regionContact))
        strBuilder.Append(IIf(String.IsNullOrEmpty(strBuilder.ToString), cityContact, ", " & cityContact))
        strBuilder.Append(IIf(String.IsNullOrEmpty(strBuilder.ToString), addressContact, ", " & addressContact))

        Dim contact = New With {Key .Name = contactRow.ContactFullName,
                                Key .addressParts = New With {
                                        Key .postIndex = indexContact,
                                        Key .region = New With {Key .Value = "", Key .Text = regionContact},
                                        Key .subRegion = New With {Key .Value = "", Key .Text = ""},
                                        Key .city = New With {Key .Value = "", Key .Text = cityContact},
                                        Key .address = New With {Key .Value = "", Key .Text = addressContact},
                                        Key .dom = String.Empty,
                                        Key .korpus = String.Empty,
                                        Key .kvartira = String.Empty,
                                        Key .fullAddress = strBuilder.ToString
                                    }
                               }
        Return contact
    End Function

    ''' <summary>
    ''' DBNull becomes an empty string; any other value comes back through IIf's Object result and
    ''' is converted to String on return.
    ''' </summary>
    Private Shared Function getValueFromContact(contactRow As ContactDS.ContactRow, fieldName As String) As String
        Return IIf(IsDBNull(contactRow(fieldName)), String.Empty, contactRow(fieldName))
    End Function

    ''' <summary>
    ''' Builds one envelope per dictionary in the page's JSON list (keys "name", "address" and
    ''' "index") and then opens the print preview; an empty list shows nothing. count is cast to
    ''' AddressKind and passed to the sender-address fill.
    ''' </summary>
    Public Sub PrintEnvelopes(параметрыКонвертов As String, Optional count As Integer = -1) Implements IExternalPacketRequest.PrintEnvelopes
        Try
            Dim tipograph = CType(count, AddressKind)
            Me.Cursor = Cursors.WaitCursor
            Dim sMessage = IIf(Settings.Instance.EnvelopeFrom = Settings.EnvelopeFromEnum.ParentDebtor OrElse
                               Settings.Instance.EnvelopeFrom = Settings.EnvelopeFromEnum.DebtorShortSro,
                               AMAState.DebtorShortName, AMAState.DebtorName).ToString

            Dim deptor = DeptorBO.GetById(_deptor_id).Deptor(0)

            Dim envelopesParams = AMAJSON.Deserialize(Of List(Of Dictionary(Of String, String)))(параметрыКонвертов)
            If (envelopesParams.Count > 0) Then
                ' VB array bounds are upper indexes, so Count - 1 gives exactly Count slots,
                ' filled in order through i.
                Dim lDatas = New GALRIRIX.PrintEnvelope.Data(envelopesParams.Count - 1) {}
                Dim i = 0
                ' Set when an address could not be resolved, or when the new address-form setting
                ' is on and an address needed no lookup; it is checked once, after the loop.
                Dim incorrectAddrs As Boolean = False
                For Each envelopeParam In envelopesParams
                    Dim lData = New GALRIRIX.PrintEnvelope.Data()

                    ' A missing "name" key leaves the recipient blank. A present name is stored as
                    ' given first, so it stays that way when the analyser returns Nothing and
                    ' declension is skipped.
                    If envelopeParam.ContainsKey("name") Then
                        Dim recipientName As String = envelopeParam("name")
                        lData.ToName = recipientName

                        Dim morpher = New Склонятель() _
                            .Проанализировать(recipientName, New Признак() {})
                        If morpher IsNot Nothing Then
                            Dim isFIO As Boolean = morpher.ЯвляетсяФИО
                            Dim isOneGender As Boolean = morpher.РодЧисло <> 0

                            ' For the debtor itself, names starting with one of the three
                            ' legal-form prefixes go through general text declension into the
                            ' dative; any other debtor name is built in the dative from the
                            ' debtor's stored declension data.
                            If (AMAState.DebtorName = recipientName) Then
                                If (recipientName.StartsWith("ИП ") OrElse
                                    recipientName.StartsWith("ООО ") OrElse
                                    recipientName.StartsWith("ПАО ")) Then
                                    lData.ToName = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(recipientName, Padezh.Dative)
                                Else
                                    Dim затрудняюсьНазватьПеременную = BO.DebtorDeclension.GetNameDeclension(deptor)
                                    Dim первыйВниз =
                                            GARTARO.NameDeclension.Core.DeclensionUtils.GetFullName(затрудняюсьНазватьПеременную,
                                                                                            Padezh.Dative)
                                    lData.ToName = первыйВниз
                                End If
                            Else
                                ' For other recipients, the first exclusion entry whose nominative
                                ' form the name starts with has that form replaced by its dative.
                                ' Only when no entry matches is general dative declension used.
                                Dim isExclude As Boolean = False
                                For Each ko In ExclusionWordsName.ExclusionKONames()
                                    If (recipientName.Equals(ko.Nominative)) OrElse recipientName.StartsWith(ko.Nominative) Then
                                        lData.ToName = recipientName.Replace(ko.Nominative, ko.Dative)
                                        isExclude = True
                                        Exit For
                                    End If
                                Next
                                If (Not isExclude) Then
                                    lData.ToName = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(recipientName, Padezh.Dative)
                                End If
                            End If
                        End If
                    Else
                        lData.ToName = String.Empty
                    End If

                    If envelopeParam.ContainsKey("address") AndAlso Not String.IsNullOrEmpty(envelopeParam("address")) Then
                        lData.ToAddr = envelopeParam("address")

                        ' An address that needs a lookup is resolved by the address service and
                        ' replaced by GetInverseAddressForEnvelope's form; an unresolved one keeps
                        ' its raw text.
                        If Interop.Mimelio.MimelioClient.MimelioAddressRequest.CheckNeedRequest(envelopeParam("address"),
                                                                                                Settings.Instance.ANewPostAddressForm) Then
                            Dim mimelioRequest = New Interop.Mimelio.MimelioClient.MimelioAddressRequest(Settings.Instance.ALinkAnalytics, LicenseManager2.CurrentLicense.license_id, Nothing)
                            Dim aModel = mimelioRequest.RequestAddressModel(envelopeParam("address"))
                            If Not String.IsNullOrEmpty(aModel.FullAddress) Then
                                lData.ToAddr = mimelioRequest.GetInverseAddressForEnvelope(aModel)
                            Else
                                incorrectAddrs = True
                            End If
                        Else
                            If Settings.Instance.ANewPostAddressForm Then
                                incorrectAddrs = True
                            End If
                        End If

                        ' Removes six digits together with the character after them and an
                        ' optional space, so an index inside the address line is dropped; the
                        ' index reaches ToIndex separately. "123456, Moscow" becomes "Moscow".
                        Dim r = New Regex("([0-9]{6}(.|,)\s?)")
                        lData.ToAddr = r.Replace(If(lData.ToAddr, String.Empty), String.Empty)
                    Else
                        lData.ToAddr = String.Empty
                    End If
                    lData.ToIndex = If(envelopeParam.ContainsKey("index"),
                                       envelopeParam("index"),
                                       String.Empty)

                    ' The sender side is filled from the manager, procedure and debtor, shaped by
                    ' tipograph.
                    EnvelopeBuilder.FillFromAddress(lData, _manager_id, _procedure_id, tipograph, deptor)

                    lDatas(i) = lData
                    i += 1
                Next

                ' A single warning for the whole batch, shown before the preview.
                If incorrectAddrs Then
                    EnvelopeBuilder.ShowAddressWarning(Nothing)
                End If

                GALRIRIX.PrintEnvelopeAPI.PrintEnvelope.ShowPrintPreview(Me, lDatas)
            End If
            Me.Cursor = Cursors.Default

        Catch ex As Exception

            ' The cursor is restored before the fixed-message exception, which wraps the original one.
            Me.Cursor = Cursors.Default
            Throw New Exception("Ошибка при печати конвертов", ex)
        End Try
    End Sub



    Function Ajax(request As String) As String Implements IExternalPacketRequest.Ajax
        Return AjaxRequest(request)
    End Function

    ''' <summary>
    ''' Opens the link with the shell only when, after trimming, it parses as an absolute http or
    ''' https URI; anything else, such as a file path, is ignored.
    ''' </summary>
    Sub OpenTemplateInfoPage(url As String) Implements IExternalPacketRequest.OpenTemplateInfoPage
        If Not String.IsNullOrEmpty(url) Then
            Dim infoUri As Uri = Nothing
            If Uri.TryCreate(url.Trim(), UriKind.Absolute, infoUri) AndAlso
               (infoUri.Scheme = Uri.UriSchemeHttp OrElse infoUri.Scheme = Uri.UriSchemeHttps) Then
                Process.Start(infoUri.AbsoluteUri)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the page's manager form to the manager record. Each scalar field is overwritten only
    ''' when the incoming value is non-empty, each address only when its part is present, and the
    ''' SRO fields only when SRO info is present. Returns a serialised ResultHolder(True) on
    ''' success, otherwise a ResultOrError with False and the exception message.
    ''' </summary>
    Function UpdateManagerParametrs(objManagerFormInput As String) As String _
        Implements IExternalPacketRequest.UpdateManagerParametrs
        Dim errorMessage As String = String.Empty
        Dim managerInfo As ManagerFullInfo = New ManagerFullInfo()

        Try

            managerInfo = Newtonsoft.Json.JsonConvert.DeserializeObject(Of ManagerFullInfo)(objManagerFormInput)

            Dim managerDS = OBVEVO.Data.BO.ManagerBO.GetById(_manager_id)
            Dim manager = managerDS.Manager(0)

            If Not String.IsNullOrEmpty(managerInfo.PassportGivenBy) Then manager.passport_given = managerInfo.PassportGivenBy
            If Not String.IsNullOrEmpty(managerInfo.PassportNumber) Then manager.passport_number = managerInfo.PassportNumber
            If Not String.IsNullOrEmpty(managerInfo.PassportSerial) Then manager.passport_series = managerInfo.PassportSerial
            If Not String.IsNullOrEmpty(managerInfo.INN) Then manager.inn = managerInfo.INN
            If Not String.IsNullOrEmpty(managerInfo.SNILS) Then manager.snils = managerInfo.SNILS
            If Not String.IsNullOrEmpty(managerInfo.Phone) Then manager.phone = managerInfo.Phone
            If Not String.IsNullOrEmpty(managerInfo.Email) Then manager.email = managerInfo.Email

            If managerInfo.HomeAddressPart IsNot Nothing Then
                Dim homeAddress = managerInfo.HomeAddressPart
                ' The structured address is stored in h_address_json, while the flat columns
                ' receive the same parts.
                Dim addressModelH As New AddressModel()
                addressModelH.субъект.text = homeAddress.Region
                addressModelH.город.text = homeAddress.City
                addressModelH.индекс = homeAddress.PostIndex
                addressModelH.улица.text = homeAddress.Street
                addressModelH.дом = homeAddress.House
                addressModelH.корпус = homeAddress.Building
                addressModelH.квартира = homeAddress.Housing

                manager.h_region = homeAddress.Region
                manager.h_city = homeAddress.City
                manager.h_index = homeAddress.PostIndex

                ' Street, house, building and housing are joined with ", ", skipping blank ones:
                ' "Main", "5", "" and "12" give "Main, 5, 12". When all four are blank, h_address
                ' keeps its old value.
                If {homeAddress.Street, homeAddress.House, homeAddress.Building, homeAddress.Housing}.Any(Function(s As String) Not String.IsNullOrWhiteSpace(s)) Then manager.h_address =
                    String.Join(", ", {homeAddress.Street, homeAddress.House, homeAddress.Building, homeAddress.Housing}.Where(
                        Function(s As String) Not String.IsNullOrWhiteSpace(s)))

                ' The page's full address string replaces the model's value only when it is
                ' supplied.
                If Not String.IsNullOrEmpty(homeAddress.AddressString) Then addressModelH.полныйАдрес = homeAddress.AddressString

                manager.h_address_json = Newtonsoft.Json.JsonConvert.SerializeObject(addressModelH)
            End If

            If managerInfo.PostAddressPart IsNot Nothing Then
                Dim postAddress = managerInfo.PostAddressPart

                Dim addressModelP As New AddressModel()
                addressModelP.субъект.text = postAddress.Region
                addressModelP.город.text = postAddress.City
                addressModelP.индекс = postAddress.PostIndex
                addressModelP.улица.text = postAddress.Street
                addressModelP.дом = postAddress.House
                addressModelP.корпус = postAddress.Building
                addressModelP.квартира = postAddress.Housing
                addressModelP.полныйАдрес = postAddress.AddressString

                ' The postal address is stored as the page's full string together with its
                ' structured JSON.
                manager.c_address = postAddress.AddressString
                manager.corresp_address_json = Newtonsoft.Json.JsonConvert.SerializeObject(addressModelP)
            End If

            If managerInfo.JuridicalAddress IsNot Nothing Then
                Dim juridicalAddress As ManagerAddress = managerInfo.JuridicalAddress

                If juridicalAddress.Subject IsNot Nothing Then manager.a_region = juridicalAddress.Subject.Text
                If juridicalAddress.City IsNot Nothing Then manager.a_city = juridicalAddress.City.Text
                ' a_index is set whenever this part is present, even when it is empty, while
                ' region and city need their objects to be present.
                manager.a_index = juridicalAddress.PostIndex

                If {juridicalAddress.Street?.Text, juridicalAddress.House, juridicalAddress.Building,
                    juridicalAddress.Housing}.Any(Function(s As String) Not String.IsNullOrWhiteSpace(s)) Then manager.a_address =
                    String.Join(", ", {juridicalAddress.Street?.Text, juridicalAddress.House, juridicalAddress.Building,
                                       juridicalAddress.Housing}.Where(
                        Function(s As String) Not String.IsNullOrWhiteSpace(s)))
            End If

            If managerInfo.SRO IsNot Nothing AndAlso managerInfo.SRO.Info IsNot Nothing Then
                Dim sroInfo As SroInfo = managerInfo.SRO.Info

                manager.memberof = sroInfo.Title
                manager.shortsro = sroInfo.ShortTitle
                manager.sro_inn = sroInfo.INN
                manager.sro_ogrn = sroInfo.OGRN
                manager.member_no = sroInfo.RegNumber

                If sroInfo.Address IsNot Nothing Then
                    Dim sroAddress As New AddressModel()

                    With sroInfo.Address
                        sroAddress.индекс = .PostIndex
                        sroAddress.субъект.text = .Subject
                        sroAddress.город.text = .City
                        sroAddress.улица.text = .Street
                        ' The SRO's full address is derived from its index, subject, city and
                        ' street.
                        sroAddress.полныйАдрес = StringUtils.GetFullAddress(sroAddress.индекс, sroAddress.субъект.text,
                                                                   sroAddress.город.text, sroAddress.улица.text)
                    End With

                    manager.sro_address_json = Newtonsoft.Json.JsonConvert.SerializeObject(sroAddress)
                    manager.sro_address = sroAddress.полныйАдрес
                End If

            End If

            ' A single save at the end, so an exception anywhere above leaves the record unsaved
            ' and becomes the returned error message.
            BO.ManagerBO.Update(managerDS)

        Catch ex As Exception
            errorMessage = ex.Message
        End Try

        If String.IsNullOrEmpty(errorMessage) Then
            Return Newtonsoft.Json.JsonConvert.SerializeObject(New App.Interop.ResultHolder(Of Boolean)(True))
        Else
            Return Newtonsoft.Json.JsonConvert.SerializeObject(
                New App.Messaging.ResultOrError(Of Boolean, String)(False, errorMessage))
        End If

    End Function

    ''' <summary>
    ''' Shortens both spellings of the non-profit partnership prefix in each SRO title to "НП"; VB
    ''' Replace with start 1 and count -1 replaces every case-sensitive occurrence. Example:
    ''' "Некоммерческое партнерство «X»" becomes "НП «X»".
    ''' </summary>
    Function GetSroJson() As String Implements IExternalPacketRequest.GetSroJson
        Dim contactsTemp = ContactAPI.Instance.GetSROList()
        For Each contactTemp As IDictionary(Of String, Object) In contactsTemp
            contactTemp("stitle") = Replace(
                Replace(CStr(contactTemp("stitle")), "Некоммерческое партнерство", "НП", 1, -1),
                "Некоммерческое Партнёрство", "НП",
                1, -1)

        Next
        Return AMAJSON.Serialize(contactsTemp)
    End Function

    ''' <summary>
    ''' Declines an SRO name into the genitive only when it starts with "Ассоциация" or "Союз";
    ''' other names come back unchanged. When the name holds a straight quote (checked first) or «,
    ''' only the text before the first such quote is declined and the quoted rest is appended as it
    ''' was: for "Союз «X»", "Союз " is declined and "«X»" is kept.
    ''' </summary>
    Function GetSroNameToPadezh(textWithPadezhName As String) As String Implements IExternalPacketRequest.GetSroNameToPadezh
        Dim padezhIdent = Padezh.Genitive
        Dim resultText As String = String.Empty

        If textWithPadezhName.StartsWith("Ассоциация") OrElse textWithPadezhName.StartsWith("Союз") Then
            If textWithPadezhName.IndexOf(""""c) > -1 OrElse textWithPadezhName.IndexOf("«") > -1 OrElse _
                textWithPadezhName.IndexOf("»") > -1 Then
                If textWithPadezhName.IndexOf(""""c) > -1 Then
                    resultText = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(textWithPadezhName.Substring(0, textWithPadezhName.IndexOf(""""c)), padezhIdent)
                    resultText += textWithPadezhName.Substring(textWithPadezhName.IndexOf(""""c))
                ElseIf textWithPadezhName.IndexOf("«") > -1 Then
                    resultText = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(textWithPadezhName.Substring(0, textWithPadezhName.IndexOf("«")), padezhIdent)
                    resultText += textWithPadezhName.Substring(textWithPadezhName.IndexOf("«"))
                End If
            Else
                resultText = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(textWithPadezhName, padezhIdent)
            End If
        Else
            resultText = textWithPadezhName
        End If

        Return resultText

    End Function

    ''' <summary>
    ''' Contacts that are not physical persons, serialised for the page.
    ''' </summary>
    Function LoadContacts() As String Implements IExternalPacketRequest.LoadContacts
        Return ContactMapper.SerializeContacts(BO.ContactBO.GetNotPhysical(Nothing))
    End Function

    Function SearchContacts(query As String, Optional addInn As Boolean = False) As String _
        Implements _
            IExternalPacketRequest.SearchContacts
        Return ContactMapper.FindContactJson(query, addInn)
    End Function

    ''' <summary>
    ''' Saves the page's debtor form and, when the normalised full name changes, renames the
    ''' debtor's storage folders from the old name to the new one. The old name and its parts are
    ''' captured before FillByDebtorInfo overwrites the row, because a failed rename hands them back
    ''' through DebtorFolderRenameHandler before rethrowing. Returns {result = true, debtorInfo}
    ''' with freshly loaded data, or a ResultOrError with the message.
    ''' </summary>
    Public Function UpdateDebtorParameters(objDebtorFormInput As String) As String Implements IExternalPacketRequest.UpdateDebtorParameters

        Dim deptorDS = BO.DeptorBO.GetById(_deptor_id)
        Dim deptor = deptorDS.Deptor(0)

        'Старое имя сохраняем для переименования папок
        Dim deptorName_OLD As String = deptor.name

        Dim last_name = deptor.last_name
        Dim first_name = deptor.first_name
        Dim middle_name = deptor.middle_name

        Dim deptorName_NEW As String = String.Empty
        Dim INN As String = String.Empty
        Dim errorMessage As String = String.Empty

        Dim rename As New DebtorFolderRenameHandler(Me)

        Try
            Dim objDebtorForm As OBVEVO.Domain.Debtor.DebtorProps.DebtorPropsInfo = Newtonsoft.Json.JsonConvert.DeserializeObject(Of OBVEVO.Domain.Debtor.DebtorProps.DebtorPropsInfo)(objDebtorFormInput)

            GARTARO.Data.CS.Debtor.DebtorPropsUtils.FillByDebtorInfo(deptor, objDebtorForm)

            ' Обновляем данные
            OBVEVO.Data.BO.DeptorBO.Update(deptorDS, OBVEVO.Data.BO.DeptorBO.NeedUseNewMethod(Launcher.Host.ContractNumber))

            ' The new name is rebuilt from the trimmed name parts, while the old one is the stored
            ' name column; both pass through NormalizeFileName before the comparison, so
            ' differences it removes do not start a rename.
            deptorName_NEW = String.Format("{0} {1} {2}", deptor.last_name.Trim, deptor.first_name.Trim,
                                           deptor.middle_name.Trim).Trim()

            If Util.NormalizeFileName(deptorName_OLD) <> Util.NormalizeFileName(deptorName_NEW) Then
                Dim prev As String = Util.NormalizeFileName(deptorName_OLD)
                Dim new_ As String = Util.NormalizeFileName(deptorName_NEW)

                Try
                    ' On failure, the earlier name parts go back to the handler, and the rethrown
                    ' exception becomes the returned message in the outer catch.
                    Dim movedFile As Integer = FileStorageBO.RenameDebtorFolders(deptor.deptor_id, prev, new_, Nothing)
                Catch exc As Exception
                    rename.UpdateDebtorName(last_name, first_name, middle_name, deptorName_OLD, deptorDS)
                    Throw
                End Try
            End If
        Catch ex As Exception
            _log.ErrorFormat("Произошла ошибка при сохранении данных должника: {0}", ex.Message)
            errorMessage = ex.Message
        End Try

        If String.IsNullOrEmpty(errorMessage) Then
            Return Newtonsoft.Json.JsonConvert.SerializeObject(New With {.result = True, .debtorInfo = GetDebtorInfo()})
        Else
            Return Newtonsoft.Json.JsonConvert.SerializeObject(New App.Messaging.ResultOrError(Of Boolean, String)(False, errorMessage))
        End If
    End Function

    Function GetOutcomesFolder() As String Implements IExternalPacketRequest.GetOutcomesFolder
        Return _formLogic.GetOutputFolder()
    End Function

    ''' <summary>
    ''' Runs a form operation on its own worker so that the script call can return at once; DoWork
    ''' marshals the dialog onto the UI thread, and the completion handler calls back into the page.
    ''' </summary>
    Private Sub RaiseBackgroundBrowserForm(eventArgs As BwFormArgs)
        _browserFormBackgroundWorker = New BackgroundWorker()


        AddHandler _browserFormBackgroundWorker.DoWork, AddressOf browserFormBackgroundWorkerDoWork
        AddHandler _browserFormBackgroundWorker.RunWorkerCompleted,
                    AddressOf browserFormBackgroundWorkerCompleted


        _browserFormBackgroundWorker.RunWorkerAsync(eventArgs)
    End Sub

    ''' <summary>
    ''' Only "OpenFolderDialog" is handled; any other name returns empty data. The dialog starts in
    ''' the given folder when it exists, otherwise in the output folder. The result data is the
    ''' chosen folder, the initial path when OK comes back with an empty selection, "" when the
    ''' dialog is cancelled, or "error" when the Invoke throws.
    ''' </summary>
    Private Sub browserFormBackgroundWorkerDoWork(ByVal sender As Object,
                                                  ByVal e As DoWorkEventArgs)

        Dim bwFormArgs As BwFormArgs = CType(e.Argument, BwFormArgs)
        ' The result carries the request's callback id, form name and operation from the start, so
        ' the page can still be answered after an error in the dialog.
        Dim result = New BwFormArgs(bwFormArgs.CallbackId, bwFormArgs.FormName, bwFormArgs.FormOperation, String.Empty)
        Dim selectedFolder As String = String.Empty

        Try
            Invoke(Sub()
                       Select Case bwFormArgs.FormName
                           Case "OpenFolderDialog"

                               Dim folderDlg As New OBVEVO.Common.CS.UI.Dialogs.FolderBrowserDialogEx()
                               folderDlg.ShowEditbox = True
                               folderDlg.Title = "Выбор папки"
                               folderDlg.RootFolder = System.Environment.SpecialFolder.MyComputer
                               If IO.Directory.Exists(bwFormArgs.Data) Then
                                   folderDlg.SelectedPath = bwFormArgs.Data
                               Else
                                   folderDlg.SelectedPath = GetOutcomesFolder()
                               End If
                               folderDlg.StartPosition = FormStartPosition.CenterParent

                               If folderDlg.ShowDialog(Me) = DialogResult.OK Then
                                   If Not String.IsNullOrEmpty(folderDlg.SelectedPath) Then
                                       selectedFolder = folderDlg.SelectedPath
                                   Else
                                       selectedFolder = bwFormArgs.Data
                                   End If
                               End If
                       End Select

                       result.Data = selectedFolder
                       e.Result = result
                   End Sub)
        Catch ex As Exception
            result.Data = "error"
            e.Result = result
        End Try
    End Sub

    ''' <summary>
    ''' Calls window.externalObj.success(callbackId, data) in the page when the browser's handle
    ''' still exists, then detaches both handlers and drops the worker.
    ''' </summary>
    Private Sub browserFormBackgroundWorkerCompleted(ByVal sender As Object,
                                                     ByVal e As RunWorkerCompletedEventArgs)
        Try
            Dim result As BwFormArgs = CType(e.Result, BwFormArgs)

            If WebBrowser.IsHandleCreated Then
                BrowserExtension.InvokeScript(WebBrowser, "window.externalObj.success",
                                    New Object() {result.CallbackId, result.Data})
            End If
        Catch ex As Exception
            _log.ErrorFormat("Во время завершения фоновой операции произошла ошибка: {0}", ex)
        End Try

        RemoveHandler _browserFormBackgroundWorker.DoWork, AddressOf browserFormBackgroundWorkerDoWork
        RemoveHandler _browserFormBackgroundWorker.RunWorkerCompleted, AddressOf browserFormBackgroundWorkerCompleted
        _browserFormBackgroundWorker = Nothing
    End Sub

    ''' <summary>
    ''' Returns a new callback id immediately; the page has to match it against the id later passed
    ''' to window.externalObj.success to get the selected folder.
    ''' </summary>
    Public Function OpenFolderDialog(folderPath As String) As String Implements IExternalPacketRequest.OpenFolderDialog
        Dim callbackId As Guid = Guid.NewGuid()

        Dim bwFormArgs As New BwFormArgs(callbackId, "OpenFolderDialog", String.Empty, folderPath)

        RaiseBackgroundBrowserForm(bwFormArgs)

        Return callbackId.ToString()
    End Function

    Public Sub OpenFolder(folderPath As String) Implements IExternalPacketRequest.OpenFolder
        _formLogic.OpenPath(folderPath)
    End Sub

    ''' <summary>
    ''' Assembles the page's start-up data from the procedure row and the debtor, manager, procedure
    ''' and controlling-person lookups. The mail-out mask is used only when set and not blank, and
    ''' it is passed untrimmed; a non-empty manager e-mail on the procedure row overrides the
    ''' manager's own. Dates are formatted as day.month.year, with hours and minutes added for
    ''' NowDateTime.
    ''' </summary>
    Private Function GetPacketRequestContentModel() As Object

        Dim manProcRow = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(_man_proc_id).ManagerProcedure(0)
        Dim mask As String = String.Empty

        If Not (manProcRow.Ismask_mail_outNull) Then

            If Not String.IsNullOrEmpty(manProcRow.mask_mail_out.Trim) Then
                mask = manProcRow.mask_mail_out
            End If
        End If

        Dim dateNow = DateTime.Now

        Dim selectedRequests As DBCommon.RequestTypeEnum() = Me._requestTypes

        If selectedRequests Is Nothing Then
            selectedRequests = GetRequestsToSelect()
        End If

        Dim contentObject = New PacketRequestContentModel With
                {
                    .DebtorInfo = GetDebtorInfo(),
                    .ManagerInfo = GetManagerInfo(),
                    .ProcedureInfo = GetProcedureInfo(),
                    .DeclarationDate = IIf(IsDBNull(manProcRow("declaration_date")), String.Empty, DBCommon.StringDBValue(manProcRow, "declaration_date", DBCommon.DBTypeEnum.Date)),
                    .ReportingAccountingType = "1",
                    .IsSpouseRequest = (_requestGroup = PartyKind.Spouse),
                    .IsSubsidiaryRequest = (_requestGroup = PartyKind.Subsidiary),
                    .MailOutMask = mask,
                    .NowDate = dateNow.ToString("dd.MM.yyyy"),
                    .NowDateTime = dateNow.ToString("dd.MM.yyyy HH:mm"),
                    .ControlPersonInfo = GetControlPersonInfo(),
                    .ManagerSign = GetManagerSign(),
                    .SelectedRequests = selectedRequests,
                    .IsEmptyHeader = Addresses.HeaderDataHelper.IsSpecialDocument(_manager_id)
                }

        If Not String.IsNullOrEmpty(manProcRow.manager_email) Then
            contentObject.ManagerInfo.Email = manProcRow.manager_email
        End If

        Return contentObject

    End Function

    Private Function GetDebtorInfo() As DebtorFullInfo
        Return OBVEVO.Data.BO.DeptorBO.GetDebtorInfo(_deptor_id)
    End Function

    Private Function GetManagerInfo() As ManagerFullInfo
        Return OBVEVO.Data.BO.ManagerBO.GetManagerInfo(_manager_id)
    End Function

    ''' <summary>
    ''' The requests ticked on the page when the form was opened without a list of its own: none,
    ''' so the user picks them there.
    ''' </summary>
    Private Function GetRequestsToSelect() As DBCommon.RequestTypeEnum()
        Return New DBCommon.RequestTypeEnum() {}
    End Function

    Private Function GetProcedureInfo() As Object
        Return OBVEVO.Data.BO.ManagerProcedureBO.GetManagerProcedureInfo(_man_proc_id)
    End Function

    ''' <summary>
    ''' Controlling persons are loaded only for subsidiary packets; other groups send an empty list.
    ''' </summary>
    Private Function GetControlPersonInfo() As ArrayList
        Dim result As ArrayList
        If _requestGroup = PartyKind.Subsidiary Then
            result = CType(OBVEVO.Data.BO.ControlPersonBO.GetControlPersonInfo(_man_proc_id), ArrayList)
        Else
            result = New ArrayList()
        End If
        Return result
    End Function

    ''' <summary>
    ''' The signature image's bytes as Base64 for the page (every 3 bytes become 4 characters), or
    ''' an empty string when there is no image or reading fails.
    ''' </summary>
    Private Function GetManagerSign() As String
        Dim result As String
        Try
            Dim manager As ManagerDS.ManagerRow = OBVEVO.Data.BO.ManagerBO.GetById(_manager_id).Manager(0)
            If manager.Issign_imageNull() Then
                result = String.Empty
            Else
                result = Convert.ToBase64String(New MemoryStream(manager.sign_image).ToArray())
            End If
        Catch ex As Exception
            result = String.Empty
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Returns the spouse's name in the accusative. Full personal names go through the
    ''' exclusion-aware FIO declension with the analyser's gender flag (non-zero РодЧисло); other
    ''' text goes through general declension; a name the analyser cannot read comes back unchanged.
    ''' </summary>
    Public Function MorphSpouseName(spouseName As String) As String Implements IExternalPacketRequest.MorphSpouseName
        Dim result As String
        Dim declinable = New Склонятель().Проанализировать(spouseName, New Признак() {})
        If declinable IsNot Nothing Then
            Dim isFIO As Boolean = declinable.ЯвляетсяФИО
            Dim isOneGender As Boolean = declinable.РодЧисло <> 0
            result = If(isFIO,
                        ExclusionWordsName.GetFIOToPadezh(spouseName, Padezh.Accusative, isOneGender),
                        GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(spouseName, Padezh.Accusative))
        Else
            result = spouseName
        End If
        Return result
    End Function

    ''' <summary>
    ''' Replaces the main grid's selection with the rows whose "_mail_no" cell text equals one of
    ''' the given numbers; a number with no matching row is skipped.
    ''' </summary>
    Private Sub SelectMailOutRows(mailNumbers As Object())
        Dim grid As Xceed.Grid.GridControl = AMAState.ContentView.ContentViewState.GridControl.Grid
        grid.SelectedRows.Clear()
        For Each mailNumber In mailNumbers
            Dim mailNo As String = CStr(mailNumber)
            Dim row As Xceed.Grid.DataRow = grid.DataRows.Cast(Of Xceed.Grid.DataRow)().FirstOrDefault(
                Function(r As Xceed.Grid.DataRow) r.Cells("_mail_no").Value.ToString() = mailNo)
            If row IsNot Nothing Then
                grid.SelectedRows.Add(row)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The JsonProperty attributes set the keys the page script reads when Newtonsoft.Json
    ''' serialises this model.
    ''' </summary>
    Private Class PacketRequestContentModel

        <Newtonsoft.Json.JsonPropertyAttribute(PropertyName:="должник")>
        Public DebtorInfo As DebtorFullInfo

        <Newtonsoft.Json.JsonPropertyAttribute(PropertyName:="управляющий")>
        Public ManagerInfo As ManagerFullInfo

        <Newtonsoft.Json.JsonPropertyAttribute(PropertyName:="процедура")>
        Public ProcedureInfo As Object

        <Newtonsoft.Json.JsonPropertyAttribute(PropertyName:="датаПриемаЗаявления")>
        Public DeclarationDate As String

        <Newtonsoft.Json.JsonPropertyAttribute(PropertyName:="отчетныйБухТип")>
        Public ReportingAccountingType As String

        <Newtonsoft.Json.JsonPropertyAttribute(PropertyName:="запросыПоСупругам")>
        Public IsSpouseRequest As Boolean

        <Newtonsoft.Json.JsonPropertyAttribute(PropertyName:="запросыПоСубсидиарке")>
        Public IsSubsidiaryRequest As Boolean

        <Newtonsoft.Json.JsonPropertyAttribute(PropertyName:="mailOutMask")>
        Public MailOutMask As String

        <Newtonsoft.Json.JsonPropertyAttribute(PropertyName:="nowDate")>
        Public NowDate As String

        <Newtonsoft.Json.JsonPropertyAttribute(PropertyName:="nowDateTime")>
        Public NowDateTime As String

        <Newtonsoft.Json.JsonPropertyAttribute(PropertyName:="КДЛ")>
        Public ControlPersonInfo As ArrayList

        <Newtonsoft.Json.JsonPropertyAttribute(PropertyName:="подписьАУ")>
        Public ManagerSign As String

        <Newtonsoft.Json.JsonPropertyAttribute(PropertyName:="selectedRequests")>
        Public SelectedRequests As DBCommon.RequestTypeEnum()

        <Newtonsoft.Json.JsonPropertyAttribute(PropertyName:="isEmptyHeader")>
        Public IsEmptyHeader As Boolean
    End Class

    ''' <summary>
    ''' The shape of the JSON the page sends to OpenRequestWordArgs; keys it leaves out stay
    ''' Nothing.
    ''' </summary>
    Private Class WordRequestArgs

        <Newtonsoft.Json.JsonPropertyAttribute(PropertyName:="documentList")>
        Public Property DocumentList As IEnumerable(Of String)

        <Newtonsoft.Json.JsonPropertyAttribute(PropertyName:="content")>
        Public Property Content As String

        <Newtonsoft.Json.JsonPropertyAttribute(PropertyName:="spouseName")>
        Public Property SpouseName As String

        <Newtonsoft.Json.JsonPropertyAttribute(PropertyName:="controlPersonName")>
        Public Property ControlPersonName As String

    End Class

    ''' <summary>
    ''' Reads the content and the spouse and controlling-person names from the page's JSON, and
    ''' sends the document names to analytics. The Finally block then opens the edit flow whenever
    ''' content was read, so a failure in the list or in analytics does not stop editing. Both names
    ''' are reset first, so a value left from an earlier call never names this packet.
    ''' </summary>
    Public Sub OpenRequestWordArgs(fileListJson As String) Implements IExternalPacketRequest.OpenRequestWordArgs
        Dim content As String = String.Empty
        Try
            Dim fileArgs = Newtonsoft.Json.JsonConvert.DeserializeObject(Of WordRequestArgs)(fileListJson)
            content = fileArgs.Content
            ' удаляем SpouseName если он имеется, чтобы работали перегруженные функции
            _spouseName = String.Empty
            If(Not String.IsNullOrEmpty(fileArgs.SpouseName))
                _spouseName = fileArgs.SpouseName
            End If

            _controlPerson = String.Empty
            If (Not String.IsNullOrEmpty(fileArgs.ControlPersonName))
                _controlPerson = fileArgs.ControlPersonName
            End If
            
            If fileArgs.DocumentList IsNot Nothing And fileArgs.DocumentList.Any Then
                Dim fileName = String.Join("_", fileArgs.DocumentList)
                GoogleAnalytics.Instance().SendAction("Пакетная генерация запросов",
                                                      "Редактирование", fileName)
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
    ''' Edit path. It works like PrintRequest, but the worker converts the HTML into a Word document
    ''' that is saved in the outgoing-mail folder and opened for editing. The form is disabled here
    ''' and enabled again by OnEditRequestCompleted.
    ''' </summary>
    Public Sub OpenRequrestWord(ByVal HtmlBody As String) Implements IExternalPacketRequest.OpenRequrestWord
        _backgroundWorker = New ComponentModel.BackgroundWorker()
        _backgroundWorker.WorkerSupportsCancellation = True

        AddHandler _backgroundWorker.DoWork, AddressOf BuildEditRequestWord
        AddHandler _backgroundWorker.RunWorkerCompleted, AddressOf OnEditRequestCompleted

        If Not _backgroundWorker.IsBusy Then
            Enabled = False

            Progress.Start(Me, "Редактирование шаблона", "Формируем название файла", True, False)
            _backgroundWorker.RunWorkerAsync(HtmlBody)
        End If

        While _backgroundWorker.IsBusy
            System.Windows.Forms.Application.DoEvents()
        End While
    End Sub

    ''' <summary>
    ''' Errors not caught inside BuildEditRequestWord arrive here as e.Error, where they are logged
    ''' and shown; the statistic is sent and the form enabled again in either case.
    ''' </summary>
    Public Sub OnEditRequestCompleted(sender As Object, e As ComponentModel.RunWorkerCompletedEventArgs)
        Progress.CloseP()
        If e.Error IsNot Nothing Then
            _log.Error("Ошибка при формировании пакета запросов на редактирование", e.Error)
            Alert.Warning(Me, e.Error.Message)
        End If

        Dim curViewModel = CType(AMABaseController.Instance, MainController)
        Select Case _requestGroup
            Case PartyKind.Debtor
                curViewModel.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.PacketRequestEdit, Nothing)
            Case PartyKind.Spouse
                curViewModel.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.SpousePacketRequestEdit, Nothing)
            Case PartyKind.Subsidiary
                curViewModel.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.SubsidiaryPacketRequestEdit, Nothing)
        End Select

        Enabled = True
    End Sub

    ''' <summary>
    ''' Worker body for editing. It names the packet by party group and UTC short date, writes the
    ''' Word-readable HTML and its _files folder to temp, converts them, copies the result into the
    ''' outgoing-mail folder with a hidden backup, then opens it and logs the generation. Only
    ''' PathTooLongException is caught here; other errors reach OnEditRequestCompleted.
    ''' </summary>
    Public Sub BuildEditRequestWord(sender As Object, e As ComponentModel.DoWorkEventArgs)
        Dim signImageSize As Size
        Try
            Dim htmlBody As String = e.Argument.ToString()

            Cursor = Cursors.WaitCursor

            Dim saveFolderName As String
            ' Spouse packets are named "Пакет_запросов_для_<spouse>_(<debtor>)_<date>", subsidiary
            ' ones "Пакет_запросов_по_КДЛ_<person>_(<debtor>)_<date>", and the rest
            ' "Пакет_запросов_для_<debtor>_<date>". GetSaveFolder then appends "_1", "_2" and so
            ' on until a name is free.
            If (_requestGroup = PartyKind.Spouse) Then
                saveFolderName = GetSaveFolder("Пакет_запросов_для_" &
                                               PathHelper2.ReplaceInvalidFileNameChars(_spouseName, "_"c) &
                                               "_(" &
                                               PathHelper2.ReplaceInvalidFileNameChars(_strDeptorName, "_"c) &
                                               ")_" & DateTime.UtcNow.ToShortDateString())
            ElseIf _requestGroup = PartyKind.Subsidiary Then
                Dim fileName = $"Пакет_запросов_по_КДЛ_{PathHelper2.ReplaceInvalidFileNameChars(_controlPerson, "_"c)}_({PathHelper2.ReplaceInvalidFileNameChars(_strDeptorName, "_"c)})_{DateTime.UtcNow.ToShortDateString()}"
                saveFolderName = GetSaveFolder(fileName)
            Else
                saveFolderName = GetSaveFolder("Пакет_запросов_для_" & PathHelper2.ReplaceInvalidFileNameChars(_strDeptorName, "_"c) & "_" & DateTime.UtcNow.ToShortDateString())
            End If

            ' The temp HTML is named after the save folder, so its relative links to
            ' "<name>_files" resolve inside the temp folder.
            Dim filePath As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), String.Format("{0}.html", saveFolderName))

            ' Path.GetTempFileName creates an empty .tmp file; it is removed and its path is reused
            ' with ".html" instead of ".tmp", in the temp folder beside the _files folder.
            If filePath.Length >= 255 Then
                Dim tempFileName As String = Path.GetTempFileName()
                File.Delete(tempFileName)
                filePath = Path.ChangeExtension(tempFileName, ".html")
            End If

            ' The images folder keeps the save-folder name even when the HTML file was renamed
            ' above, which matches the links written into the HTML.
            Dim folderName As String = Path.Combine(Path.GetTempPath(), String.Format("{0}_files", saveFolderName))
            If Not Directory.Exists(folderName) Then
                Directory.CreateDirectory(folderName)
            End If

            Progress.ShowMessage("Подготавливаем изображения для шаблона..")

            ' The same image saving and tag rewrite as in the print worker.
            SaveTemplateImages(htmlBody, folderName, signImageSize)
            htmlBody = ReplaceTemplateTagsToWordAttachTags(htmlBody, saveFolderName, folderName, signImageSize)
            Progress.ShowMessage("..Подготовили изображения для шаблона")

            htmlBody = System.Text.RegularExpressions.Regex.Replace(htmlBody, "<html",
                                                                    "<html xmlns:v=""urn:schemas-microsoft-com:vml"" xmlns:o=""urn:schemas-microsoft-com:office:office""")

            ' The same Word file-list links as in the print worker, here pointing at the
            ' save-folder name.
            If Not htmlBody.Contains("filelist.xml") Then
                If htmlBody.Contains("<style>") Then
                    Dim linkListStr As String = String.Format("<link rel=""File-List"" href=""{0}_files\filelist.xml"">", saveFolderName)
                    linkListStr += String.Format("<link rel=""Edit-Time-Data"" href=""{0}_files\editdata.mso"">", saveFolderName)
                    linkListStr += "<!--[if !mso]><style>v\:* {behavior:url(#default#VML);}</style><![endif]-->"
                    htmlBody = System.Text.RegularExpressions.Regex.Replace(htmlBody, "<style>", String.Concat(linkListStr, "<style>"))
                End If
            End If

            Progress.ShowMessage("Формируем HTML файл..")

            Using writer As New StreamWriter(filePath, False, Encoding.UTF8)
                writer.Write(htmlBody)
            End Using

            Progress.ShowMessage("..Сформировали HTML файл.")

            'Добавляем костыльный img, чтобы word не удалил определенные изображения
            GeneratorUtil.WriteLogo(_manager_id, folderName, New ArrayList(_staticImagesList))
 
            'Добавляем в папку _files manifest.xml
            GeneratorUtil.WriteImageManifest(New ArrayList(_staticImagesList), Util.ConvertLongToGuid(166), folderName, folderName)

            ' Converts the temp HTML into a Word document and returns that document's path, which
            ' is the copy source below and the file opened if saving is abandoned.
            Dim сompletePath = ComBO.HtmlToWord(filePath, True, False)

            Dim defaultDirectory = GetSaveDirectory(saveFolderName)

            ' Keeps asking while the target path is over 254 characters. The user can pick another
            ' path in a save dialog, shown through Invoke on the UI thread, or decline; declining
            ' or cancelling opens the converted temp document unsaved and skips the generation
            ' log.
            Dim saveFileName = Path.Combine(defaultDirectory, saveFolderName & ".doc")
            While saveFileName.Length > 254

                Dim askPath As Boolean = False
                Invoke(Sub() askPath = Alert.YesNo(Me, "Путь до файла при сохранении слишком длинный. Вы можете указать путь вручную или создать временный файл без сохранения. Указать путь вручную?"))
                If askPath Then
                    Using sfd = New SaveFileDialog
                        sfd.FileName = saveFolderName
                        sfd.CheckPathExists = False
                        sfd.Filter = "Документ .doc |*.doc"
                        sfd.InitialDirectory = defaultDirectory

                        Dim sfdResult As DialogResult = DialogResult.Cancel
                        Invoke(Sub() sfdResult = sfd.ShowDialog(Me))
                        If sfdResult = DialogResult.OK Then
                            saveFileName = sfd.FileName
                        Else
                            ComBO.OpenWordDocument(сompletePath, True, False, False, False, False, "")
                            Return
                        End If
                    End Using
                Else
                    ComBO.OpenWordDocument(сompletePath, True, False, False, False, False, "")
                    Return
                End If
            End While

            ' A path picked in the dialog may point into a folder that does not exist yet, so the
            ' folder is created before the copy, and the copy overwrites any existing file.
            If Not Directory.Exists(Path.GetDirectoryName(saveFileName)) Then
                Directory.CreateDirectory(Path.GetDirectoryName(saveFileName))
            End If

            File.Copy(сompletePath, saveFileName, True)
            ' The hidden backup is taken right after the copy and before the document is opened
            ' for editing.
            BackupFile(saveFileName)
            ComBO.OpenWordDocument(saveFileName, True, False, False, False, False, "")

            ' Records the generation in the procedure log under the packet request section, with
            ' the saved path.
            LogsController.AddInfoToLogAboutGenerationDocument(AMAState.ManProcId,
                                                                   WorkspaceState.CurrentUser?.Id,
                                                                   saveFolderName,
                                                                   saveFileName,
                                                                   Nothing,
                                                                   ActionType.GenerateDocument,
                                                                   SectionType.PacketRequest,
                                                                   "Document")

        Catch ex As PathTooLongException
            Alert.Warning(Me, ex.Message)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub


#Region "Login"

    ''' <summary>
    ''' Search settings for the page: the license id as token, the analytics link as search URL,
    ''' whether support is still current, and the product version. When the license id cannot be
    ''' read, search is marked unavailable; any other failure returns an empty token and URL.
    ''' </summary>
    Public Function GetSearchOptions() As String
        Try
            Dim token As String = String.Empty
            Dim searchAvailable = True
            Try
                token = LicenseManager2.CurrentLicense.license_id
            Catch ex As Exception
                searchAvailable = False
            End Try

            Dim searchUrl = String.Format("{0}", Settings.Instance.ALinkAnalytics)
            Dim supportIsActive = WorkspaceState.MaxSupportDate >= DateTime.Now

            Return Newtonsoft.Json.JsonConvert.SerializeObject(
                New OBVEVO.Domain.Search.SearchSettings With
                    {.Token = token, .SearchUrl = searchUrl, .SupportIsActive = supportIsActive,
                     .SearchAvailable = searchAvailable,
                     .Version = Settings.Instance.PRODUCT_VERSION_FULL})
        Catch ex As Exception
            Return Newtonsoft.Json.JsonConvert.SerializeObject(
                New OBVEVO.Domain.Search.SearchSettings With
                    {.Token = String.Empty, .SearchUrl = String.Empty, .SupportIsActive = String.Empty,
                     .SearchAvailable = String.Empty,
                     .Version = Settings.Instance.PRODUCT_VERSION_FULL})
        End Try

    End Function

    ''' <summary>
    ''' Two interfaces each declare GetSearchOptions, so each gets its own private implementation
    ''' that forwards to the public method.
    ''' </summary>
    Private Function GetSearchOptions1() As String Implements IExternalPacketRequest.GetSearchOptions
        Return GetSearchOptions()
    End Function

    Private Function GetSearchOptions2() As String Implements IExternalPassportProps.GetSearchOptions
        Return GetSearchOptions()
    End Function

#End Region


    ''' <summary>
    ''' The current license id, also used as the token for the passport controller.
    ''' </summary>
    Public Overrides Function GetToken() As String
        Return LicenseManager2.CurrentLicense.license_id
    End Function

    ''' <summary>
    ''' Outside the enterprise edition every operation is allowed; inside it, the permission checker
    ''' decides from the current user, the project group and the group type.
    ''' </summary>
    Public Function IsOperationAvailable(ByVal groupType As String) As Boolean Implements IUserPermissionChecker.IsOperationAvailable
        Dim result As Boolean
        If Not OBVEVO.Common.Common.g_IsEnterprise Then
            result = True
        Else
            result = GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, groupType)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Analytics failures are logged and swallowed, so a page action never fails because of them.
    ''' </summary>
    Public Sub SendAction(category As String, action As String, label As String) Implements IGoogleAnalyticsExternal.SendAction
        Try
            GoogleAnalytics.Instance().SendAction(category, action, label)

        Catch ex As Exception
            _log.ErrorFormat("Ошибка при отправки статистики: {0}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' OnAttachSign and OnAddCopyOfMarriageCertificate only report statistics, when the page
    ''' attaches the signature image or ticks the marriage certificate copy.
    ''' </summary>
    Public Sub OnAttachSign() Implements IExternalPacketRequest.OnAttachSign
        Dim curViewModel = CType(AMABaseController.Instance, MainController)
        curViewModel.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.PacketRequestAddManagerSignImage, Nothing)
    End Sub

    Public Sub OnAddCopyOfMarriageCertificate() Implements IExternalPacketRequest.OnAddCopyOfMarriageCertificate
        Dim curViewModel = CType(AMABaseController.Instance, MainController)
        curViewModel.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.PacketRequestAddMarriageDocumentChecked, Nothing)
    End Sub

    ''' <summary>
    ''' Opens the instruction URL through the shell; if that throws, the error is logged and the URL
    ''' is started with the executable named in the fallback call.
    ''' </summary>
    Public Sub OpenRegulationContactInstruction() Implements IExternalPacketRequest.OpenRegulationContactInstruction
        Dim url As String = Interop.Instruction.InstructionUrlHelper.GetUrl(Interop.Instruction.InstructionUrlIds.RegulationContact)
        Try
            WinAPIWrapper.ShellExecute(url)
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при открытии сайта vendor.example. URL: {0}, Сообщение об ошибке: {1}", url, ex.Message)
            Process.Start("iexplore.exe", url)
        End Try
    End Sub

    Public Sub AlertInfo(info As String) Implements IExternalPacketRequest.AlertInfo
        Alert.Info(Me, info)
    End Sub


    ''' <summary>
    ''' The regulation-contact members forward to RegulationContactsBO for this form's debtor (and
    ''' its manager, when creating a contact) and return its strings unchanged.
    ''' </summary>
    Public Function GetRegulationContactsByDebtor() As String Implements IRegulationContactExternal.GetRegulationContactsByDebtor
        Return _regulationContactsBO.GetContactListByDebtor(_deptor_id)
    End Function

    Public Function GetRegulationContactsByDebtorByType(contactType As String) _
        As String Implements _
            IRegulationContactExternal.GetRegulationContactsByDebtorByType
        Return _regulationContactsBO.GetContactListByDebtorByType(_deptor_id, contactType)
    End Function

    ''' <summary>
    ''' Создает контрагента регламентируемого лица 
    ''' </summary>
    ''' <param name="contactName">наименование</param>
    ''' <param name="contactType">тип</param>
    ''' <returns></returns>
    Public Function CreateRegulationContact(contactName As String, contactType As String) As String Implements _
        IRegulationContactExternal.CreateRegulationContact
        Return _regulationContactsBO.CreateRegulationContact(contactName, contactType, _deptor_id, _manager_id)
    End Function

    Public Function GetRegulationContactsByType(contactType As String) As String Implements IRegulationContactExternal.GetRegulationContactsByType
        Return _regulationContactsBO.GetContactListByDebtorByType(_deptor_id, contactType)
    End Function

    ''' <summary>
    ''' The bodies of the region are those listed for this form's debtor.
    ''' </summary>
    Public Function GetRegulationContactsByRegion(regionCode As Integer) As String Implements IRegulationContactExternal.GetRegulationContactsByRegion
        Return _regulationContactsBO.GetContactListByDebtor(_deptor_id)
    End Function

    ''' <summary>
    ''' False only in the Pro edition with a positive debtor limit: g_IsPro set with MaxDebtors 5
    ''' gives False, while MaxDebtors 0 gives True.
    ''' </summary>
    Public Function IsEnableToEditDebtorInn() As Boolean Implements IExternalPacketRequest.IsEnableToEditDebtorInn
        Return Not (OBVEVO.Common.Common.g_IsPro AndAlso Launcher.Host.MaxDebtors > 0)
    End Function

    ''' <summary>
    ''' GetKO and GetKOByType look up KO entries by query text, the second also by contact type,
    ''' through the regulation-contacts service.
    ''' </summary>
    Public Function GetKO(queryText As String) As String Implements IExternalPacketRequest.GetKO
        Return _regulationContactsBO.GetRegulationContactFromMimelio(queryText)
    End Function

    Public Function GetKOByType(queryText As String, contactType As String) As String Implements IExternalPacketRequest.GetKOByType
        Return _regulationContactsBO.GetRegulationContactByTypeFromMimelio(queryText, contactType)
    End Function

    ''' <summary>
    ''' The passport controller is created with the license token on first use and reused
    ''' afterwards; the subdivisions it finds are returned as JSON.
    ''' </summary>
    Public Function GetSubdivisionByQuery(query As String, Optional code As String = Nothing) As String Implements IExternalPassportProps.GetSubdivisionByQuery
        If _passportController Is Nothing Then
            _passportController = New PassportDocumentController(GetToken())
        End If
        Return Newtonsoft.Json.JsonConvert.SerializeObject(_passportController.FindSubdivisionsByQuery(query, code))
    End Function

   End Class
End Namespace
