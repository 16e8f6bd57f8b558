' Hosts the creditors-notification web page in a browser form and answers its JSON-based calls.
' These calls build the view model, search and pick contacts, edit the debtor, and turn
' page-supplied HTML into printed, Word or PDF output or envelope previews. Each output call
' writes the HTML through GenerateDocument into a temp folder named by _docName, converts or
' prints it, then deletes that folder. The print, Word and PDF calls run on a fresh
' BackgroundWorker held in _backgroundThread and pump messages until it ends, so they return their
' Boolean synchronously. Closing the progress window cancels that worker through
' _closeFormHandler, and the procedure row loads lazily into ManProcRowCache.
Imports System.ComponentModel
Imports System.IO
Imports System.Text.RegularExpressions
Imports GARTARO.Data.CS.CustomMessageBox
Imports GARTARO.Data.CS.Debtor
Imports GARTARO.Data.CS.Documents.HtmlToDocument
Imports GARTARO.Data.CS.Documents.HtmlToDocument.Base
Imports GARTARO.Data.CS.PassportDocument.Controller
Imports GARTARO.NameDeclension.Core.MorpherDeclension
Imports GARTARO.UserPermission
Imports Interop.Datamart
Imports Interop.Mimelio.MimelioClient
Imports log4net
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports OBVEVO.Data
Imports OBVEVO.Domain.Declension
Imports OBVEVO.Domain.Debtor
Imports OBVEVO.Domain.Debtor.DebtorProps
Imports OBVEVO.UIBase
Imports OBVEVO.UIBase.Lookup
Imports OBVEVO.WebForms
Imports OBVEVO.WebForms.Annotations
Imports OBVEVO.WebForms.Browsers
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Assembly
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.PassportDocument
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures
Imports OBVEVO.WebForms.Model
Imports OBVEVO.Reports
Imports OBVEVO.Reports.BO
Imports OBVEVO.Domain.Search
Imports OBVEVO.Reports.CS.ReportLib.PDFGenerator
Imports OBVEVO.PacketRequestModels
Imports OBVEVO.Domain.Logs

Namespace ManagerProcedureForms
Partial Public Class CreditorsNotificationForm
    Inherits WebBrowserFormBase
    Implements IExternalPacketCreditorsNotification, IUserPermissionChecker, IPdfForm, IExternalPassportProps

#Region "properties"

    ''' <summary>
    ''' Наименование документа
    ''' </summary>
    Public ReadOnly Property _docName As String
        Get
            ' Physical debtors get the NotificationExportFileName prefix and all others the
            ' NotificationNoProcedureExportFileName one, followed by the procedure short name. The
            ' same value names the temp folder, the mail-out and outcomes subfolders and the
            ' default output file, so changing it moves all of them.
            Return String.Concat(If(OBVEVO.Data.BO.DeptorBO.IsPhysical(_deptor), NotificationExportFileName, NotificationNoProcedureExportFileName), ManProcRowCache.p_shortname)
        End Get
    End Property

    Private ReadOnly Property CurrentAmaState() As WorkspaceState
        Get
            ' Throws InvalidCastException if the shared controller instance is not a
            ' MainController; CurrentAmaState supplies the procedure id for logging, the debtor
            ' names for envelopes and the project group for permission checks.
            Return CType(AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

#End Region

#Region "extendeds  properties"

    Public Property ImageDictionary As Dictionary(Of String, ImageWithSizeInfo)
        Get
            ' Filled lazily, with an empty dictionary triggering the load. When the manager has no
            ' signature the dictionary stays empty, so the manager record is read again on every
            ' access.
            If _imageDictionary.Count = 0 Then
                Dim manager As ManagerDS.ManagerRow =
                        OBVEVO.Data.BO.ManagerBO.GetById(_managerId).Manager(0)
                If Not manager.Issign_imageNull() Then
                    ' The MemoryStream is left open because a GDI+ Image read from a stream needs
                    ' that stream for its whole lifetime.
                    Dim mainPageImage As Image =
                            Image.FromStream(New MemoryStream _
                                           (manager.sign_image))
                    Dim maxImageWidth = ImageWidth
                    Dim maxImageHeight = ImageHeight
                    ' ProportionalSize holds the size the helper computes against the 110 by 110
                    ' limits from ImageWidth and ImageHeight; the Image itself is stored unscaled
                    ' next to it.
                    Dim proportionalSize As Size = _
                        GeneratorUtil.ProportionalScaleImage _
                        (image:=mainPageImage, width:=maxImageWidth,
                        height:=maxImageHeight)
                    ' Only GenerateDocument with includeImages set hands this dictionary to the
                    ' HTML writer.
                    _imageDictionary.Add("manager_sign.png", New ImageWithSizeInfo With
                                         {
                                                .Image = mainPageImage,
                                                .ProportionalSize = proportionalSize
                                            })
                End If

            End If
            Return _imageDictionary
        End Get
        Set(value As Dictionary(Of String, ImageWithSizeInfo))
            _imageDictionary = value
        End Set
    End Property

    Public Property ManProcRowCache As ManagerProcedureDS.ManagerProcedureRow
        Get
            ' Loaded on first use from _manProcId; the constructor that takes a row presets it and
            ' skips the query. A missing procedure throws, so every member that reads it fails the
            ' same way: file names, BuildViewModel and the folder lookups.
            If _manProcRowCache Is Nothing Then
                _manProcRowCache =
                        OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(_manProcId) _
                            .ManagerProcedure.FirstOrDefault()
                If _manProcRowCache Is Nothing Then
                    Throw New Exception("Процедура не найдена!")
                End If
            End If
            Return _manProcRowCache
        End Get
        Set(ByVal value As ManagerProcedureDS.ManagerProcedureRow)
            _manProcRowCache = value
        End Set
    End Property

#End Region

#Region "implementaion members"

#Region "fields"

    Private Const ImageWidth As Integer = 110
    Private Const ImageHeight As Integer = 110
    Private Const MaxFileSize As Integer = 4194304

    ''' <summary>
    ''' Set only by the constructor; every data lookup in the form is keyed by these identifiers.
    ''' </summary>
    Private _manProcId As Guid
    Private _managerId As Guid
    Private _deptorId As Guid
    Private _procedureId As Guid
    ''' <summary>
    ''' _deptor is a row of _deptorSet. UpdateDebtorPropsInfo edits _deptor in place and saves the
    ''' whole set, so both must come from the same load.
    ''' </summary>
    Private _deptorSet As DeptorDS
    Private _deptor As DeptorDS.DeptorRow
    Private _debtorShortName As String

    Private _manProcRowCache As ManagerProcedureDS.ManagerProcedureRow

    ''' <summary>
    ''' Cleared only by CloseWithoutMessage, which makes OnFormClosing skip its confirmation.
    ''' </summary>
    Private _confirmOnClose As Boolean = True

    ''' <summary>
    ''' Holds the worker of the latest print, Word or PDF call. Each call replaces it, and
    ''' _closeFormHandler cancels whichever one is current.
    ''' </summary>
    Private _backgroundThread As BackgroundWorker

    ''' <summary>
    ''' Attached to the progress window while a worker runs, so closing that window requests
    ''' cancellation. The DoWork bodies notice the request only at their CancellationPending checks,
    ''' so a step already running, such as a conversion, finishes first.
    ''' </summary>
    Private _closeFormHandler As FormClosingEventHandler =
        Sub(sender As Object, e As FormClosingEventArgs)
            If _backgroundThread IsNot Nothing AndAlso _backgroundThread.IsBusy Then
                _backgroundThread.CancelAsync()
            End If
        End Sub

    Private ReadOnly _mailOutCreator As MailOutCreator

    Private ReadOnly _logger As ILog = LogManager.GetLogger(GetType(CreditorsNotificationForm))

    Private _imageDictionary As New Dictionary(Of String, ImageWithSizeInfo)


    ''' <summary>
    ''' Created on the first GetSubdivisionByQuery call with the license token and reused
    ''' afterwards.
    ''' </summary>
    Private _passportController As PassportDocumentController = Nothing

#End Region

#End Region

#Region "ctors"

    ''' <summary>
    ''' Shared by both public constructors: designer setup first, then sizing to the screen the form
    ''' is on.
    ''' </summary>
    Private Sub New()
        InitializeComponent()
        ApplyWindowSize()
    End Sub

    Public Sub New(ByVal manProcId As Guid, ByVal managerId As Guid, ByVal deptorId As Guid,
                   ByVal procedureId As Guid)
        Me.New()

        _manProcId = manProcId
        _deptorId = deptorId
        _managerId = managerId
        _procedureId = procedureId

        ' Bound once to this form and procedure; AddToMailOut sends all its requests through it.
        _mailOutCreator = New MailOutCreator(Me, manProcId)
        Me.Text = "Уведомление кредиторов о введении процедуры"

        _deptorSet = OBVEVO.Data.BO.DeptorBO.GetById(_deptorId)
        _deptor = _deptorSet.Deptor.FirstOrDefault()

        ' Physical debtors get a short name built from first, middle and last name; others get a
        ' shortened organization name.
        _debtorShortName = If(OBVEVO.Data.BO.DeptorBO.IsPhysical(_deptor),
                              StringUtils.ShortName(_deptor.first_name, _deptor.middle_name,
                                                    _deptor.last_name),
                              StringUtils.GetOrganizationShortName(_deptor.name))
    End Sub

    Public Sub New(managerProcedureRow As ManagerProcedureDS.ManagerProcedureRow)
        ' Presetting the cache after the chained constructor spares ManProcRowCache its database
        ' read.
        Me.New(managerProcedureRow.manproc_id, managerProcedureRow.manager_id, managerProcedureRow.deptor_id, managerProcedureRow.procedure_id)
        ManProcRowCache = managerProcedureRow
    End Sub

    Public Sub ApplyWindowSize()
        Me.SuspendLayout()
        '
        'FormPacketCreditorsNotification
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.MinimumSize = New System.Drawing.Size(860, 900)
        ' Small working areas use full width at 1024 or less, and height minus 20 at 768 or less.
        ' A 1280 by 720 area meets the height rule and also the wide-screen rule below, whose
        ' later ClientSize wins.
        If Screen.FromControl(Me).WorkingArea.Width <= 1024 Then
            Me.Width = Screen.FromControl(Me).WorkingArea.Width
        End If
        If Screen.FromControl(Me).WorkingArea.Height <= 768 Then
            Me.Height = Screen.FromControl(Me).WorkingArea.Height - 20
        End If
        ' Wider screens get five sixths of the width and three quarters of the height, divided by
        ' the DPI scale. For example, a 1920 by 1040 area at 120 DPI gives pDPI 1.25, and 1600 by
        ' 780 becomes a 1280 by 624 client size. At 96 DPI or less pDPI stays 1.
        If Screen.FromControl(Me).WorkingArea.Width > 1024 Then
            Dim maxHeight As Integer = Screen.FromControl(Me).WorkingArea.Height * 0.75
            Dim maxWidth As Integer = Screen.FromControl(Me).WorkingArea.Width * 0.8333333333333334

            ' Стандартный LogPixelX = 96. 120% = 120
            Using gr As Graphics = Me.CreateGraphics
                Dim dpi As Integer = gr.DpiX
                Dim pDPI As Double = 1
                If dpi > 96 Then
                    pDPI = dpi / 96
                End If

                ' Assigning the Double quotient back to an Integer rounds it to a whole pixel
                ' count.
                maxHeight = maxHeight / pDPI
                maxWidth = maxWidth / pDPI
            End Using

            Me.ClientSize = New System.Drawing.Size(maxWidth, maxHeight)
        End If

        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterScreen

        Me.ResumeLayout(False)

    End Sub


#End Region

#Region "methods"

    ''' <summary>
    ''' Loads the notification page, which then drives the form through the interface members below.
    ''' </summary>
    Public Sub OnFormLoad(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        WebBrowser.Navigate(PathHelper.CreditorsNotificationForm)
        SetContextMenuItemForInputElement()
    End Sub

    ''' <summary>
    ''' Asks before closing unless CloseWithoutMessage cleared _confirmOnClose or the user turned
    ''' the prompt off. Any answer but Yes cancels the close, and the checkbox state is saved
    ''' whatever the answer.
    ''' </summary>
    Public Overloads Sub OnFormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If _confirmOnClose AndAlso Not OBVEVO.Common.Settings.Instance.DoNotShowCreditorsNotificationListWillNotSaved Then
            Dim un = New FormMessageWithCheckBox("Обращаем внимание, при закрытии окна список выбранных кредиторов не сохранится." & vbCrLf & vbCrLf & "Вы уверены, что хотите закрыть окно?",
                                                 Nothing, MessageBoxIcon.Information,
                                                 MessageBoxButtons.YesNo, 450)
            e.Cancel = (un.ShowDialog(Me)) <> DialogResult.Yes
            OBVEVO.Common.Settings.Instance.DoNotShowCreditorsNotificationListWillNotSaved = un.DontShowAgain
        End If
    End Sub


#Region "IExternalCreditorsNotification implementation"

    Public Sub AddToMailOut(ByVal data As String) Implements IExternalPacketCreditorsNotification.AddToMailOut
        ' Creates outgoing-mail records for the recipients sent by the page through the
        ' MailOutCreator built in the constructor, tagged with PartyKind.CreditorsNotification and
        ' the model's report type.
        Dim model = JsonConvert.DeserializeObject(Of PacketRequestMailOutModel)(data)
        _mailOutCreator.CreateRecipientMailOuts(model.Recipients, True, False, String.Empty, PartyKind.CreditorsNotification,
                     model.MeasureReportType, Nothing, Nothing)
    End Sub

    Public Function PrintRequest(htmlContent As String, includeImages As Boolean) As Boolean Implements IExternalPacketCreditorsNotification.PrintRequest
        ' A new worker per call, so handlers never pile up on an old one; the lambdas below
        ' capture retVal and progressForm and write the result through them.
        _backgroundThread = New BackgroundWorker
        _backgroundThread.WorkerSupportsCancellation = True
        Dim retVal As Boolean = True

        Dim progressForm As Progress = Nothing
        AddHandler _backgroundThread.DoWork,
            Sub(sender, e)
                Try
                    Cursor = Cursors.WaitCursor
                    Enabled = False
                    ' Cancellation is checked before generation, after it and through the callback
                    ' given to the print routine; each check that fires makes the call return
                    ' False.
                    If _backgroundThread.CancellationPending Then
                        retVal = False
                        Exit Sub
                    End If
                    Dim fname = _docName
                    Dim filePath = GenerateDocument(htmlContent, includeImages, fname)
                    If _backgroundThread.CancellationPending Then
                        Try
                            ' The file's folder is the temp folder from GenerateDocument, so
                            ' deleting it removes the HTML and everything written beside it;
                            ' failures here are only logged.
                            Directory.Delete(Path.GetDirectoryName(filePath), True)
                        Catch ex As Exception
                            _logger.ErrorFormat("Ошибка при отмене процесса генерации: {0}",
                                                ex.Message)
                        End Try
                        retVal = False
                        Exit Sub
                    Else
                        ' The lambda lets the print routine poll for cancellation; retVal then
                        ' records whether a cancel arrived while printing.
                        ComBO.PrintHtmlWordDocument(filePath, Me, True, Function() _backgroundThread.CancellationPending)
                        retVal = Not _backgroundThread.CancellationPending
                        ' Cleanup failure is logged and does not change the returned result.
                        Try
                            Directory.Delete(Path.GetDirectoryName(filePath), True)
                        Catch ex As Exception
                            _logger.ErrorFormat("Ошибка при удалении директории с временными файлами: {0}",
                                                ex.Message)
                        End Try
                    End If
                Catch ex As Exception
                    ' Any failure shows an error dialog, logs it and returns False. Because the
                    ' exception is caught here, RunWorkerCompleted still runs normally afterwards.
                    retVal = False
                    Call Alert.ErrorMessage(Me, ex)
                    _logger.Error("Возникла ошибка при попытке напечатать уведомления", ex)
                End Try
            End Sub
        AddHandler _backgroundThread.RunWorkerCompleted,
            Sub(sender, e)
                ' progressForm is assigned before RunWorkerAsync, so it is set here. The handler
                ' is detached before the window closes so that this normal close is not taken as a
                ' user cancel.
                RemoveHandler progressForm.FormClosing, _closeFormHandler
                Progress.CloseP()
                Cursor = Cursors.Default
                Me.Enabled = True

                ' The usage statistic is sent whether printing succeeded, failed or was cancelled.
                Call CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.PacketCreditorsNotificationPrint, Nothing)
            End Sub
        If Not _backgroundThread.IsBusy Then
            progressForm = Progress.Start(Me, "Уведомление кредиторов о введении процедуры", "Формируем название файла", True, False)
            AddHandler progressForm.FormClosing, _closeFormHandler
            _backgroundThread.RunWorkerAsync()
        End If
        ' Pumps UI messages until the worker ends, keeping the window alive while the caller waits
        ' for retVal. Every output method below ends with this same loop.
        While _backgroundThread.IsBusy
            Application.DoEvents()
        End While
        Return retVal
    End Function


    Public Function OpenRequestWord(htmlContent As String, includeImages As Boolean, recipientsJson As String) _
        As Boolean Implements IExternalPacketCreditorsNotification.OpenRequestWord
        ' Same worker pattern as PrintRequest; here the result is an editable Word document stored
        ' with the procedure's outgoing mail.
        _backgroundThread = New BackgroundWorker
        _backgroundThread.WorkerSupportsCancellation = True
        Dim retVal As Boolean = True

        Dim progressForm As Progress = Nothing
        AddHandler _backgroundThread.DoWork,
            Sub(sender, e)
                Try
                    Cursor = Cursors.WaitCursor
                    Enabled = False
                    If _backgroundThread.CancellationPending Then
                        retVal = False
                        Exit Sub
                    End If

                    ' With exactly one recipient the file is named after that contact's short
                    ' title, or its title when the short title is empty. Otherwise the shared
                    ' _docName is used, whatever the number of recipients.
                    Dim contacts = JsonConvert.DeserializeObject(Of ContactSearchResult())(recipientsJson)
                    Dim fname = _docName

                    If contacts.Length = 1 Then
                        Dim suffix_ = contacts(0).ShortTitle
                        If String.IsNullOrEmpty(suffix_) Then
                            suffix_ = contacts(0).Title
                        End If
                        fname = GetDocFileName(suffix_)
                    End If

                    Dim filePath = GenerateDocument(htmlContent, includeImages, fname)

                    ' Converts the generated HTML into a Word document and returns its path; that
                    ' path's folder is deleted once the document has been copied.
                    Dim htmlDoc = ComBO.HtmlToWord(filePath, True, False)

                    If _backgroundThread.CancellationPending Then
                        Try
                            Directory.Delete(Path.GetDirectoryName(filePath), True)
                        Catch ex As Exception
                            _logger.ErrorFormat("Ошибка при отмене процесса генерации: {0}",
                                                ex.Message)
                        End Try
                        retVal = False
                        Exit Sub
                    Else
                        ' The copy goes to the procedure's outgoing-mail folder, in a subfolder
                        ' named by _docName that is created when missing.
                        Dim outputFolder = App.Interop.CorrespondenceFolders.GetMailTypeFolder(ManProcRowCache.manproc_id, DBCommon.MailTypeEnum.MailOut)
                        Dim subFolder = Path.Combine(outputFolder, _docName)
                        Directory.CreateDirectory(subFolder)

                        fname = Path.ChangeExtension(fname, ".doc")

                        Dim splitFilePath = Path.Combine(subFolder, fname)
                        ' RenameCopy picks a free name so earlier notifications are not
                        ' overwritten; the overwrite flag on File.Copy only matters if a file
                        ' appears in between.
                        splitFilePath = RenameCopy(splitFilePath)

                        ' Paths up to 254 characters get the copy, and the converted file's folder
                        ' is then removed. Longer ones skip the copy and open the converted file
                        ' where it was produced. Both branches log the generated document against
                        ' the current procedure.
                        If splitFilePath.Length <= 254 Then
                            File.Copy(htmlDoc, splitFilePath, True)
                            Directory.Delete(Path.GetDirectoryName(htmlDoc), True)
                            ComBO.OpenWordDocument(splitFilePath, True, False, False, False, False, "")
                            LogsController.AddInfoToLogAboutGenerationDocument(CurrentAmaState.ManProcId, WorkspaceState.CurrentUser?.Id,
                                                                               fname, splitFilePath,
                                                                               Nothing,
                                                                               ActionType.GenerateDocument,
                                                                               SectionType.CreditorClaims,
                                                                               "Document")
                        Else
                            ComBO.OpenWordDocument(htmlDoc, True, False, False, False, False, "")
                            LogsController.AddInfoToLogAboutGenerationDocument(CurrentAmaState.ManProcId, WorkspaceState.CurrentUser?.Id,
                                                                               fname, htmlDoc,
                                                                               Nothing,
                                                                               ActionType.GenerateDocument,
                                                                               SectionType.CreditorClaims,
                                                                               "Document")
                        End If
                    End If
                Catch ex As Exception
                    retVal = False
                    Call Alert.ErrorMessage(Me, ex)
                    _logger.Error("Возникла ошибка при формировании уведомлений в формате .doc", ex)
                End Try
            End Sub
        AddHandler _backgroundThread.RunWorkerCompleted,
            Sub(sender, e)
                RemoveHandler progressForm.FormClosing, _closeFormHandler
                Progress.CloseP()
                Cursor = Cursors.Default
                Enabled = True

                Call CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.PacketCreditorsNotificationEdit, Nothing)
            End Sub
        If Not _backgroundThread.IsBusy Then
            progressForm = Progress.Start(Me, "Уведомление кредиторов о введении процедуры", "Формируем название файла", True, False)
            AddHandler progressForm.FormClosing, _closeFormHandler
            _backgroundThread.RunWorkerAsync(htmlContent)
        End If

        While _backgroundThread.IsBusy
            Application.DoEvents()
        End While
        Return retVal
    End Function

    Public Sub PrintEnvelopes(creditorsJson As String, Optional addressKindValue As Integer = -1) Implements _
        IExternalPacketCreditorsNotification.PrintEnvelopes

        Try
            ' The default of -1 is cast to AddressKind unchanged and handed to FillSenderEnvelope.
            Dim addr As AddressKind = CType(addressKindValue, AddressKind)
            Cursor = Cursors.WaitCursor
            Dim debtortLowerPad = IIf(OBVEVO.Common.Settings.Instance.EnvelopeFrom = 4 OrElse OBVEVO.Common.Settings.Instance.EnvelopeFrom = 5,
                                      CurrentAmaState.DebtorShortName, CurrentAmaState.DebtorName).ToString()

            ' Reloads the debtor rather than using _deptor. This row feeds the debtor's stored
            ' declension and the sender block of every envelope.
            Dim deptor = OBVEVO.Data.BO.DeptorBO.GetById(_deptorId).Deptor(0)

            ' Each creditor is a dictionary from the page whose keys name, address and index are
            ' all optional; a missing key, or an empty address, leaves that envelope field empty.
            Dim creditors = JsonConvert.DeserializeObject(Of List(Of Dictionary(Of String, String)))(creditorsJson)


            ' An empty list shows no preview at all.
            If creditors.Count > 0 Then

                ' VB array bounds are upper indexes, so Count - 1 gives exactly one slot per
                ' creditor.
                Dim dataList = New GALRIRIX.PrintEnvelope.Data(creditors.Count - 1) {}

                Dim index = 0
                For Each creditor In creditors
                    Dim envelopeData = New GALRIRIX.PrintEnvelope.Data
                    If creditor.ContainsKey("name") Then
                        Dim name = creditor("name")
                        envelopeData.ToName = name
                        ' Puts the recipient into the dative case for the envelope. When the
                        ' morphological analysis returns Nothing, the name is kept as written.
                        Dim decType = New Slepov.Russian.Morpher.Склонятель().Проанализировать(name)
                        If decType IsNot Nothing Then
                            Dim isFio_legalEntity = decType.ЯвляетсяФИО
                            Dim isNot_rodDet_logic = False
                            Dim hasGenderNumber = CUInt(decType.РодЧисло) <> 0

                            ' For the debtor, names starting with ИП, ООО or ПАО go through the
                            ' generic text decliner. Other debtor names are declined from the
                            ' declension data stored for the debtor record.
                            If CurrentAmaState.DebtorName = name Then
                                If name.StartsWith("ИП ") OrElse name.StartsWith("ООО ") OrElse name.StartsWith("ПАО ") Then
                                    envelopeData.ToName = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(name, Padezh.Dative)
                                Else
                                    Dim custDeclensionInfo = OBVEVO.Data.BO.DebtorDeclension.GetNameDeclension(deptor, Nothing, Nothing)
                                    envelopeData.ToName = Global.GARTARO.NameDeclension.Core.DeclensionUtils.GetFullName(custDeclensionInfo, Padezh.Dative)
                                End If
                            Else
                                ' For anyone else, the first exclusion whose nominative equals the
                                ' name, or starts it, is replaced by its dative form and the rest
                                ' of the name is kept. Names matching no exclusion use the generic
                                ' decliner.
                                For Each exclusion In ExclusionWordsName.ExclusionKONames()
                                    If name.Equals(exclusion.Nominative) OrElse
                                       name.StartsWith(exclusion.Nominative) Then
                                        envelopeData.ToName = name.Replace(exclusion.Nominative, exclusion.Dative)
                                        isNot_rodDet_logic = True
                                        Exit For
                                    End If
                                Next

                                If Not isNot_rodDet_logic Then
                                    envelopeData.ToName = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(name, Padezh.Dative)
                                End If
                            End If
                        End If
                    Else

                        envelopeData.ToName = String.Empty
                    End If

                    ' The address is kept as typed unless MimelioAddressRequest.CheckNeedRequest
                    ' asks for a lookup. The inverted envelope form then replaces it only when the
                    ' service returns a non-empty full address.
                    If creditor.ContainsKey("address") AndAlso (Not String.IsNullOrEmpty(creditor("address"))) Then
                        envelopeData.ToAddr = creditor("address")
                        If MimelioAddressRequest.CheckNeedRequest(creditor("address"), OBVEVO.Common.Settings.Instance.ANewPostAddressForm) Then
                            Dim req = New MimelioAddressRequest(OBVEVO.Common.Settings.Instance.ALinkAnalytics, LicenseManager2.CurrentLicense.license_id, Nothing)
                            Dim mimelioAddress = req.RequestAddressModel(creditor("address"))
                            If Not String.IsNullOrEmpty(mimelioAddress.FullAddress) Then
                                envelopeData.ToAddr = req.GetInverseAddressForEnvelope(mimelioAddress)
                            End If
                        End If
                    Else

                        envelopeData.ToAddr = String.Empty
                    End If
                    If creditor.ContainsKey("index") Then
                        envelopeData.ToIndex = creditor("index")
                    Else

                        envelopeData.ToIndex = String.Empty
                    End If

                    ' Sender fields come from the manager, the procedure, the chosen address kind
                    ' and the debtor, identical for every envelope.
                    EnvelopeBuilder.FillSenderEnvelope(envelopeData, _managerId, _procedureId, addr, deptor)

                    dataList(index) = envelopeData

                    index += 1
                Next

                ' One preview window covers all envelopes in list order.
                GALRIRIX.PrintEnvelopeAPI.PrintEnvelope.ShowPrintPreview(Me, dataList)
            End If

            Cursor = Cursors.[Default]
        Catch ex As Exception
            Cursor = Cursors.[Default]
            ' Failures restore the cursor and are rethrown wrapped, so the error reaches the
            ' caller instead of being shown here.
            Throw New Exception("Ошибка при печати конвертов", ex)
        End Try
    End Sub


    Public Function SaveAsOnePDF(htmlContent As String, outputFolder As String, openFolderAfter As Boolean,
                                 includeImages As Boolean, recipientsJson As String) _
        As Boolean Implements IExternalPacketCreditorsNotification.SaveAsOnePDF
        ' Same worker pattern as PrintRequest; produces one PDF from the page's combined HTML.
        _backgroundThread = New BackgroundWorker
        _backgroundThread.WorkerSupportsCancellation = True
        Dim retVal As Boolean = True

        Dim progressForm As Progress = Nothing
        AddHandler _backgroundThread.DoWork,
            Sub(sender, e)

                Try
                    Cursor = Cursors.WaitCursor
                    Enabled = False
                    If _backgroundThread.CancellationPending Then
                        retVal = False
                        Exit Sub
                    End If
                    ' Same naming rule as OpenRequestWord: one recipient names the file after that
                    ' contact, otherwise _docName is used.
                    Dim contacts = JsonConvert.DeserializeObject(Of ContactSearchResult())(recipientsJson)
                    Dim fname = _docName
                    If contacts.Length = 1 Then
                        Dim suffix_ = contacts(0).ShortTitle
                        If String.IsNullOrEmpty(suffix_) Then
                            suffix_ = contacts(0).Title
                        End If
                        fname = GetDocFileName(suffix_)
                    End If
                    Dim filePath = GenerateDocument(htmlContent, includeImages, fname)
                    If _backgroundThread.CancellationPending Then
                        Try
                            Directory.Delete(Path.GetDirectoryName(filePath), True)
                        Catch ex As Exception
                            _logger.ErrorFormat("Ошибка при отмене процесса генерации: {0}",
                                                ex.Message)
                        End Try
                        retVal = False
                        Exit Sub
                    End If
                    ' For example, outputFolder C:\Out and file name X give C:\Out\X.pdf, or
                    ' C:\Out\X_1.pdf when that file already exists.
                    Dim total_pdfPath = Path.Combine(outputFolder, fname)
                    total_pdfPath = Path.ChangeExtension(total_pdfPath, ".pdf")
                    total_pdfPath = RenameCopy(total_pdfPath)
                    ' Conversion is one blocking call, so a cancel is only seen after it returns;
                    ' then both the new PDF and the temp folder are removed.
                    If ComBO.TryConvertDocToPdf(filePath, total_pdfPath) Then
                        If _backgroundThread.CancellationPending Then
                            Try
                                Directory.Delete(Path.GetDirectoryName(filePath), True)
                            Catch ex As Exception
                                _logger.ErrorFormat("Ошибка при отмене процесса генерации: {0}",
                                                    ex.Message)
                            End Try
                            Try
                                File.Delete(total_pdfPath)
                            Catch ex As Exception
                                _logger.ErrorFormat("Ошибка при отмене процесса генерации: {0}",
                                                    ex.Message)
                            End Try
                            retVal = False
                            Exit Sub
                        Else
                            Directory.Delete(Path.GetDirectoryName(filePath), True)
                            ' On success the temp folder is removed, the output folder is opened
                            ' in the shell when asked, and the PDF is logged against the
                            ' procedure.
                            If openFolderAfter Then
                                Process.Start(outputFolder)
                            End If
                            LogsController.AddInfoToLogAboutGenerationDocument(CurrentAmaState.ManProcId, WorkspaceState.CurrentUser?.Id,
                                                                               fname, total_pdfPath,
                                                                               Nothing,
                                                                               ActionType.GenerateDocument,
                                                                               SectionType.CreditorClaims,
                                                                               "Document")
                        End If
                    Else
                        ' A failed conversion is logged, its temp folder removed and a warning
                        ' shown, and the call returns False.
                        retVal = False
                        _logger.ErrorFormat("Не удалось преобразовать документ в PDF: {0}", total_pdfPath)
                        Try
                            Directory.Delete(Path.GetDirectoryName(filePath), True)
                        Catch ex As Exception
                            _logger.ErrorFormat("Ошибка при удалении директории с временными файлами: {0}",
                                                ex.Message)
                        End Try
                        Alert.Warning(Me, "Не удалось сохранить уведомления в PDF.")
                    End If

                Catch ex As Exception
                    retVal = False
                    Call Alert.ErrorMessage(Me, ex)
                    _logger.Error("Возникла ошибка при формировании уведомлений в PDF одним файлом", ex)
                End Try
            End Sub
        AddHandler _backgroundThread.RunWorkerCompleted,
            Sub(sender, e)
                RemoveHandler progressForm.FormClosing, _closeFormHandler
                Progress.CloseP()
                Cursor = Cursors.Default
                Enabled = True

                Call CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.PacketCreditorsNotificationSavePdfAsOne, Nothing)
            End Sub
        If Not _backgroundThread.IsBusy Then
            progressForm = Progress.Start(Me, "Уведомление кредиторов о введении процедуры", "Формируем название файла", True, False)
            AddHandler progressForm.FormClosing, _closeFormHandler
            _backgroundThread.RunWorkerAsync()
        End If
        While _backgroundThread.IsBusy
            Application.DoEvents()
        End While
        Return retVal
    End Function

    Public Function SaveAsManyPDF(creditorsJson As String, outputFolder As String, openFolderAfter As Boolean,
                                  includeImages As Boolean) _
        As Boolean Implements IExternalPacketCreditorsNotification.SaveAsManyPDF
        ' Same worker pattern as PrintRequest; writes one PDF per creditor.
        _backgroundThread = New BackgroundWorker
        _backgroundThread.WorkerSupportsCancellation = True
        Dim retVal As Boolean = True

        Dim progressForm As Progress = Nothing
        AddHandler _backgroundThread.DoWork,
            Sub(sender, e)
                Try
                    Cursor = Cursors.WaitCursor
                    Enabled = False
                    If _backgroundThread.CancellationPending Then
                        retVal = False
                        Exit Sub
                    End If
                    ' Each item pairs a creditor with the HTML of that creditor's own
                    ' notification.
                    Dim contentItems() = JsonConvert.DeserializeObject(Of CreditorContentPairPdf())(creditorsJson)

                    ' Keys are the generated HTML paths and values the target PDF paths;
                    ' generation happens inside the key selector, one creditor at a time. If the
                    ' writer returns the same path for two creditors whose names reduce to the
                    ' same file name, ToDictionary throws and the outer Catch reports it.
                    Dim contentDictionary As IDictionary(Of String, String) =
                            contentItems.ToDictionary(
                                Function(item)
                                    ' After a cancel, the remaining items skip generation and use
                                    ' their short title as a placeholder key with Nothing as
                                    ' value; the File.Exists filters below ignore these.
                                    If _backgroundThread.CancellationPending Then
                                        Return item.CreditorInfo.ShortTitle
                                    End If
                                    Dim suffix = item.CreditorInfo.ShortTitle
                                    If String.IsNullOrEmpty(suffix) Then
                                        suffix = item.CreditorInfo.Title
                                    End If
                                    Return GenerateDocument(item.Content, includeImages, GetDocFileName(suffix))
                                End Function,
                                Function(item)
                                    If _backgroundThread.CancellationPending Then
                                        Return Nothing
                                    End If
                                    Dim suffix = item.CreditorInfo.ShortTitle
                                    If String.IsNullOrEmpty(suffix) Then
                                        suffix = item.CreditorInfo.Title
                                    End If
                                    Dim docFileName = GetDocFileName(suffix)
                                    ' For example, a creditor titled Ivanov I. I. targets
                                    ' Уведомление_кредитора_о_ plus the short name, then
                                    ' _Ivanov_I_I.pdf in outputFolder. If that name is taken it is
                                    ' renamed to _1, _2 and so on.
                                    Dim pdfPath = Path.ChangeExtension(Path.Combine(outputFolder, docFileName), ".pdf")
                                    Return RenameCopy(pdfPath)
                                End Function)

                    If _backgroundThread.CancellationPending Then
                        ' All documents share the temp folder named by _docName, so deleting the
                        ' folder of the first generated file that exists removes every one of
                        ' them.
                        Dim createdFolder = contentDictionary.Keys.FirstOrDefault(Function(item) File.Exists(item))

                        If createdFolder IsNot Nothing Then
                            Try
                                Directory.Delete(Path.GetDirectoryName(createdFolder), True)
                            Catch ex As Exception
                                _logger.ErrorFormat("Ошибка при отмене процесса генерации: {0}",
                                                    ex.Message)
                            End Try
                        End If

                        retVal = False
                        Exit Sub
                    End If

                    Progress.ShowMessage("Сохраняем в PDF отдельными файлами..")
                    ' Converts each key into its value while polling the lambda, so a cancel can
                    ' stop the batch part way through.
                    ComBO.TryConvertManyDocToPdf(contentDictionary, Function() _backgroundThread.CancellationPending, Nothing)

                    If _backgroundThread.CancellationPending Then
                        Dim createdFolder = contentDictionary.Keys.FirstOrDefault(Function(item) File.Exists(item))

                        If createdFolder IsNot Nothing Then
                            Try
                                Directory.Delete(Path.GetDirectoryName(createdFolder), True)
                            Catch ex As Exception
                                _logger.ErrorFormat("Ошибка при отмене процесса генерации: {0}",
                                                    ex.Message)
                            End Try
                        End If

                        ' After a cancel, PDFs already produced are deleted, skipping the Nothing
                        ' placeholders.
                        For Each destPdfPath In contentDictionary.Values.Where(Function(item1) item1 IsNot Nothing AndAlso File.Exists(item1))
                            Try
                                File.Delete(destPdfPath)
                            Catch ex As Exception
                                _logger.ErrorFormat("Ошибка при отмене процесса генерации: {0}",
                                                    ex.Message)
                            End Try
                        Next

                        retVal = False
                        Exit Sub
                    End If
                    If openFolderAfter Then
                        Process.Start(outputFolder)
                    End If
                    ' Logs one entry per PDF that exists, named by its file name.
                    For Each destPdfPath In contentDictionary.Values.Where(Function(item) item IsNot Nothing AndAlso File.Exists(item))
                        Dim name = New FileInfo(destPdfPath).Name
                        LogsController.AddInfoToLogAboutGenerationDocument(CurrentAmaState.ManProcId, WorkspaceState.CurrentUser?.Id,
                                                                           name, destPdfPath,
                                                                           Nothing,
                                                                           ActionType.GenerateDocument,
                                                                           SectionType.CreditorClaims,
                                                                           "Document")
                    Next

                Catch ex As Exception
                    retVal = False
                    Call Alert.ErrorMessage(Me, ex)
                    _logger.Error("Возникла ошибка при формировании уведомлений в PDF несколькими файлами", ex)
                End Try
            End Sub
        AddHandler _backgroundThread.RunWorkerCompleted,
            Sub(sender, e)
                RemoveHandler progressForm.FormClosing, _closeFormHandler
                Progress.CloseP()
                Cursor = Cursors.Default
                Enabled = True

                Call CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.PacketCreditorsNotificationSavePdfAsMany, Nothing)
            End Sub
        If Not _backgroundThread.IsBusy Then
            progressForm = Progress.Start(Me, "Уведомление кредиторов о введении процедуры", "Формируем название файла", True, False)
            AddHandler progressForm.FormClosing, _closeFormHandler
            _backgroundThread.RunWorkerAsync()
        End If
        While _backgroundThread.IsBusy
            Application.DoEvents()
        End While
        Return retVal
    End Function

    Public Sub LogDebug(ByVal message As String) Implements IExternalPacketCreditorsNotification.LogDebug
        ' Prefixes page messages with the window caption so log lines show which form wrote them.
        _logger.DebugFormat("Форма «{0}»: {1}", Me.Text, message)
    End Sub

    Public Sub LogError(ByVal message As String) Implements IExternalPacketCreditorsNotification.LogError
        _logger.ErrorFormat("Форма «{0}»: {1}", Me.Text, message)
    End Sub

    Public Function GetViewContent() As String Implements IExternalPacketCreditorsNotification.GetViewContent
        Return JsonConvert.SerializeObject(BuildViewModel())
    End Function

    Public Function GetLastMailOutNumber() As String Implements IExternalPacketCreditorsNotification.GetLastMailOutNumber
        Dim ret As String
        Try
            Dim lastTimeProvider As ITimeProvider = New SimpleTimeProvider()
            ' Returns a JSON array of three numbers. The first is the last used outgoing number,
            ' the next number minus one, so 14 when the next is 15; then come the procedure's
            ' total mail count and its count for the year given by the time provider.
            Dim lastNumber = OBVEVO.Data.BO.MailOutBO.GetNextMailNumberSimply(_manProcId) - 1
            Dim lastNumberGeneralCount = OBVEVO.Data.BO.MailOutBO.GetCountMail(_manProcId)
            Dim lastNumberYearCount = OBVEVO.Data.BO.MailOutBO.GetCountMailInYear(_manProcId, lastTimeProvider)
            ret =
                JsonConvert.SerializeObject(New Long() {lastNumber, lastNumberGeneralCount, lastNumberYearCount})
        Catch ex As Exception
            Throw New Exception("Ошибка при получении последнего номера исходящего")
        End Try
        Return ret
    End Function

    Public Function GetDataFromLookup() As String Implements IExternalPacketCreditorsNotification.GetDataFromLookup

        ' Opens the standard contact picker over these contact and creditor groups. OK returns the
        ' selected rows as a JSON array of search results, and cancel returns an empty string.
        Dim paramLookup = New LookupSettings("Выбор кредитора",
                                           New LookupFilter() {
                                           LFilters.Contacts,
                                           LFilters.CreditorsRTK,
                                           LFilters.CreditorsTT,
                                           LFilters.ContactsPerson,
                                           LFilters.ContactsJudg,
                                           LFilters.ContactsCompany,
                                           LFilters.ContactsPress,
                                           LFilters.ContactsOther,
                                           LFilters.ContactsBank,
                                           LFilters.ContactsTax,
                                           LFilters.ContactsCommissioner,
                                           LFilters.ContactsSelfControl},
                                           TypeLookup.Lookup)

        Dim formLookup = New StandartLookup.FormLookup(paramLookup)
        If formLookup.ShowDialog() = DialogResult.OK Then
            Dim selectedRows = formLookup.MyState.SelectRows(True)
            Dim selRows = (From row As ContactDS.ContactRow In selectedRows
                          Select ConvertContactRowToContactSearchResult(row)).ToArray()
            Return JsonConvert.SerializeObject(selRows)
        Else
            Return ""
        End If
    End Function

    Public Function GetOutcomesFolder() As String Implements IExternalPacketCreditorsNotification.GetOutcomesFolder
        ' The procedure's outcomes path plus a subfolder named by _docName; OpenFolderDialog falls
        ' back to it when the page's path does not exist.
        Return Path.Combine(OBVEVO.Data.BO.FileStorageBO.GetOutcomesPath(ManProcRowCache.manproc_id), _docName)
    End Function

    Public Function GetSearchOptions() As String Implements IExternalPacketCreditorsNotification.GetSearchOptions, IExternalPassportProps.GetSearchOptions
        ' Serves both interfaces with the same serialized settings.
        Return JsonConvert.SerializeObject(CreditorMapper.BuildSearchSettings())
    End Function

    Public Sub OnAttachSign() Implements IExternalPacketCreditorsNotification.OnAttachSign
        ' Only records a usage statistic; the signature itself comes from the manager record
        ' through GetManagerSign and ImageDictionary.
        CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.PacketCreditorsNotificationAddManagerSignImage, Nothing)
    End Sub

    Public Function SearchContacts(query As String) As String Implements IExternalPacketCreditorsNotification.SearchContacts
        Dim result As New List(Of ContactSearchResult)()
        ' WEBFORM-1560: Уведомления. Не находить контрагентов с пометкой на удаления.
        Dim contacts = OBVEVO.Data.BO.ContactBO.FindContactByString(query, False)
        ' Results of the False search come first. The True search is run and appended only when
        ' the first returns fewer than 10 contacts.
        result.AddRange(contacts.Contact.Select(Function(row) ConvertContactRowToContactSearchResult(row)))
        If contacts.Contact.Count < 10 Then
            Dim contactsOther = OBVEVO.Data.BO.ContactBO.FindContactByString(query, True)
            result.AddRange(contactsOther.Contact.Select(Function(row) ConvertContactRowToContactSearchResult(row)))
        End If
        Return JsonConvert.SerializeObject(result)
    End Function

#End Region

#End Region

#Region "subs"

    '*********************************
    ' Возвращает для таблицы контактов данные
    '*********************************
    Private Function BuildViewModel() As CreditorsNotificationContentModel
        ' A null or whitespace-only mask becomes an empty string; otherwise the mask is passed on
        ' untrimmed.
        Dim mailOutMask As String = String.Empty
        If Not ManProcRowCache.Ismask_mail_outNull AndAlso Not String.IsNullOrEmpty(ManProcRowCache.mask_mail_out.Trim) Then
            mailOutMask = ManProcRowCache.mask_mail_out
        End If
        ' Date columns are read by name and sent as formatted strings, or as empty strings when
        ' DBNull; a null newspaper number also becomes empty.
        Dim result = New CreditorsNotificationContentModel With {
                .DebtorInfo = OBVEVO.Data.BO.DeptorBO.GetDebtorInfo(_deptorId),
                .ManagerInfo = OBVEVO.Data.BO.ManagerBO.GetManagerInfo(_managerId),
                .ProcedureInfo = OBVEVO.Data.BO.ManagerProcedureBO.GetManagerProcedureInfo(_manProcId),
                .AcceptApplicationDate = If(IsDBNull(ManProcRowCache("declaration_date")), String.Empty, DBCommon.StringDBValue(ManProcRowCache, "declaration_date", DBCommon.DBTypeEnum.[Date])),
                .PublishInfo = New PublishInfo With {
                    .Number = If(ManProcRowCache.Isnewspaper_noNull(), String.Empty, ManProcRowCache.newspaper_no),
                    .Date = If(IsDBNull(ManProcRowCache("publication_date")), String.Empty, DBCommon.StringDBValue(ManProcRowCache, "publication_date", DBCommon.DBTypeEnum.[Date]))
                },
                .ManagerSign = GetManagerSign(),
                .MailOutMask = mailOutMask,
                .IsEmptyHeader = Global.Assembly.Views.HeaderDataProvider.IsSpecialHeaderDocument(_managerId)
            }
        ' A manager e-mail stored on the procedure, when set, overrides the one from the manager
        ' record.
        If Not String.IsNullOrEmpty(ManProcRowCache.manager_email) Then
            result.ManagerInfo.Email = ManProcRowCache.manager_email
        End If
        Return result
    End Function

    Private Function ConvertContactRowToContactSearchResult(row As ContactDS.ContactRow) As ContactSearchResult

        ' Persons get titles built from first, middle and last name. Other contacts use lastname
        ' as the full title and shortname as the short one.
        Dim isIndivid = (row.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person))
        Dim result As ContactSearchResult = CreditorMapper.BuildContactSearchResult(row, False)
        ' An empty correspondence address falls back to AddressF.
        If String.IsNullOrEmpty(result.СorrespondenceAddress) Then
            result.СorrespondenceAddress = result.AddressF
        End If
        result.Title = If(isIndivid, StringUtils.FullName(row.firstname, row.middlename, row.lastname), row.lastname)
        result.ShortTitle = If(isIndivid, StringUtils.ShortName(row.firstname, row.middlename, row.lastname), row.shortname)
        ' ShortTitle falls back to Title, so the file-naming code that prefers ShortTitle gets a
        ' non-empty value whenever Title is non-empty.
        If String.IsNullOrEmpty(result.ShortTitle) Then
            result.ShortTitle = result.Title
        End If
        Return result
    End Function


    Private Function GetManagerSign() As String
        Try
            ' Returns the signature bytes as Base64 for the page, or an empty string when there is
            ' no signature or any step throws.
            Dim manager As ManagerDS.ManagerRow = OBVEVO.Data.BO.ManagerBO.GetById(_managerId).Manager(0)
            If manager.Issign_imageNull() Then
                Return String.Empty
            End If
            Return Convert.ToBase64String(New MemoryStream(manager.sign_image).ToArray())
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    Private Function GenerateDocument(htmlContent As String, includeImages As Boolean, fileName As String) As String
        ' Every generated file of this form goes into one temp folder named by _docName, and
        ' callers delete that whole folder when they finish.
        Dim tempFolder = Path.Combine(Path.GetTempPath(), _docName)
        ' Names without an extension get .html appended, so the default _docName is written as an
        ' HTML file.
        If Not Path.HasExtension(fileName) Then
            fileName = Path.ChangeExtension(fileName, ".html")
        End If

        Dim writter As BaseHtmlToDocumentWritter =
                New PrintHtmlDocument()
        ' Images are passed only when includeImages is set, which loads the signature through
        ' ImageDictionary; the writer returns the full path of the file it wrote.
        Dim filePath =
                writter.WriteDocument(htmlContent, tempFolder, fileName,
                                      If(includeImages, ImageDictionary, Nothing))
        Return filePath
    End Function

    Private Function GetDocFileName(suffix As String) As String
        ' Spaces become underscores, dots are dropped and characters Windows forbids in file names
        ' are removed, so Ivanov I. I. becomes Ivanov_I_I. A null suffix throws here.
        suffix = suffix.Replace(" "c, "_"c)
        suffix = suffix.Replace(".", String.Empty)
        Dim bannedSymbols = New Char() {"*"c, "?"c, """"c, "<"c, ">"c, "|"c, "/"c, "\"c, ":"c}
        suffix = String.Join(String.Empty, suffix.Split(bannedSymbols))
        Return _
            $"Уведомление_кредитора_о_{ManProcRowCache.p_shortname}_{suffix}"
    End Function

    Private Function RenameCopy(filePath As String) As String
        Dim copyNumber = 0
        Dim newPath = filePath
        Dim ext = Path.GetExtension(filePath)
        ' Matches an underscore and digits just before the final extension, so later rounds
        ' rewrite the counter instead of appending another one.
        Dim regex As New Regex("_\d+(?=.\w+$)")
        ' For example, if X.pdf exists the first round tries X_1.pdf; if that also exists the
        ' counter becomes X_2.pdf, and so on until a free name is found. A path that does not
        ' exist comes back unchanged.
        While File.Exists(newPath)
            copyNumber += 1
            If regex.IsMatch(newPath) Then
                newPath = regex.Replace(newPath, $"_{copyNumber}")
            Else
                newPath = newPath.Replace(ext, $"_{copyNumber}{ext}")
            End If
        End While

        Return newPath
    End Function

    Public Sub OpenProcedureDocCopy() Implements IExternalPacketCreditorsNotification.OpenProcedureDocCopy
        ' Reads the procedure afresh instead of using ManProcRowCache, and logs the id before
        ' throwing when it is missing.
        Dim manProcRow =
                OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure.FirstOrDefault()
        If IsNothing(manProcRow) Then
            _logger.ErrorFormat("Процедура с идентификатором: {0} не найдена",
                                _manProcId.ToString())
            Throw New Exception("Процедура не найдена")
        End If
        ' Does nothing when the procedure has no start value.
        If Not manProcRow.Isprocedure_startNull() Then
            Dim managerProcedureDate = manProcRow.assigned_manager_date
            Dim manProcId = manProcRow.manproc_id
            Dim courtDoc As Global.GARTARO.Domain.CourtDocInfo = Nothing
            ' The court document is looked up by its stored id first, then by the manager
            ' assignment date within this procedure.
            If Not manProcRow.Isopen_proc_court_doc_idNull() Then
                courtDoc = CourtDocumentsBO.GetCourtDocumentsInfoById(manProcRow.open_proc_court_doc_id)
            End If
            If IsNothing(courtDoc) Then
                courtDoc =
                    CourtDocumentsBO.GetCourtDocByDateAndManProcId(managerProcedureDate, manProcId)
            End If

            Dim fullDocPath As String = Nothing
            If Not courtDoc Is Nothing Then
                fullDocPath =
                    CourtDocumentsBO.GetCourtDocFullPath(courtDoc)
            End If
            ' A missing record, path or file gives a warning quoting the assignment date;
            ' otherwise the file is opened through the shell.
            If fullDocPath Is Nothing OrElse Not File.Exists(fullDocPath) Then
                Alert.Warning(Me, "Файл определения суда об утверждении управляющего на дату " & managerProcedureDate.ToShortDateString() & " не найден на диске.")
            Else
                Dim res = Process.Start(fullDocPath)
            End If
        End If
    End Sub

    Public Sub CloseWithoutMessage() Implements IExternalPacketCreditorsNotification.CloseWithoutMessage
        ' Clearing the flag first makes OnFormClosing skip its prompt for this close.
        _confirmOnClose = False
        Close()
    End Sub

    Public Function UpdateDebtorPropsInfo(debtorJson As String) As String Implements IExternalPacketCreditorsNotification.UpdateDebtorPropsInfo
        ' The old names are used three ways: to restore locked fields, to decide whether folders
        ' need renaming, and to roll back if that rename fails.
        Dim oldDebtorName = _deptor.name
        Dim oldDebtorLastName = _deptor.last_name
        Dim oldDebtorFirstName = _deptor.first_name
        Dim oldDebtorMiddleName = _deptor.middle_name
        Dim oldDebtorFullName = _deptor.fullname

        Dim renameHandler = New DebtorFolderRenameHandler(Me)
        Try
            Dim debtorInfo = JsonConvert.DeserializeObject(Of DebtorPropsInfo)(debtorJson)
            ' In the Pro build with a debtor limit, the page may not change the debtor's name
            ' parts or INN. The stored values overwrite what the page sent, and name and fullname
            ' are restored after the fill.
            If OBVEVO.Common.Common.g_IsPro AndAlso Launcher.Host.MaxDebtors > 0 Then
                debtorInfo.LastName = oldDebtorLastName
                debtorInfo.FirstName = oldDebtorFirstName
                debtorInfo.MiddleName = oldDebtorMiddleName
                debtorInfo.INN = _deptor.inn
            End If
            DebtorPropsUtils.FillByDebtorInfo(_deptor, debtorInfo)
            If OBVEVO.Common.Common.g_IsPro AndAlso Launcher.Host.MaxDebtors > 0 Then
                _deptor.name = oldDebtorName
                _deptor.fullname = oldDebtorFullName
            End If

            ' Saves through the whole set that _deptor belongs to.
            OBVEVO.Data.BO.DeptorBO.Update(_deptorSet, OBVEVO.Data.BO.DeptorBO.NeedUseNewMethod(Launcher.Host.ContractNumber))
            ' The new folder name is built from the trimmed last, first and middle names. Folders
            ' are renamed only when its normalized form differs from the normalized old name.
            Dim fullDebtorName = $"{_deptor.last_name.Trim()} {_deptor.first_name.Trim()} {_deptor.middle_name.Trim()}"
            fullDebtorName = fullDebtorName.Trim()
            If (Not Util.NormalizeFileName(oldDebtorName) = Util.NormalizeFileName(fullDebtorName)) Then
                Dim oldDebtorNameUsed = Util.NormalizeFileName(oldDebtorName)
                Dim fullDebtorNameUsed = Util.NormalizeFileName(fullDebtorName)
                Try
                    OBVEVO.Data.BO.FileStorageBO.RenameDebtorFolders(_deptor.deptor_id, oldDebtorNameUsed,
                                                         fullDebtorNameUsed, Nothing)
                Catch ex As Exception
                    ' If renaming the folders fails, the debtor's names are rolled back through
                    ' the rename handler and the error is rethrown to the outer Catch.
                    renameHandler.UpdateDebtorNames(oldDebtorLastName, oldDebtorFirstName, oldDebtorMiddleName, oldDebtorName, _deptorSet)
                    Throw
                End Try
            End If
            ' Success returns the refreshed debtor info as JSON, and failure returns the bare
            ' exception message, so the page must tell the two apart.
            Return JsonConvert.SerializeObject(OBVEVO.Data.BO.DeptorBO.GetDebtorInfo(_deptor))
        Catch ex As Exception
            _logger.ErrorFormat("Произошла ошибка при сохранении данных должника: {0}",
                                ex.Message)
            Return ex.Message
        End Try
    End Function

    Public Function GetSubdivisionByQuery(query As String, Optional code As String = Nothing) As String Implements IExternalPassportProps.GetSubdivisionByQuery
        ' The controller is built once with the license token from GetToken and reused for later
        ' queries.
        If _passportController Is Nothing Then
            Dim currentToken = GetToken()
            _passportController = New PassportDocumentController(currentToken)
        End If
        Return JsonConvert.SerializeObject(_passportController.FindSubdivisionsByQuery(query, code))
    End Function

    Public Function IsEnableToEditDebtorInn() As Boolean Implements IExternalPacketCreditorsNotification.IsEnableToEditDebtorInn

        'Нельзя изменять ИНН должника если процедура заведена - DM-405
        If OBVEVO.Common.Common.g_IsPro AndAlso Launcher.Host.MaxDebtors > 0 Then
            ' Same condition under which UpdateDebtorPropsInfo keeps the stored INN and name
            ' parts.
            Return False
        End If
        Return True
    End Function

#End Region

    Public Function OpenFolderDialog(initialPath As String) As String Implements IPdfForm.OpenFolderDialog
        ' Returns a callback id at once. The chosen path arrives later, when the page's
        ' window.externalObj.success is called with that id.
        Dim callbackId As Guid = Guid.NewGuid()
        Dim args As New BwFormArgs(callbackId, "OpenFolderDialog", String.Empty, initialPath)

        Dim worker As New BackgroundWorker
        AddHandler worker.DoWork, Sub(sender, e)
                                      Dim result As New BwFormArgs(args.CallbackId, args.FormName,
                                                             args.FormOperation, String.Empty)

                                      Dim selPath As String = String.Empty
                                      Try
                                          Dim folderBrowserDialog As OBVEVO.Common.CS.UI.Dialogs.FolderBrowserDialogEx =
                                                  New OBVEVO.Common.CS.UI.Dialogs.FolderBrowserDialogEx
                                          folderBrowserDialog.ShowEditbox = True
                                          folderBrowserDialog.Title = "Выбор папки"
                                          folderBrowserDialog.RootFolder = Environment.SpecialFolder.MyComputer
                                          ' Starts in the page's path when it exists, otherwise in
                                          ' the outcomes folder.
                                          If Directory.Exists(args.Data) Then
                                              folderBrowserDialog.SelectedPath = args.Data
                                          Else
                                              folderBrowserDialog.SelectedPath = GetOutcomesFolder()
                                          End If
                                          folderBrowserDialog.StartPosition = FormStartPosition.CenterParent

                                          ' Cancel yields an empty string, OK with an empty
                                          ' selection yields the initial path, and any exception
                                          ' yields the text error.
                                          If folderBrowserDialog.ShowDialog(Me) = DialogResult.OK Then
                                              If Not String.IsNullOrEmpty(folderBrowserDialog.SelectedPath) Then
                                                  selPath = folderBrowserDialog.SelectedPath
                                              Else
                                                  selPath = args.Data
                                              End If
                                          End If

                                          result.Data = selPath
                                          e.Result = result
                                      Catch ex As Exception
                                          result.Data = "error"
                                          e.Result = result
                                      End Try
                                  End Sub


        AddHandler worker.RunWorkerCompleted, Sub(sender, e)
                                                  Try
                                                      Dim result = CType(e.Result, BwFormArgs)
                                                      ' The result is dropped when the browser control has
                                                      ' no handle, and failures here are only logged.
                                                      If WebBrowser.IsHandleCreated Then
                                                          WebBrowser.InvokeScript("window.externalObj.success", result.CallbackId,
                                                                                  result.Data)
                                                      End If
                                                  Catch ex As Exception
                                                      _logger.ErrorFormat("Во время завершения фоновой операции произошла ошибка: {0}",
                                                                          ex)
                                                  End Try
                                              End Sub


        worker.RunWorkerAsync(args)
        Return callbackId.ToString()
    End Function

    Public Function ValidatePath(folderPath As String) As Boolean Implements IPdfForm.ValidatePath
        Return Directory.Exists(folderPath)
    End Function

    Public Sub OpenFolder(folderPath As String) Implements IPdfForm.OpenFolder
        Call Process.Start(folderPath)
    End Sub

    Public Function AskAndCreateDirectory(folderPath As String) As String Implements IPdfForm.AskAndCreateDirectory
        ' Returns a Boolean converted to text. The result is True when the folder exists after the
        ' attempt, and False when the user declines or creation fails.
        If Alert.OkCancel(Me, String.Format("Папки с названием {0} не существует. Создать и продолжить?", folderPath)) Then
            Try
                Directory.CreateDirectory(folderPath)
            Catch ex As Exception
                Dim msg As String = String.Format("Не удалось создать путь {0}", folderPath)
                Call Alert.ErrorMessage(Me, ex)
                _logger.Error(msg, ex)
            End Try
            Return Directory.Exists(folderPath)
        End If
        Return False
    End Function


    ''' <summary>
    '''  Валидация, что нужная операция доступна
    ''' </summary>
    Public Function IsOperationAvailable(operation As String) As Boolean Implements IUserPermissionChecker.IsOperationAvailable

        ' Outside the ProPlus build every operation is allowed. Inside it, the current user's
        ' rights in the project group decide.
        If Not OBVEVO.Common.Common.g_IsProPlus Then Return True
        Return PermissionChecker.IsOperationAvailable(
            WorkspaceState.CurrentUser,
            CurrentAmaState.ProjectGroup,
            operation)
    End Function

    Public Overrides Function GetToken() As String
        ' The license id serves as the token, including for the passport controller.
        Return LicenseManager2.CurrentLicense.license_id
    End Function

End Class
End Namespace
