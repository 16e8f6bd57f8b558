' Serves as the host-side implementation of IPacketRequestBridge: the packet-request forms call
' its public members to reach this application's database, settings, dialogs, file storage,
' logging and remote services. A host is built for one manager, debtor, manager-procedure and
' procedure id, and most calls use these stored ids rather than parameters. Dialogs and alerts are
' parented to the window given to the constructor or later to SetOwner. Generated documents pass
' through its helpers in several stages: temporary HTML carrying the manager's signature image,
' conversion to PDF or DOC, detached signing with a certificate the user picks, and packing into a
' postal archive that a separate letter-preparation utility opens.
Imports System.ComponentModel
Imports System.IO
Imports System.Text.RegularExpressions
Imports GARTARO.Data.CS.CustomMessageBox
Imports GARTARO.Data.CS.Debtor.Forms
Imports GARTARO.Data.CS.Documents.HtmlToDocument
Imports GARTARO.Data.CS.Documents.HtmlToDocument.Base
Imports GARTARO.Data.CS.MajorBank.BO
Imports GARTARO.Data.CS.MajorBank.Model
Imports GARTARO.Data.CS.PassportDocument.Controller
Imports GARTARO.Data.CS.RegulationContacts.BO
Imports GARTARO.Data.CS.RegulationContacts.Model
Imports GARTARO.FileStore.Core.Controllers
Imports GARTARO.FileStore.Core.Interfaces
Imports GARTARO.NameDeclension.Core.MorpherDeclension
Imports GARTARO.PacketRequest.Core
Imports GARTARO.PacketRequest.Core.Interfaces
Imports GARTARO.PacketRequest.Factory
Imports GARTARO.PacketRequest.Forms
Imports GARTARO.PacketRequest.Forms.Interfaces
Imports App.Tuples
Imports Interop.Datamart
Imports Interop.Instruction
Imports Interop.Mimelio.MimelioClient
Imports Interop.Mimelio.MimelioClient.Model
Imports log4net
Imports Microsoft.Win32
Imports Newtonsoft.Json
Imports MimelioModel = Interop.Mimelio.RegulationContact.Model
Imports OBVEVO.Analytics.API
Imports OBVEVO.Common
Imports OBVEVO.Common.CS.UI.Dialogs
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.CS.UI
Imports OBVEVO.Domain
Imports OBVEVO.Domain.Address
Imports OBVEVO.Domain.Debtor
Imports OBVEVO.Domain.DocumentScans
Imports OBVEVO.Domain.Interfaces
Imports OBVEVO.Domain.Logs
Imports OBVEVO.Domain.PassportDocument
Imports OBVEVO.Domain.PacketRequest
Imports OBVEVO.Domain.PacketRequest.Settings
Imports OBVEVO.Domain.Search
Imports OBVEVO.Domain.Mails
Imports OBVEVO.Reports
Imports OBVEVO.Reports.BO
Imports OBVEVO.UIBase
Imports OBVEVO.UIBase.Lookup
Imports OBVEVO.UIBase.Lookup.StandartLookup
Imports OBVEVO.WebForms.Helpers

Namespace CreditorClaims
''' <summary>
''' Holds per-host ids, lazily built helpers and caches; settings read and written here go through
''' the process-wide Settings.Instance, so they are shared with any other host.
''' </summary>
Public Class PacketRequestHost
    Implements IPacketRequestBridge

#Region "Fields"

    Private _worker As BackgroundWorker
    ''' <summary>
    ''' Read by the cancel callback that PrintDocument hands to the printer; it starts False.
    ''' </summary>
    Private _printCancelled As Boolean = False
    ''' <summary>
    ''' Parent window for the dialogs and alerts raised here; it may be Nothing.
    ''' </summary>
    Private _owner As IWin32Window
    Private ReadOnly _log As ILog = LogManager.GetLogger(GetType(PacketRequestHost))
    ''' <summary>
    ''' Ids fixed at construction; the matching read-only properties expose them unchanged, and most
    ''' lookups below key on _manProcId.
    ''' </summary>
    Private ReadOnly _managerId As Guid
    Private ReadOnly _debtorId As Guid
    Private ReadOnly _manProcId As Guid
    Private ReadOnly _procedureId As Guid
    ''' <summary>
    ''' Built in the constructor with the current license id and remote link; GetKO, GetKOByType and
    ''' CreateRegulationContact all go through it.
    ''' </summary>
    Private ReadOnly _regulationContactsBO As RegulationContactsBO
    ''' <summary>
    ''' Source of major bank data; it is refreshed from the remote side only while support is active
    ''' (see GetMainBanks).
    ''' </summary>
    Private _majorBankBO As MajorBankBO
    ''' <summary>
    ''' Bounding box in pixels that the manager's signature image is scaled proportionally to fit.
    ''' </summary>
    Private Const SignImageWidth As Integer = 110
    Private Const SignImageHeight As Integer = 110
    ''' <summary>
    ''' Sentinel returned by ShowDigitalSignatureDialog when the user chooses to go on unsigned;
    ''' CreateDocsSign treats it like an empty serial number and signs nothing.
    ''' </summary>
    Private Const NoSignature As String = "Без подписи"
    ''' <summary>
    ''' Image cache keyed by file name, filled lazily by the ImageDictionary getter and passed to
    ''' the HTML writer when images are wanted.
    ''' </summary>
    Private _imageDictionary As Dictionary(Of String, ImageWithSizeInfo) = _
            New Dictionary(Of String, ImageWithSizeInfo)
    ''' <summary>
    ''' One writer reused for every temporary HTML document created by CreateTempHtml.
    ''' </summary>
    Private _printHtmlDocument As New PrintHtmlDocument
    Private _state As Object
    ''' <summary>
    ''' Created on first use by GetSubdivisionByQuery and reused by later calls.
    ''' </summary>
    Private _passportController As PassportDocumentController

    ''' <summary>
    ''' Stores the ids and owner, builds the two data helpers on the shared connection, then may
    ''' show a one-time notice, so creating a host can open a modal alert.
    ''' </summary>
    Public Sub New(ByVal aManagerId As Guid, ByVal aDebtorId As Guid, ByVal aManProcId As Guid, ByVal aProcedureId As Guid, _
                   Optional ByVal owner As IWin32Window = Nothing)
        _managerId = aManagerId
        _debtorId = aDebtorId
        _manProcId = aManProcId
        _procedureId = aProcedureId
        _owner = owner

        Dim aId As String = LicenseManager2.CurrentLicense.license_id
        _regulationContactsBO = New RegulationContactsBO(DB.G_Connection, APIStorageLinks.LinkUrl, aId)

        _majorBankBO = New MajorBankBO(DB.G_Connection)

        ShowNewPacketRequestSettingsInfo(owner)
    End Sub

    ''' <summary>
    ''' Shows the notice about passport data in traffic-police requests at most once per settings
    ''' store: the flag is cleared right after the alert, so later hosts leave at the first check.
    ''' </summary>
    Private Shared Sub ShowNewPacketRequestSettingsInfo(Optional ByVal owner As IWin32Window = Nothing)
        If Not Settings.Instance.ShowInfoAboutPassportInfoInGIBDD Then
            Return
        End If
        Alert.Info(owner, _
                   String.Format("В Запрос в ГИБДД добавлены серия, номер паспорта, а также дата и место рождения АУ.{0}" & vbCrLf & "Обоснование: пункт 17 постановления Правительства  Российской Федерации от 27 декабря 2019 № 1874 «Об утверждении правил ведения  государственного реестра транспортных средств».", _
                                 vbCrLf))
        ' Cleared only after the alert has been shown, so an exception from the alert leaves the
        ' notice pending for the next host.
        Settings.Instance.ShowInfoAboutPassportInfoInGIBDD = False
    End Sub

    ''' <summary>
    ''' Lets the forms re-parent dialogs once their own window exists; it affects only calls made
    ''' after it.
    ''' </summary>
    Public Sub SetOwner(ByVal owner As IWin32Window) Implements IPacketRequestBridge.SetOwner
        _owner = owner
    End Sub
#End Region

#Region "Properties"

    ''' <summary>
    ''' Returns the shared image cache, loading the manager's signature the first time it is read
    ''' while empty. If the manager has no signature, nothing is added and the database is queried
    ''' again on every read. Assigning a non-empty dictionary keeps the lazy load from running at
    ''' all.
    ''' </summary>
    Public Property ImageDictionary As Dictionary(Of String, ImageWithSizeInfo) _
        Implements IPacketRequestBridge.ImageDictionary
        Get
            If _imageDictionary.Count = 0 Then
                ' FirstOrDefault tolerates a manager id with no row; the signature is added only
                ' when the row exists and sign_image is not null.
                Dim managerRow As ManagerDS.ManagerRow = ManagerBO.GetById(_managerId).Manager.FirstOrDefault
                If managerRow IsNot Nothing AndAlso Not managerRow.Issign_imageNull Then
                    Dim mImg As Image = Image.FromStream(New MemoryStream(managerRow.sign_image))
                    ' получаем пропорциональное изображение
                    Dim mScale As Double = 0
                    ' The image is kept at its original resolution; only the computed display size
                    ' for the bounding box is stored with it.
                    Dim mSize As Size = GeneratorUtil.ProportionalScaleImage(mImg, SignImageWidth, SignImageHeight, mScale)
                    ' Added under the fixed key manager_sign.png; once added the dictionary is
                    ' non-empty, so the load never runs again and Add never meets a duplicate key.
                    _imageDictionary.Add("manager_sign.png", _
                                                   New ImageWithSizeInfo With {.Image = mImg, _
                                                                               .ProportionalSize = mSize})
                End If
            End If
            Return _imageDictionary
        End Get
        Set(ByVal value As Dictionary(Of String, ImageWithSizeInfo))
            _imageDictionary = value
        End Set
    End Property

    Public ReadOnly Property ManagerId As Guid Implements IPacketRequestBridge.ManagerId
        Get
            Return _managerId
        End Get
    End Property

    Public ReadOnly Property DebtorId As Guid Implements IPacketRequestBridge.DebtorId
        Get
            Return _debtorId
        End Get
    End Property

    Public ReadOnly Property ManProcId As Guid Implements IPacketRequestBridge.ManProcId
        Get
            Return _manProcId
        End Get
    End Property

    Public ReadOnly Property ProcedureId As Guid Implements IPacketRequestBridge.ProcedureId
        Get
            Return _procedureId
        End Get
    End Property

    Public ReadOnly Property DateTimeNow As Date Implements IPacketRequestBridge.DateTimeNow
        Get
            Return Date.Now
        End Get
    End Property

    ''' <summary>
    ''' Stored in Settings.Instance.UnionPacketRequestSettings, which GetSettings reads back.
    ''' </summary>
    Public Sub SaveSettings(ByVal settingsValue As PacketRequestSettings) _
        Implements IPacketRequestBridge.SaveSettings
        Settings.Instance.UnionPacketRequestSettings = settingsValue
    End Sub

    Public Function GetSettings() As PacketRequestSettings Implements IPacketRequestBridge.GetSettings
        Return Settings.Instance.UnionPacketRequestSettings
    End Function

    ''' <summary>
    ''' Compares calendar dates only, so support ending today still counts as active;
    ''' GetSearchOptions compares full date-times instead.
    ''' </summary>
    Public Function GetSupportIsActive() As Boolean Implements IPacketRequestBridge.GetSupportIsActive
        Return WorkspaceState.MaxSupportDate.Date >= Date.Now.Date
    End Function

    Public Function GetIsLite() As Boolean Implements IPacketRequestBridge.GetIsLite
        Return OBVEVO.Common.Common.G_IsLite
    End Function

    ''' <summary>
    ''' Converts the generated HTML documents through ComBO, choosing PDF or Word by a
    ''' case-insensitive format name, so "pdf" and "PDF" both work. Missing callbacks are replaced
    ''' by a never-cancel function and a do-nothing progress action, so the converters can call them
    ''' unconditionally. Any other format throws NotImplementedException.
    ''' </summary>
    Public Sub ConvertHtmlDocuments(ByVal documents As Dictionary(Of String, String), _
                                    ByVal fileFormat As String, _
                                    Optional ByVal cancelFunc As Func(Of Boolean) = Nothing, _
                                    Optional ByVal progressAction As Action(Of String) = Nothing) _
        Implements IPacketRequestBridge.ConvertHtmlDocuments
        If cancelFunc Is Nothing Then
            cancelFunc = Function() False
        End If
        If progressAction Is Nothing Then
            progressAction = Sub(message As String)
                             End Sub
        End If
        Select Case fileFormat.ToUpper
            Case "PDF"
                ComBO.TryConvertManyDocToPdf(documents, _
                                             Function() cancelFunc(), _
                                             Sub(message) progressAction(message))
            Case "DOC"
                ComBO.HtmlToWordAsMany(documents, True, Function() cancelFunc(), Sub(message) progressAction(message))
            Case Else : Throw New NotImplementedException(String.Format("Преобразование в формат {0} не реализовано!", fileFormat))
        End Select
    End Sub

    ''' <summary>
    ''' Writes one generation entry to the user log per existing file, naming it by its file name;
    ''' paths that are Nothing or point to missing files are skipped silently, and the dictionary
    ''' keys are not used.
    ''' </summary>
    Public Sub WriteUserLogAboutDocs(ByVal documents As Dictionary(Of String, String)) _
        Implements IPacketRequestBridge.WriteUserLogAboutDocs
        For Each filePath As String In documents.Values.Where(Function(p) p IsNot Nothing AndAlso File.Exists(p))
            Dim fileName As String = New FileInfo(filePath).Name
            LogsController.AddInfoToLogAboutGenerationDocument(_manProcId, CType(WorkspaceState.CurrentUser?.Id, Guid), fileName, filePath, Guid.Empty, _
                                             ActionType.Generation, SectionType.Document, "Document")
        Next
    End Sub

    Public Sub Alert_ErrorMessage(ByVal ex As Exception) Implements IPacketRequestBridge.Alert_ErrorMessage
        Alert.ErrorMessage(_owner, ex)
    End Sub

    Public Sub Alert_Warning(ByVal message As String) Implements IPacketRequestBridge.Alert_Warning
        Alert.Warning(_owner, message)
    End Sub

    ''' <summary>
    ''' Creates a detached signature beside each existing file by appending .sig, so report.pdf
    ''' gives report.pdf.sig. Nothing happens when the serial number is empty or equals the
    ''' NoSignature sentinel, so the value from ShowDigitalSignatureDialog can be passed straight
    ''' in. The certificate is looked up once and reused for all files.
    ''' </summary>
    Public Sub CreateDocsSign(ByVal files As IEnumerable(Of String), _
                              ByVal certSerialNum As String, _
                              Optional ByVal progressAction As Action(Of String) = Nothing) _
        Implements IPacketRequestBridge.CreateDocsSign
        If Not String.IsNullOrEmpty(certSerialNum) AndAlso certSerialNum <> NoSignature Then
            Dim certificate As MIRENOR.API.Interfaces.DigitalSignature.ICertificate = New MIRENOR.API.Service.DigitalSignature.CertificateStore().FindBySerialNum(certSerialNum)

            progressAction?.Invoke("Сохраняем файлы подписи...")
            For Each filePath As String In files.Where(Function(p)
                                                           Return p IsNot Nothing AndAlso File.Exists(p)
                                                       End Function)

                Dim signPath As String = filePath & ".sig"
                certificate.Sign(filePath, signPath)
                progressAction?.Invoke("Сохранили файл подписи " & signPath)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds postal delivery records by walking requests and files in step, pairing the n-th
    ''' request with the n-th file; the walk stops at the end of the shorter sequence. Each file's
    ''' key serves as the letter title and, with .pdf appended, as the file name in the archive, so
    ''' a key of Request_1 becomes Request_1.pdf.
    ''' </summary>
    Public Sub CreateMIRENORArchive(ByVal files As IEnumerable(Of KeyValuePair(Of String, String)), _
                                 ByVal requests As IEnumerable(Of RequestInfo), _
                                 ByVal returnAddress As String, _
                                 ByVal targetPath As String, _
                                 ByVal archiveName As String) _
        Implements IPacketRequestBridge.CreateMIRENORArchive
        Dim deliveries = New List(Of MIRENOR.API.Models.DeliveryDetails)
        Dim iRI = requests.GetEnumerator()
        Dim iFile = files.GetEnumerator()

        ' Both enumerators advance before the existence check, so a missing file also consumes its
        ' request and the pairing stays aligned.
        While iRI.MoveNext() AndAlso iFile.MoveNext()
            If Not File.Exists(iFile.Current.Value) Then
                Continue While
            End If

            Dim ri = iRI.Current
            ' One record per receiver: a request with three receivers yields three records for the
            ' same file.
            For Each r In ri.Receivers
                deliveries.Add(DoCreateDeliveryDetails(ri.MailOutNumber, returnAddress, iFile.Current.Key, r))
            Next

            ' A debtor request with no receivers falls back to the request's own organisation as
            ' the single addressee; other request types with no receivers add nothing.
            If ri.Receivers.Count = 0 AndAlso ri.Type = "debtor" AndAlso ri.OrgInfo IsNot Nothing Then
                deliveries.Add(DoCreateDeliveryDetails(ri.MailOutNumber, returnAddress, iFile.Current.Key, CreateReceiver(ri.OrgInfo)))
            End If
        End While

        MIRENOR.API.Service.MIRENORZipService.MakePostalArchive(deliveries, targetPath, archiveName)
    End Sub

    ''' <summary>
    ''' Wraps an organisation as a receiver so the debtor fallback can share
    ''' DoCreateDeliveryDetails.
    ''' </summary>
    Private Shared Function CreateReceiver(ByVal org As OrganizationInfo) As ReceiverInfo
        Return New ReceiverInfo With {.OrgInfo = org}
    End Function

    ''' <summary>
    ''' Builds the same records as CreateMIRENORArchive, but only from each request's receivers:
    ''' files are not checked for existence and the debtor fallback is not applied. Only the IsValid
    ''' flag of the validation result is returned, so the caller learns pass or fail but not which
    ''' record failed.
    ''' </summary>
    Public Function ValidateDataForMIRENORZip(ByVal returnAddress As String, _
                                           ByVal requests As IEnumerable(Of KeyValuePair(Of String, RequestInfo))) As Boolean _
        Implements IPacketRequestBridge.ValidateDataForMIRENORZip
        Dim deliveries = New List(Of MIRENOR.API.Models.DeliveryDetails)

        For Each keyValuePair In requests
            Dim ri = keyValuePair.Value
            For Each r In ri.Receivers
                deliveries.Add(DoCreateDeliveryDetails(ri.MailOutNumber, returnAddress, keyValuePair.Key, r))
            Next
        Next

        Return MIRENOR.API.Service.ValidateService.ValidateDeliveryDetailsList(deliveries).IsValid
    End Function

    ''' <summary>
    ''' Returns False without side effects in the lite edition or when the license is expired, a
    ''' trial, or out of support; otherwise it reports progress and blocks in StartMIRENOR until the
    ''' utility exits.
    ''' </summary>
    Public Function TryStartMIRENORUtil(ByVal archivePath As String, _
                                     Optional ByVal progressAction As Action(Of String) = Nothing) As Boolean Implements IPacketRequestBridge.TryStartMIRENORUtil
        If OBVEVO.Common.Common.G_IsLite OrElse (Launcher.Host.IsSupportExpired OrElse Launcher.Host.IsTrial OrElse Launcher.Host.IsExpired) Then
            Return False
        End If

        progressAction?.Invoke("Запуск утилиты подготовки писем для сервиса ""Отправка"" Почты России...")
        Return StartMIRENOR(archivePath)
    End Function

    ''' <summary>
    ''' Maps one letter to a delivery record. The recipient address loses a leading postal index,
    ''' the recipient type follows IsPerson, the outgoing mail number becomes the registration
    ''' number and the return address passes through. NO_RETURN is True and the optional fields stay
    ''' Nothing.
    ''' </summary>
    Private Function DoCreateDeliveryDetails(ByVal mailOutNumber As String, _
                                             ByVal returnAddress As String, _
                                             ByVal letterTitle As String, _
                                             ByVal receiver As ReceiverInfo) _
        As MIRENOR.API.Models.DeliveryDetails
        Return New MIRENOR.API.Models.DeliveryDetails With {.FILE_NAME = letterTitle & ".pdf", _
                                                         .ADDRESSLINE_TO = DoRemovePostIndex(receiver.OrgInfo.Address), _
                                                         .RECIPIENT_TYPE = If(receiver.OrgInfo.IsPerson, MIRENOR.API.Enums.RecipientType.Физическое, MIRENOR.API.Enums.RecipientType.Юридическое), _
                                                         .RECIPIENT = receiver.OrgInfo.Title, _
                                                         .LETTER_REG_NUMBER = mailOutNumber, _
                                                         .MAILCATEGORY = MIRENOR.API.Enums.MailCategory.ОД, _
                                                         .ADDRESSLINE_RETURN = returnAddress, _
                                                         .SNILS = Nothing, _
                                                         .INN = receiver.OrgInfo.INN, _
                                                         .KPP = Nothing, _
                                                         .LETTER_TITLE = letterTitle, _
                                                         .WOMAILRANK = False, _
                                                         .ADDITIONAL_INFO = Nothing, _
                                                         .LETTER_COMMENT = Nothing, _
                                                         .NOTIFICATIONTYPE = Nothing, _
                                                         .SENDERCOMMENT = Nothing, _
                                                         .NO_RETURN = True, _
                                                         .M4D_REFERENCE = Nothing, _
                                                         .M4D_INFO = Nothing}
    End Function

    ''' <summary>
    ''' Strips a six-digit index at the very start, together with the commas and spaces after it.
    ''' Example: "101000, City, Street 1" gives "City, Street 1"; "101000" alone, with no separator
    ''' after it, is returned unchanged, as is an index further inside the text.
    ''' </summary>
    Private Shared Function DoRemovePostIndex(ByVal address As String) As String
        Return If(Regex.Match(address, "^\s*(\d{6})[\s,]+").Success, Regex.Replace(address, "^\s*(\d{6})[\s,]+", ""), address)
    End Function

    ''' <summary>
    ''' Checks both paths before launching: the archive must exist and end in .zip, and the utility
    ''' must exist and end in .exe, both checks case-insensitive. A failure warns the user and
    ''' returns False. Otherwise a statistic is sent, the utility runs in its own folder, and only
    ''' exit code 0 counts as success.
    ''' </summary>
    Private Function StartMIRENOR(ByVal archivePath As String) As Boolean
        If String.IsNullOrEmpty(archivePath) OrElse Not File.Exists(archivePath) OrElse Not archivePath.ToLower.EndsWith(".zip") Then
            Alert.Warning(_owner, "Сформированный архив документов не найден по заданному пути.")
            Return False
        End If

        Dim appPath As String = GetMIRENORAppPath()
        If String.IsNullOrEmpty(appPath) OrElse Not File.Exists(appPath) OrElse Not appPath.ToLower.EndsWith(".exe") Then
            Alert.Warning(_owner, "На вашем компьютере не установлена «Утилита подготовки писем для Почты России», поэтому архив в утилите не будет открыт.")
            Return False
        End If

        SendStatisticToDatamart(DMStatisticSections.MIRENORUtilStarted)

        Dim startInfo As ProcessStartInfo = New ProcessStartInfo
        startInfo.FileName = appPath
        startInfo.WorkingDirectory = Path.GetDirectoryName(appPath)
        ' For C:\out\a.zip the arguments read "--archive_path=C:\out\a.zip"
        ' --change_archive=false; the quotes keep a path with spaces in one argument.
        startInfo.Arguments = String.Format("""--archive_path={0}"" --change_archive=false", archivePath)

        Dim mirenorProcess As Process = New Process()
        ' Starts at -1 so nothing but a real exit code of 0 can make the result True.
        Dim exitCode As Integer = -1
        Try
            Using mirenorProcess
                mirenorProcess.StartInfo = startInfo
                mirenorProcess.Start()
                ' WaitForExit has no timeout, so the calling thread stays blocked while the
                ' utility is open.
                mirenorProcess.WaitForExit()
                exitCode = mirenorProcess.ExitCode
            End Using

            Return (exitCode = 0)
        Catch ex As Exception
            _log.ErrorFormat("Произошла ошибка во время запуска утилиты подготовки писем для Почты России. (Путь до утилиты: {0}).{1}{2}", appPath, vbCrLf, ex)
            Alert.Warning(_owner, String.Format("Произошла ошибка во время запуска утилиты подготовки писем для Почты России.{0}{1}{2}", vbCrLf, vbCrLf, ex.Message))
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads InstallRoot from the utility's key under HKEY_LOCAL_MACHINE and appends the executable
    ''' name. When the key is absent, GetValue yields Nothing and ToString throws; the catch logs
    ''' this and, as with an empty value, the method returns Nothing.
    ''' </summary>
    Private Function GetMIRENORAppPath() As String
        Try
            Dim installRoot As String = Registry.GetValue(String.Format("HKEY_LOCAL_MACHINE\SOFTWARE\{0}\Утилита подготовки писем для Почты России\", "ООО_LORDATEC"), "InstallRoot", String.Empty).ToString
            If Not String.IsNullOrEmpty(installRoot) Then
                ' The executable is expected directly in the install root. StartMIRENOR checks that
                ' it exists.
                installRoot = Path.Combine(installRoot, "MIRENOR.App.exe")
                Return installRoot
            End If

        Catch ex As Exception
            _log.Error("Ошибка при получении пути до утилиты подготовки писем для сервиса ""Отправка"" Почты России", ex)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the file path of the debtor's first scan whose type equals "паспорт", or Nothing
    ''' when there is no such scan or its file is missing. Only the first match is examined, so a
    ''' missing file on it is not made up for by a later passport scan.
    ''' </summary>
    Public Function GetDebtorPassportPath() As String Implements IPacketRequestBridge.GetDebtorPassportPath
        Dim result As String
        Dim bridge As DebtorDocScanAdapter = New DebtorDocScanAdapter()
        Dim documents As DocumentScanList = New DebtorDocScanController(bridge, _managerId, _debtorId).LoadDocuments()
        Dim passportType As String = "паспорт"
        Dim passport = documents.DocumentsList.FirstOrDefault(Function(p) p.Type = passportType)
        If passport IsNot Nothing AndAlso File.Exists(passport.FilePath) Then
            result = passport.FilePath
        Else
            result = Nothing
        End If

        Return result
    End Function

    ''' <summary>
    ''' Same lookup as GetDebtorPassportPath, over the manager's document scans.
    ''' </summary>
    Public Function GetManagerPassportPath() As String Implements IPacketRequestBridge.GetManagerPassportPath
        Dim result As String
        Dim bridge As ManagerDocScanBridge = New ManagerDocScanBridge()
        Dim documents As DocumentScanList = New ManagerDocScanController(bridge, _managerId).LoadDocuments()
        Dim passportType As String = "паспорт"
        Dim passport = documents.DocumentsList.FirstOrDefault(Function(p) p.Type = passportType)
        If passport IsNot Nothing AndAlso File.Exists(passport.FilePath) Then
            result = passport.FilePath
        Else
            result = Nothing
        End If

        Return result
    End Function

    ''' <summary>
    ''' Appends a scaled-down copy of a court act PDF to a request PDF and puts the merged file
    ''' under the request's name, returning True on success. The scaled copy goes to the temp
    ''' folder; the merged file and a _bak backup sit beside the request. On failure the original
    ''' request is restored from the backup if it was already moved aside; errors are logged and
    ''' reported as False.
    ''' </summary>
    Private Function MergeFiles(ByVal requestPath As String, ByVal courtActPath As String) As Boolean
        Dim mDocsDir = Path.GetDirectoryName(requestPath)
        Dim mOurDocName As String = Path.GetFileNameWithoutExtension(requestPath)
        Dim mExt As String = ".pdf"

        Dim mSubjDocTempName As String = Path.GetFileNameWithoutExtension(courtActPath)
        ' Example: court act Act.pdf gives %TEMP%\Act_scaled.pdf; request C:\docs\Req.pdf gives
        ' C:\docs\Req_bak.pdf and C:\docs\Req_merged.pdf.
        Dim mScaledDownTmpDocPath As String = Path.Combine(Path.GetTempPath, String.Format("{0}_scaled{1}", mSubjDocTempName, mExt))


        Dim mOriginalDocBackupPath As String = Path.Combine(mDocsDir, String.Format("{0}_bak{1}", mOurDocName, mExt))

        Dim mMergedDocTemp As String = Path.Combine(mDocsDir, String.Format("{0}_merged{1}", mOurDocName, mExt))

        Dim mMadeMergeDocBackup As Boolean = False
        Dim mErrorMerging As Boolean = False

        Try

            PDFUtils.ScaleDown4XPages(courtActPath, mScaledDownTmpDocPath)

            PDFUtils.MergeFromPDFToPDF(New String() {requestPath, _
                                                     mScaledDownTmpDocPath}, _
                                       mMergedDocTemp)

            ' The request is moved aside before the merged file takes its name, because File.Move
            ' does not overwrite an existing target.
            File.Move(requestPath, mOriginalDocBackupPath)
            mMadeMergeDocBackup = True

            File.Move(mMergedDocTemp, requestPath)
            ' From here the merged file is in place, so the catch below no longer restores the
            ' backup.
            mErrorMerging = True

            ' удаляем временные файлы
            Try
                ' Cleanup has its own try: a failure here is only logged and the merge still
                ' returns True.
                File.Delete(mOriginalDocBackupPath)
                File.Delete(mScaledDownTmpDocPath)


            Catch ex As Exception
                _log.Error(String.Format("Произошла ошибка при удалении временных файлов для документа ""{0}""", requestPath), ex)
            End Try

            Return True
        Catch ex As Exception
            _log.Error("Произошла ошибка при формировании склеенного запроса и судебного акта в одном документе.", ex)

            If Not mErrorMerging Then
                ' восстанавливаем копию исходного судебного запроса

                If mMadeMergeDocBackup Then
                    Try
                        ' Cleared first because File.Move will not overwrite a file already at the
                        ' request path.
                        If File.Exists(requestPath) Then
                            File.Delete(requestPath)
                        End If
                        File.Move(mOriginalDocBackupPath, requestPath)

                    Catch ex1 As Exception
                        _log.Error(String.Format("Произошла ошибка при восстановлении из резервной копии файла ""{0}""", requestPath), ex1)

                    End Try

                End If

            End If


            Return False

        End Try

    End Function

    ''' <summary>
    ''' Deletes each path or, by default, the whole folder that holds it, recursively. Each failure
    ''' is logged and the loop goes on, so one locked item does not stop the rest. With deleteDirs,
    ''' two paths in the same folder make the second attempt fail and be logged.
    ''' </summary>
    Private Sub DeleteFilesAndDirs(ByVal paths As IEnumerable(Of String), _
                                   Optional ByVal deleteDirs As Boolean = True)
        If paths.Any() Then
            For Each filePath As String In paths
                Try
                    If deleteDirs Then
                        Directory.Delete(Path.GetDirectoryName(filePath), True)
                    Else
                        File.Delete(filePath)
                    End If
                Catch ex As Exception
                    _log.ErrorFormat("Ошибка при попытке удалить {0}: {1}", If(deleteDirs, "папку", "файл"),
                                        ex.Message)
                End Try
            Next
        End If
    End Sub

    ''' <summary>
    ''' The lambda reads _printCancelled each time it is evaluated, so the printer sees the field's
    ''' current value rather than a copy taken here.
    ''' </summary>
    Public Sub PrintDocument(ByVal filePath As String) Implements IPacketRequestBridge.PrintDocument
        ComBO.PrintHtmlWordDocument(filePath, _owner, False, Function() _printCancelled)
    End Sub

    ''' <summary>
    ''' Writes the HTML into a temp folder named after fileName, using the same name with an .html
    ''' extension. Example: "Request.docx" gives folder %TEMP%\Request.docx and file Request.html.
    ''' With images, reading ImageDictionary may first load the manager's signature.
    ''' </summary>
    Public Function CreateTempHtml(ByVal html As String, ByVal withImages As Boolean, ByVal fileName As String) As String _
        Implements IPacketRequestBridge.CreateTempHtml
        Dim tempDir = Path.Combine(Path.GetTempPath(), fileName)
        fileName = Path.ChangeExtension(fileName, ".html")

        Return _printHtmlDocument.WriteDocument(html, tempDir, fileName, If(withImages, ImageDictionary, Nothing))
    End Function

    ''' <summary>
    ''' Finds a free file name by adding or bumping a numeric suffix before the extension while the
    ''' path exists. Example: with report.pdf taken, the first pass gives report_1.pdf; if that is
    ''' taken too, the regex now matches _1 and replaces it, giving report_2.pdf. A result over 254
    ''' characters raises PathTooLongException and an empty one a general exception.
    ''' </summary>
    Private Function FormatPath(ByVal filePath As String) As String
        Dim counter As Integer = 0
        Dim newPath As String = filePath
        Dim extension As String = Path.GetExtension(filePath)
        Dim regex As Regex = New Regex("_\d+(?=.\w+$)")

        While File.Exists(newPath)
            counter = counter + 1
            If regex.IsMatch(newPath) AndAlso Not regex.Match(newPath).Value = DateTime.Now.ToString("ddMMyyyy") Then
                newPath = regex.Replace(newPath, String.Format("_{0}", counter))
            Else
                newPath = newPath.Replace(extension, String.Format("_{0}{1}", counter, extension))
            End If
        End While

        If String.IsNullOrEmpty(newPath) Then
            Throw New Exception("Путь не может быть пустым")
        End If
        If newPath.Length > 254 Then
            Throw New PathTooLongException("Слишком длиный путь : " + newPath + ". Выберите более короткий путь до папки.")
        End If

        Return newPath
    End Function

    ''' <summary>
    ''' Starts in currentPath when it exists, otherwise in the procedure's outcomes folder. Returns
    ''' the chosen folder on OK; on cancel or any logged error, the caller gets currentPath back
    ''' unchanged.
    ''' </summary>
    Public Function OpenFolderDialog(ByVal currentPath As String) As String Implements IPacketRequestBridge.OpenFolderDialog
        Try
            Dim folderDlg As FolderSelectDialog = _
                    New FolderSelectDialog With {.Title = "Выбор папки"}
            If Directory.Exists(currentPath) Then
                folderDlg.InitialDirectory = currentPath
            Else
                folderDlg.InitialDirectory = GetDefaultPath()
            End If

            If folderDlg.Show(_owner) = System.Windows.Forms.DialogResult.OK Then
                Return folderDlg.DirectoryPath
            End If

        Catch ex As Exception
            _log.Error("Возникла ошибка при попытке выбрать путь до папки из диалогового окна", ex)
        End Try

        Return currentPath
    End Function

    ''' <summary>
    ''' Both branches are rooted at the procedure's outcomes folder; the single-element Path.Combine
    ''' just returns that folder.
    ''' </summary>
    Public Function GetDefaultPath(Optional ByVal subFolder As String = Nothing) As String Implements IPacketRequestBridge.GetDefaultPath
        If String.IsNullOrEmpty(subFolder) Then
            Return Path.Combine(New String() {FileStorageBO.GetOutcomesPath(_manProcId)})
        Else
            Return Path.Combine(FileStorageBO.GetOutcomesPath(_manProcId), subFolder)
        End If
    End Function

    Public Sub ShowAlert(ByVal message As String) Implements IPacketRequestBridge.ShowAlert
        Alert.Info(_owner, message)
    End Sub

    ''' <summary>
    ''' Returns True only for the second button; the first button and any other way of closing both
    ''' give False.
    ''' </summary>
    Public Function ShowCustomMessageBox(ByVal message As String, ByVal firstButtonText As String, ByVal secondButtonText As String) _
        As Boolean Implements IPacketRequestBridge.ShowCustomMessageBox
        Using commonMessageForm = _
                New FormMessageCustomButtons(message, String.Empty, firstButtonText, secondButtonText, String.Empty, _
                                             WinAPIWrapper.GetSystemIcon(MessageBoxIcon.Warning), 450, False)
            commonMessageForm.ShowDialog(_owner)
            Select Case commonMessageForm.CustomButtonResult
                Case CustomButtonResult.Button1
                    Return False
                Case CustomButtonResult.Button2
                    Return True
                Case Else
                    Return False
            End Select
        End Using
    End Function

    Public Function ShowYesNo(ByVal message As String) As Boolean Implements IPacketRequestBridge.ShowYesNo
        Return Alert.YesNo(_owner, message)
    End Function

    ''' <summary>
    ''' Opens the court document in the program registered for its file type, or warns when it
    ''' cannot be found; without docDate the warning shows the short date of Date.MinValue.
    ''' </summary>
    Public Sub OpenProcedureDocCopy(Optional ByVal courtDocId As Guid? = Nothing, _
                                    Optional ByVal docDate As Date? = Nothing) Implements IPacketRequestBridge.OpenProcedureDocCopy
        Dim docPath As String = GetProcedureCourtDocPath(courtDocId, docDate)
        If Not CheckCourtDocNotExist(docPath, docDate.GetValueOrDefault()) Then
            Process.Start(docPath)
        End If
    End Sub

    ''' <summary>
    ''' Resolves the court act from a procedure row; a null start date becomes Date.MinValue, which
    ''' is still passed as a value, so the date fallback searches for that date.
    ''' </summary>
    Private Function GetProcedureCourtDocPath(ByVal row As ManagerProcedureDS.ManagerProcedureRow) As String
        Dim procedureStart As Date = Date.MinValue
        If Not row.Isprocedure_startNull Then
            procedureStart = row.procedure_start
        End If
        Dim courtDocId As Guid? = Nothing
        If Not row.Isopen_proc_court_doc_idNull() Then
            courtDocId = row.open_proc_court_doc_id
        End If
        Return GetProcedureCourtDocPath(courtDocId, procedureStart)
    End Function

    ''' <summary>
    ''' Looks the document up by id first and falls back to a search by date within this
    ''' manager-procedure only when there is no id or the id finds nothing. Returns Nothing when
    ''' neither finds a document; the file's existence is not checked here.
    ''' </summary>
    Public Function GetProcedureCourtDocPath(Optional ByVal courtDocId As Guid? = Nothing, _
                                             Optional ByVal docDate As Date? = Nothing) As String Implements IPacketRequestBridge.GetProcedureCourtDocPath
        Dim docInfo As GARTARO.Domain.CourtDocInfo = Nothing
        If courtDocId.HasValue Then
            docInfo = CourtDocumentsBO.GetCourtDocumentsInfoById(courtDocId.Value)
        End If
        If IsNothing(docInfo) AndAlso docDate.HasValue Then
            docInfo = CourtDocumentsBO.GetCourtDocByDateAndManProcId(docDate.Value, _manProcId)
        End If

        Dim docPath As String = Nothing
        If docInfo IsNot Nothing Then
            docPath = CourtDocumentsBO.GetCourtDocFullPath(docInfo)
        End If
        Return docPath
    End Function

    ''' <summary>
    ''' Passes Nothing as the path, so the warning is always shown.
    ''' </summary>
    Public Sub ShowAlertCourtDocNotExist(ByVal docDate As Date) Implements IPacketRequestBridge.ShowAlertCourtDocNotExist
        CheckCourtDocNotExist(Nothing, docDate)
    End Sub

    ''' <summary>
    ''' Returns True after warning the user when the path is empty or the file is missing; False
    ''' means the file exists and nothing was shown.
    ''' </summary>
    Private Function CheckCourtDocNotExist(ByVal docPath As String, ByVal docDate As Date) As Boolean
        If String.IsNullOrEmpty(docPath) OrElse Not File.Exists(docPath) Then
            Alert.Warning(_owner, "Файл определения суда об утверждении управляющего на дату " _
                          & docDate.ToShortDateString & " не найден на диске.")
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Builds one envelope per organisation and opens a print preview. For each one, the addressee
    ''' name is put in the dative case, the postal index is taken from the address, the address may
    ''' be normalised through a remote request, and the sender fields come from the manager,
    ''' procedure and debtor. One address warning follows the loop if any address was flagged.
    ''' </summary>
    Public Sub PrintEnvelopes(ByVal debtor As OBVEVO.Domain.PacketRequest.DebtorInfo, _
                              ByVal orgs As OrganizationInfo(), _
                              Optional ByVal addressType As Integer = -1) Implements IPacketRequestBridge.PrintEnvelopes
        Try
            ' When the caller gives no address type it stays -1, and the cast does not check that
            ' the value is a defined AddressKind.
            Dim envelopeAddressKind As AddressKind = CType(addressType, AddressKind)

            ' True when the sender setting asks for a short name form; it then picks the debtor's
            ' short dative name instead of the full one.
            Dim declensType = Settings.Instance.EnvelopeFrom = Settings.EnvelopeFromEnum.ShortForName OrElse Settings.Instance.EnvelopeFrom = Settings.EnvelopeFromEnum.LastNameAndInitials
            Dim debtorRow = DeptorBO.GetById(_debtorId).Deptor(0)
            Dim dataSet = New List(Of GALRIRIX.PrintEnvelope.Data)()
            Dim hasBigAddress As Boolean = False

            For Each org In orgs
                Dim envelopeData = New GALRIRIX.PrintEnvelope.Data()
                ' The short title wins when present; the comparisons and declension below all use
                ' this name.
                Dim name As String = If(String.IsNullOrEmpty(org.ShortTitle), org.Title, org.ShortTitle)
                Dim SearchSubdivisionsSettings As Boolean = False
                Dim FindKoName As String = String.Empty

                envelopeData.ToName = name
                'заполняем значением шаблон, а если не найдем слово из шаблона, то заполняем падежами

                Dim FindNominative = debtor.FullNames.Nominative = name
                If FindNominative Then
                    envelopeData.ToName = If(declensType, debtor.ShortNames.Dative, debtor.FullNames.Dative)
                Else

                    For Each exclusion As Object In ExclusionWordsName.ExclusionKONames()

                        ' An exclusion entry supplies a ready dative for a leading phrase: on a
                        ' match only that phrase is replaced, the rest of the name is kept, and
                        ' the first matching entry wins.
                        If name.Equals(exclusion.Nominative) OrElse name.StartsWith(exclusion.Nominative) Then
                            envelopeData.ToName = name.Replace(exclusion.Nominative, exclusion.Dative)
                            SearchSubdivisionsSettings = True
                            Exit For
                        End If

                    Next

                    If Not SearchSubdivisionsSettings Then
                        ' General declension applies only when neither the debtor match nor any
                        ' exclusion matched.
                        envelopeData.ToName = StringUtils.GetTextToPadezh(name, Declension.Padezh.Dative)

                    End If

                End If

                If Not String.IsNullOrEmpty(org.Address) Then
                    'извлекаем индекс из адреса
                    Dim rIndex = New Regex("[0-9]{6}")
                    ' The first six-digit run anywhere in the address becomes the envelope index,
                    ' taken before any normalisation.
                    If rIndex.IsMatch(org.Address) Then
                        FindKoName = rIndex.Match(org.Address).Value
                    End If

                    'правим адрес по строке с проби

                    If MimelioAddressRequest.CheckNeedRequest(org.Address, Settings.Instance.ANewPostAddressForm) Then

                        ' The address is normalised remotely and written back onto the
                        ' organisation; an empty result keeps the original address and flags the
                        ' batch for the warning.
                        Dim applic = New MimelioAddressRequest(Settings.Instance.ALinkAnalytics, LicenseManager2.CurrentLicense.license_id, Nothing)
                        Dim addressModel As MimelioAddress = applic.RequestAddressModel(org.Address)
                        If Not String.IsNullOrEmpty(addressModel.FullAddress) Then
                            org.Address = applic.GetInverseAddressForEnvelope(addressModel)
                        Else
                            hasBigAddress = True
                        End If
                    ElseIf Settings.Instance.ANewPostAddressForm Then
                        ' Without a remote request, the newer address form setting alone also
                        ' flags the warning.
                        hasBigAddress = True
                    End If

                    ' Removes a six-digit index plus the one character after it and an optional
                    ' space, wherever it occurs. Example: "101000, City" becomes "City".
                    Dim rgIndex1 = New Regex("([0-9]{6}(.|,)\s?)")
                    envelopeData.ToAddr = rgIndex1.Replace(If(org.Address, String.Empty), String.Empty)
                Else
                    envelopeData.ToAddr = String.Empty
                End If

                ' Stays empty when no index was found in the address.
                envelopeData.ToIndex = FindKoName

                'Докладываем остальные данные
                EnvelopeBuilder.FillFromAddress(envelopeData, _managerId, _procedureId, envelopeAddressKind, debtorRow)
                dataSet.Add(envelopeData)
            Next

            ' Shown at most once per call, after all envelopes are built, however many addresses
            ' were flagged.
            If hasBigAddress Then
                EnvelopeBuilder.ShowAddressWarning(Nothing)
            End If

            GALRIRIX.PrintEnvelopeAPI.PrintEnvelope.ShowPrintPreview(_owner, dataSet.ToArray())
        Catch ex As Exception
            ' Every failure in the block, including one from the preview, reaches the caller as
            ' this single exception type and message.
            Throw New Exception("Ошибка при печати конвертов")
        End Try
    End Sub

    ''' <summary>
    ''' Looks up regulation contacts by contact type alone; GetKOByType also takes a search query.
    ''' </summary>
    Public Function GetKO(ByVal contactType As String) As String Implements IPacketRequestBridge.GetKO
        Return _regulationContactsBO.GetRegulationContactFromMimelio(contactType)
    End Function

    ''' <summary>
    ''' Assembles search settings for the forms. A failure to read the license marks search
    ''' unavailable with an empty token but still builds the settings; any other failure returns
    ''' defaults with search and support off. Support here compares full date-times rather than
    ''' dates.
    ''' </summary>
    Public Function GetSearchOptions() As SearchSettings Implements IPacketRequestBridge.GetSearchOptions
        Try
            Dim aLicenseId As String = String.Empty
            Dim aSearchAvailable As Boolean = True

            Try
                aLicenseId = LicenseManager2.CurrentLicense.license_id
            Catch ex As Exception
                aSearchAvailable = False
            End Try

            ' String.Format turns a Nothing link into an empty string instead of throwing.
            Dim reference As String = String.Format("{0}", Settings.Instance.ALinkAnalytics)

            Dim aSupportIsActive As Boolean = WorkspaceState.MaxSupportDate >= Date.Now

            Dim searchOptions As SearchSettings = _
                New SearchSettings With {.Token = aLicenseId, _
                                         .SearchUrl = reference, _
                                         .SupportIsActive = aSupportIsActive, _
                                         .SearchAvailable = aSearchAvailable, _
                                         .Version = Settings.Instance.PRODUCT_VERSION_FULL}

            Return searchOptions
        Catch ex As Exception
            Dim defaultOptions = New SearchSettings With {.Token = String.Empty, _
                                                          .SearchUrl = String.Empty, _
                                                          .SupportIsActive = False, _
                                                          .SearchAvailable = False, _
                                                          .Version = Settings.Instance.PRODUCT_VERSION_FULL}
            Return defaultOptions
        End Try
    End Function

    ''' <summary>
    ''' Registers an organisation as a regulation contact together with the debtor and manager it
    ''' was found for. The debtor's registered and actual addresses both take the juridical address
    ''' text; its postal address takes the post address.
    ''' </summary>
    Public Sub CreateRegulationContact(ByVal org As OrganizationInfo, _
                                       ByVal contactType As String, _
                                       ByVal debtor As OBVEVO.Domain.PacketRequest.DebtorInfo, _
                                       ByVal manager As ManagerInfo, _
                                       Optional ByVal sendAllowed As Boolean = True) _
        Implements IPacketRequestBridge.CreateRegulationContact
        Dim contactModel As RegulationContactModel = New RegulationContactModel() With {.ShortName = org.Title, _
                                                                                        .Address = org.Address, _
                                                                                        .SendAllowed = sendAllowed, _
                                                                                        .UID = org.UID, _
                                                                                        .ContactType = contactType, _
                                                                                        .INN = org.INN}

        Dim debtorProb As MimelioModel.Debtor = New MimelioModel.Debtor() With {.FullName = debtor.FullNames.Nominative, _
                                                      .Inn = debtor.INN, _
                                                      .Ogrn = debtor.OGRN, _
                                                      .Snils = debtor.SNILS, _
                                                      .Address = New MimelioModel.Address() With {.Text = debtor.JuridicalAddress.полныйАдрес}, _
                                                      .AddressFact = New MimelioModel.Address() With {.Text = debtor.JuridicalAddress.полныйАдрес}, _
                                                      .AddressPostal = New MimelioModel.Address() With {.Text = debtor.PostAddress.полныйАдрес}}

        Dim managerProb As MimelioModel.Manager = New MimelioModel.Manager() With {.Inn = manager.INN, _
                                                         .ManagerId = _managerId.ToString, _
                                                         .ShortName = manager.ShortNames.Nominative}

        _regulationContactsBO.CreateRegulationContact(contactModel, debtorProb, managerProb)
    End Sub

    ''' <summary>
    ''' Rebuilds the full address from index, region, city and street, then appends the house after
    ''' a comma when it is set, so house "5" adds ", 5" at the end. The model is changed in place
    ''' and returned.
    ''' </summary>
    Public Function FillFullAddress(ByVal model As AddressModel) As AddressModel Implements IPacketRequestBridge.FillFullAddress
        model.полныйАдрес = _
            StringUtils.GetFullAddress(model.индекс, model.субъект.text, model.город.text, model.улица.text)
        If Not String.IsNullOrEmpty(model.дом) Then
            model.полныйАдрес += ", " & model.дом
        End If
        Return model
    End Function

    ''' <summary>
    ''' Declines the SRO name into all six cases, with one ManagerBO call per case.
    ''' </summary>
    Public Function GetSroDeclension(ByVal sroName As String) _
        As Declension(Of String) Implements IPacketRequestBridge.GetSroDeclension
        Dim item = New Declension(Of String) _
            With {.Nominative = ManagerBO.GetSroNameToPadezh(sroName, Declension.Padezh.Nominative),
             .Genitive = ManagerBO.GetSroNameToPadezh(sroName, Declension.Padezh.Genitive),
             .Dative = ManagerBO.GetSroNameToPadezh(sroName, Declension.Padezh.Dative),
             .Accusative = ManagerBO.GetSroNameToPadezh(sroName, Declension.Padezh.Accusative),
             .Ablative = ManagerBO.GetSroNameToPadezh(sroName, Declension.Padezh.Ablative),
             .Prepositional = ManagerBO.GetSroNameToPadezh(sroName, Declension.Padezh.Prepositional)}

        Return item
    End Function

    Public Function GetMeasureText(ByVal requestType As RequestTypeEnum,
                                   ByVal firstText As String, _
                                   ByVal secondText As String, _
                                   ByVal reportType As MeasureReportType,
                                   ByVal firstFlag As Boolean, _
                                   ByVal secondFlag As Boolean) As String Implements IPacketRequestBridge.GetMeasureText
        Dim handler = New RequestDescriptionBuilder(_procedureId, _procedureId)
        Return handler.BuildRequestText(requestType, firstText, secondText, reportType, firstFlag, secondFlag)
    End Function

    ''' <summary>
    ''' Saves the outgoing mail records under this manager-procedure through MailOutManager.
    ''' </summary>
    Public Sub CreatePacketRequestMailOut(ByVal mailOuts As MailOutInfo()) _
        Implements IPacketRequestBridge.CreatePacketRequestMailOut
        Dim manager = New MailOutManager(Nothing, _manProcId)
        manager.SaveMailOutInfos(mailOuts, True)
    End Sub

    ''' <summary>
    ''' LastNumber is the next free number minus one: if the next number is 15, the last issued is
    ''' 14. The counts cover the whole procedure and the current year; any failure becomes a generic
    ''' exception.
    ''' </summary>
    Public Function GetLastMailOutInfo() As LastMailOutInfo Implements IPacketRequestBridge.GetLastMailOutInfo
        Try
            Dim aTimeProvider As ITimeProvider = New SimpleTimeProvider()
            Dim lastInfo As LastMailOutInfo =
                    New LastMailOutInfo With _
                    {.LastNumber = CInt(MailOutBO.GetNextMailNumberSimply(_manProcId) - 1),
                     .MailCount = CInt(MailOutBO.GetCountMail(_manProcId)),
                     .MailCountInYear = CInt(MailOutBO.GetCountMailInYear(_manProcId, aTimeProvider))}

            Return lastInfo
        Catch ex As Exception
            Throw New Exception("Ошибка при получении последнего номера исходящего")
        End Try
    End Function

    Public Sub OpenRegulationContactInstruction() Implements IPacketRequestBridge.OpenRegulationContactInstruction
        OpenGuide(InstructionUrlIds.RegulationContact)
    End Sub

    Public Sub OpenPhysicalPacketRequestInstruction() Implements IPacketRequestBridge.OpenPhysicalPacketRequestInstruction
        OpenGuide(InstructionUrlIds.NotarialPacketRequest)
    End Sub

    ''' <summary>
    ''' Opens a help page by URL through the shell; if that throws, the error is logged and the URL
    ''' is opened in Internet Explorer instead, and a failure of that second attempt is not caught
    ''' here.
    ''' </summary>
    Private Sub OpenGuide(ByVal urlId As InstructionUrlIds)
        Dim aGuideLink As String = InstructionUrlHelper.GetUrl(urlId)

        Try
            WinAPIWrapper.ShellExecute(aGuideLink)
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при открытии сайта help.example. URL: {0}, Сообщение об ошибке: {1}", _
                                aGuideLink, ex.Message)
            Process.Start("iexplore.exe", aGuideLink)
        End Try
    End Sub

    ''' <summary>
    ''' The controller is created on the first call with the license id and kept for later searches.
    ''' </summary>
    Public Function GetSubdivisionByQuery(ByVal query As String, _
                                          Optional ByVal filter As String = Nothing) As IEnumerable(Of SubdivisionInfo) Implements IPacketRequestBridge.GetSubdivisionByQuery
        If _passportController Is Nothing Then
            _passportController = New PassportDocumentController(LicenseManager2.CurrentLicense.license_id)
        End If
        Return _passportController.FindSubdivisionsByQuery(query, filter)
    End Function

    ''' <summary>
    ''' Shows the certificate picker and returns the chosen certificate's serial number, the
    ''' NoSignature sentinel when the user chose to go on unsigned, or Nothing on any other close.
    ''' The WebView2 cache folder is set under the user's application data before the form opens,
    ''' and a statistic is sent for both the OK and the skip outcomes.
    ''' </summary>
    Public Function ShowDigitalSignatureDialog(ByVal caption As String) As String Implements IPacketRequestBridge.ShowDigitalSignatureDialog
        MIRENOR.API.WebBrowserSettings.UserCacheFolder =
            Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
            "EvvoTo\AMA\WebView2_Cache\")

        Dim gFilePath As String = Path.Combine(PathHelper.FormsPath, "digitalSignature\index.html")

        Dim serialNumCert As String
        Dim cert As MIRENOR.API.Interfaces.DigitalSignature.ICertificate = Nothing
        Using certVerification As New MIRENOR.API.Service.DigitalSignature.Forms.DigitalServiceForm(gFilePath, caption, "")
            Dim result As DialogResult = certVerification.ShowDialog(_owner)
            If result = DialogResult.OK Then
                cert = certVerification.SelectedCertificate
                SendStatisticToDatamart(DMStatisticSections.DigitalSignatureUseProces)
            ElseIf result = DialogResult.Ignore Then
                SendStatisticToDatamart(DMStatisticSections.IgnoreDigitalSignatureUse)
                Return NoSignature
            End If
        End Using

        ' Reached on OK or on any other close; cert stays Nothing in the latter case, so the
        ' null-conditional returns Nothing.
        serialNumCert = cert?.SerialNumber
        Return serialNumCert
    End Function

    Public Function FindContactFromDatabase(ByVal query As String, _
                                            Optional ByVal searchAll As Boolean = False) As String _
        Implements IPacketRequestBridge.FindContactFromDatabase
        Return ContactMapper.FindContactJson(query, searchAll)
    End Function

    ''' <summary>
    ''' Serialises the remote contragent search result to a JSON string with default search options.
    ''' </summary>
    Public Function FindContactFromMimelio(ByVal query As String) As String Implements IPacketRequestBridge.FindContactFromMimelio
        Return JsonConvert.SerializeObject(ContactAPI.Instance.SearchContragents(query, New SearchOptions()))
    End Function

    ''' <summary>
    ''' Returns the edited spouse on OK and the unchanged input otherwise; search options are
    ''' attached before the form opens.
    ''' </summary>
    Public Function EditSpouse(ByVal currentSpouse As Spouse) As Spouse Implements IPacketRequestBridge.EditSpouse
        Using spouseForm = New FormSpouseProps(currentSpouse, New Addresses.DataMartStatistic())
            spouseForm.SearchSubdivisionsSettings = GetSearchOptions()
            If spouseForm.ShowDialog(_owner) = System.Windows.Forms.DialogResult.OK Then
                Return spouseForm.Spouse
            End If
            Return currentSpouse
        End Using
    End Function

    Public Function GetKOByType(ByVal query As String,
                                ByVal contactType As String) As String Implements IPacketRequestBridge.GetKOByType
        Return _regulationContactsBO.GetRegulationContactByTypeFromMimelio(query, contactType)
    End Function

    ''' <summary>
    ''' Shows a contact lookup filtered by organisation type: "ifns", "court" and "gibdd" each add
    ''' their own filter to the general contacts filter, and any other value lists contacts with
    ''' their children. On OK with a selected row it returns a new OrganizationInfo with a short
    ''' address, null columns becoming empty strings. It returns Nothing on cancel or with no
    ''' selection; any error becomes a generic exception.
    ''' </summary>
    Public Function GetSimilarOrgFromLookup(ByVal orgType As String) As OrganizationInfo Implements IPacketRequestBridge.GetSimilarOrgFromLookup
        Try
            Dim lSettings As LookupSettings
            Select Case orgType
                Case "ifns"
                    lSettings = New LookupSettings("Выбор ИФНС", New LookupFilter() {LFilters.ContactsTax, _
                                                                                            LFilters.Contacts}, _
                                                   TypeLookup.Select)
                Case "court"
                    lSettings = New LookupSettings("Выбор суда", New LookupFilter() {LFilters.ContactsJudg, _
                                                                                            LFilters.Contacts}, _
                                                   TypeLookup.Select)
                Case "gibdd"
                    lSettings = New LookupSettings("Выбор ГИБДД", New LookupFilter() {LFilters.ContactsCommissioner, _
                                                                                             LFilters.Contacts},
                                                    TypeLookup.Select)
                Case Else
                    lSettings = New LookupSettings("Выбор контрагента", _
                                                   New LookupFilter() {LSuiteFilters.ContactsAndChildren}, _
                                                   TypeLookup.Select)
            End Select
            Using lookupForm = New FormLookup(lSettings)
            If lookupForm.ShowDialog(_owner) = System.Windows.Forms.DialogResult.OK Then
                ' Only the first selected row is used, even when several are selected.
                Dim contactRow = lookupForm.MyState.SelectRows(True).Cast(Of ContactDS.ContactRow)().FirstOrDefault
                If contactRow IsNot Nothing Then

                    Dim postIndex As String = If(contactRow.Ispost_indexNull() OrElse String.IsNullOrEmpty(contactRow.post_index), String.Empty, contactRow.post_index)
                    Dim regionName As String = If(contactRow.Isregion1Null() OrElse String.IsNullOrEmpty(contactRow.region1), String.Empty, contactRow.region1)
                    Dim cityName As String = If(contactRow.IscityNull() OrElse String.IsNullOrEmpty(contactRow.city), String.Empty, contactRow.city)
                    Dim addressName As String = If(contactRow.Isa_addressNull() OrElse String.IsNullOrEmpty(contactRow.a_address), String.Empty, contactRow.a_address)
                    Dim innNum As String = If(contactRow.IsinnNull() OrElse String.IsNullOrEmpty(contactRow.inn), String.Empty, contactRow.inn)

                    Dim isPerson As Boolean = False
                    ' This is the IsPerson flag that DoCreateDeliveryDetails later turns into a
                    ' person or legal-entity recipient.
                    If contactRow.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person) Then
                        isPerson = True
                    End If
                    Dim result = New OrganizationInfo With {.Title = contactRow.ContactFullName, .ShortTitle = contactRow.shortname,
                                                            .Address = StringUtils.Address(postIndex, regionName, cityName,
                                                                                           addressName, StringUtils.AddressForm.Short),
                                                            .IsPerson = isPerson, .INN = innNum}
                    Return result
                End If
            End If
            End Using
        Catch ex As Exception
            Throw New Exception("Ошибка при выборе организации")
        End Try

        Return Nothing
    End Function

    Public Function GetIsEmptyHeader(ByVal documentId As Guid) As Boolean Implements IPacketRequestBridge.GetIsEmptyHeader
        Return Addresses.HeaderDataHelper.IsSpecialDocument(documentId)
    End Function

    ''' <summary>
    ''' Sends the statistic first, presets the form with kind, and returns whatever kind the form
    ''' holds after closing, whether or not it was confirmed.
    ''' </summary>
    Public Function OpenPacketRequestKindForm(Optional ByVal kind As PacketRequestKind = PacketRequestKind.Union) As PacketRequestKind Implements IPacketRequestBridge.OpenPacketRequestKindForm
        SendStatisticToDatamart(DMStatisticSections.OpenPacketRequestKindForm)

        Using form = New PacketRequestKindForm(PathHelper.FormsPath)
            form.PacketRequestKind = kind
            form.ShowDialog(_owner)
            Return form.PacketRequestKind
        End Using
    End Function

    Public Sub SendStatisticToDatamart(ByVal section As DMStatisticSections) _
        Implements IPacketRequestBridge.SendStatisticToDatamart
        Dim controller As MainController =
                TryCast(AMABaseController.Instance, MainController)
        ' Statistics are skipped without notice when the base controller is not an MainController.
        controller?.DoSendStatisticToDatamart(section, Nothing)
    End Sub

    ''' <summary>
    ''' Refreshes the major bank list only while support is active, then returns a deferred query:
    ''' FillBankInfo runs each time the caller enumerates the result.
    ''' </summary>
    Public Function GetMainBanks() As IEnumerable(Of BankOrganizationInfo) Implements IPacketRequestBridge.GetMainBanks
        If GetSupportIsActive() Then _
                _majorBankBO.RefreshMajorBanks()
        Return (From p In _majorBankBO.GetBankInfoForRequest() Select FillBankInfo(p))
    End Function

#End Region

    ''' <summary>
    ''' Builds the external packet-request object for the kind on the shared connection, passing
    ''' this host as its bridge; kinds other than Union and Banks return Nothing.
    ''' </summary>
    Public Function BuildNewPacketRequestExternal(ByVal kind As PacketRequestKind) As IPacketRequestExternal Implements IPacketRequestBridge.BuildNewPacketRequestExternal
        Select Case kind
            Case PacketRequestKind.Union
                Return PacketRequestFactory.ExternalFactory.BuildUnionPacketRequestExternal(DB.G_Connection, Me, Nothing, False)
            Case PacketRequestKind.Banks
                Return PacketRequestFactory.ExternalFactory.BuildBankPacketRequestExternal(DB.G_Connection, Me, Nothing, False)
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Searches banks among local contacts; like GetMainBanks, the mapping is deferred until
    ''' enumeration.
    ''' </summary>
    Public Function FindBankFromDb(ByVal query As String) As IEnumerable(Of BankOrganizationInfo) Implements IPacketRequestBridge.FindBankFromDb
        Dim table As ContactDS.ContactDataTable = ContactBO.FindBankByString(query, True).Contact
        Return table.Select(Function(row) FillBankInfo(row))
    End Function

    ''' <summary>
    ''' Searches the major bank list; the mapping to bank info also runs lazily.
    ''' </summary>
    Public Function FindBankFromRbnk(ByVal query As String) As IEnumerable(Of BankOrganizationInfo) Implements IPacketRequestBridge.FindBankFromRbnk
        Dim gList As IEnumerable(Of MajorBankModel) = _majorBankBO.FindBankByQuery(query, True)
        Return (From p In gList Select FillBankInfo(p))
    End Function

#Region "Private Methods"

    ''' <summary>
    ''' Copies a major bank record; missing names become empty strings and the other fields pass
    ''' through as they are.
    ''' </summary>
    Private Function FillBankInfo(ByVal bank As MajorBankModel) As BankOrganizationInfo
        Return _
            New BankOrganizationInfo With { _
        .Title = If(String.IsNullOrEmpty(bank.FullName), String.Empty, bank.FullName), _
    .ShortTitle = If(String.IsNullOrEmpty(bank.ShortName), String.Empty, bank.ShortName), _
    .Address = bank.Address, _
    .OGRN = bank.OGRN, _
    .INN = bank.INN, _
    .BIK = bank.BIK,
                                             .UID = bank.Id}
    End Function

    ''' <summary>
    ''' Maps a contact row to bank info: the short title falls back to the full name, the address is
    ''' built in short form, and the BIK is read from the row's firstname column.
    ''' </summary>
    Private Function FillBankInfo(ByVal contact As ContactDS.ContactRow) As BankOrganizationInfo
        Return _
            New BankOrganizationInfo With { _
        .Title = contact.ContactFullName, _
    .ShortTitle = If(contact.IsshortnameNull OrElse String.IsNullOrEmpty(contact.shortname),
                          contact.ContactFullName, contact.shortname), _
    .Address = _
                StringUtils.Address(contact.post_index, contact.region1, contact.city, contact.a_address,
                                    StringUtils.AddressForm.Short), _
    .INN = contact.inn, _
    .OGRN = contact.ogrn, _
    .BIK = contact.firstname, _
    .UID = contact.contact_id.ToString()}
    End Function

    ''' <summary>
    ''' Resolves the Documents\Templates folder through PathHelper.
    ''' </summary>
    Public Function GetHtmlTemplatesDefaultPath() As String Implements IPacketRequestBridge.GetHtmlTemplatesDefaultPath
        Return PathHelper.GetPath("Documents\Templates")
    End Function

#End Region

#Region "Database"

    ''' <summary>
    ''' Opens the debtor card, on the given tab when one is named. On OK with tab
    ''' OpenDebtorContactInfoTab, both of debtorInfo's addresses are refilled from the saved row:
    ''' null columns become empty text or region id 0, city and street ids are reset to "0", and
    ''' each full address is rebuilt. Otherwise debtorInfo comes back unchanged; either way the
    ''' passed object itself is modified and returned.
    ''' </summary>
    Public Function OpenDebtorProps(ByVal debtorInfo As OBVEVO.Domain.PacketRequest.DebtorInfo,
                                    ByVal tabName As String) As OBVEVO.Domain.PacketRequest.DebtorInfo Implements IPacketRequestBridge.OpenDebtorProps
        Using debtorForm = If(String.IsNullOrEmpty(tabName), New DebtorForm(ManProcId), _
                                                             New DebtorForm(ManProcId, tabName))
            Dim selreRa As System.Windows.Forms.DialogResult = debtorForm.ShowDialog(_owner)
            If selreRa = System.Windows.Forms.DialogResult.OK Then

                If tabName = "OpenDebtorContactInfoTab" Then

                    'Юр адрес
                    debtorInfo.JuridicalAddress.индекс = If(debtorForm.DebtorRow.Ispost_indexNull, String.Empty, debtorForm.DebtorRow.post_index)
                    debtorInfo.JuridicalAddress.субъект.id = If(debtorForm.DebtorRow.Isid_regionNull, 0, debtorForm.DebtorRow.id_region)
                    debtorInfo.JuridicalAddress.субъект.text = If(debtorForm.DebtorRow.Isregion1Null, String.Empty, debtorForm.DebtorRow.region1)
                    debtorInfo.JuridicalAddress.город.id = "0"
                    debtorInfo.JuridicalAddress.город.text = If(debtorForm.DebtorRow.IscityNull, String.Empty, debtorForm.DebtorRow.city)
                    debtorInfo.JuridicalAddress.улица.id = "0"
                    debtorInfo.JuridicalAddress.улица.text = If(debtorForm.DebtorRow.Isa_addressNull, String.Empty, debtorForm.DebtorRow.a_address)
                    debtorInfo.JuridicalAddress.полныйАдрес = StringUtils.GetFullAddress(debtorInfo.JuridicalAddress.индекс, debtorInfo.JuridicalAddress.субъект.text, debtorInfo.JuridicalAddress.город.text, debtorInfo.JuridicalAddress.улица.text)

                    'Почт.Адрес
                    debtorInfo.PostAddress.индекс = If(debtorForm.DebtorRow.Ispost_index2Null, String.Empty, debtorForm.DebtorRow.post_index2)
                    debtorInfo.PostAddress.субъект.id = If(debtorForm.DebtorRow.Isid_region_factNull, 0, debtorForm.DebtorRow.id_region_fact)
                    debtorInfo.PostAddress.субъект.text = If(debtorForm.DebtorRow.Isregion2Null, String.Empty, debtorForm.DebtorRow.region2)
                    debtorInfo.PostAddress.город.id = "0"
                    debtorInfo.PostAddress.город.text = If(debtorForm.DebtorRow.Iscity2Null, String.Empty, debtorForm.DebtorRow.city2)
                    debtorInfo.PostAddress.улица.id = "0"
                    debtorInfo.PostAddress.улица.text = If(debtorForm.DebtorRow.Isa_address2Null, String.Empty, debtorForm.DebtorRow.a_address2)
                    debtorInfo.PostAddress.полныйАдрес = StringUtils.GetFullAddress(debtorInfo.PostAddress.индекс, debtorInfo.PostAddress.субъект.text, debtorInfo.PostAddress.город.text, debtorInfo.PostAddress.улица.text)

                End If
            End If
            Return debtorInfo
        End Using
    End Function

#End Region

End Class
End Namespace
