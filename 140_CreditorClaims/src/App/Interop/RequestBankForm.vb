' Hosts the bank packet request page in an embedded browser and gives its script the host-side
' operations of IExternalPacketRequestBank. The constructor stores the procedure, manager, debtor
' and cash manager ids and the operation type. The data, envelope, mail-out and document methods
' all use these ids, and the operation type sets the window title, the statistics section and the
' request kind. The page gets its data as JSON from GetViewContent and sends back JSON strings of
' recipients, envelope rows, titles and document contents. SaveAsDoc and SaveAsPDF generate on a
' BackgroundWorker but pump messages until it ends, so the calling script waits. OpenFolderDialog
' instead returns a callback id at once and answers later through a script call.
Imports System.ComponentModel
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization
Imports GARTARO.Data.CS.Documents.HtmlToDocument
Imports GARTARO.Data.CS.Documents.HtmlToDocument.Base
Imports GARTARO.Data.CS.MajorBank
Imports GARTARO.Data.CS.MajorBank.BO
Imports GARTARO.Data.CS.MajorBank.Model
Imports OBVEVO.Data.BO
Imports OBVEVO.RecipientsSerialization
Imports OBVEVO.WebForms.Browsers

Namespace App.Interop
Public Class RequestBankForm
    Inherits OBVEVO.WebForms.WebBrowserFormBase
    Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures.IExternalPacketRequestBank

    ''' <summary>
    ''' Shared logger. LogDebug writes page script messages here with a js-debug prefix.
    ''' </summary>
    Private Shared log As log4net.ILog =
        log4net.LogManager.GetLogger(GetType(RequestBankForm))

    ''' <summary>
    ''' Reads the workspace state from the application-wide controller. CType throws
    ''' InvalidCastException if that controller is not a ManagerProcedureForms.MainController.
    ''' </summary>
    Private ReadOnly Property AMAState As CreditorClaims.WorkspaceState
        Get
            Return CType(OBVEVO.UIBase.AMABaseController.Instance, ManagerProcedureForms.MainController).AMAState
        End Get
    End Property


    ''' <summary>
    ''' Bank business object built once per form on the global connection. GetMajorBanks and
    ''' FindRbnkBank both use it.
    ''' </summary>
    Private pb As New MajorBankBO(OBVEVO.Data.DB.g_Connection)

    Private _manProcId As Guid

    Private _managerId As Guid

    Private _debtorId As Guid

    Private _cashManagerId As Guid

    Private _debtorName As String

    Private _operationType As Integer

    ''' <summary>
    ''' Attached to the progress window in SaveAsDoc so that closing it requests cancellation. The
    ''' worker is not aborted; it stops at its next CancellationPending check.
    ''' </summary>
    Private _formClosingHandler As FormClosingEventHandler =
        Sub(sender As Object, e As FormClosingEventArgs)
            If BWorker IsNot Nothing AndAlso BWorker.IsBusy Then
                BWorker.CancelAsync()
            End If
        End Sub

    ''' <summary>
    ''' Set only by the parameterized constructor. The folder check, folder open, output folder and
    ''' PDF generation members all go through it.
    ''' </summary>
    Private ReadOnly _worker As CreditorClaims.RequestPackageGenerator

    Private ReadOnly _externalProcedure As CreditorClaims.MailOutManager

    ''' <summary>
    ''' Worker of the latest SaveAsDoc call. WriteFile and the closing handler read this field, so
    ''' WriteFile must only run while it holds the active worker.
    ''' </summary>
    Private BWorker As BackgroundWorker

    ''' <summary>
    ''' Sets the minimum and default client size, with a lower height when the launcher reports a
    ''' medium screen. Layout is suspended so the size changes apply in one pass.
    ''' </summary>
    Public Sub InitializeFormLayout()
        SuspendLayout()
        MinimumSize = New System.Drawing.Size(1200, 630)
        ClientSize = New System.Drawing.Size(1320, 800)
        If CreditorClaims.Launcher.IsMediumScreen Then
            ClientSize = New System.Drawing.Size(1260, 630)
        End If
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Sets only layout, title and the Load handler. The ids stay Guid.Empty, the debtor name stays
    ''' Nothing, and the generator and mail-out helpers are not created.
    ''' </summary>
    Public Sub New()
        InitializeFormLayout()
        Text = "Пакетная генерация запросов в банк"
        AddHandler Load, AddressOf Me.OnFormLoad
    End Sub

    Public Sub New(manProcId As Guid, managerId As Guid, debtorId As Guid, cashManagerId As Guid,
                   operationType As Integer)
        InitializeFormLayout()
        _manProcId = manProcId
        _debtorId = debtorId
        _managerId = managerId
        _cashManagerId = cashManagerId
        ' The debtor name is read once here and reused for the file titles in PrintBank and
        ' SaveAsDoc.
        _debtorName = DeptorBO.GetDeptorName(_debtorId, Nothing, Nothing)
        _operationType = operationType
        ' The same operationType integer is cast to PartyKind for the generator, so operation 1
        ' also selects the PartyKind member whose value is 1.
        _worker = New CreditorClaims.ManagerProcedureRequest(Me, manProcId, _debtorId,
                                                             CreditorClaims.WorkspaceState.CurrentUser?.Id,
                                                             CType(operationType, CreditorClaims.PartyKind))
        _externalProcedure = New CreditorClaims.MailOutManager(Me, manProcId)

        ' Operation type 1 switches to the information-and-closure title. Every other value keeps
        ' the information-only title.
        Text = "Пакетная генерация запросов в банк — запрос сведений по счетам"
        If _operationType = 1 Then
            Text = "Пакетная генерация запросов в банк — запрос сведений и закрытие счетов"
        End If
        AddHandler Load, AddressOf Me.OnFormLoad
    End Sub

    ''' <summary>
    ''' Navigates to the local page file. The page's script then calls back into this form's
    ''' interface members.
    ''' </summary>
    Public Sub OnFormLoad(sender As Object, e As EventArgs)
        WebBrowser.Navigate(OBVEVO.WebForms.Helpers.PathHelper.DebtorBankPacketRequest)

        SetContextMenuItemForInputElement()
        SendScreenToGoogleAnalitycs(Text)
    End Sub

    Public Overrides Function GetFormName() As String
        Return "srequestbank"
    End Function

    Public Sub LogDebug(logMessage As String) _
        Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures.IExternalPacketRequestBank.LogDebug

        log.DebugFormat("js-debug: {0}", logMessage)
    End Sub

    Public Function GetViewName() As String Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures _
        .IExternalPacketRequestBank.GetViewName

        Return "SRequestBank"
    End Function

    ''' <summary>
    ''' Loads the debtor, manager, procedure and account data fresh from the database on every call.
    ''' Newtonsoft.Json serializes it, so the JSON keys are the names in the JsonProperty attributes
    ''' of BankRequestContentModel.
    ''' </summary>
    Public Function GetViewContent() As String Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures _
        .IExternalPacketRequestBank.GetViewContent

        Return Newtonsoft.Json.JsonConvert.SerializeObject(BankRequestContent)
    End Function

    ''' <summary>
    ''' The page's own markup, as LoadPacketRequestForm gives it for the packet request page.
    ''' </summary>
    Public Function LoadPacketRequestBankForm() As String _
        Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures.IExternalPacketRequestBank.LoadPacketRequestBankForm
        Return System.IO.File.ReadAllText(OBVEVO.WebForms.Helpers.PathHelper.DebtorBankPacketRequest)
    End Function

    Public Function GetDataFromLookup(organizationType As String) As String _
        Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures.IExternalPacketRequestBank.GetDataFromLookup
        ' Delegates to the shared organization lookup of PacketRequestForm and passes its string
        ' to the page unchanged.
        Return Global.ManagerProcedureForms.PacketRequestForm.SelectOrganization(organizationType)
    End Function

    Public Function GetMaskMailOut() As String _
        Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures.IExternalPacketRequestBank.GetMaskMailOut
        Dim MaskMailOut As String
        ' A missing or whitespace-only mask gives an empty string; otherwise the stored mask is
        ' returned untrimmed. Any failure, including a procedure id with no row, is rethrown as a
        ' new exception with only a fixed message.
        Try
            Dim ManagerProcedureData =
                    ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)
            If (ManagerProcedureData.Ismask_mail_outNull()) OrElse
                (String.IsNullOrEmpty(ManagerProcedureData.mask_mail_out.Trim())) Then
                MaskMailOut = String.Empty
            Else
                MaskMailOut = ManagerProcedureData.mask_mail_out
            End If
        Catch ex As Exception
            Throw New Exception("Ошибка при получении маски исходящих")
        End Try
        Return MaskMailOut
    End Function


    Public Function GetLastMailOutNumber() As String _
        Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures.IExternalPacketRequestBank.GetLastMailOutNumber
        Dim LastNumber As String
        Try
            Dim timeProvider As OBVEVO.Common.CS.ITimeProvider = New OBVEVO.Common.CS.SimpleTimeProvider()
            ' Returns JSON with three fields. maxNumber is the next free mail-out number minus
            ' one, so a next number of 15 reports 14. proccedureMail is the procedure's total
            ' mail-out count. yearMail is the count for the current year, using a
            ' SimpleTimeProvider.
            LastNumber = New JavaScriptSerializer().Serialize(New With {
                          Key .maxNumber = MailOutBO.GetNextMailNumberSimply(_manProcId) - 1,
                          Key .proccedureMail = MailOutBO.GetCountMail(_manProcId),
                          Key .yearMail = MailOutBO.GetCountMailInYear(_manProcId, timeProvider)})

        Catch ex As Exception
            Throw New Exception("Ошибка при получении последнего номера исходящего")
        End Try
        Return LastNumber
    End Function

    Public Sub PrintBank(content As String) _
        Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures.IExternalPacketRequestBank.PrintBank

        ' The UTC tick count makes each temporary title distinct, so repeated prints for the same
        ' debtor don't overwrite each other's HTML. Invalid file name characters in the debtor
        ' name become underscores.
        Dim title As String = "Пакет_запросов_в_банк_для_" & CreditorClaims.PathHelper2.ReplaceInvalidFileNameChars(_debtorName, "_"c) _
                              & "_" & DateTime.UtcNow.Ticks.ToString
        Dim htmlPath As String = Path.Combine(Path.GetTempPath,
                                              String.Format("{0}.html", title))
        ' Three arguments with a Boolean last pick the overload taking content, documentName and
        ' AddManagerPassport. With False the signature placeholder is still turned into a shape
        ' tag, but no image manifest is written.
        content = WriteDocument(content, title, False)

        Using writer As New StreamWriter(htmlPath, False, System.Text.Encoding.UTF8)
            writer.Write(content)
        End Using

        ' The Using block closes the HTML file before the print helper opens it.
        OBVEVO.Reports.BO.ComBO.PrintHtmlWordDocument(htmlPath, Nothing, False, Nothing)

        ' Statistics are sent after printing. Operation type 1 selects the information-and-closure
        ' section; any other value selects information only.
        With CType(OBVEVO.UIBase.AMABaseController.Instance, ManagerProcedureForms.MainController)
            If _operationType = 1 Then
                .DoSendStatisticToDatamart(Global.Interop.Datamart.DMStatisticSections.Generating_requests_to_bank_for_requesting_information_and_closure_accounts, Nothing)
            Else
                .DoSendStatisticToDatamart(Global.Interop.Datamart.DMStatisticSections.Generating_requests_to_bank_for_requesting_information, Nothing)
            End If
        End With
    End Sub

    Public Sub AddToMailOut(request As String) _
        Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures.IExternalPacketRequestBank.AddToMailOut
        ' The request is a JSON array of RecipientsModel. Each one becomes an outgoing mail record
        ' of party kind Bank through the mail-out manager made in the constructor.
        Dim recipients As RecipientsModel() =
                Newtonsoft.Json.JsonConvert.DeserializeObject(Of RecipientsModel())(request)
        _externalProcedure.CreateMailOuts(recipients, True, False, String.Empty, CreditorClaims.PartyKind.Bank,
                                          App.Tuples.RequestDescriptionBuilder.SpouseRelation.None, Nothing, Nothing)
    End Sub

    Public Sub SaveAsDoc(calculateTitle As String, content As String, saveFolder As String, showOpen As Boolean,
                         saveasone As Boolean, addManagerPassport As Boolean) _
        Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures.
        IExternalPacketRequestBank.SaveAsDoc

        ' A new worker is created on each call and stored in BWorker, replacing the previous one.
        ' The DoWork lambda, WriteFile and the closing handler all read this field.
        BWorker = New BackgroundWorker
        BWorker.WorkerSupportsCancellation = True

        Dim statusOk As Boolean = True
        Dim progressForm As OBVEVO.Common.CS.Progress = Nothing

        ' DoWork runs on a pool thread, so every UI change inside it goes through Invoke. The form
        ' stays disabled for the whole run and is re-enabled in RunWorkerCompleted.
        AddHandler BWorker.DoWork,
            Sub()
                Try
                    Invoke(Sub()
                               Cursor = Cursors.WaitCursor
                               Enabled = False
                           End Sub)
                    ' Cancellation can arrive before any file is written, if the progress window
                    ' is closed right after it opens.
                    If BWorker.CancellationPending Then
                        statusOk = False
                        Exit Sub
                    End If

                    Dim calculateTitleResult As String()
                    ' calculateTitle is a JSON array of file titles. It is deserialized even in
                    ' single-file mode, which does not use it.
                    calculateTitleResult = Newtonsoft.Json.JsonConvert.DeserializeObject(Of String())(calculateTitle)
                    Dim fileNames As New List(Of String)
                    ' In single-file mode the whole content becomes one document named after the
                    ' debtor. Underscores are trimmed from both ends and spaces become
                    ' underscores; for example, a debtor named Alfa Beta with no invalid
                    ' characters gives Пакет_запросов_в_банк_для_Alfa_Beta.
                    If saveasone Then
                        Dim title As String = String.Format("Пакет_запросов_в_банк_для_{0}",
                                                             CreditorClaims.PathHelper2.ReplaceInvalidFileNameChars(_debtorName, "_"c))
                        title = title.Trim("_"c)
                        title = title.Replace(" ", "_")
                        Dim fileName As String = WriteFile(title, saveFolder, content, addManagerPassport)
                        fileNames.Add(fileName)
                    Else
                        ' In separate-file mode content is a JSON array of documents, paired by
                        ' position with the titles. Zip stops at the shorter array, so 3 documents
                        ' with 2 titles produce 2 files and the third document is dropped.
                        Dim filesContents As String() =
                                            Newtonsoft.Json.JsonConvert.DeserializeObject(Of String())(content)
                        fileNames = filesContents.Zip(calculateTitleResult,
                            Function(fileContent As String, fileTitle As String)
                                fileTitle = CreditorClaims.PathHelper2.ReplaceInvalidFileNameChars(fileTitle, "_"c)
                                fileTitle = fileTitle.Trim("_"c)
                                fileTitle = fileTitle.Replace(" ", "_")
                                Return WriteFile(fileTitle, saveFolder, fileContent, addManagerPassport)
                            End Function).ToList()
                    End If

                    ' WriteFile returns Nothing for documents it skipped on cancellation, hence
                    ' the null filter. Files already copied to the save folder are deleted, so a
                    ' cancelled run leaves none of its output there.
                    If BWorker.CancellationPending Then
                        For Each fileName As String In fileNames.Where(Function(name) name IsNot Nothing)
                            If File.Exists(fileName) Then
                                File.Delete(fileName)
                            End If
                        Next
                        Exit Sub
                    End If

                    ' Explorer's /select switch opens the folder with the first saved file
                    ' highlighted. The path is quoted because it may contain spaces.
                    If showOpen AndAlso fileNames.Any Then
                        Dim fileToOpen As String = "/select, """ & fileNames.First & """"
                        Process.Start("explorer", fileToOpen)
                    End If

                    ' The generation log entry records the folder of the first file. When no file
                    ' was produced, FirstOrDefault yields Nothing.
                    OBVEVO.Data.LogsController.AddInfoToLogAboutGenerationDocument(AMAState.ManProcId,
                     CreditorClaims.WorkspaceState.CurrentUser?.Id,
                     String.Format("Пакет_запросов_в_банк_для_{0}", CreditorClaims.PathHelper2.ReplaceInvalidFileNameChars(_debtorName, "_"c)),
                     Path.GetDirectoryName(fileNames.FirstOrDefault), Nothing, OBVEVO.Domain.Logs.ActionType.GenerateDocument,
                     OBVEVO.Domain.Logs.SectionType.Documents,
                     "Document")
                Catch ex As Exception
                    ' Errors are caught inside DoWork, shown on the UI thread through Invoke and
                    ' logged. The worker still completes normally, so RunWorkerCompleted restores
                    ' the form.
                    statusOk = False
                    Invoke(Sub() OBVEVO.Common.Alert.ErrorMessage(Me, ex))
                    log.Error("Возникла ошибка при формировании уведомлений в формате .doc", ex)
                End Try
            End Sub

        AddHandler BWorker.RunWorkerCompleted,
            Sub()
                RemoveHandler progressForm.FormClosing, _formClosingHandler
                OBVEVO.Common.CS.Progress.CloseP()
                Cursor = Cursors.Default
                Enabled = True
            End Sub

        ' The worker is new, so IsBusy is False here. The progress window opens and gets its
        ' closing handler before work starts, so cancellation is possible from the first moment.
        If Not BWorker.IsBusy Then
            progressForm = OBVEVO.Common.CS.Progress.Start(Me, "Уведомление кредиторов о введении процедуры",
                                      "Формируем название файла", True, False)
            AddHandler progressForm.FormClosing, _formClosingHandler

            ' content is passed as the worker argument, but DoWork reads the captured variables
            ' instead.
            BWorker.RunWorkerAsync(content)
            With CType(OBVEVO.UIBase.AMABaseController.Instance, ManagerProcedureForms.MainController)
                If _operationType = 1 Then
                    .DoSendStatisticToDatamart(Global.Interop.Datamart.DMStatisticSections.Generate_requests_to_bank_and_close_accounts, Nothing)
                Else
                    .DoSendStatisticToDatamart(Global.Interop.Datamart.DMStatisticSections.Generating_requests_to_bank_and_save, Nothing)
                End If
            End With
        End If

        ' Pumping messages keeps the form and progress window responsive, while SaveAsDoc returns
        ' to the page only after the worker has finished.
        While BWorker.IsBusy
            Application.DoEvents()
        End While
    End Sub

    ''' <summary>
    ''' Writes one Word file. It prepares the HTML, converts it to a temporary .doc through the Word
    ''' helper, copies it into saveFolder under a unique name and deletes the temporary folder. It
    ''' returns the saved path, Nothing when cancelled, or the temporary path when the target path
    ''' would exceed 254 characters.
    ''' </summary>
    Private Function WriteFile(fileName As String, saveFolder As String, htmlContent As String,
                               AddManagerPassport As Boolean) As String
        If BWorker.CancellationPending Then Return Nothing
        ' A Boolean second argument selects the overload that fills ImageDictionary when the
        ' passport flag is set and runs the HTML through the PrintHtmlDocument writer.
        Dim content As String = WriteDocument(htmlContent, AddManagerPassport, fileName)
        Dim wordPath As String = OBVEVO.Reports.BO.ComBO.HtmlToWord(content, True, False)

        ' A cancellation seen after conversion discards the generated output before returning.
        If BWorker.CancellationPending Then
            Try
                Directory.Delete(Path.GetDirectoryName(content), True)
            Catch ex As Exception
                log.ErrorFormat("Ошибка при отмене процесса генерации: {0}", ex.Message)
            End Try

            Return Nothing
        End If

        Directory.CreateDirectory(saveFolder)
        ' ChangeExtension replaces whatever follows the last dot, so a title like A.B becomes
        ' A.doc, not A.B.doc.
        fileName = Path.ChangeExtension(fileName, ".doc")
        Dim savePath = Path.Combine(saveFolder, fileName)
        savePath = GetUniqueEnvelopeOutFile(savePath)

        ' A path over 254 characters is not copied. The caller gets the temporary Word file
        ' instead, which then stays in the temp folder.
        If savePath.Length > 254 Then
            Return wordPath
        End If

        ' The temporary folder is removed only after the copy succeeds. A failed copy leaves it in
        ' place, and the exception reaches the DoWork handler.
        File.Copy(wordPath, savePath, True)
        Directory.Delete(Path.GetDirectoryName(wordPath), True)

        Return savePath
    End Function

    ''' <summary>
    ''' Adds or raises a numeric _N suffix until no file with that name exists. If Req.doc exists,
    ''' ind 1 finds no _digits before the extension, so .doc becomes _1.doc and gives Req_1.doc. If
    ''' that exists too, ind 2 matches _1 and gives Req_2.doc. A name already ending in digits, such
    ''' as Req_7.doc, has them replaced by the counter and goes to Req_1.doc.
    ''' </summary>
    Private Function GetUniqueEnvelopeOutFile(filePath As String) As String
        Dim ind As Integer = 0
        Dim uniqueName As String = filePath
        Dim ext = Path.GetExtension(filePath)
        ' The lookahead leaves the extension in place: only _digits directly before a final
        ' extension are matched.
        Dim rx As New Regex("_\d+(?=.\w+$)")
        While File.Exists(uniqueName)
            ind += 1
            If rx.IsMatch(uniqueName) Then
                uniqueName = rx.Replace(uniqueName, String.Format("_{0}", ind))
            Else
                uniqueName = uniqueName.Replace(ext, String.Format("_{0}{1}", ind, ext))
            End If
        End While

        Return uniqueName
    End Function

    Private Function WriteDocument(content As String, AddManagerPassport As Boolean,
                                   documentName As String) As String

        ' The temporary path is built from the name before any .html extension is added, so the
        ' writer gets the path without the extension but the name with it.
        Dim htmlPath As String = Path.Combine(Path.GetTempPath, documentName)

        ' A name without an extension, such as Req_1, reaches the writer as Req_1.html.
        If Not Path.HasExtension(documentName) Then
            documentName = Path.ChangeExtension(documentName, ".html")
        End If


        Dim writer As BaseHtmlToDocumentWritter = New PrintHtmlDocument
        Dim documentContent As String =
                writer.WriteDocument(
                    content,
                    htmlPath,
                    documentName,
                    If(AddManagerPassport, ImageDictionary, Nothing))


        Return documentContent
    End Function


    Public Property ImageDictionary As Dictionary(Of String, ImageWithSizeInfo)
        Get
            ' Loads the manager's signature lazily on the first read. The stored bytes become an
            ' image keyed manager_sign.png, scaled to fit the ManagerSignWidth by
            ' ManagerSignHeight box. If the manager has no signature, the dictionary stays empty
            ' and the database is read again on every later get.
            If _imageDictionary.Count = 0 Then
                Dim row = ManagerBO.GetById(_managerId).Manager(0)

                If Not row.Issign_imageNull Then
                    ' The MemoryStream is left open because an Image created from a stream needs
                    ' that stream for its whole lifetime.
                    Dim signImage = System.Drawing.Image.FromStream(New IO.MemoryStream(row.sign_image))
                    Dim scaledSize = OBVEVO.Reports.GeneratorUtil.ProportionalScaleImage(signImage, ManagerSignWidth, ManagerSignHeight)
                    _imageDictionary.Add("manager_sign.png",
                        New ImageWithSizeInfo() With
                        {
                            .Image = signImage,
                            .ProportionalSize = scaledSize
                        }
                    )
                End If
            End If
            Return _imageDictionary
        End Get

        Set(value As Dictionary(Of String, ImageWithSizeInfo))
            ' Assigning replaces the cached dictionary. An empty dictionary triggers a fresh load
            ' on the next read.
            _imageDictionary = value
        End Set
    End Property

    ''' <summary>
    ''' Signature box in pixels. The other WriteDocument overload uses the same 110 by 110 as
    ''' literals.
    ''' </summary>
    Private Const ManagerSignHeight As Integer = 110
    Private Const ManagerSignWidth As Integer = 110
    Private _imageDictionary As New Dictionary(Of String, ImageWithSizeInfo)

    Public Sub PrintEnvelopes(request As String, Optional intEnvelope As Integer = -1) Implements _
        OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures _
        .IExternalPacketRequestBank.PrintEnvelopes

        ' The default -1 is cast to AddressKind unchanged and passed to FillFromAddress for every
        ' envelope.
        Dim eEnvelope As CreditorClaims.AddressKind = CType(intEnvelope, CreditorClaims.AddressKind)
        Try
            Cursor = Cursors.WaitCursor
            ' request is a JSON array of objects with optional name, address and index string
            ' fields. Each row yields one envelope, in the same order.
            Dim rows = New JavaScriptSerializer().Deserialize(Of List(Of Dictionary(Of String, String)))(request)

            ' An empty array prints nothing and opens no preview.
            If rows.Count > 0 Then
                Dim arrData(rows.Count - 1) As GALRIRIX.PrintEnvelope.Data
                Dim i As Integer = 0
                Dim needShowInvalidAddrWarning As Boolean

                For Each row In rows
                    Dim envelopeData = New GALRIRIX.PrintEnvelope.Data

                    If row.ContainsKey("name") Then
                        Dim crType As String = row.Item("name")

                        envelopeData.ToName = crType

                        'Склоняем только если это не К/Х/ИП/ООО и т.д.
                        If OBVEVO.Common.Settings.Instance.AUseMorpher _
                            AndAlso crType.IndexOf(""""c) = -1 _
                            AndAlso crType.IndexOf("«") = -1 _
                            AndAlso crType.IndexOf("»") = -1 _
                            Then

                            Dim sclon As New Slepov.Russian.Morpher.Склонятель()
                            Dim skloniaemoe As Slepov.Russian.Morpher.IСклоняемое = sclon.Проанализировать(crType)
                            If skloniaemoe IsNot Nothing Then
                                ' The dative form is used only when the analyzer flags the text as
                                ' a personal full name. A flagged name starting with ИП or ООО
                                ' keeps its original form, as does any name the analyzer cannot
                                ' parse.
                                Dim BankIsChecked = skloniaemoe.ЯвляетсяФИО
                                If crType.StartsWith("ИП ") OrElse crType.StartsWith("ООО ") Then
                                    BankIsChecked = False
                                End If
                                envelopeData.ToName = IIf(BankIsChecked, skloniaemoe.Дательный, crType)
                            End If
                        End If
                    Else
                        envelopeData.ToName = String.Empty
                    End If

                    ' A missing or empty address prints an empty line. Otherwise the raw address
                    ' is kept unless the address service returns a normalized one.
                    If row.ContainsKey("address") AndAlso Not String.IsNullOrEmpty(row.Item("address")) Then
                        Dim crType As String = row.Item("address")
                        envelopeData.ToAddr = crType
                        ' When the check asks for a lookup, an empty FullAddress sets the warning
                        ' and keeps the raw text, and a found address is reformatted for
                        ' envelopes. When no lookup is needed but the new postal address form
                        ' setting is on, the warning is set as well.
                        If Global.Interop.Mimelio.MimelioClient.MimelioAddressRequest.CheckNeedRequest(row.Item("address"), OBVEVO.Common.Settings.Instance.ANewPostAddressForm) Then
                            Dim mimelio As New Global.Interop.Mimelio.MimelioClient.MimelioAddressRequest(
                                OBVEVO.Common.Settings.Instance.ALinkAnalytics,
                                CreditorClaims.LicenseManager2.CurrentLicense.license_id,
                                Nothing)

                            Dim response As Global.Interop.Mimelio.MimelioClient.Model.MimelioAddress =
                                        mimelio.RequestAddressModel(row.Item("address"))
                            If String.IsNullOrEmpty(response.FullAddress) Then
                                needShowInvalidAddrWarning = True
                            Else
                                Dim addrToPrint = mimelio.GetInverseAddressForEnvelope(response)
                                envelopeData.ToAddr = addrToPrint
                            End If
                        Else
                            If OBVEVO.Common.Settings.Instance.ANewPostAddressForm Then
                                needShowInvalidAddrWarning = True
                            End If
                        End If

                    Else
                        envelopeData.ToAddr = String.Empty
                    End If

                    If row.ContainsKey("index") Then
                        Dim crType As String = row.Item("index")

                        envelopeData.ToIndex = crType
                    Else
                        envelopeData.ToIndex = String.Empty
                    End If

                    ' Chooses the short name or the full name of the debtor, depending on the
                    ' envelope sender setting. IIf evaluates both properties before choosing.
                    Dim setManagerTitle As String = IIf(OBVEVO.Common.Settings.Instance.EnvelopeFrom =
                                                        OBVEVO.Common.Settings.EnvelopeFromEnum.НаименованиеДолжникаКраткое OrElse
                                                        OBVEVO.Common.Settings.Instance.EnvelopeFrom =
                                                        OBVEVO.Common.Settings.EnvelopeFromEnum.Псевдоним_должника,
                                                        AMAState.DebtorShortName, AMAState.DebtorName).ToString
                    ' The debtor row is read again for every envelope. FillFromAddress fills the
                    ' sender fields from the manager, the cash manager, the address kind and that
                    ' row.
                    Dim deptorRow As OBVEVO.Data.DeptorDS.DeptorRow = DeptorBO.GetById(_debtorId).Deptor(0)
                    CreditorClaims.EnvelopeBuilder.FillFromAddress(envelopeData, _managerId, _cashManagerId, eEnvelope, deptorRow)

                    ' arrData was sized from rows.Count, so i stays within bounds for every row.
                    arrData(i) = envelopeData
                    i = i + 1
                Next

                ' The warning is shown once for the whole batch, however many addresses failed.
                If needShowInvalidAddrWarning Then
                    CreditorClaims.EnvelopeBuilder.ShowAddressWarning(Nothing)
                End If

                GALRIRIX.PrintEnvelopeAPI.PrintEnvelope.ShowPrintPreview(Me, arrData)
            End If
            Cursor = Cursors.Default
        Catch ex As Exception
            ' The cursor is restored before rethrowing. The new exception carries only a fixed
            ' message for the page.
            Cursor = Cursors.Default
            Throw New Exception("Ошибка при печати конвертов")
        End Try
    End Sub

    Private BWorkerAjax As BackgroundWorker

    ''' <summary>
    ''' Runs a single dialog request through a new worker. The field holds that worker until
    ''' BWorkerAjax_Completed clears it.
    ''' </summary>
    Private Sub BeginBackgroundOperationAsync(args As OBVEVO.WebForms.Model.BwFormArgs)
        BWorkerAjax = New BackgroundWorker
        AddHandler BWorkerAjax.DoWork, AddressOf BWorkerAjax_Run

        AddHandler BWorkerAjax.RunWorkerCompleted,
            AddressOf BWorkerAjax_Completed

        BWorkerAjax.RunWorkerAsync(args)
    End Sub

    Private Sub BWorkerAjax_Run(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim args = CType(e.Argument, OBVEVO.WebForms.Model.BwFormArgs)


        Dim returnValue As New OBVEVO.WebForms.Model.BwFormArgs(args.CallbackId, args.FormName,
                                                                 args.FormOperation, String.Empty)


        Dim strResult As String = String.Empty

        Try
            ' The whole body runs on the UI thread through Invoke, which the folder dialog needs;
            ' the worker thread only waits. A FormName other than OpenFolderDialog leaves Data as
            ' an empty string.
            Me.Invoke(Sub()
                          If args.FormName = "OpenFolderDialog" Then
                              Dim dialog As OBVEVO.Common.CS.UI.Dialogs.FolderBrowserDialogEx =
                                      New OBVEVO.Common.CS.UI.Dialogs.FolderBrowserDialogEx
                              dialog.ShowEditbox = True
                              dialog.Title = "Выбор папки"
                              dialog.RootFolder = Environment.SpecialFolder.MyComputer
                              ' The dialog starts in the page's path if that folder exists,
                              ' otherwise in the generator's output folder.
                              If Directory.Exists(args.Data) Then
                                  dialog.SelectedPath = args.Data
                              Else
                                  dialog.SelectedPath = GetOutcomesFolder()
                              End If
                              dialog.StartPosition = FormStartPosition.CenterParent
                              ' Cancelling the dialog leaves strResult empty. OK with an empty
                              ' selection returns the original path.
                              If dialog.ShowDialog(Me) = DialogResult.OK Then
                                  If Not String.IsNullOrEmpty(dialog.SelectedPath) Then
                                      strResult = dialog.SelectedPath
                                  Else
                                      strResult = args.Data
                                  End If
                              End If
                          End If
                          returnValue.Data = strResult
                          e.Result = returnValue
                      End Sub)
        Catch ex As Exception
            ' Any failure sends the literal text error to the page instead of a path.
            returnValue.Data = "error"
            e.Result = returnValue
        End Try
    End Sub

    Private Sub BWorkerAjax_Completed(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        Try
            ' Sends the result to the page's externalObj.success function with the callback id,
            ' and skips this when the browser handle is gone. Errors here, including reading a
            ' failed worker's result, are only logged.
            Dim args = CType(e.Result, OBVEVO.WebForms.Model.BwFormArgs)

            If WebBrowser.IsHandleCreated Then
                WebBrowser _
                    .InvokeScript("window.externalObj.success", args.CallbackId, args.Data)
            End If
        Catch ex As Exception
            log.ErrorFormat(
                "Во время завершения фоновой операции произошла ошибка: {0}", ex)
        End Try

        ' Handlers are detached and the field cleared, so the next OpenFolderDialog call starts
        ' with a fresh worker.
        RemoveHandler BWorkerAjax.DoWork, AddressOf BWorkerAjax_Run

        RemoveHandler BWorkerAjax.RunWorkerCompleted,
            AddressOf BWorkerAjax_Completed

        BWorkerAjax = Nothing
    End Sub

    Public Function OpenFolderDialog(folderPath As String) As String Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures.IExternalPacketRequestBank.OpenFolderDialog

        ' Returns a new Guid at once as the callback id. The chosen path arrives later through the
        ' script callback with that id, so the page must match the two.
        Dim strResultId = Guid.NewGuid

        Dim args As New OBVEVO.WebForms.Model.BwFormArgs(strResultId, "OpenFolderDialog", String.Empty,
                                                          folderPath)
        BeginBackgroundOperationAsync(args)

        Return strResultId.ToString
    End Function

    Public Function ValidatePath(folderPath As String) As Boolean _
        Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures.
        IExternalPacketRequestBank.ValidatePath
        ' Both folder checks delegate to the generator built in the parameterized constructor.
        Return _worker.FolderExists(folderPath)
    End Function

    Public Function AskAndCreateDirectory(folderPath As String) As Boolean _
        Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures.
        IExternalPacketRequestBank.AskAndCreateDirectory

        Return _worker.ConfirmCreateFolder(folderPath)
    End Function

    Public Sub SaveAsPDF(docNames As String, content As String, saveFolder As String, showOpen As Boolean,
                         saveasone As Boolean, addManagerPassport As Boolean, addCourtDoc As Boolean) _
        Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures.
        IExternalPacketRequestBank.SaveAsPDF
        ' Unlike SaveAsDoc, the work happens inside the generator's GenerateRequests, and closing
        ' the progress window is not wired to cancellation. Using disposes the worker only after
        ' the DoEvents loop sees it finish.
        Using BW As New BackgroundWorker
            BW.WorkerSupportsCancellation = True

            AddHandler BW.DoWork, AddressOf saveByWorkerAs
            AddHandler BW.RunWorkerCompleted,
                Sub(s, ev)
                    ' Only failures are handled here: the progress window is closed and the error
                    ' is logged and shown.
                    If ev.Error IsNot Nothing Then
                        OBVEVO.Common.CS.Progress.CloseP()
                        log.Error("Возникла ошибка при формировании запросов в формате .pdf", ev.Error)
                        OBVEVO.Common.Alert.ErrorMessage(Me, ev.Error)
                    End If
                End Sub

            Dim BkReq As New CreditorClaims.PacketDocumentRequest

            ' docNames is a JSON array of names. content is one document in single-file mode and a
            ' JSON array of documents otherwise, so only one of Content and ContentList is set.
            BkReq.DocNames = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of String))(docNames)

            BkReq.PathToSave = saveFolder
            BkReq.OpenAfterSave = showOpen
            BkReq.SaveAsOne = saveasone
            BkReq.SpouseFIO = String.Empty
            BkReq.AddManagerPassport = addManagerPassport
            BkReq.AddCourtDoc = addCourtDoc
            If saveasone Then
                BkReq.Content = content
            Else
                BkReq.ContentList = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of String))(content)
            End If

            If Not BW.IsBusy Then
                OBVEVO.Common.CS.Progress.Start(Me, "Печать запросов", If(saveasone, "Сохраняем одним файлом", "Сохраняем отдельными файлами"),
                                                 True, False)
                BW.RunWorkerAsync(BkReq)
                ' Statistics are sent as soon as the worker starts, before generation finishes,
                ' under the same section for both operation types.
                SendStatistic()
            End If

            While BW.IsBusy
                Application.DoEvents()
            End While
        End Using
    End Sub

    Private Sub SendStatistic()
        With CType(OBVEVO.UIBase.AMABaseController.Instance, ManagerProcedureForms.MainController)
            .DoSendStatisticToDatamart(Global.Interop.Datamart.DMStatisticSections.Generation_of_05_17_05_18_forms_for_competition_creditors, Nothing)
        End With
    End Sub

    Private Sub saveByWorkerAs(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        ' Any argument that is not a PacketDocumentRequest is ignored. An exception from
        ' GenerateRequests becomes ev.Error in the completion handler.
        Dim bankRequestHelper = TryCast(e.Argument, CreditorClaims.PacketDocumentRequest)
        If bankRequestHelper IsNot Nothing Then _worker.GenerateRequests(bankRequestHelper)
    End Sub

    Public Function GetOutcomesFolder() As String Implements _
        OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures _
        .IExternalPacketRequestBank.GetOutcomesFolder
        Return _worker.GetOutputFolder()
    End Function

    Public Function Ajax(request As String) As String _
        Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures.IExternalPacketRequestBank.Ajax
        ' Forwards the page's request string to the base AjaxRequest and returns its answer
        ' unchanged.
        Return AjaxRequest(request)
    End Function

    Private Function GetdebtorInfo() As OBVEVO.Domain.Debtor.DebtorData.DebtorFullInfo
        Return DeptorBO.GetDebtorInfo(_debtorId)
    End Function

    Private Function GetmanagerInfo() As OBVEVO.Domain.Manager.ManagerData.ManagerFullInfo
        Return ManagerBO.GetManagerInfo(_managerId)
    End Function

    Private Function GetmanagerProcedureInfo() As Object
        Return OBVEVO.Data.BO.ManagerProcedureBO.GetManagerProcedureInfo(_manProcId)
    End Function

    Public Sub OpenFolder(folderPath As String) _
        Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures.IExternalPacketRequestBank.OpenFolder
        _worker.OpenPath(folderPath)
    End Sub

    Private Function BankRequestContent() As Object
        ' Gathers the page data in one model, together with the signature as Base64 and the header
        ' flag for the manager.
        Dim requestContentModel As New BankRequestContentModel _
            With {.DebtorInfo = GetdebtorInfo(), .ManagerInfo = GetmanagerInfo(),
                .ProcedureInfo = GetmanagerProcedureInfo(),
                .Accounts = DeptorAccountBO.GetDebtorAccountsInfo(_debtorId),
                .OperationType = _operationType, .ManagerSign = GetManagerSign(),
                .IsEmptyHeader = Addresses.HeaderDataHelper.IsSpecialDocument(_managerId)}

        Dim ManagerProcedureData = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)

        ' The e-mail stored on the procedure replaces the manager's own e-mail when it is not
        ' empty.
        If Not String.IsNullOrEmpty(ManagerProcedureData.manager_email) Then
            requestContentModel.ManagerInfo.Email = ManagerProcedureData.manager_email
        End If

        Return requestContentModel
    End Function

    ''' <summary>
    ''' Returns the stored signature bytes as Base64, without rescaling. Any failure, including a
    ''' missing manager row, gives an empty string.
    ''' </summary>
    Private Function GetManagerSign() As String
        Try
            Dim managerRow = ManagerBO.GetById(_managerId).Manager(0)
            If Not managerRow.Issign_imageNull Then
                GetManagerSign = Convert.ToBase64String(New IO.MemoryStream(managerRow.sign_image).ToArray)
                Return GetManagerSign
            End If
        Catch
        End Try

        Return String.Empty
    End Function


    ''' <summary>
    ''' The field names map to the JSON keys the page script reads, so renaming a JsonProperty
    ''' changes what the page receives.
    ''' </summary>
    Private Class BankRequestContentModel
        <Newtonsoft.Json.JsonProperty("должник")> Public DebtorInfo As OBVEVO.Domain.Debtor.DebtorData.DebtorFullInfo
        <Newtonsoft.Json.JsonProperty("управляющий")> Public ManagerInfo As OBVEVO.Domain.Manager.ManagerData.ManagerFullInfo
        <Newtonsoft.Json.JsonProperty("процедура")> Public ProcedureInfo As Object
        <Newtonsoft.Json.JsonProperty("счета")> Public Accounts As List(Of Object)
        <Newtonsoft.Json.JsonProperty("типОперации")> Public OperationType As Integer
        <Newtonsoft.Json.JsonProperty("подписьАУ")> Public ManagerSign As String
        <Newtonsoft.Json.JsonProperty("isEmptyHeader")> Public IsEmptyHeader As Boolean
    End Class

    ''' <summary>
    ''' Each value from 0 to 6 is set explicitly, so reordering the members keeps their numbers.
    ''' </summary>
    Private Enum AccountAction As Integer
        GetState = 0
        CloseAddAccounts = 1
        GetUnknownAccounts = 2
        CloseUnknownAccounts = 3
        BlockUnknownAccounts = 4
        BlockAccounts = 5
        AboutClosedAccounts = 6
    End Enum

    Public Function GetMajorBanks() As String Implements _
        OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures _
        .IExternalPacketRequestBank.GetMajorBanks
        ' Refreshes the bank list only while MaxSupportDate is now or later. After that date the
        ' stored list is returned as it is.
        If CreditorClaims.WorkspaceState.MaxSupportDate >= DateTime.Now() Then
            pb.RefreshMajorBanks()
        End If

        Dim items = pb.GetBankInfoForRequest()

        Dim serialized = Newtonsoft.Json.JsonConvert.SerializeObject(items)

        Return serialized
    End Function

    Public Function FindBank(query As String) As String _
        Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures _
        .IExternalPacketRequestBank.FindBank
        ' Searches contacts by text and maps each row to a MajorBankModel through MajorBankHelper.
        ' FindRbnkBank below searches through the bank business object instead.
        Dim infoRows As OBVEVO.Data.ContactDS.ContactDataTable _
            = ContactBO.FindBankByString(query, True).Contact

        Dim models As IEnumerable(Of MajorBankModel) =
                (infoRows.Select(Function(cr) MajorBankHelper.GetBankModel(cr)))

        Dim serialized As String = Newtonsoft.Json.JsonConvert.SerializeObject(models)

        Return serialized
    End Function

    Public Function FindRbnkBank(query As String) As String Implements _
        OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures _
        .IExternalPacketRequestBank.FindRbnkBank
        Dim models = Me.pb.FindBankByQuery(query, True)
        Dim serialized As String = Newtonsoft.Json.JsonConvert.SerializeObject(models)
        Return serialized
    End Function


    Public Function GetBankMimelioOptions() As String _
        Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures _
        .IExternalPacketRequestBank.GetBankMimelioOptions
        ' Returns the company search settings JSON as built by ContactMapper, unchanged.
        Return CreditorClaims.ContactMapper.GetCompanySearchSettingsJson()
    End Function


    Public Function OpenSite(url As String) As String _
            Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures _
            .IExternalPacketRequestBank.OpenSite

        Dim jsonSerializer As New JavaScriptSerializer
        Dim errorMessage As String = String.Empty
        ' Returns JSON with status True on success, or status False with errormessage holding the
        ' exception text when opening fails.
        Try
            Process_Start_IExplore(url)
        Catch ex As Exception
            errorMessage = ex.Message
        End Try

        If String.IsNullOrEmpty(errorMessage) Then
            Return jsonSerializer.Serialize(New With {.status = True})
        Else
            Return jsonSerializer.Serialize(New With {.status = False, .errormessage = errorMessage})
        End If
    End Function

    Private Sub Process_Start_IExplore(url As String)
        ' Opens the URL through the shell first. On failure it logs the error and starts Internet
        ' Explorer directly; an exception from that second attempt reaches OpenSite's handler.
        Try
            Call OBVEVO.Common.WinAPIWrapper.ShellExecute(url)
        Catch ex As Exception
            log.ErrorFormat("Ошибка при открытии сайта dordador.ru. URL: {0}, Сообщение об ошибке: {1}", url, ex.Message)
            Process.Start("iexplore.exe", url)
        End Try
    End Sub

    Public Sub MailToSupport() Implements _
        OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures _
        .IExternalPacketRequestBank.MailToSupport
        ' A mailto URI opens the default mail client addressed to the configured support e-mail.
        Process.Start("mailto:" + OBVEVO.Common.Settings.Instance.SupportEmail)
    End Sub

    Public Sub ShowActivateSupport() Implements _
        OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures.IExternalPacketRequestBank.ShowActivateSupport
        CreditorClaims.LicenseManager.OpenDordadorSite()
    End Sub

    Public Function GetIsTrial() As Boolean _
        Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures _
        .IExternalPacketRequestBank.GetIsTrial
        ' Reads the trial flag of the launcher host on each call.
        Return CreditorClaims.Launcher.Host.IsTrial
    End Function

    Public Sub AlertInfo(message As String) Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures _
        .IExternalPacketRequestBank.AlertInfo
        ' Shows the page's message as an information box owned by this form.
        OBVEVO.Common.Alert.Info(Me, message)
    End Sub


    ''' <summary>
    ''' Replaces the page's signature placeholder with a VML shape for Word. If the markup has an
    ''' img with data-src manager_sign.png, the signature is written to a {documentName}_files
    ''' folder in temp and every placeholder becomes a line break plus a shape tag. The html element
    ''' gets the VML and Office namespaces. Without a placeholder the content is returned unchanged.
    ''' </summary>
    Private Function WriteDocument(content As String, documentName As String,
                               Optional AddManagerPassport As Boolean = True) As String
        Dim image_name As String = "manager_sign.png"
        ' The match needs single quotes and a closing space-slash exactly as written; other forms
        ' of the tag are left alone.
        Dim PatternImg As String = String.Concat("<img data-src='", image_name, "'(.*?) />")
        Dim rxImg As New Regex(PatternImg)
        Dim mcImg = rxImg.Match(content)
        If mcImg.Success Then
            Dim partName = String.Format("{0}_files", documentName)
            Dim filesDirectory = Path.Combine(Path.GetTempPath, partName)
            Dim manSign As System.Drawing.Image
            'создаем папку и файлы
            manSign = OBVEVO.Reports.GeneratorUtil.WriteManagerSignToDisk(_managerId, filesDirectory)
            ' Scaled to the same 110 by 110 box as ImageDictionary.
            Dim imgsize = OBVEVO.Reports.GeneratorUtil.ProportionalScaleImage(manSign, 110, 110)
            'This list will populate the image manifest (filelist.xml)
            Dim imageFileList As New ArrayList()
            Dim replacedContent = String.Concat("<br/>", OBVEVO.Reports.GeneratorUtil.CreateShapeTag(image_name, imgsize.Width,
                                                                                              imgsize.Height,
                                                                                              imageFileList, partName))
            content = Regex.Replace(content, PatternImg, replacedContent)

            content = Regex.Replace(content, "<html",
                                    "<html xmlns:v=""urn:schemas-microsoft-com:vml"" xmlns:o=""urn:schemas-microsoft-com:office:office""")
            ' The file-list and edit-data links and the VML behaviour style are added only once,
            ' and only when a style block exists to anchor them. Regex.Replace inserts them before
            ' every style tag it finds.
            If Not content.Contains("filelist.xml") AndAlso content.Contains("<style>") Then
                Dim vmlMetadata As String = String.Concat("<link rel=""File-List"" href=""", documentName,
                                                           "_files\filelist.xml"">")
                vmlMetadata = String.Concat(vmlMetadata, "<link rel=""Edit-Time-Data"" href=""", documentName,
                                            "_files\editdata.mso"">")
                vmlMetadata += "<!--[if !mso]><style>v\:* {behavior:url(#default#VML);}</style><![endif]-->"
                content = Regex.Replace(content, "<style>", String.Concat(vmlMetadata, "<style>"))
            End If

            ' Without the flag, the shape tags point into the _files folder but no manifest is
            ' written there.
            If AddManagerPassport Then
                OBVEVO.Reports.GeneratorUtil.WriteImageManifest(imageFileList, Nothing, filesDirectory, documentName)
            End If
        End If


        Return content
    End Function

    Public Sub OnAddManagerSign() Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures.IExternalPacketRequestBank.OnAddManagerSign
        ' Only records a statistic when the page adds the manager signature. The document content
        ' is not changed here.
        Dim controller As ManagerProcedureForms.MainController = CType(OBVEVO.UIBase.AMABaseController.Instance, ManagerProcedureForms.MainController)
        With controller
            .DoSendStatisticToDatamart(Global.Interop.Datamart.DMStatisticSections.PacketRequestBanksAddManagerSign, Nothing)
        End With
    End Sub


End Class
End Namespace
