' The form shows an HTML page in its embedded browser and answers that page's script through
' IExternalPacketRequestBank, so that one debtor's procedure can produce packets of requests to
' banks. The parameterised constructor keeps the procedure, manager, debtor and mail-out ids. It
' also builds the package generator and mail-out creator that most later calls hand their work to.
' GetViewContent gives the page a JSON model of debtor, manager, procedure, accounts and
' signature, and the page sends finished HTML back to PrintBank, SaveAsDoc or SaveAsPDF. The save
' calls run a BackgroundWorker while the calling thread pumps messages until it ends. The folder
' dialog is asynchronous and answers through window.externalObj.success with a callback id
' returned earlier.
Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization
Imports Interop.Datamart
Imports Interop.Mimelio.MimelioClient
Imports Interop.Mimelio.MimelioClient.Model
Imports log4net
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports WinAPIWrapper = OBVEVO.Common.CS.WinAPIWrapper
Imports OBVEVO.Common.CS.UI.Dialogs
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports GARTARO.Data.CS.Documents.HtmlToDocument
Imports GARTARO.Data.CS.Documents.HtmlToDocument.Base
Imports GARTARO.Data.CS.MajorBank.BO
Imports OBVEVO.Data.ManagerProcedure.Controllers
Imports OBVEVO.Domain.Debtor.DebtorData
Imports OBVEVO.Domain.Logs
Imports OBVEVO.Domain.Manager.ManagerData
Imports OBVEVO.RecipientsSerialization
Imports OBVEVO.Reports
Imports OBVEVO.Reports.BO
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms
Imports OBVEVO.WebForms.Browsers
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures
Imports OBVEVO.WebForms.Model
Imports ManagerProcedureForms
Imports App.Analytics.Requests
Imports [Assembly].Views

Namespace BackgroundTasks
    ''' <summary>
    ''' Each instance serves one debtor in one procedure. Only the parameterised constructor sets
    ''' the ids, packageGenerator and recipientMailOutCreator, so page calls that use them need an
    ''' instance built that way.
    ''' </summary>
    Public Class PacketRequestBankForm
        Inherits WebBrowserFormBase
        Implements IExternalPacketRequestBank

        ''' <summary>
        ''' One logger is shared by all instances; debug messages sent by the page script also end
        ''' up here.
        ''' </summary>
        Private Shared myLog As ILog = LogManager.GetLogger(GetType(PacketRequestBankForm))

        ''' <summary>
        ''' DB.g_Connection is read when the form is constructed, so the connection must exist
        ''' before any instance is created.
        ''' </summary>
        Private majorBankService As MajorBankBO = New MajorBankBO(DB.g_Connection)
        Private managerProcedureId As System.Guid
        Private managerId As System.Guid
        Private debtorId As System.Guid
        Private mailOutId As System.Guid
        Private debtorName As String
        ''' <summary>
        ''' A value of 1 selects the "information and closing of accounts" variant for the title and
        ''' statistics; any other value is the plain information request. The value is also cast to
        ''' PartyKind for the generator.
        ''' </summary>
        Private operationType As Integer

        ''' <summary>
        ''' A new worker is created on each SaveAsDoc call. The progress-closing handler and
        ''' GenerateNotice always read whichever worker is stored here at that moment.
        ''' </summary>
        Private BackgroundWorkerGenerationNotice As BackgroundWorker

        ''' <summary>
        ''' The signature is scaled proportionally to fit inside this 110 by 110 box, both for Word
        ''' shapes and for images written by the HTML writer.
        ''' </summary>
        Private Const WidthImage As Integer = 110
        Private Const HeightImage As Integer = 110

        ''' <summary>
        ''' This handler is attached to the progress window while a DOC save runs. Closing that
        ''' window only requests cancellation; DoWork and GenerateNotice poll CancellationPending
        ''' and stop at their next check.
        ''' </summary>
        Private printEnvelopeFormClosingEventHandler As FormClosingEventHandler =
            Sub(sender As Object, e As FormClosingEventArgs)
                If BackgroundWorkerGenerationNotice IsNot Nothing AndAlso BackgroundWorkerGenerationNotice.IsBusy Then
                    BackgroundWorkerGenerationNotice.CancelAsync()
                End If
            End Sub

        ''' <summary>
        ''' Images are keyed by the file name that the HTML writer and the img data-src attribute
        ''' refer to; the signature uses "manager_sign.png".
        ''' </summary>
        Private _imageDictionary As New Dictionary(Of String, ImageWithSizeInfo)

        Private ReadOnly packageGenerator As RequestPackageGenerator

        Private ReadOnly recipientMailOutCreator As MailOutCreator

        ''' <summary>
        ''' If the controller singleton is not a MainController, the cast throws; SaveAsDoc and
        ''' PrintEnvelopes read the debtor names and procedure id through this property.
        ''' </summary>
        Private ReadOnly Property CurrentState As WorkspaceState
            Get
                Return CType(AMABaseController.Instance, MainController).AMAState
            End Get
        End Property

        ''' <summary>
        ''' The dictionary is filled lazily on first read. If the manager has no signature, it stays
        ''' empty and the database lookup is repeated on every read. A value set from outside is
        ''' returned as is once it has entries.
        ''' </summary>
        Public Property ImageDictionary As Dictionary(Of String, ImageWithSizeInfo)
            Get
                If _imageDictionary.Count = 0 Then
                    Dim currentManagerId As Guid = managerId
                    Dim managerData = ManagerBO.GetById(currentManagerId)
                    ' The first row is taken, so an unknown managerId gives an empty table and the
                    ' indexer throws.
                    Dim manager = managerData.Manager(0)

                    If Not manager.Issign_imageNull Then
                        Dim img = Image.FromStream(New MemoryStream(manager.sign_image))
                        ' The computed size, not the original pixel size, is stored with the image
                        ' so the writer can size it within the 110 by 110 box.
                        Dim proportionalSize = GeneratorUtil.ProportionalScaleImage(img, WidthImage, HeightImage, 0)

                        _imageDictionary.Add("manager_sign.png", New ImageWithSizeInfo() With {
                            .Image = img,
                            .ProportionalSize = proportionalSize
                        })
                    End If
                End If

                Return _imageDictionary
            End Get
            Set
                _imageDictionary = Value
            End Set
        End Property

        ''' <summary>
        ''' Layout changes are batched between Suspend and Resume. On small screens the client area
        ''' shrinks to 1260 by 630, which equals the minimum height.
        ''' </summary>
        Public Sub ApplyWindowLayout()
            SuspendLayout()
            MinimumSize = New Size(1200, 630)
            ClientSize = New Size(1320, 800)
            If Launcher.IsSmallScreen Then
                ClientSize = New Size(1260, 630)
            End If
            MinimizeBox = False
            StartPosition = FormStartPosition.CenterScreen
            ResumeLayout(False)
        End Sub

        ''' <summary>
        ''' Only layout and title are set here. All ids stay Guid.Empty and packageGenerator stays
        ''' Nothing.
        ''' </summary>
        Public Sub New()
            ApplyWindowLayout()
            Text = "Пакетная генерация запросов в банк"
        End Sub

        Public Sub New(
                       ByVal manProcId As Guid,
                       ByVal currentManagerId As Guid,
                       ByVal currentDebtorId As Guid,
                       ByVal currentMailOutId As Guid,
                       ByVal InProcessOf As Integer)
            ApplyWindowLayout()
            managerProcedureId = manProcId
            debtorId = currentDebtorId
            managerId = currentManagerId
            mailOutId = currentMailOutId
            ' The debtor name becomes part of every generated file name, in PrintBank and in both
            ' naming branches of SaveAsDoc.
            debtorName =
                DeptorBO.GetDeptorName(debtorId, Nothing, Nothing)
            operationType = InProcessOf

            ' A current manager is required. If WorkspaceState.CurrentUser is Nothing, .Value throws
            ' and the form is not built.
            Dim signedManagerId As Guid? = WorkspaceState.CurrentUser?.Id
            ' The generator receives the operation type cast to PartyKind and the signed-in user's
            ' id, not the procedure's managerId field.
            packageGenerator = New ManagerDocumentRequestBuilder(
                                                                 Me, manProcId, debtorId,
                                                                 signedManagerId.Value,
                                                                 CType(InProcessOf, PartyKind))

            recipientMailOutCreator = New MailOutCreator(Me, manProcId)


            ' The default title is the information request; an operation type of 1 replaces it
            ' with the closing-accounts variant.
            Text = "Пакетная генерация запросов в банк — запрос сведений по счетам"
            If operationType = 1 Then
                Text = "Пакетная генерация запросов в банк — запрос сведений и закрытие счетов"
            End If

        End Sub

        Public Sub PacketRequestBankForm_Load(sender As Object, _e As EventArgs) Handles MyBase.Load
            ' The page is loaded from the same file that LoadPacketRequestBankForm returns as
            ' text, so both always serve the same markup.
            Me.WebBrowser.Navigate(PathHelper.DebtorBankPacketRequest)
            Me.SetContextMenuItemForInputElement()
            Me.SendScreenToGoogleAnalitycs(Me.Text)
        End Sub

        Public Overrides Function GetFormName() As String
            Return "srequestbank"
        End Function

        Public Sub LogDebug(message As String) Implements IExternalPacketRequestBank.LogDebug
            ' Messages are prefixed with "js-debug:" so that entries from the page script can be
            ' told apart in the log.
            myLog.DebugFormat("js-debug: {0}", message)
        End Sub

#Region "Implementation of IExternalPacketRequestBank"
        Public Function GetViewName() As String Implements IExternalPacketRequestBank.GetViewName
            Return "SRequestBank"
        End Function
        Public Function GetViewContent() As String Implements IExternalPacketRequestBank.GetViewContent
            ' Newtonsoft is used here, not JavaScriptSerializer, because the JsonProperty
            ' attributes on BankRequestContentModel set the keys that the page reads.
            Dim content = GetBankRequestContent()
            Return JsonConvert.SerializeObject(content)
        End Function

        ''' <summary>
        ''' The page's own markup, as LoadPacketRequestForm gives it for the packet request page.
        ''' </summary>
        Public Function LoadPacketRequestBankForm() As String Implements IExternalPacketRequestBank.LoadPacketRequestBankForm
            Return File.ReadAllText(PathHelper.DebtorBankPacketRequest)
        End Function

        Public Function GetDataFromLookup(organizationType As String) As String Implements IExternalPacketRequestBank.GetDataFromLookup
            ' The organisation lookup is shared with PacketRequestForm, so both pages get the same
            ' list for a given organizationType.
            Return Global.ManagerProcedureForms.PacketRequestForm.SelectOrganization(organizationType)
        End Function

        ''' <summary>
        ''' A null mask and a whitespace-only mask both give an empty string; any other mask is
        ''' returned untrimmed. A missing procedure row or any other failure comes out as an
        ''' exception with a fixed message.
        ''' </summary>
        Public Function GetMaskMailOut() As String Implements IExternalPacketRequestBank.GetMaskMailOut
            Dim maskMailOut As String = ""
            Try
                Dim managerProcedureDs = ManagerProcedureBO.GetByManProcId(managerProcedureId)
                Dim managerProcedure = managerProcedureDs.ManagerProcedure(0)

                If managerProcedure.Ismask_mail_outNull _
                    OrElse String.IsNullOrEmpty(managerProcedure.mask_mail_out.Trim) Then
                    maskMailOut = String.Empty
                Else
                    maskMailOut = managerProcedure.mask_mail_out
                End If


            Catch ex As Exception
                Throw New Exception("Ошибка при получении маски исходящих")
            End Try
            Return maskMailOut
        End Function

        ''' <summary>
        ''' Three numbers are returned as one JSON object whose keys are the anonymous type's member
        ''' names. For example, if the next free number is 15, then maxMailOutNumber is 14, next to
        ''' the total mail-out count and the count for the current year from SimpleTimeProvider.
        ''' </summary>
        Function GetLastMailOutNumber() As String Implements IExternalPacketRequestBank.GetLastMailOutNumber
            Try
                Dim currentManagerProcedureId As Guid = Me.managerProcedureId
                Dim timeProvider As ITimeProvider = New SimpleTimeProvider()

                Dim maxMailOutNumber As Long = MailOutBO.GetNextMailNumberSimply(currentManagerProcedureId) - 1
                Dim mailOutCount As Long = MailOutBO.GetCountMail(currentManagerProcedureId)
                Dim mailOutCountInYear As Long = MailOutBO.GetCountMailInYear(currentManagerProcedureId, timeProvider)

                Dim js As JavaScriptSerializer = New JavaScriptSerializer()
                Return js.Serialize(New With {
                                    Key maxMailOutNumber,
                                    Key mailOutCount,
                                    Key mailOutCountInYear
                                    })
            Catch ex As Exception
                Throw New Exception("Ошибка при получении последнего номера исходящего")
            End Try
        End Function
        ''' <summary>
        ''' The signature img tag is swapped for a Word shape, the HTML is written as UTF-8 to a
        ''' temp file, and the file is sent to printing through Word. Date ticks in the name keep
        ''' repeated prints from reusing one file.
        ''' </summary>
        Public Sub PrintBank(ByVal bankCardNum As String) Implements IExternalPacketRequestBank.PrintBank
            Dim fileName = "Пакет_запросов_в_банк_для_" & PathHelper2.ReplaceInvalidChars(debtorName, "_"c) & "_" & Date.UtcNow.Ticks.ToString()
            Dim pathDoc As String = Path.Combine(Path.GetTempPath, String.Format("{0}.html", fileName))

            ' From here on the parameter holds the converted HTML. withLinkStyle False means no
            ' image manifest is written for this printed copy.
            bankCardNum = SaveWithOutImage(bankCardNum, fileName, False)

            Using sr As StreamWriter = New StreamWriter(pathDoc, False, Encoding.UTF8)
                sr.Write(bankCardNum)
            End Using
            ComBO.PrintHtmlWordDocument(pathDoc, Nothing, False, Nothing)

            ' Statistics are sent after printing has been started, choosing the section by
            ' operation type in the same way the title does.
            With CType(AMABaseController.Instance, MainController)
                If operationType = 1 Then
                    .DoSendStatisticToDatamart(DMStatisticSections.Generating_requests_to_bank_for_requesting_information_and_closure_accounts, Nothing)
                Else
                    .DoSendStatisticToDatamart(DMStatisticSections.Generating_requests_to_bank_for_requesting_information, Nothing)
                End If
            End With

        End Sub

        Public Sub AddToMailOut(ByVal mailDataJSON As String) Implements IExternalPacketRequestBank.AddToMailOut
            ' The page sends a JSON array of recipients; each recipient becomes an outgoing mail
            ' record for the procedure, with the party kind fixed to Bank.
            Dim models = JsonConvert.DeserializeObject(Of RecipientsModel())(mailDataJSON)
            recipientMailOutCreator.CreateRecipientMailOuts(models, True, False, String.Empty, PartyKind.Bank, Global.App.Tuples.RequestDescriptionBuilder.SpouseRelation.None, Nothing, Guid.Empty)
        End Sub

        ''' <summary>
        ''' Generates one or many DOC files on a background worker while this call blocks the page
        ''' until the worker ends. Closing the progress window cancels the work and removes any
        ''' files already made.
        ''' </summary>
        Public Sub SaveAsDoc(ByVal docNamesJson As String, ByVal bankCardNum As String, ByVal targetFolder As String, ByVal open As Boolean, ByVal isOneDoc As Boolean, ByVal addManagerPass As Boolean) Implements IExternalPacketRequestBank.SaveAsDoc
            BackgroundWorkerGenerationNotice = New BackgroundWorker
            BackgroundWorkerGenerationNotice.WorkerSupportsCancellation = True
            Dim pr = True
            Dim frmProgress As Progress = Nothing
            AddHandler BackgroundWorkerGenerationNotice.DoWork,
                Sub(sender, _e)
                    Try
                        ' The worker runs off the UI thread, so the form's cursor and Enabled
                        ' state are changed through Invoke; the form stays disabled until
                        ' RunWorkerCompleted restores it.
                        Invoke(Sub()
                                   Cursor = Cursors.WaitCursor
                                   Enabled = False
                               End Sub)
                        If BackgroundWorkerGenerationNotice.CancellationPending Then
                            pr = False
                            Return
                        End If

                        Dim docNames As String() = JsonConvert.DeserializeObject(Of String())(docNamesJson)
                        Dim pathList As List(Of String) = New List(Of String)
                        ' With isOneDoc, bankCardNum is one HTML string saved under a name built
                        ' from the debtor name. Otherwise it is a JSON array of HTML strings.
                        If isOneDoc Then
                            ' The file name is built in three steps: invalid characters become
                            ' underscores, underscores are trimmed from both ends, then spaces
                            ' become underscores. For a debtor "Ivanov Ivan" the result ends in
                            ' "_для_Ivanov_Ivan".
                            Dim fnm = String.Format("Пакет_запросов_в_банк_для_{0}", PathHelper2.ReplaceInvalidChars(debtorName, "_"c))
                            fnm = fnm.Trim("_"c)
                            fnm = fnm.Replace(" ", "_")

                            Dim resultPath = GenerateNotice(fnm, targetFolder, bankCardNum, addManagerPass)
                            pathList.Add(resultPath)
                        Else
                            Dim bankCardNums As String() = JsonConvert.DeserializeObject(Of String())(bankCardNum)
                            ' Zip pairs each HTML string with the name at the same index and stops
                            ' at the shorter array. Three contents with two names give two files.
                            Dim resultPath = bankCardNums.Zip(docNames,
                                Function(content, docName)
                                    docName = PathHelper2.ReplaceInvalidChars(docName, "_"c)
                                    docName = docName.Trim("_"c)
                                    docName = docName.Replace(" ", "_")
                                    Return GenerateNotice(docName, targetFolder, content, addManagerPass)
                                End Function).ToList
                            pathList = resultPath
                        End If
                        ' GenerateNotice returns Nothing when it is cancelled, so only non-null
                        ' paths are considered. Files that were already written are deleted so
                        ' that a cancelled run leaves nothing in the target folder.
                        If BackgroundWorkerGenerationNotice.CancellationPending Then
                            For Each docPath As String In pathList.Where(Function(item) item IsNot Nothing)
                                If File.Exists(docPath) Then
                                    File.Delete(docPath)
                                End If
                            Next
                            Return
                        End If
                        If open AndAlso pathList.Any() Then
                            ' The "/select," argument makes Explorer open the folder with the
                            ' first generated file highlighted.
                            Dim psi = String.Concat("/select, """, pathList.First(), """")
                            Process.Start("explorer", psi)
                        End If

                        ' If no user is signed in, .Value throws; the Catch below then shows the
                        ' error, even though the files have already been written.
                        Dim currentId As Guid = (WorkspaceState.CurrentUser?.Id).Value
                        Dim currentProcedureDebtorName = $"Пакет_запросов_в_банк_для_{PathHelper2.ReplaceInvalidChars(debtorName, "_"c)}"
                        Dim procedureID = CurrentState.ManProcId
                        ' The log records the procedure from the workspace state, not this form's
                        ' field, and the folder of the first path only.
                        LogsController.AddInfoToLogAboutGenerationDocument(procedureID, currentId, currentProcedureDebtorName, Path.GetDirectoryName(pathList.FirstOrDefault()), Guid.Empty,
                                                                           ActionType.GenerateDocument, SectionType.Documents, "Document")
                    Catch ex As Exception
                        ' The error is shown through Invoke because this code runs on the worker
                        ' thread, and it is also written to the log.
                        pr = False
                        Invoke(Sub() Alert.ErrorMessage(Me, ex))
                        myLog.Error("Возникла ошибка при формировании уведомлений в формате .doc", ex)
                    End Try
                End Sub

            ' The handler is unhooked before closing, so a later close of a progress window cannot
            ' cancel a worker that has already finished. Cursor and Enabled are restored whether
            ' the work ended normally, failed or was cancelled.
            AddHandler BackgroundWorkerGenerationNotice.RunWorkerCompleted,
                Sub(sender, _e)
                    RemoveHandler frmProgress.FormClosing, printEnvelopeFormClosingEventHandler
                    Progress.CloseP()
                    Cursor = Cursors.Default
                    Enabled = True
                End Sub

            ' The worker was just created, so it is never busy here and this branch always runs.
            ' DoWork reads its inputs from the closure, not from the argument passed to
            ' RunWorkerAsync.
            If BackgroundWorkerGenerationNotice.IsBusy <> True Then
                frmProgress = Progress.Start(Me, "Уведомление кредиторов о введении процедуры",
                                             "Формируем название файла", True, False)
                AddHandler frmProgress.FormClosing, printEnvelopeFormClosingEventHandler
                BackgroundWorkerGenerationNotice.RunWorkerAsync(bankCardNum)
                With CType(AMABaseController.Instance, MainController)
                    If operationType = 1 Then
                        .DoSendStatisticToDatamart(DMStatisticSections.Generate_requests_to_bank_and_close_accounts, Nothing)
                    Else
                        .DoSendStatisticToDatamart(DMStatisticSections.Generating_requests_to_bank_and_save, Nothing)
                    End If
                End With
            End If
            ' The page script waits for SaveAsDoc to return. DoEvents keeps the form painting and
            ' lets RunWorkerCompleted run, but it also lets other page calls run before this one
            ' returns.
            While BackgroundWorkerGenerationNotice.IsBusy
                Application.DoEvents()
            End While


        End Sub

        ''' <summary>
        ''' Returns Nothing if cancelled. Otherwise it returns the path in the target folder when
        ''' that path is at most 254 characters long, or else the converted file in its temporary
        ''' location.
        ''' </summary>
        Private Function GenerateNotice(ByVal fileName As String, ByVal folderPath As String, ByVal bankCardNum As String, ByVal addManagerPass As Boolean) As String
            If BackgroundWorkerGenerationNotice.CancellationPending Then
                Return Nothing
            End If
            ' addManagerPass decides whether the signature images go into the HTML; the HTML is
            ' then converted to a Word file.
            Dim htmlPath As String = SaveWithImage(bankCardNum, addManagerPass, fileName)
            Dim wordPath As String = ComBO.HtmlToWord(htmlPath, True, False)
            If BackgroundWorkerGenerationNotice.CancellationPending Then
                Try
                    ' On cancellation after conversion, the temporary HTML folder is removed; a
                    ' failure there is only logged so that cancelling still completes.
                    Directory.Delete(Path.GetDirectoryName(htmlPath), True)
                Catch ex As Exception
                    myLog.ErrorFormat("Ошибка при отмене процесса генерации: {0}", ex.Message)
                End Try
                Return Nothing
            End If
            Directory.CreateDirectory(folderPath)
            ' ChangeExtension replaces any text after the last dot, so a name with dots in it can
            ' lose its final segment.
            fileName = Path.ChangeExtension(fileName, ".doc")
            Dim pathFile As String = Path.Combine(folderPath, fileName)
            ' A free name is chosen before copying, so an existing document is not overwritten
            ' even though File.Copy allows overwriting.
            pathFile = GetNameForFile(pathFile)
            If pathFile.Length <= 254 Then
                File.Copy(wordPath, pathFile, True)
                ' After a successful copy, the temporary folder of the Word file is deleted; on
                ' the long-path branch it is kept, because the returned path points into it.
                Directory.Delete(Path.GetDirectoryName(wordPath), True)
                Return pathFile
            End If
            Return wordPath
        End Function

        ''' <summary>
        ''' Adds or replaces a numeric suffix before the extension until no file with that name
        ''' exists. If "a.doc" exists the result is "a_1.doc"; if that also exists, the regex finds
        ''' "_1" and the next try is "a_2.doc".
        ''' </summary>
        Private Function GetNameForFile(ByVal filePath As String) As String
            Dim num As Integer = 0
            Dim result As String = filePath
            Dim format As String = Path.GetExtension(filePath)
            ' The lookahead matches "_digits" right before the final extension. A name that
            ' already ends in "_5.doc" has that number replaced, starting again from 1, rather
            ' than gaining a second suffix.
            Dim numberRegex As Regex = New Regex("_\d+(?=.\w+$)")

            While File.Exists(result)
                num += 1

                If numberRegex.IsMatch(result) Then
                    result = numberRegex.Replace(result, String.Format("_{0}", num))
                Else
                    result = result.Replace(format, String.Format("_{0}{1}", num, format))
                End If
            End While

            Return result
        End Function

        ''' <summary>
        ''' The boolean decides whether ImageDictionary is passed, which makes the writer embed the
        ''' manager's signature. The result is the path of the written document.
        ''' </summary>
        Private Function SaveWithImage(ByVal content As String, ByVal open As Boolean, ByVal fileName As String) As String
            ' The temp path is taken before ".html" is added, so the output location is named
            ' after the bare file name.
            Dim tempPath As String = Path.Combine(Path.GetTempPath(), fileName)

            If Not Path.HasExtension(fileName) Then
                fileName = Path.ChangeExtension(fileName, ".html")
            End If
            Dim pdftmlToDocumentWritter As BaseHtmlToDocumentWritter = New PrintHtmlDocument()
            Dim outFile = pdftmlToDocumentWritter.WriteDocument(content, tempPath, fileName, If(open, ImageDictionary, Nothing))
            content = outFile
            Return content
        End Function
#End Region

        ''' <summary>
        ''' Builds envelope data from a JSON list of objects with optional "name", "address" and
        ''' "index" keys, then shows one print preview for all of them. The optional integer is cast
        ''' to AddressKind and used for the sender block. Any failure resets the cursor and is
        ''' rethrown with the original exception as its inner exception.
        ''' </summary>
        Public Sub PrintEnvelopes(ByVal _addresses As String, Optional ByVal empty As Integer = -1) Implements IExternalPacketRequestBank.PrintEnvelopes
            Try

                Dim envelopeKind As AddressKind = CType(empty, AddressKind)
                Cursor = Cursors.WaitCursor
                Dim serializer As New JavaScriptSerializer
                Dim _adr = serializer.Deserialize(Of List(Of Dictionary(Of String, String)))(_addresses)
                Dim emptyAddress = False

                ' An empty list shows no preview; the cursor is still reset below.
                If (_adr.Count > 0) Then

                    ' The array is sized to the list's count and filled in list order through i.
                    Dim arEnv(_adr.Count() - 1) As GALRIRIX.PrintEnvelope.Data, EnvRecord As GALRIRIX.PrintEnvelope.Data
                    Dim SpouseFIOField As String

                    Dim i As Integer = 0
                    For Each ItemDictionary As Dictionary(Of String, String) In _adr
                        EnvRecord = New GALRIRIX.PrintEnvelope.Data()
                        If ItemDictionary.ContainsKey("name") Then
                            Dim nameItemDictionary = ItemDictionary("name")
                            EnvRecord.ToName = nameItemDictionary

                            If Settings.Instance.AUseMorpher Then
                                ' Names with straight or angle quotes are left as they are, since
                                ' the morphology step is skipped for them.
                                If (nameItemDictionary.IndexOf(""""c) = -1) AndAlso
                                   (nameItemDictionary.IndexOf("«") = -1) AndAlso
                                   (nameItemDictionary.IndexOf("»") = -1) Then
                                    Dim Склоняемое As Slepov.Russian.Morpher.IСклоняемое =
                                        New Slepov.Russian.Morpher.Склонятель().Проанализировать(nameItemDictionary)
                                    If Склоняемое IsNot Nothing Then

                                        ' Only names that the analyser marks as personal names are
                                        ' put in the dative case. The prefixes "ИП " and "ООО "
                                        ' force the original text to be kept even then.
                                        Dim ТипОбъекта = Склоняемое.ЯвляетсяФИО
                                        If nameItemDictionary.StartsWith("ИП ") OrElse
                                           nameItemDictionary.StartsWith("ООО ") Then
                                            ТипОбъекта = False
                                        End If
                                        EnvRecord.ToName = CStr(IIf(ТипОбъекта, Склоняемое.Дательный, nameItemDictionary))
                                    End If

                                End If
                            End If
                        Else
                            EnvRecord.ToName = String.Empty
                        End If

                        If ItemDictionary.ContainsKey("address") AndAlso Not String.IsNullOrEmpty(ItemDictionary("address")) Then
                            EnvRecord.ToAddr = ItemDictionary("address")
                            ' The raw address is always set first. If a lookup is needed and
                            ' returns a full address, the envelope gets the converted form;
                            ' otherwise the raw address stays and a warning is flagged. With the
                            ' new address form enabled, an address that needs no lookup is flagged
                            ' too.
                            If MimelioAddressRequest.CheckNeedRequest(ItemDictionary("address"), OBVEVO.Common.Settings.Instance.ANewPostAddressForm) Then
                                Dim request As MimelioAddressRequest = New MimelioAddressRequest(OBVEVO.Common.Settings.Instance.ALinkAnalytics, LicenseManager2.CurrentLicense.license_id, Nothing)
                                Dim addressFound As MimelioAddress = request.RequestAddressModel(ItemDictionary("address"))
                                If Not String.IsNullOrEmpty(addressFound.FullAddress) Then
                                    Dim converted = request.GetInverseAddressForEnvelope(addressFound)
                                    EnvRecord.ToAddr = converted
                                Else
                                    emptyAddress = True
                                End If
                            Else
                                If OBVEVO.Common.Settings.Instance.ANewPostAddressForm Then
                                    emptyAddress = True
                                End If
                            End If
                        Else
                            EnvRecord.ToAddr = String.Empty
                        End If

                        If ItemDictionary.ContainsKey("index") Then
                            EnvRecord.ToIndex = ItemDictionary("index")
                        Else
                            EnvRecord.ToIndex = String.Empty
                        End If

                        SpouseFIOField =
                            IIf(OBVEVO.Common.Settings.Instance.EnvelopeFrom = OBVEVO.Common.Settings.EnvelopeFromEnum.
                                             ManagerDeptor2 OrElse
                                         OBVEVO.Common.Settings.Instance.EnvelopeFrom = OBVEVO.Common.Settings.EnvelopeFromEnum.
                                             ManagerDeptor2Short, CurrentState.DebtorShortName, CurrentState.DebtorName).
                                ToString()

                        ' The debtor row is read again for each envelope and passed with manager,
                        ' mail-out and address kind to fill in the sender side.
                        Dim deptor = DeptorBO.GetById(Me.debtorId).Deptor(0)
                        EnvelopeBuilder.FillSenderEnvelope(EnvRecord, managerId, mailOutId, envelopeKind, deptor)

                        arEnv(i) = EnvRecord
                        i += 1
                    Next

                    ' A single warning is shown after the loop, however many addresses could not
                    ' be resolved.
                    If emptyAddress Then
                        EnvelopeBuilder.ShowAddressWarning(Nothing)
                    End If
                    GALRIRIX.PrintEnvelopeAPI.PrintEnvelope.ShowPrintPreview(Me, arEnv)
                End If
                Cursor = Cursors.Default
            Catch ex As Exception
                Cursor = Cursors.Default
                Throw New Exception("Ошибка при печати конвертов", ex)
            End Try
        End Sub

#Region "работа с диалогом открытия каталога"
        ''' <summary>
        ''' This field holds the folder dialog's worker. It is cleared when the worker completes, so
        ''' each dialog request gets a new one.
        ''' </summary>
        Private BackgroundWorkerOpenFolderDialog As BackgroundWorker
        Private Sub RunOpenListDocumentsFromArg(ByVal array As BwFormArgs)
            BackgroundWorkerOpenFolderDialog = New BackgroundWorker
            AddHandler BackgroundWorkerOpenFolderDialog.DoWork, AddressOf OpenFolderDialogDoWork
            AddHandler BackgroundWorkerOpenFolderDialog.RunWorkerCompleted, AddressOf OpenFolderDialogRunWorkerCompleted
            BackgroundWorkerOpenFolderDialog.RunWorkerAsync(array)

        End Sub
        ''' <summary>
        ''' The dialog must run on the UI thread, so the whole body is marshalled with Invoke and
        ''' the worker thread waits until the dialog closes. Data ends as the chosen path, the start
        ''' path if the dialog returns an empty selection, an empty string on cancel, or "error" on
        ''' an exception.
        ''' </summary>
        Private Sub OpenFolderDialogDoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs)

            Dim formArgs = DirectCast(e.Argument, BwFormArgs)
            Dim result = New BwFormArgs(formArgs.CallbackId, formArgs.FormName, formArgs.FormOperation, String.Empty)
            Dim lastPath As String = String.Empty

            Try
                Invoke(Sub()
                           Select Case formArgs.FormName
                               Case "OpenFolderDialog"

                                   Dim dlg As OBVEVO.Common.CS.UI.Dialogs.FolderBrowserDialogEx = New OBVEVO.Common.CS.UI.Dialogs.FolderBrowserDialogEx

                                   dlg.ShowEditbox = True

                                   dlg.Title = "Выбор папки"
                                   dlg.RootFolder = Environment.SpecialFolder.MyComputer
                                   ' The dialog starts at the path the page supplied if that path
                                   ' exists, and otherwise at the generator's output folder.
                                   If (Directory.Exists(formArgs.Data)) Then
                                       dlg.SelectedPath = formArgs.Data
                                   Else
                                       dlg.SelectedPath = GetOutcomesFolder()
                                   End If
                                   dlg.StartPosition = FormStartPosition.CenterParent

                                   If dlg.ShowDialog(Me) = DialogResult.OK Then
                                       If Not String.IsNullOrEmpty(dlg.SelectedPath) Then
                                           lastPath = dlg.SelectedPath
                                       Else
                                           lastPath = formArgs.Data
                                       End If
                                   End If
                           End Select

                           result.Data = lastPath
                           e.Result = result
                       End Sub)
            Catch ex As Exception
                result.Data = "error"
                e.Result = result
            End Try

        End Sub
        ''' <summary>
        ''' The result reaches the page through window.externalObj.success with the callback id that
        ''' OpenFolderDialog returned earlier; nothing is sent if the browser has no handle.
        ''' Failures here are only logged, and the handlers are always removed afterwards.
        ''' </summary>
        Private Sub OpenFolderDialogRunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
            Try
                Dim result = DirectCast(e.Result, BwFormArgs)
                If WebBrowser.IsHandleCreated Then
                    WebBrowser.InvokeScript("window.externalObj.success", result.CallbackId, result.Data)
                End If
            Catch ex As Exception
                myLog.ErrorFormat("Во время завершения фоновой операции произошла ошибка: {0}", ex)

            End Try
            RemoveHandler BackgroundWorkerOpenFolderDialog.DoWork, AddressOf OpenFolderDialogDoWork
            RemoveHandler BackgroundWorkerOpenFolderDialog.RunWorkerCompleted, AddressOf OpenFolderDialogRunWorkerCompleted
            BackgroundWorkerOpenFolderDialog = Nothing
        End Sub
#End Region

        ''' <summary>
        ''' The call returns at once with a new id. The chosen folder arrives later through the
        ''' success callback, which the page matches by this id.
        ''' </summary>
        Public Function OpenFolderDialog(ByVal startPath As String) As String Implements IExternalPacketRequestBank.OpenFolderDialog
            Dim callbackId As Guid = Guid.NewGuid
            Dim workerArgs As BwFormArgs = New BwFormArgs(callbackId, "OpenFolderDialog", String.Empty, startPath)
            RunOpenListDocumentsFromArg(workerArgs)
            Return callbackId.ToString()
        End Function

        Public Function ValidatePath(ByVal startPath As String) As Boolean Implements IExternalPacketRequestBank.ValidatePath
            ' Both path checks are handed to the generator; AskAndCreateDirectory may create the
            ' folder, while ValidatePath only tests for it.
            Return packageGenerator.FolderExists(startPath)

        End Function

        Public Function AskAndCreateDirectory(ByVal startPath As String) As Boolean Implements IExternalPacketRequestBank.AskAndCreateDirectory
            Return packageGenerator.EnsureFolderExists(startPath)
        End Function


        ''' <summary>
        ''' PDF saving follows the same blocking pattern as SaveAsDoc, but the generation itself is
        ''' done by packageGenerator.Generate. The Using block disposes the worker only after the
        ''' wait loop ends.
        ''' </summary>
        Public Sub SaveAsPDF(ByVal docNamesJson As String, ByVal bankCardNum As String, ByVal pathToSave As String, ByVal openAfterSave As Boolean, ByVal saveAsOne As Boolean, ByVal addManagerPassport As Boolean, ByVal courtDoc As Boolean) Implements IExternalPacketRequestBank.SaveAsPDF
            Using bw As New BackgroundWorker
                bw.WorkerSupportsCancellation = True
                AddHandler bw.DoWork, AddressOf BwGeneratePDF_DoWork
                AddHandler bw.RunWorkerCompleted,
                    Sub(s, ev)
                        ' Only the error path closes the progress window here and reports the
                        ' error; on success this handler does nothing.
                        If ev.Error IsNot Nothing Then
                            Progress.CloseP()
                            myLog.Error("Возникла ошибка при формировании запросов в формате .pdf", ev.Error)
                            Alert.ErrorMessage(Me, ev.Error)
                        End If
                    End Sub
                Dim bwInputPrintArgs As New CreditorClaims.PacketDocumentRequest()
                bwInputPrintArgs.DocNames = JsonConvert.DeserializeObject(Of List(Of String))(docNamesJson)
                bwInputPrintArgs.PathToSave = pathToSave
                bwInputPrintArgs.OpenAfterSave = openAfterSave
                bwInputPrintArgs.SaveAsOne = saveAsOne
                bwInputPrintArgs.SpouseFIO = String.Empty
                bwInputPrintArgs.AddManagerPassport = addManagerPassport
                bwInputPrintArgs.AddCourtDoc = courtDoc
                ' For a single file the HTML is passed as it is; for separate files bankCardNum is
                ' a JSON array of HTML strings matched by index with DocNames.
                If saveAsOne Then
                    bwInputPrintArgs.Content = bankCardNum
                Else
                    bwInputPrintArgs.ContentList = JsonConvert.DeserializeObject(Of List(Of String))(bankCardNum)
                End If

                ' The worker is new, so it is never busy here; statistics are sent right after the
                ' start, before the result is known.
                If bw.IsBusy <> True Then
                    Progress.Start(Me, "Печать запросов", If(saveAsOne, "Сохраняем одним файлом", "Сохраняем отдельными файлами"),
                                   True, False)
                    bw.RunWorkerAsync(bwInputPrintArgs)
                    SendStatisticAfterPrintReports()
                End If
                ' The caller is blocked until generation ends, while DoEvents keeps the UI and the
                ' completion handler running.
                While bw.IsBusy
                    Application.DoEvents()
                End While


            End Using

        End Sub

        Private Sub SendStatisticAfterPrintReports()
            With CType(AMABaseController.Instance, MainController)

                .DoSendStatisticToDatamart(DMStatisticSections.Generation_of_05_17_05_18_forms_for_competition_creditors, Nothing)
            End With
        End Sub

        Private Sub BwGeneratePDF_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs)
            ' An argument of any other type is skipped without error. Exceptions from Generate end
            ' up in ev.Error for the completion handler.
            Dim bwInputPrintArgs = TryCast(e.Argument, CreditorClaims.PacketDocumentRequest)
            If bwInputPrintArgs IsNot Nothing Then
                packageGenerator.Generate(bwInputPrintArgs)
            End If
        End Sub

        Public Function GetOutcomesFolder() As String Implements IExternalPacketRequestBank.GetOutcomesFolder
            Return packageGenerator.CreateOutputFolder()
        End Function

        ''' <summary>
        ''' The page's generic requests are passed on to the base form's AjaxRequest without change.
        ''' </summary>
        Public Function Ajax(actionOrJson As String) As String Implements IExternalPacketRequestBank.Ajax
            Return AjaxRequest(actionOrJson)
        End Function

        ''' <summary>
        ''' The JsonProperty names are the keys the page script reads, so renaming them breaks the
        ''' page.
        ''' </summary>
        Private Class BankRequestContentModel
            <JsonProperty("должник")>
            Public DebtorInfo As DebtorFullInfo
            <JsonProperty("управляющий")>
            Public ManagerInfo As ManagerFullInfo
            <JsonProperty("процедура")>
            Public ProcedureInfo As Object
            <JsonProperty("счета")>
            Public Accounts As List(Of Object)
            <JsonProperty("типОперации")>
            Public OperationType As Integer
            <JsonProperty("подписьАУ")>
            Public ManagerSign As String
            <JsonProperty("isEmptyHeader")>
            Public IsEmptyHeader As Boolean
        End Class

        Private Function GetDebtorModel() As DebtorFullInfo
            Dim currentDebtorId As Guid = Me.debtorId
            Return DeptorBO.GetDebtorInfo(currentDebtorId)
        End Function

        Private Function GetManagerModel() As ManagerFullInfo
            Dim currentManagerId As Guid = Me.managerId
            Return ManagerBO.GetManagerInfo(currentManagerId)
        End Function

        Private Function GetProcedureModel() As Object
            Dim currentManagerProcedureId As Guid = Me.managerProcedureId
            Return OBVEVO.Data.BO.ManagerProcedureBO.GetManagerProcedureInfo(currentManagerProcedureId)
        End Function

        Public Sub OpenFolder(startPath As String) Implements IExternalPacketRequestBank.OpenFolder
            packageGenerator.OpenPath(startPath)
        End Sub

#Region "Запрос сведений по счетам"
        Private Enum AccountOperation As Integer
            GetState = 0
            CloseAddAccounts = 1
            GetUnknownAccounts = 2
            CloseUnknownAccounts = 3
            BlockUnknownAccounts = 4
            BlockAccounts = 5
            AboutClosedAccounts = 6
        End Enum

        ''' <summary>
        ''' Collects everything the page needs into one object. A non-empty email stored on the
        ''' procedure replaces the manager's own email in the result.
        ''' </summary>
        Private Function GetBankRequestContent() As Object
            Dim content = New BankRequestContentModel With {
                                   .DebtorInfo = GetDebtorModel(),
                                   .ManagerInfo = GetManagerModel(),
                                   .ProcedureInfo = GetProcedureModel(),
                                   .Accounts = CType(DeptorAccountBO.GetDebtorAccountsInfo(Me.debtorId), List(Of Object)),
                                   .OperationType = Me.operationType,
                                   .ManagerSign = GetManagerSignBase64(),
                                   .IsEmptyHeader = HeaderDataProvider.IsSpecialHeaderDocument(managerId)
                                   }

            Dim managerProcedureDS = ManagerProcedureBO.GetByManProcId(managerProcedureId)
            Dim managerProcedure = managerProcedureDS.ManagerProcedure(0)
            If Not String.IsNullOrEmpty(managerProcedure.manager_email) Then
                content.ManagerInfo.Email = managerProcedure.manager_email
            End If

            Return content
        End Function
        ''' <summary>
        ''' The signature bytes are returned as Base64 for the page to embed. A missing signature
        ''' and any lookup failure both give an empty string.
        ''' </summary>
        Private Function GetManagerSignBase64() As String
            Try
                Dim managerDs = ManagerBO.GetById(managerId)
                Dim manager = managerDs.Manager(0)
                If manager.Issign_imageNull Then
                    Return String.Empty
                Else
                    Return Convert.ToBase64String(New IO.MemoryStream(manager.sign_image).ToArray())
                End If
            Catch
            End Try
            Return String.Empty
        End Function


        ''' <summary>
        ''' The bank list is refreshed only while the support date has not passed; after that the
        ''' stored list is returned as it is.
        ''' </summary>
        Public Function GetMajorBanks() As String Implements IExternalPacketRequestBank.GetMajorBanks
            If WorkspaceState.MaxSupportDate >= Date.Now Then
                majorBankService.RefreshMajorBanks()
            End If
            Dim majorBanksJson = JsonConvert.SerializeObject(majorBankService.GetBankInfoForRequest())
            Return majorBanksJson
        End Function

        Public Function FindBank(ByVal query As String) As String Implements IExternalPacketRequestBank.FindBank
            Dim contact = ContactBO.FindBankByString(query, True).Contact
            Dim serializedData = contact.Select(
                Function(dr) MajorBankHelper.GetBankModel(dr))
            Return JsonConvert.SerializeObject(serializedData)
        End Function

        Public Function FindRbnkBank(ByVal query As String) As String Implements IExternalPacketRequestBank.FindRbnkBank
            Dim banks = majorBankService.FindBankByQuery(query, True)
            Return JsonConvert.SerializeObject(banks)
        End Function

        Public Function GetBankMimelioOptions() As String Implements IExternalPacketRequestBank.GetBankMimelioOptions
            Return CreditorMapper.GetBankCompanySettingsJson()
        End Function

        ''' <summary>
        ''' Returns JSON {success:true}, or {success:false,message} carrying the text of whatever
        ''' the fallback open threw.
        ''' </summary>
        Public Function OpenSite(ByVal url As String) As String Implements IExternalPacketRequestBank.OpenSite
            Dim ser = New JavaScriptSerializer()
            Dim errText As String = String.Empty
            Try
                OpenSiteInternal(url)
            Catch ex As Exception
                errText = ex.Message
            End Try
            Return If(String.IsNullOrEmpty(errText), ser.Serialize(New With {Key .success = True}), ser.Serialize(New With {Key .success = False, Key .message = errText}))
        End Function

        Private Sub OpenSiteInternal(ByVal url As String)
            Try
                ' If the shell cannot open the URL, the error is logged and the URL is given to
                ' iexplore.exe; an exception from that fallback propagates to OpenSite.
                WinAPIWrapper.ShellExecute(url)
            Catch ex As Exception
                myLog.ErrorFormat("Ошибка при открытии сайта vendor.example. URL: {0}, Сообщение об ошибке: {1}", url, ex.Message)
                Process.Start("iexplore.exe", url)
            End Try
        End Sub

        Public Sub MailToSupport() Implements IExternalPacketRequestBank.MailToSupport
            ' A mailto: URI passed to Process.Start opens the default mail client addressed to the
            ' support email from settings.
            Process.Start("mailto:" & Settings.Instance.SupportEmail)
        End Sub

        Public Sub ShowActivateSupport() Implements IExternalPacketRequestBank.ShowActivateSupport
            LicenseManager3.OpenDordadorBuyPage()
        End Sub

        Public Function GetIsTrial() As Boolean Implements IExternalPacketRequestBank.GetIsTrial
            Return Launcher.Host.IsTrial
        End Function

        Public Sub AlertInfo(ByVal message As String) Implements IExternalPacketRequestBank.AlertInfo
            Alert.Info(Me, message)
        End Sub

        ''' <summary>
        ''' Replaces every img tag whose data-src is 'manager_sign.png' with a Word VML shape that
        ''' points into a "&lt;fileName&gt;_files" folder in the temp directory. Content with no
        ''' such tag is returned unchanged. The shape's href is relative, so the HTML must be saved
        ''' in the temp directory next to that folder, as PrintBank does.
        ''' </summary>
        Private Function SaveWithOutImage(ByVal content As String, ByVal fileName As String, Optional ByVal withLinkStyle As Boolean = True) As String
            Dim imageName As String = "manager_sign.png"
            ' The pattern only matches single-quoted data-src followed by " />", so other
            ' spellings of the tag are left alone.
            Dim imgRegex As String = String.Concat("<img data-src='", imageName, "'(.*?) />")
            Dim shapeRegex As New Regex(imgRegex)
            Dim matchHash As Match = shapeRegex.Match(content)
            If matchHash.Success Then
                Dim folderName As String = String.Format("{0}_files", fileName)
                Dim directoryHtmlPath As String = Path.Combine(Path.GetTempPath(), folderName)
                ' The signature is written into the companion folder and then scaled into the 110
                ' by 110 box for the shape's width and height.
                Dim image = GeneratorUtil.WriteManagerSignToDisk(managerId, directoryHtmlPath)
                Dim proportionalSize As Size = GeneratorUtil.ProportionalScaleImage(image, WidthImage, HeightImage, 0)

                Dim reltns As ArrayList = New ArrayList()
                Dim shapeReplace As String = String.Concat("<br/>", GeneratorUtil.CreateShapeTag(imageName, proportionalSize.Width, proportionalSize.Height, reltns, folderName))
                content = Regex.Replace(content, imgRegex, shapeReplace)
                ' The VML and Office namespaces are added to every "<html" occurrence so that Word
                ' recognises the shape markup.
                content = Regex.Replace(content, "<html", "<html xmlns:v=""urn:schemas-microsoft-com:vml"" xmlns:o=""urn:schemas-microsoft-com:office:office""")

                ' File-List and Edit-Time-Data links go in front of the first style block, unless
                ' the content already references filelist.xml or has no "<style>" tag.
                If Not content.Contains("filelist.xml") Then
                    If content.Contains("<style>") Then
                        Dim linkStyle As String = String.Concat("<link rel=""File-List"" href=""", fileName, "_files\filelist.xml"">")
                        linkStyle = String.Concat(linkStyle, "<link rel=""Edit-Time-Data"" href=""", fileName, "_files\editdata.mso"">")
                        linkStyle = String.Concat(linkStyle, "<!--[if !mso]><style>v\:* {behavior:url(#default#VML);}</style><![endif]-->")
                        content = Regex.Replace(content, "<style>", String.Concat(linkStyle, "<style>"))
                    End If
                End If

                ' The image manifest is written only when asked; PrintBank passes False, so its
                ' copy has no filelist.xml on disk.
                If withLinkStyle Then
                    GeneratorUtil.WriteImageManifest(reltns, Nothing, directoryHtmlPath, fileName)
                End If


                Return content
            End If
            Return content
        End Function
#End Region

        'Здесь идёт отправка статистики после клика на чекбокс 'Подпись управляющего'.
        'Соответствующий обьект статистики - 211.
        Public Sub OnAddManagerSign() Implements IExternalPacketRequestBank.OnAddManagerSign
            With CType(AMABaseController.Instance, MainController)

                .DoSendStatisticToDatamart(DMStatisticSections.PacketRequestBanksAddManagerSign, Nothing)

            End With
        End Sub

    End Class

End Namespace
