' Bridges the packet-request forms to the host application. It hands them the fixed manager,
' debtor and procedure identifiers, the license and support state, and persisted settings. It
' shows every alert and dialog over one shared owner window, converts and signs generated
' documents, and turns them into a postal zip archive that an external letter-preparation utility
' opens. It also resolves court rulings and passport scans, prints envelopes with recipient names
' declined into the dative case, and looks up banks and contacts. Several results are cached on
' the instance: the manager signature image, spouse folder paths and the passport subdivision
' controller.
Imports System.IO
Imports System.Text.RegularExpressions
Imports GARTARO.Data.CS.CustomMessageBox
Imports GARTARO.Data.CS.Documents.HtmlToDocument
Imports GARTARO.Data.CS.Documents.HtmlToDocument.Base
Imports GARTARO.Data.CS.DigitalSignature.CertificateForDocs
Imports GARTARO.Data.CS.LogProcess
Imports GARTARO.Data.CS.MajorBank.BO
Imports GARTARO.Data.CS.MajorBank.Model
Imports GARTARO.Data.CS.Managers.RPAuthData
Imports GARTARO.Data.CS.PassportDocument.Controller
Imports GARTARO.Data.CS.RegulationContacts.BO
Imports GARTARO.Data.CS.RPSS
Imports GARTARO.Domain
Imports GARTARO.FileStore.Core.Controllers
Imports GARTARO.NameDeclension.Core.MorpherDeclension
Imports GARTARO.PacketRequest.Core
Imports GARTARO.PacketRequest.Core.Interfaces
Imports GARTARO.PacketRequest.Factory
Imports GARTARO.PacketRequest.Forms.Interfaces
Imports Interop.Datamart
Imports DMStatisticSections = Interop.Datamart.DMStatisticSections
Imports Interop.Instruction
Imports Interop.Mimelio
Imports log4net
Imports Microsoft.Win32
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.Common.CS.UI.Dialogs
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.Address
Imports OBVEVO.Domain.Declension
Imports OBVEVO.Domain.Logs
Imports OBVEVO.Domain.Mails
Imports OBVEVO.Domain.Manager
Imports OBVEVO.Domain.PacketRequest
Imports OBVEVO.Domain.PacketRequest.Settings
Imports OBVEVO.Domain.PassportDocument
Imports OBVEVO.Domain.Search
Imports OBVEVO.Reports
Imports OBVEVO.Reports.BO
Imports OBVEVO.UIBase
Imports OBVEVO.UIBase.Lookup
Imports OBVEVO.UIBase.Lookup.StandartLookup
Imports OBVEVO.WebForms.Helpers
Imports MIRENOR.API.Enums
Imports MIRENOR.API.Interfaces.DigitalSignature
Imports MIRENOR.API.Models
Imports MIRENOR.API.Service
Imports MIRENOR.API.Service.DigitalSignature.Forms
Imports MIRENOR.API.WebBrowserSettings

Namespace ManagerProcedureForms
''' <summary>
''' One instance serves one manager, debtor, manager-procedure and procedure, all fixed in the
''' constructor. Members that show UI depend on _owner, which the constructor or SetOwnerWindow
''' sets.
''' </summary>
Public Class PacketRequestBridge
    Implements IPacketRequestBridge
    ''' <summary>
    ''' Passed to the print routine only through a lambda in PrintDocument, so the routine reads the
    ''' value at the moment it asks rather than a copy taken when printing started.
    ''' </summary>
    Private isSaving As Boolean = False
    ''' <summary>
    ''' Parent window for every alert and dialog in this class; it may be Nothing. Members that must
    ''' run on the UI thread cast it to Form and skip or fall back when the cast fails.
    ''' </summary>
    Private _owner As IWin32Window

    Private ReadOnly _log As ILog = LogManager.GetLogger(GetType(PacketRequestBridge))
    Private ReadOnly _managerId As Guid
    Private ReadOnly _debtorId As Guid
    Private ReadOnly _manProcId As Guid
    Private ReadOnly _procedureId As Guid
    Private ReadOnly _regulationContactsBO As RegulationContactsBO
    Private _MajorBankBO As MajorBankBO
    ''' <summary>
    ''' Together with the height below, this is the bounding box the manager signature image is
    ''' scaled into before it goes into the HTML documents.
    ''' </summary>
    Private Const latestImageWidth As Integer = 110
    Private Const latestImageHeight As Integer = 110
    ''' <summary>
    ''' Sentinel returned by ShowDigitalSignatureDialog when the user picks "without signature".
    ''' CreateDocsSign compares the serial number with this exact text to skip signing, so both
    ''' places must keep the same string.
    ''' </summary>
    Private Const DigitalSignatureWithoutSignature As String = "Без подписи"

    ''' <summary>
    ''' Keyed by the image file name that the HTML writer receives. ImageDictionary fills it on
    ''' first read, and only while it is empty.
    ''' </summary>
    Private _imageWithSizeCollection As New Dictionary(Of String, ImageWithSizeInfo)


    ''' <summary>
    ''' Resolved once in the constructor; GetSpouseFolder builds every spouse folder beneath it.
    ''' </summary>
    Private _debtorFolderPath As String
    ''' <summary>
    ''' Cache from spouse id to folder path, filled on the first request for each spouse.
    ''' </summary>
    Private _spouseFolderPathDic As New Dictionary(Of Guid, String)
    Private _html2DocumentConverter As New PrintHtmlDocument()
    Private _allowOpeningCourtDocsLock As Object
    ''' <summary>
    ''' Created on the first GetSubdivisionByQuery call and reused afterwards.
    ''' </summary>
    Private _passportDocumentController As PassportDocumentController


#Region "Конструктор"
    ''' <summary>
    ''' Construction has side effects. It opens the regulation-contacts and major-bank business
    ''' objects on the global connection, may show a modal notice, and queries file storage for the
    ''' debtor folder, so it must run where UI and database access are available.
    ''' </summary>
    Sub New(managerId As Guid, debtorId As Guid, manProcId As Guid, procedureId As Guid, Optional owner As IWin32Window = Nothing)
        _managerId = managerId
        _debtorId = debtorId
        _manProcId = manProcId
        _procedureId = procedureId
        _owner = owner
        _regulationContactsBO = New RegulationContactsBO(DB.g_Connection, OBVEVO.Analytics.API.APIStorageLinks.LinkUrl, LicenseManager2.CurrentLicense.license_id)
        _MajorBankBO = New MajorBankBO(DB.g_Connection)
        ' Runs before the caller could call SetOwnerWindow, so the notice is parented to the owner
        ' argument passed here, which may be Nothing.
        ShowInfoAboutPassportInfoInGIBDD(owner)
        _debtorFolderPath = OBVEVO.Data.BO.FileStorageBO.GetDebtorFolderPath(debtorId, managerId, Nothing)
    End Sub
#End Region


    ''' <summary>
    ''' Shows the notice at most once for the user. After it is displayed, the persisted flag is
    ''' cleared, so later bridges and later sessions skip it.
    ''' </summary>
    Private Shared Sub ShowInfoAboutPassportInfoInGIBDD(Optional owner As IWin32Window = Nothing)
        If OBVEVO.Common.Settings.Instance.ShowInfoAboutPassportInfoInGIBDD Then
            Alert.Info(owner, $"В Запрос в ГИБДД добавлены серия, номер паспорта, а также дата и место рождения АУ.{vbNewLine}" & vbNewLine & "Обоснование: пункт 17 постановления Правительства  Российской Федерации от 27 декабря 2019 № 1874 «Об утверждении правил ведения  государственного реестра транспортных средств».")
            OBVEVO.Common.Settings.Instance.ShowInfoAboutPassportInfoInGIBDD = False
        End If
    End Sub

    Public Sub SetOwnerWindow(owner As IWin32Window) Implements IPacketRequestBridge.SetOwner
        _owner = owner
    End Sub


    ''' <summary>
    ''' Loads the manager's stored signature lazily. If the manager has no image, the collection
    ''' stays empty and every read queries the manager again. Assigning a non-empty dictionary
    ''' through the setter stops the automatic load.
    ''' </summary>
    Public Property ImageDictionary As Dictionary(Of String, ImageWithSizeInfo)
        Get
            If _imageWithSizeCollection.Count = 0 Then
                Dim managerRow = ManagerBO.GetById(_managerId).Manager.FirstOrDefault
                If managerRow IsNot Nothing AndAlso Not managerRow.Issign_imageNull Then
                    ' The MemoryStream is deliberately not disposed: an image created with
                    ' Image.FromStream needs its stream to stay open for as long as the image is
                    ' used.
                    Dim img = Image.FromStream(New MemoryStream(managerRow.sign_image))
                    Dim proportionalSize As Size
                    Dim angle As Double = 0
                    proportionalSize = GeneratorUtil.ProportionalScaleImage(img, latestImageWidth, latestImageHeight, angle)
                    ' "manager_sign.png" is the key CreateTempHtml passes to the HTML writer along
                    ' with the scaled size.
                    _imageWithSizeCollection.Add("manager_sign.png", New ImageWithSizeInfo With {.Image = img, .ProportionalSize = proportionalSize})
                End If
            End If

            Return _imageWithSizeCollection
        End Get
        Set(value As Dictionary(Of String, ImageWithSizeInfo))
            _imageWithSizeCollection = value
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

    ''' <summary>
    ''' Reads the local clock on every access; nothing is cached.
    ''' </summary>
    Public ReadOnly Property DateTimeNow As Date Implements IPacketRequestBridge.DateTimeNow
        Get
            Return DateTime.Now
        End Get
    End Property

    ''' <summary>
    ''' Persists through the application-wide settings singleton, so the value is shared by every
    ''' bridge instance, and GetSettings returns whatever was saved last.
    ''' </summary>
    Public Sub SaveSettings(packetRequestSettings As PacketRequestSettings) Implements IPacketRequestBridge.SaveSettings
        OBVEVO.Common.Settings.Instance.UnionPacketRequestSettings = packetRequestSettings
    End Sub


    Public Function GetSettings() As PacketRequestSettings Implements IPacketRequestBridge.GetSettings
        Return OBVEVO.Common.Settings.Instance.UnionPacketRequestSettings
    End Function


    ''' <summary>
    ''' Reloads the license before comparing. Both sides are cut down to the date, so support that
    ''' ends today still counts as active. GetSearchOptions compares full date-times instead.
    ''' </summary>
    Public Function GetSupportIsActive() As Boolean Implements IPacketRequestBridge.GetSupportIsActive
        WorkspaceState.InitializeLicense()
        Return (WorkspaceState.MaxSupportDate.Date >= Date.Now.Date)
    End Function

    Public Function GetIsLite() As Boolean Implements IPacketRequestBridge.GetIsLite
        Return OBVEVO.Common.Common.g_IsLite
    End Function

    ''' <summary>
    ''' Missing delegates are replaced by no-op ones so the converters never receive Nothing. The
    ''' format match ignores case, so "pdf" and "Doc" work, and any other format throws
    ''' NotImplementedException.
    ''' </summary>
    Public Sub ConvertHtmlDocuments(documents As Dictionary(Of String, String), format As String, Optional isCanceled As Func(Of Boolean) = Nothing, Optional progress As Action(Of String) = Nothing) Implements IPacketRequestBridge.ConvertHtmlDocuments
        If isCanceled Is Nothing Then isCanceled = Function() False
        If progress Is Nothing Then
            progress = Sub(message)
                       End Sub
        End If

        Select Case format.ToUpper
            Case "PDF"
                ' The delegates are wrapped in new lambdas, so the converter sees the caller's
                ' cancel flag and progress sink at the moment it calls them.
                ComBO.TryConvertManyDocToPdf(documents, Function() isCanceled(), Sub(message) progress(message))
            Case "DOC"
                ComBO.HtmlToWordAsMany(documents, True, Function() isCanceled(), Sub(message) progress(message))
            Case Else
                Throw New NotImplementedException($"Преобразование в формат {format} не реализовано!")
        End Select
    End Sub

    ''' <summary>
    ''' Only dictionary values are used. Null paths and files that do not exist on disk are skipped,
    ''' and each remaining file gets one log entry under the current user id, which is Nothing when
    ''' no user is signed in.
    ''' </summary>
    Public Sub WriteUserLogAboutDocs(documents As Dictionary(Of String, String)) Implements IPacketRequestBridge.WriteUserLogAboutDocs
        Dim validFilePath = documents.Values.Where(Function(filePath) filePath IsNot Nothing AndAlso File.Exists(filePath))
        Dim fileItemInfo As FileInfo
        For Each docPath In validFilePath
            fileItemInfo = New FileInfo(docPath)
            LogsController.AddInfoToLogAboutGenerationDocument(_manProcId, WorkspaceState.CurrentUser?.Id, fileItemInfo.Name, docPath, Guid.Empty, ActionType.GenerateDocument, SectionType.Documents, "Document")
        Next
    End Sub

    ''' <summary>
    ''' Shows the error dialog over the current owner window.
    ''' </summary>
    Public Sub Alert_ErrorMessage(exception As Exception) Implements IPacketRequestBridge.Alert_ErrorMessage
        Alert.ErrorMessage(_owner, exception)
    End Sub

    Public Sub Alert_Warning(message As String) Implements IPacketRequestBridge.Alert_Warning
        Alert.Warning(_owner, message)
    End Sub

    ''' <summary>
    ''' Поставим цифровую подпись файлам для сервиса "Отправка" Почты России
    ''' </summary>
    ''' <param name="files">Список файлов для подписи</param>
    ''' <param name="serialNumber">Номер сертификата, чтобы по нему подписать</param>
    ''' <param name="progress">Делегат для вывода сообщений по реализации</param>
    Public Sub CreateDocsSign(files As IEnumerable(Of String), serialNumber As String, Optional progress As Action(Of String) = Nothing) Implements IPacketRequestBridge.CreateDocsSign
        ' Не создаем цифровые подписи, если выбрали создать документы "без подписи"
        If String.IsNullOrEmpty(serialNumber) OrElse serialNumber = DigitalSignatureWithoutSignature Then Exit Sub

        ' Reached only with a real serial number: an empty value or the "without signature"
        ' sentinel has already returned before any certificate lookup.
        Dim certificate = (New MIRENOR.API.Service.DigitalSignature.CertificateStore()).FindBySerialNum(serialNumber)
        If progress IsNot Nothing Then progress("Сохраняем файлы подписи...")

        ' Null entries and files that do not exist are skipped without a message, so the number of
        ' signatures can be smaller than the number of inputs.
        For Each filePath In files.Where(Function(item) item IsNot Nothing AndAlso File.Exists(item))
            ' Writes a detached signature next to the signed file by appending ".sig" to its full
            ' name, so "request.pdf" gets "request.pdf.sig".
            Dim signaturePath = filePath & ".sig"
            certificate.Sign(filePath, signaturePath)

            If progress IsNot Nothing Then
                Dim message = "Сохранили файл подписи " & signaturePath
                progress(message)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Pairs requests with documents by position. The two sequences must be in the same order, and
    ''' enumeration stops at the end of the shorter one. For example, with three requests and two
    ''' documents, only the first two requests are considered. Each receiver of a request becomes
    ''' one delivery entry whose file name is the document key. A "debtor" request with no receivers
    ''' but with organization info gets one entry addressed to that organization.
    ''' </summary>
    Public Sub CreateMIRENORArchive(documents As IEnumerable(Of KeyValuePair(Of String, String)), requests As IEnumerable(Of RequestInfo), returnAddress As String, archivePath As String, archiveFileName As String) Implements IPacketRequestBridge.CreateMIRENORArchive
        Dim deliveryDetails As List(Of DeliveryDetails) = New List(Of DeliveryDetails)()
        Dim requestEnumerator = requests.GetEnumerator()

        Dim documentEnumerator = documents.GetEnumerator()

        ' With AndAlso, the document enumerator advances only when a request is still available.
        While requestEnumerator.MoveNext() AndAlso documentEnumerator.MoveNext()
            Dim documentItem = documentEnumerator.Current
            ' When the document file is missing, its request is skipped, but both enumerators have
            ' already advanced, so the pairs that follow stay aligned.
            If File.Exists(documentItem.Value) Then
                Dim request As RequestInfo = requestEnumerator.Current
                For Each recipient As ReceiverInfo In request.Receivers
                    deliveryDetails.Add(CreateDeliveryDetails(request.MailOutNumber, returnAddress, documentItem.Key, recipient))
                Next
                ' Fallback for debtor requests: with no receivers listed, the debtor's own
                ' organization is used as the addressee.
                If request.Receivers.Count = 0 AndAlso request.Type = "debtor" AndAlso request.OrgInfo IsNot Nothing Then
                    deliveryDetails.Add(CreateDeliveryDetails(request.MailOutNumber, returnAddress, documentItem.Key, BuildOrganizationInfo(request.OrgInfo)))
                End If
            End If
        End While

        ' Создадим zip-архив для отправки в формате утилиты подготовки писем
        MIRENORZipService.MakePostalArchive(deliveryDetails, archivePath, archiveFileName)
    End Sub

    ''' <summary>
    ''' Wraps a bare organization so it fits the receiver shape CreateDeliveryDetails reads through
    ''' OrgInfo.
    ''' </summary>
    Private Shared Function BuildOrganizationInfo(organization As OrganizationInfo) As ReceiverInfo
        Return New ReceiverInfo() With {.OrgInfo = organization}
    End Function

    ''' <summary>
    ''' Builds delivery entries the same way as the archive, but only from each request's receivers,
    ''' and returns the validator's verdict. The entries themselves are then discarded. The
    ''' dictionary key serves as the file name.
    ''' </summary>
    Public Function ValidateDataForMIRENORZip(returnAddress As String, requests As IEnumerable(Of KeyValuePair(Of String, RequestInfo))) As Boolean Implements IPacketRequestBridge.ValidateDataForMIRENORZip
        Dim deliveryDetails As List(Of DeliveryDetails) = New List(Of DeliveryDetails)()
        For Each detail In requests
            Dim request = detail.Value
            For Each recipient As ReceiverInfo In request.Receivers
                deliveryDetails.Add(CreateDeliveryDetails(request.MailOutNumber, returnAddress, detail.Key, recipient))
            Next
        Next
        Dim validateResult = ValidateService.ValidateDeliveryDetailsList(deliveryDetails)
        Return validateResult.IsValid
    End Function

    ''' <summary>
    ''' The utility is never started in the lite edition or when support has expired, the license is
    ''' a trial, or the license has expired. In those cases the method returns False without any
    ''' message. Progress is reported only when a start is attempted.
    ''' </summary>
    Public Function TryStartMIRENORUtil(archivePath As String, Optional progress As Action(Of String) = Nothing) As Boolean Implements IPacketRequestBridge.TryStartMIRENORUtil
        Dim isStarted = False
        If Not (OBVEVO.Common.Common.g_IsLite OrElse Launcher.Host.IsSupportExpired OrElse Launcher.Host.IsTrial OrElse Launcher.Host.IsExpired) Then
            If progress IsNot Nothing Then
                progress("Запуск утилиты подготовки писем для сервиса ""Отправка"" Почты России...")
            End If
            isStarted = StartMirenorUtilityApp(archivePath)
        End If
        Return isStarted
    End Function

    ''' <summary>
    ''' Maps one receiver to a postal delivery entry. The file name is the key with ".pdf" appended,
    ''' so keys are expected without an extension: key "Request_1" gives FILE_NAME "Request_1.pdf"
    ''' and LETTER_TITLE "Request_1". Persons become individual recipients and everything else a
    ''' legal entity. The leading postal index is stripped from the address, and return of the
    ''' letter is switched off.
    ''' </summary>
    Private Function CreateDeliveryDetails(mailOutNumber As String, returnAddress As String, fileName As String, receiver As ReceiverInfo) As DeliveryDetails
        Return New DeliveryDetails() With {
            .FILE_NAME = fileName & ".pdf",
            .ADDRESSLINE_TO = RemovePostIndex(receiver.OrgInfo.Address),
            .RECIPIENT_TYPE = If(receiver.OrgInfo.IsPerson, RecipientType.Individual, RecipientType.LegalEntity),
            .RECIPIENT = receiver.OrgInfo.Title,
            .LETTER_REG_NUMBER = mailOutNumber,
            .MAILCATEGORY = MailCategory.Standard,
            .ADDRESSLINE_RETURN = returnAddress,
            .SNILS = Nothing,
            .INN = receiver.OrgInfo.INN,
            .KPP = Nothing,
            .LETTER_TITLE = fileName,
            .WOMAILRANK = False,
            .ADDITIONAL_INFO = Nothing,
            .LETTER_COMMENT = Nothing,
            .NOTIFICATIONTYPE = Nothing,
            .SENDERCOMMENT = Nothing,
            .NO_RETURN = True,
            .M4D_REFERENCE = Nothing,
            .M4D_INFO = Nothing
        }
    End Function


    ''' <summary>
    ''' Удаляет почтовый индекс из адреса, если он присутствует в начале строки
    ''' </summary>
    ''' <param name="address">Строка, содержащая адрес с потенциально почтовым индексом</param>
    ''' <returns>Строка адреса без почтового индекса</returns>
    Private Shared Function RemovePostIndex(address As String) As String
        ' Проверяем, содержит ли строка почтовый индекс в начале
        ' Регулярное выражение ищет последовательность из ровно 6 цифр (почтовый индекс)
        ' в начале строки, за которой следует запятая или пробел
        If Not Regex.Match(address, "^\s*(\d{6})[\s,]+").Success Then
            ' Если почтовый индекс не найден в начале строки, возвращаем исходную строку
            Return address
        End If

        ' Если почтовый индекс найден, удаляем его из начала строки
        ' Это достигается путем замены найденного шаблона на пустую строку
        Return Regex.Replace(address, "^\s*(\d{6})[\s,]+", "")
    End Function

    ''' <summary>
    ''' Checks that the archive exists as a .zip, finds the installed utility, reports usage
    ''' statistics, and then runs the utility and blocks the calling thread until it exits. It
    ''' returns True only when the utility's exit code is 0. Every failure shows a warning over the
    ''' owner window and returns False.
    ''' </summary>
    Private Function StartMirenorUtilityApp(archivePath As String) As Boolean
        ' Проверим, содержит ли путь расширение .zip
        Dim isZipPath = Not String.IsNullOrEmpty(archivePath) AndAlso File.Exists(archivePath) AndAlso archivePath.ToLower.EndsWith(".zip")
        If Not isZipPath Then
            Alert.Warning(_owner, "Сформированный архив документов не найден по заданному пути.")
            Return False
        End If

        ' Проверим, установлена ли у клиента Утилита подготовки писем для сервиса "Отправка" Почты России
        Dim utilityPath = GetMirenorUtilityPath()
        ' The path must be non-empty, exist on disk and end in ".exe", ignoring case. Otherwise
        ' the user is told the utility is not installed.
        Dim utilInstalled = Not String.IsNullOrEmpty(utilityPath) AndAlso File.Exists(utilityPath) AndAlso utilityPath.ToLower.EndsWith(".exe")
        If Not utilInstalled Then
            Alert.Warning(_owner, "На вашем компьютере не установлена «Утилита подготовки писем для Почты России», поэтому архив в утилите не будет открыт.")
            Return False
        End If

        ' Отправим статистику в Datamart
        SendStatisticToDatamart(DMStatisticSections.StartMIRENORUtilFromPacketRequest)

        Dim startInfo = New ProcessStartInfo()
        startInfo.FileName = utilityPath
        startInfo.WorkingDirectory = Path.GetDirectoryName(utilityPath)
        ' The archive argument is wrapped in quotes so a path with spaces stays a single argument.
        ' For example, "C:\out dir\a.zip" produces "--archive_path=C:\out dir\a.zip" followed by
        ' --change_archive=false.
        startInfo.Arguments = $"""--archive_path={archivePath}"" --change_archive=false"

        Dim mirenorUtilProcess = New Process()
        ' Starts at -1 so any path that never reads ExitCode cannot be mistaken for success.
        Dim exitCode As Integer = -1

        Try
            ' The Using block disposes the process handle only after the exit code has been read.
            Using mirenorUtilProcess
                mirenorUtilProcess.StartInfo = startInfo
                ' запуск процесса
                mirenorUtilProcess.Start()
                ' ожидание, пока приложение завершится (чтобы получить код завершения от приложения)
                mirenorUtilProcess.WaitForExit()
                ' Получим код завершения работы приложения
                exitCode = mirenorUtilProcess.ExitCode
            End Using
            Return (exitCode = 0)
        Catch ex As Exception
            _log.ErrorFormat("Произошла ошибка во время запуска утилиты подготовки писем для Почты России. (Путь до утилиты: {0}).{1}{2}",
                             utilityPath, Environment.NewLine, ex)
            Alert.Warning(_owner, "Произошла ошибка во время запуска утилиты подготовки писем для Почты России." & Environment.NewLine &
                                           Environment.NewLine & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads InstallRoot from the machine-wide registry key and appends the executable name;
    ''' whether the file exists is checked by the caller. When the key itself is absent,
    ''' Registry.GetValue returns Nothing, the ToString call throws, and the catch logs the
    ''' exception and falls through to Nothing. An empty value also yields Nothing.
    ''' </summary>
    Private Function GetMirenorUtilityPath() As String
        Try
            Dim installRoot As String = Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\ООО_LORDATEC\Утилита подготовки писем для Почты России\", "InstallRoot", String.Empty).ToString()
            If Not String.IsNullOrEmpty(installRoot) Then
                installRoot = Path.Combine(installRoot, "MIRENOR.App.exe")
                Return installRoot
            End If
        Catch ex As Exception
            _log.Error("Ошибка при получении пути до утилиты подготовки писем для сервиса ""Отправка"" Почты России", ex)
        End Try
        Return Nothing
    End Function

#Region "Работа с глобальными документами"

    ''' <summary>
    ''' Loads all of the debtor's scans and takes the first one whose type is exactly "паспорт" (an
    ''' ordinal, case-sensitive match). It returns the path only if that file still exists,
    ''' otherwise Nothing.
    ''' </summary>
    Public Function GetDebtorPassportPath() As String Implements IPacketRequestBridge.GetDebtorPassportPath
        Dim documentScans = (New DebtorDocScanController(New DebtorDocScanBridge(), _managerId, _debtorId)).LoadDocuments()

        Dim documentType = "паспорт"
        Dim document = documentScans.DocumentsList.FirstOrDefault(Function(r) r.Type = documentType)

        If document IsNot Nothing AndAlso File.Exists(document.FilePath) Then
            Return document.FilePath
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Same rule as the debtor passport lookup, applied to the manager's own scans.
    ''' </summary>
    Public Function GetManagerPassportPath() As String Implements IPacketRequestBridge.GetManagerPassportPath
        Dim documentScans = (New ManagerDocScanController(New ManagerDocScanBridge(), _managerId)).LoadDocuments()

        Dim documentType = "паспорт"
        Dim document = documentScans.DocumentsList.FirstOrDefault(Function(r) r.Type = documentType)

        If document IsNot Nothing AndAlso File.Exists(document.FilePath) Then
            Return document.FilePath
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Appends a court ruling to a request PDF in place. The ruling is first shrunk into a
    ''' temporary file, merged after the request into a "_merged" file, and then swapped in for the
    ''' original through a "_bak" copy. For example, C:\out\req.pdf with ruling.pdf uses
    ''' %TEMP%\ruling_scaled.pdf, C:\out\req_merged.pdf and C:\out\req_bak.pdf. The two flags record
    ''' how far the swap got, so the catch block knows whether to restore.
    ''' </summary>
    Private Function TryAddAnnexToIOLogin(requestPath As String, courtDocPath As String) As Boolean
        Dim dirName = Path.GetDirectoryName(requestPath)
        Dim fileName = Path.GetFileNameWithoutExtension(requestPath)
        ' Every derived name gets ".pdf", whatever extension the request path has.
        Dim extensionName = ".pdf"

        Dim tempDirPath = Path.GetTempPath()
        Dim courtDocName = Path.GetFileNameWithoutExtension(courtDocPath)

        Dim scaledCourtDocPath = Path.Combine(tempDirPath, $"{courtDocName}_scaled{extensionName}")
        Dim backupPath = Path.Combine(dirName, $"{fileName}_bak{extensionName}")
        Dim mergedPath = Path.Combine(dirName, $"{fileName}_merged{extensionName}")

        Dim hasBackup = False
        Dim addedDocument = False

        Try
            ' Уменьшаем страницы судебного акта до 1 PDF-страницы
            PDFUtils.ScaleDown4XPages(courtDocPath, scaledCourtDocPath)

            ' Сливаем в файл сначала исходный документ, а затем судебный акт
            PDFUtils.MergeFromPDFToPDF({requestPath, scaledCourtDocPath}, mergedPath)

            ' Существующий файл переименовываем в файл-резервную копию
            File.Move(requestPath, backupPath)
            ' Set only after the rename succeeds, so a rollback never tries to restore a backup
            ' that was not made.
            hasBackup = True

            ' Переносим слитый файл на место оригинального запроса
            File.Move(mergedPath, requestPath)
            ' From here on the merged request is in place, and later failures no longer trigger a
            ' rollback.
            addedDocument = True

            ' A cleanup failure is only logged. The method still returns True because the merged
            ' request is already complete.
            Try
                File.Delete(backupPath)
                File.Delete(scaledCourtDocPath)

            Catch ex As Exception
                _log.Error($"Произошла ошибка при удалении временных файлов для документа ""{requestPath}""", ex)
            End Try

            Return True
        Catch ex As Exception
            _log.Error("Произошла ошибка при формировании склеенного запроса и судебного акта в одном документе.", ex)
            ' Если сбой возник во время или после копирования файла оригинального запроса, то резервную копию возвращаем на место
            If Not addedDocument AndAlso hasBackup Then
                Try
                    If File.Exists(requestPath) Then
                        File.Delete(requestPath)
                    End If

                    File.Move(backupPath, requestPath)
                Catch ex2 As Exception
                    _log.Error($"Произошла ошибка при восстановлении из резервной копии файла ""{requestPath}""", ex2)
                End Try
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' With deleteFolders (the default), each path is used only to find its containing directory,
    ''' which is deleted recursively. For example, C:\tmp\a\doc.html removes C:\tmp\a and everything
    ''' in it. With False, only the files themselves are deleted. A failure on one item is logged,
    ''' and the loop continues with the rest.
    ''' </summary>
    Private Sub DeleteFilesOrFolders(paths As IEnumerable(Of String), Optional deleteFolders As Boolean = True)
        If paths.Any() Then
            For Each itemPath As String In paths
                Try
                    If deleteFolders Then
                        Directory.Delete(Path.GetDirectoryName(itemPath), True)
                    Else
                        File.Delete(itemPath)
                    End If
                Catch ex As Exception
                    _log.ErrorFormat("Ошибка при попытке удалить {0}: {1}", If(deleteFolders, "папку", "файл"), ex.Message)
                End Try
            Next
        End If
    End Sub

    ''' <summary>
    ''' The lambda lets the print routine read isSaving whenever it needs to, instead of getting a
    ''' single value.
    ''' </summary>
    Public Sub PrintDocument(documentPath As String) Implements IPacketRequestBridge.PrintDocument
        ComBO.PrintHtmlWordDocument(documentPath, _owner, False, Function() isSaving)
    End Sub

    ''' <summary>
    ''' Создает временный файл в папке TEMP в HTML формате, по принятому пути.
    ''' </summary>
    Public Function CreateTempHtml(html As String, withImages As Boolean, fileName As String) As String Implements IPacketRequestBridge.CreateTempHtml
        ' The folder is named after the fileName argument before its extension is changed. For
        ' example, "req.doc" is written to %TEMP%\req.doc\req.html. Images are passed only when
        ' requested, and reading ImageDictionary then triggers the signature load.
        Dim directory = Path.Combine(Path.GetTempPath(), fileName)
        fileName = Path.ChangeExtension(fileName, ".html")
        Return _html2DocumentConverter.WriteDocument(html, directory, fileName, If(withImages, ImageDictionary, Nothing))
    End Function

    ''' <summary>
    ''' Finds a free name by adding or bumping a numeric suffix before the extension. Tracing
    ''' "C:\out\req.pdf" when that file exists: countDoc becomes 1, the "_digits" pattern does not
    ''' match, and the extension is replaced to give "req_1.pdf". If that file exists too, countDoc
    ''' becomes 2 and the pattern rewrites "_1" to "_2". The final name is rejected if it is empty
    ''' or longer than 254 characters.
    ''' </summary>
    Private Function GetDocumentFullPathToSave(documentPath As String) As String
        Dim countDoc As Integer = Nothing
        Dim loginPath As String = documentPath
        Dim ioExtension As String = Path.GetExtension(documentPath)
        Dim regexpLastNumDoc As New Regex("_\d+(?=.\w+$)")
        While File.Exists(loginPath)
            countDoc += 1
            If regexpLastNumDoc.IsMatch(loginPath) Then
                Dim valuedd As String = regexpLastNumDoc.Match(loginPath).Value
                If valuedd <> Date.Now.ToString("ddMMyyyy") Then
                    loginPath = regexpLastNumDoc.Replace(loginPath, $"_{countDoc}")
                    Continue While
                End If
            End If
            loginPath = loginPath.Replace(ioExtension, $"_{countDoc}{ioExtension}")
        End While
        If String.IsNullOrEmpty(loginPath) OrElse loginPath.Length > 254 Then
            If String.IsNullOrEmpty(loginPath) Then Throw New Exception("Путь не может быть пустым")
            Throw New PathTooLongException("Слишком длиный путь : " & loginPath & ". Выберите более короткий путь до папки.")
        End If
        Return loginPath
    End Function

#End Region


    ''' <summary>
    ''' Starts in the given folder when it exists, otherwise in the procedure's outcomes folder.
    ''' Cancelling, or any exception, returns initialPath unchanged rather than Nothing, so callers
    ''' cannot tell a cancel from reselecting the same folder.
    ''' </summary>
    Public Function OpenFolderDialog(initialPath As String) As String Implements IPacketRequestBridge.OpenFolderDialog
        Try
            Dim folderSelectDialog As New FolderSelectDialog()
            folderSelectDialog.Title = "Выбор папки"
            If Directory.Exists(initialPath) Then
                folderSelectDialog.InitialDirectory = initialPath
            Else
                folderSelectDialog.InitialDirectory = GetDefaultPath()
            End If
            If folderSelectDialog.Show(_owner) = DialogResult.OK Then
                Return folderSelectDialog.DirectoryPath
            End If
        Catch ex1 As Exception
            _log.Error("Возникла ошибка при попытке выбрать путь до папки из диалогового окна", ex1)
        End Try
        Return initialPath
    End Function

    ''' <summary>
    ''' Path.Combine with a single argument returns that path as is. Only path text is built here;
    ''' nothing is created on disk.
    ''' </summary>
    Public Function GetDefaultPath(Optional subFolder As String = Nothing) As String Implements IPacketRequestBridge.GetDefaultPath
        Dim tragetPathToFile As String
        If String.IsNullOrEmpty(subFolder) Then
            tragetPathToFile = System.IO.Path.Combine(OBVEVO.Data.BO.FileStorageBO.GetOutcomesPath(_manProcId))
        Else
            tragetPathToFile = System.IO.Path.Combine(OBVEVO.Data.BO.FileStorageBO.GetOutcomesPath(_manProcId), subFolder)
        End If

        Return tragetPathToFile
    End Function

    Public Sub ShowAlert(message As String) Implements IPacketRequestBridge.ShowAlert
        Alert.Info(_owner, message)
    End Sub

    ''' <summary>
    ''' Returns True only when the first button is pressed. The second button, or closing the window
    ''' any other way, gives False.
    ''' </summary>
    Public Function ShowCustomMessageBox(message As String, firstButtonText As String, secondButtonText As String) As Boolean Implements IPacketRequestBridge.ShowCustomMessageBox
        Using ofrm As New FormMessageCustomButtons(message, "", firstButtonText, secondButtonText, "", WinAPIWrapper.GetSystemIcon(MessageBoxIcon.Exclamation), 450, False)
            ofrm.ShowDialog(_owner)
            Select Case ofrm.CustomButtonResult
                Case CustomButtonResult.Button2
                    Return False
                Case CustomButtonResult.Button1
                    Return True
                Case Else
                    Return False
            End Select
        End Using
    End Function


    Public Function ShowYesNo(message As String) As Boolean Implements IPacketRequestBridge.ShowYesNo
        Return Alert.YesNo(_owner, message)
    End Function

    ''' <summary>
    ''' Resolves the ruling by id, then by date. If no file is found, a warning names the date,
    ''' which is Date.MinValue when none was given, and the method stops. Otherwise the file opens
    ''' in its associated program through the shell.
    ''' </summary>
    Public Sub OpenProcedureDocCopy(Optional courtDocId As Guid? = Nothing, Optional courtDocDate As Date? = Nothing) Implements IPacketRequestBridge.OpenProcedureDocCopy
        Dim courtDocPath As String = GetProcedureCourtDocPath(courtDocId, courtDocDate)
        If ShowAlertCourtDocNotExist(courtDocPath, courtDocDate.GetValueOrDefault()) Then
            Exit Sub
        End If
        System.Diagnostics.Process.Start(courtDocPath)
    End Sub

    ''' <summary>
    ''' A missing procedure start becomes Date.MinValue, which is still passed as a date that has a
    ''' value, so the date-based search runs with that minimum date.
    ''' </summary>
    Private Function GetProcedureCourtDocPath(procedureRow As ManagerProcedureDS.ManagerProcedureRow) As String
        Dim procedureStart As Date = Date.MinValue
        If Not procedureRow.Isprocedure_startNull() Then
            procedureStart = procedureRow.procedure_start
        End If
        Dim courtDocId As Guid? = Nothing
        If Not procedureRow.Isopen_proc_court_doc_idNull() Then
            courtDocId = procedureRow.open_proc_court_doc_id
        End If
        Return GetProcedureCourtDocPath(courtDocId, procedureStart)
    End Function

    ''' <summary>
    ''' Looks up the ruling by id first. If the id is missing or finds nothing, it searches by date
    ''' within this manager procedure. It returns Nothing when both lookups fail and does not check
    ''' whether the returned file exists.
    ''' </summary>
    Public Function GetProcedureCourtDocPath(Optional courtDocId As Guid? = Nothing, Optional courtDocDate As Date? = Nothing) As String Implements IPacketRequestBridge.GetProcedureCourtDocPath
        Dim courtDocInfo As CourtDocInfo = Nothing

        If courtDocId.HasValue Then
            courtDocInfo = CourtDocumentsBO.GetCourtDocumentsInfoById(courtDocId.Value)
        End If


        If IsNothing(courtDocInfo) AndAlso courtDocDate.HasValue Then
            courtDocInfo = CourtDocumentsBO.GetCourtDocByDateAndManProcId(courtDocDate.Value, _manProcId)
        End If

        Dim courtDocPath As String = Nothing

        If Not courtDocInfo Is Nothing Then
            courtDocPath = CourtDocumentsBO.GetCourtDocFullPath(courtDocInfo)
        End If

        Return courtDocPath

    End Function

    ''' <summary>
    ''' Always shows the warning, because a Nothing path counts as missing.
    ''' </summary>
    Public Sub ShowAlertCourtDocNotExist(courtDocDate As Date) Implements IPacketRequestBridge.ShowAlertCourtDocNotExist
        ShowAlertCourtDocNotExist(Nothing, courtDocDate)
    End Sub

    ''' <summary>
    ''' Returns True when the file is missing and the warning was shown, which tells the caller to
    ''' stop.
    ''' </summary>
    Private Function ShowAlertCourtDocNotExist(courtDocPath As String, courtDocDate As Date) As Boolean
        If String.IsNullOrEmpty(courtDocPath) OrElse Not IO.File.Exists(courtDocPath) Then
            Alert.Warning(_owner,
                          "Файл определения суда об утверждении управляющего на дату " & courtDocDate.ToShortDateString() &
                          " не найден на диске.")
            Return True
        Else
            Return False
        End If
    End Function
#Region "Контакты"
    ''' <summary>
    ''' Builds one envelope for each organization and opens a single print preview. The
    ''' addressKindValue is cast to the enum without validation. Addresses may be normalized through
    ''' the address service, and the normalized text is written back into the caller's
    ''' OrganizationInfo objects. Any exception is wrapped in one "envelope printing" error that
    ''' keeps the original as its inner exception.
    ''' </summary>
    Public Sub PrintEnvelopes(debtor As DebtorInfo, organizations As OrganizationInfo(), Optional addressKindValue As Integer = -1) Implements IPacketRequestBridge.PrintEnvelopes
        Try
            Dim envelopeAddressKind As AddressKind = CType(addressKindValue, AddressKind)
            ' With either debtor-based sender setting, the debtor is addressed by short name;
            ' otherwise the full name is used.
            Dim useShortName = (OBVEVO.Common.Settings.Instance.EnvelopeFrom = OBVEVO.Common.Settings.EnvelopeFromEnum.Debitor OrElse OBVEVO.Common.Settings.Instance.EnvelopeFrom = OBVEVO.Common.Settings.EnvelopeFromEnum.DebitorAddress)
            ' Index 0 throws if the debtor row is missing, and the catch below wraps that error.
            Dim debtorRow = DeptorBO.GetById(_debtorId).Deptor(0)
            Dim envelopes As New List(Of GALRIRIX.PrintEnvelope.Data)()
            Dim needAddressWarning As Boolean
            For Each organization As OrganizationInfo In organizations
                Dim envelope As New GALRIRIX.PrintEnvelope.Data()
                Dim recipientName As String = If(String.IsNullOrEmpty(organization.ShortTitle), organization.Title, organization.ShortTitle)
                Dim isExclusion As Boolean = False
                Dim postIndex As String = String.Empty
                envelope.ToName = recipientName
                ' Exact match: when the recipient is the debtor, the debtor's stored dative form
                ' is used instead of automatic declension.
                If debtor.FullNames.Nominative = recipientName Then
                    envelope.ToName = If(useShortName, debtor.ShortNames.Dative, debtor.FullNames.Dative)
                Else
                    For Each exclusion In ExclusionWordsName.ExclusionKONames()
                        ' The first exclusion whose nominative form starts the name wins. Its
                        ' nominative text is replaced by the dative form, and the rest of the name
                        ' is kept as written.
                        If recipientName.Equals(exclusion.Nominative) OrElse recipientName.StartsWith(exclusion.Nominative) Then
                            envelope.ToName = recipientName.Replace(exclusion.Nominative, exclusion.Dative)
                            isExclusion = True
                            Exit For
                        End If
                    Next
                    If Not isExclusion Then
                        envelope.ToName = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(recipientName, Padezh.Dative)
                    End If
                End If
                If Not String.IsNullOrEmpty(organization.Address) Then
                    ' The index is the first six-digit run in the original address, captured
                    ' before any normalization changes the text.
                    Dim indexRegex As New Regex("[0-9]{6}")
                    If indexRegex.IsMatch(organization.Address) Then
                        postIndex = indexRegex.Match(organization.Address).Value
                    End If
                    ' If the service returns an empty full address, the original text is kept and
                    ' one warning is queued. The warning is also queued when no request is needed
                    ' but the new postal-address-form setting is on.
                    If MimelioClient.MimelioAddressRequest.CheckNeedRequest(organization.Address, OBVEVO.Common.Settings.Instance.ANewPostAddressForm) Then
                        Dim mimelioAddressRequest = New Interop.Mimelio.MimelioClient.MimelioAddressRequest(OBVEVO.Common.Settings.Instance.ALinkAnalytics, LicenseManager2.CurrentLicense.license_id, Nothing)
                        Dim mimelioAddress = mimelioAddressRequest.RequestAddressModel(organization.Address)
                        If Not String.IsNullOrEmpty(mimelioAddress.FullAddress) Then
                            organization.Address = mimelioAddressRequest.GetInverseAddressForEnvelope(mimelioAddress)
                        Else
                            needAddressWarning = True
                        End If
                    ElseIf OBVEVO.Common.Settings.Instance.ANewPostAddressForm Then
                        needAddressWarning = True
                    End If

                    Dim indexPrefixRegex As New Regex("([0-9]{6}(.|,)\s?)")
                    ' The If guards against a Nothing address after normalization. The pattern
                    ' removes each six-digit run together with the next character and an optional
                    ' space, so "123456, Moscow, Lenina 5" becomes "Moscow, Lenina 5".
                    envelope.ToAddr = indexPrefixRegex.Replace(If(organization.Address, String.Empty), String.Empty)
                Else
                    envelope.ToAddr = String.Empty
                End If
                envelope.ToIndex = postIndex
                EnvelopeBuilder.FillSenderEnvelope(envelope, _managerId, _procedureId, envelopeAddressKind, debtorRow)
                envelopes.Add(envelope)
            Next
            If needAddressWarning Then
                ' Shown once for the whole batch, however many addresses needed it.
                EnvelopeBuilder.ShowAddressWarning(Nothing)
            End If
            GALRIRIX.PrintEnvelopeAPI.PrintEnvelope.ShowPrintPreview(_owner, envelopes.ToArray())
        Catch ex As Exception
            Throw New Exception("Ошибка при печати конвертов", ex)
        End Try
    End Sub

    Public Function GetKO(contactType As String) As String Implements IPacketRequestBridge.GetKO
        Return _regulationContactsBO.GetRegulationContactFromMimelio(contactType)
    End Function

    ''' <summary>
    ''' A license read failure only marks search as unavailable; the settings are still built.
    ''' Support here compares full date-times, unlike GetSupportIsActive. Any other failure yields
    ''' empty settings that keep only the product version.
    ''' </summary>
    Public Function GetSearchOptions() As SearchSettings Implements IPacketRequestBridge.GetSearchOptions
        Dim searchSettings As SearchSettings
        Try
            Dim token As String = String.Empty
            Dim searchAvailable As Boolean = True
            Try
                token = LicenseManager2.CurrentLicense.license_id
            Catch ex As Exception
                searchAvailable = False
            End Try

            Dim searchUrl As String = $"{OBVEVO.Common.Settings.Instance.ALinkAnalytics}"
            Dim supportActive As Boolean = (WorkspaceState.MaxSupportDate >= Date.Now)
            searchSettings = New SearchSettings() With {
                .Token = token,
                .SearchUrl = searchUrl,
                .SupportIsActive = supportActive, .SearchAvailable = searchAvailable, .Version = OBVEVO.Common.Settings.Instance.PRODUCT_VERSION_FULL}
        Catch ex As Exception
            searchSettings = New SearchSettings() With {
                .Token = String.Empty,
                .SearchUrl = String.Empty,
                .SupportIsActive = False, .SearchAvailable = False, .Version = OBVEVO.Common.Settings.Instance.PRODUCT_VERSION_FULL}
        End Try

        Return searchSettings
    End Function

    ''' <summary>
    ''' Maps the organization, debtor and manager into the regulation-contact models. The debtor's
    ''' juridical address fills both the registered and the actual address, and the postal address
    ''' fills the postal one.
    ''' </summary>
    Public Sub CreateRegulationContact(organization As OrganizationInfo, contactType As String, debtor As DebtorInfo, manager As OBVEVO.Domain.PacketRequest.ManagerInfo, Optional sendAllowed As Boolean = True) Implements IPacketRequestBridge.CreateRegulationContact
        _regulationContactsBO.CreateRegulationContact(New GARTARO.Data.CS.RegulationContacts.Model.RegulationContactModel With {.ShortName = organization.Title, .Address = organization.Address, .SendAllowed = sendAllowed, .UID = organization.UID, .ContactType = contactType, .INN = organization.INN},
                                                      New Interop.Mimelio.RegulationContact.Model.Debtor() With {.FullName = debtor.FullNames.Nominative, .Inn = debtor.INN, .Ogrn = debtor.OGRN, .Snils = debtor.SNILS, .Address = New Interop.Mimelio.RegulationContact.Model.Address With {.Text = debtor.JuridicalAddress.полныйАдрес}, .AddressFact = New Interop.Mimelio.RegulationContact.Model.Address With {.Text = debtor.JuridicalAddress.полныйАдрес}, .AddressPostal = New Interop.Mimelio.RegulationContact.Model.Address With {.Text = debtor.PostAddress.полныйАдрес}},
                                                      New Interop.Mimelio.RegulationContact.Model.Manager With {.Inn = manager.INN, .ManagerId = _managerId.ToString(), .ShortName = manager.ShortNames.Nominative})
    End Sub

    ''' <summary>
    ''' Mutates and returns the same instance. The house number is appended after a comma when
    ''' present, so a house of "5" turns whatever GetFullAddress returns into that text followed by
    ''' ", 5".
    ''' </summary>
    Public Function FillFullAddress(address As AddressModel) As AddressModel Implements IPacketRequestBridge.FillFullAddress
        address.полныйАдрес = StringUtils.GetFullAddress(address.индекс, address.субъект.text, address.город.text, address.улица.text)
        If Not String.IsNullOrEmpty(address.дом) Then
            address.полныйАдрес += ", " & address.дом
        End If
        Return address
    End Function

#End Region

    ''' <summary>
    ''' Makes one lookup per case. The prepositional case uses the variant without a preposition.
    ''' </summary>
    Public Function GetSroDeclension(sroName As String) As Declension(Of String) Implements IPacketRequestBridge.GetSroDeclension
        Dim sroDeclension As New Declension(Of String)
        sroDeclension.Nominative = ManagerBO.GetSroNameToPadezh(sroName, Padezh.Nominative)
        sroDeclension.Genitive = ManagerBO.GetSroNameToPadezh(sroName, Padezh.Genitive)
        sroDeclension.Dative = ManagerBO.GetSroNameToPadezh(sroName, Padezh.Dative)
        sroDeclension.Accusative = ManagerBO.GetSroNameToPadezh(sroName, Padezh.Accusative)
        sroDeclension.Ablative = ManagerBO.GetSroNameToPadezh(sroName, Padezh.Ablative)
        sroDeclension.Prepositional = ManagerBO.GetSroNameToPadezh(sroName, Padezh.PrepositionalNoPreposition)
        Return sroDeclension
    End Function

    Public Function GetMeasureText(reportType As RequestTypeEnum, requestName As String, recipientName As String, measureType As MeasureReportType, includeFirst As Boolean, includeSecond As Boolean) As String Implements IPacketRequestBridge.GetMeasureText
        Dim measureBo As New Global.App.Tuples.RequestDescriptionBuilder(_procedureId, _procedureId)
        Return measureBo.BuildRequestText(reportType, requestName, recipientName, measureType, includeFirst, includeSecond)
    End Function

    ''' <summary>
    ''' When the owner is a Form, the records are created on its UI thread through a synchronous
    ''' Invoke. Without a Form owner, they are created on the calling thread.
    ''' </summary>
    Public Sub CreatePacketRequestMailOut(mailOutList As MailOutInfo()) Implements IPacketRequestBridge.CreatePacketRequestMailOut
        Dim mailOutCreator = New MailOutCreator(Nothing, _manProcId)
        Dim ownerForm As Form = TryCast(_owner, Form)
        If ownerForm IsNot Nothing Then
            ownerForm.Invoke(New System.Action(Sub() mailOutCreator.CreateMailOutRecords(mailOutList, True)))
        Else
            mailOutCreator.CreateMailOutRecords(mailOutList, True)
        End If
    End Sub

    ''' <summary>
    ''' The last used number is the next number minus one: a next number of 15 gives 14. Any failure
    ''' is replaced by a generic exception that does not keep the original as its inner exception.
    ''' </summary>
    Public Function GetLastMailOutInfo() As LastMailOutInfo Implements IPacketRequestBridge.GetLastMailOutInfo
        Try
            Dim timeProvider As OBVEVO.Common.CS.ITimeProvider = New OBVEVO.Common.CS.SimpleTimeProvider()
            Dim lastMailOutInfo = New LastMailOutInfo With {
                .LastNumber = MailOutBO.GetNextMailNumberSimply(_manProcId) - 1,
                .MailCount = MailOutBO.GetCountMail(_manProcId),
                .MailCountInYear = MailOutBO.GetCountMailInYear(_manProcId, timeProvider)
            }
            Return lastMailOutInfo
        Catch ex As Exception
            Throw New Exception("Ошибка при получении последнего номера исходящего")
        End Try
    End Function

    Public Sub OpenRegulationContactInstruction() Implements IPacketRequestBridge.OpenRegulationContactInstruction
        OpenInstructionSite(InstructionUrlIds.SettingsRegulationContact)
    End Sub

    Public Sub OpenPhysicalPacketRequestInstruction() Implements IPacketRequestBridge.OpenPhysicalPacketRequestInstruction
        OpenInstructionSite(InstructionUrlIds.PacketRequestPhysical)
    End Sub

    ''' <summary>
    ''' Opens the instruction page in the default browser. If the shell call throws, the error is
    ''' logged and Internet Explorer is launched with the same URL.
    ''' </summary>
    Private Sub OpenInstructionSite(instructionId As InstructionUrlIds)
        Dim url As String = InstructionUrlHelper.GetUrl(instructionId)
        Try
            WinAPIWrapper.ShellExecute(url)
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при открытии сайта dordador.ru. URL: {0}, Сообщение об ошибке: {1}", url, ex.Message)
            System.Diagnostics.Process.Start("iexplore.exe", url)
        End Try
    End Sub

    ''' <summary>
    ''' The controller is created once per bridge and reused for later searches.
    ''' </summary>
    Public Function GetSubdivisionByQuery(query As String, Optional subdivisionCode As String = Nothing) As IEnumerable(Of SubdivisionInfo) Implements IPacketRequestBridge.GetSubdivisionByQuery
        If _passportDocumentController Is Nothing Then
            _passportDocumentController = New PassportDocumentController(LicenseManager2.CurrentLicense.license_id)
        End If
        Return _passportDocumentController.FindSubdivisionsByQuery(query, subdivisionCode)
    End Function

    ''' <summary>
    ''' UserCacheFolder is set before the form is built so the embedded browser uses that cache
    ''' folder. OK returns the chosen certificate's serial number, or Nothing if none was selected.
    ''' Ignore returns the "without signature" sentinel. Any other result returns Nothing.
    ''' Statistics are sent only for OK and Ignore.
    ''' </summary>
    Public Function ShowDigitalSignatureDialog(ownerInn As String) As String Implements IPacketRequestBridge.ShowDigitalSignatureDialog
        'Задаем место где будет создаваться папка кэш для браузера
        UserCacheFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "EvvoTo\AMA\WebView2_Cache\")
        Dim certificateNum As String
        Dim htmlPath As String = Path.Combine(PathHelper.FormsPath, "digitalSignature\index.html")
        Dim selectedCertificate As ICertificate = Nothing
        Using formDigitalCertificates As New DigitalServiceForm(htmlPath, ownerInn, "")
            Dim formDialogResult = formDigitalCertificates.ShowDialog(_owner)
            If formDialogResult = DialogResult.OK Then
                selectedCertificate = formDigitalCertificates.SelectedCertificate
                SendStatisticToDatamart(DMStatisticSections.UnionPacketRequestZipSignature)
            ElseIf formDialogResult = DialogResult.Ignore Then
                SendStatisticToDatamart(DMStatisticSections.UnionPacketRequestZipWithoutSignature)
                Return DigitalSignatureWithoutSignature
            Else
                Return Nothing
            End If
        End Using

        certificateNum = If(selectedCertificate Is Nothing, Nothing, selectedCertificate.SerialNumber)

        Return certificateNum
    End Function

    Public Function FindContactFromDatabase(inn As String, Optional isPerson As Boolean = False) As String Implements IPacketRequestBridge.FindContactFromDatabase
        Return CreditorMapper.FindContactJson(inn, isPerson)
    End Function

    ''' <summary>
    ''' The service result is serialized to JSON so the forms receive the same string shape as
    ''' FindContactFromDatabase.
    ''' </summary>
    Public Function FindContactFromMimelio(query As String) As String Implements IPacketRequestBridge.FindContactFromMimelio
        Dim result = OBVEVO.Analytics.API.ContactAPI.Instance.SearchContragents(query, New OBVEVO.Analytics.API.SearchOptions())
        Return JsonConvert.SerializeObject(result)
    End Function

    ''' <summary>
    ''' On OK the edited spouse is returned; otherwise the original instance comes back unchanged.
    ''' </summary>
    Public Function EditSpouse(spouse As OBVEVO.Domain.DebtorFamily.Spouse.Spouse) As OBVEVO.Domain.DebtorFamily.Spouse.Spouse Implements IPacketRequestBridge.EditSpouse
        Dim spousePropsBridge As New SpouseFileBridge(_managerId, _debtorId)
        Using ofrm As New GARTARO.Data.CS.Debtor.Forms.FormSpouseProps(spouse, spousePropsBridge)
            ofrm.SearchSubdivisionsSettings = GetSearchOptions()
            If ofrm.ShowDialog(_owner) = DialogResult.OK Then
                Return ofrm.Spouse
            Else
                Return spouse
            End If
        End Using
    End Function

    Public Function GetKOByType(contactType As String, regionName As String) As String Implements IPacketRequestBridge.GetKOByType
        Return _regulationContactsBO.GetRegulationContactByTypeFromMimelio(contactType, regionName)
    End Function

    ''' <summary>
    ''' The organization type picks the dialog title and filters, and unknown types fall back to all
    ''' contacts and their children. The first selected row is mapped, with null or empty columns
    ''' turned into empty strings. Cancelling, or selecting nothing, returns Nothing. Any exception
    ''' becomes a generic error without the original as its inner exception.
    ''' </summary>
    Public Function GetSimilarOrgFromLookup(organizationType As String) As OrganizationInfo Implements IPacketRequestBridge.GetSimilarOrgFromLookup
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

            Using lookup As New FormLookup(lookupSettings)
            If lookup.ShowDialog(_owner) = DialogResult.OK Then
                Dim row = lookup.MyState.SelectRows(True).Cast(Of OBVEVO.Data.ContactDS.ContactRow)().FirstOrDefault()
                If row IsNot Nothing Then
                    Dim indexPost = If(row.Ispost_indexNull OrElse
                                       String.IsNullOrEmpty(row.post_index), String.Empty, row.post_index)
                    Dim region = If(row.Isregion1Null OrElse
                                    String.IsNullOrEmpty(row.region1), String.Empty, row.region1)
                    Dim city = If(row.IscityNull OrElse
                                  String.IsNullOrEmpty(row.city), String.Empty, row.city)
                    Dim address = If(row.Isa_addressNull OrElse
                                     String.IsNullOrEmpty(row.a_address), String.Empty, row.a_address)
                    Dim inn = If(row.IsinnNull OrElse
                                 String.IsNullOrEmpty(row.inn), String.Empty, row.inn)
                    Dim isPerson = False
                    ' A contact counts as a person only when its type id equals the person contact
                    ' type.
                    If row.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person) Then isPerson = True

                    Return New OrganizationInfo() With {.Title = row.ContactFullName,
                                                        .ShortTitle = row.shortname,
                                                        .Address = StringUtils.Address(indexPost, region, city, address, StringUtils.AddressForm.OneString),
                                                        .IsPerson = isPerson,
                                                        .INN = inn
                                                        }
                End If
            End If
            End Using
        Catch ex As Exception
            Throw New Exception("Ошибка при выборе организации")
        End Try
        Return Nothing
    End Function

    Public Function GetIsEmptyHeader(documentId As Guid) As Boolean Implements IPacketRequestBridge.GetIsEmptyHeader
        Return Global.Assembly.Views.HeaderDataProvider.IsSpecialHeaderDocument(documentId)
    End Function
    ''' <summary>
    ''' Usage statistics are sent as soon as the form opens. The dialog result is ignored, so
    ''' closing the form returns whatever kind it holds, which starts as the passed-in kind.
    ''' </summary>
    Public Function OpenPacketRequestKindForm(Optional kind As PacketRequestKind = PacketRequestKind.KO) As PacketRequestKind Implements IPacketRequestBridge.OpenPacketRequestKindForm

        SendStatisticToDatamart(DMStatisticSections.ClickBankPacketRequestKind)
        Using ofrm As New GARTARO.PacketRequest.Forms.PacketRequestKindForm(PathHelper.FormsPath)
            ofrm.PacketRequestKind = kind
            ofrm.ShowDialog(_owner)
            Return ofrm.PacketRequestKind
        End Using
    End Function

    ''' <summary>
    ''' Statistics are sent only when the application controller is a MainController; otherwise the
    ''' call does nothing.
    ''' </summary>
    Public Sub SendStatisticToDatamart(dmSection As Interop.Datamart.DMStatisticSections) Implements IPacketRequestBridge.SendStatisticToDatamart
        Dim appController As MainController = TryCast(AMABaseController.Instance, MainController)
        If appController IsNot Nothing Then
            appController.DoSendStatisticToDatamart(dmSection, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The major-bank list is refreshed only while support is active; otherwise the stored list is
    ''' returned. The Select is deferred, so the mapping runs when the caller enumerates.
    ''' </summary>
    Public Function GetMainBanks() As IEnumerable(Of BankOrganizationInfo) Implements IPacketRequestBridge.GetMainBanks
        If GetSupportIsActive() Then
            _MajorBankBO.RefreshMajorBanks()
        End If
        Return _MajorBankBO.GetBankInfoForRequest().Select(Function(n) BuildBankOrganizationInfo(n))
    End Function

    ''' <summary>
    ''' Passes this bridge into the factory so the external request object calls back through the
    ''' same owner and identifiers. Unknown kinds return Nothing.
    ''' </summary>
    Public Function BuildNewPacketRequestExternal(kind As PacketRequestKind) As IPacketRequestExternal Implements IPacketRequestBridge.BuildNewPacketRequestExternal
        Select Case kind
            Case PacketRequestKind.KO
                Return PacketRequestFactory.ExternalFactory.BuildUnionPacketRequestExternal(DB.g_Connection, Me, Nothing, False)
            Case PacketRequestKind.Bank
                Return PacketRequestFactory.ExternalFactory.BuildBankPacketRequestExternal(DB.g_Connection, Me, Nothing, False)
            Case Else
                Return Nothing
        End Select

    End Function

    Public Function FindBankFromDb(query As String) As IEnumerable(Of BankOrganizationInfo) Implements IPacketRequestBridge.FindBankFromDb
        Return ContactBO.FindBankByString(query, True).Contact().Select(Function(n) BuildBankOrganizationInfo(n))
    End Function

    Public Function FindBankFromRbnk(query As String) As IEnumerable(Of BankOrganizationInfo) Implements IPacketRequestBridge.FindBankFromRbnk
        Return _MajorBankBO.FindBankByQuery(query, True).Select(Function(n) BuildBankOrganizationInfo(n))
    End Function

    Public Function GetHtmlTemplatesDefaultPath() As String Implements IPacketRequestBridge.GetHtmlTemplatesDefaultPath
        Return PathHelper.GetPath("Documents\Templates")
    End Function

    ''' <summary>
    ''' Null or empty names become empty strings; the remaining fields are copied as they are.
    ''' </summary>
    Private Function BuildBankOrganizationInfo(bank As MajorBankModel) As BankOrganizationInfo
        Return New BankOrganizationInfo() With {
            .Title = If(String.IsNullOrEmpty(bank.FullName), String.Empty, bank.FullName),
            .ShortTitle = If(String.IsNullOrEmpty(bank.ShortName), String.Empty, bank.ShortName),
            .Address = bank.Address,
            .OGRN = bank.OGRN,
            .INN = bank.INN,
            .BIK = bank.BIK,
            .UID = bank.Id
        }
    End Function

    ''' <summary>
    ''' The short title falls back to the full name when missing. BIK is read from the firstname
    ''' column of the contact row.
    ''' </summary>
    Private Function BuildBankOrganizationInfo(contactRow As OBVEVO.Data.ContactDS.ContactRow) As BankOrganizationInfo
        Dim bankOrganization = New BankOrganizationInfo() With {
            .Title = contactRow.ContactFullName,
            .ShortTitle = If(contactRow.IsshortnameNull() OrElse String.IsNullOrEmpty(contactRow.shortname), contactRow.ContactFullName, contactRow.shortname),
            .Address = StringUtils.Address(If(contactRow.Ispost_indexNull, String.Empty, contactRow.post_index), If(contactRow.Isregion1Null, String.Empty, contactRow.region1), If(contactRow.IscityNull, String.Empty, contactRow.city), If(contactRow.Isa_addressNull, String.Empty, contactRow.a_address), StringUtils.AddressForm.OneString),
            .INN = If(contactRow.IsinnNull, String.Empty, contactRow.inn),
            .OGRN = contactRow.ogrn,
            .BIK = contactRow.firstname,
            .UID = contactRow.contact_id.ToString()}
        Return bankOrganization
    End Function

    ''' <summary>
    ''' Addresses are copied back only when the dialog returns OK and tabName is exactly
    ''' "OpenDebtorContactInfoTab". City and street ids are reset to "0", and full addresses are
    ''' rebuilt from the edited parts. The same debtor instance is returned in every case.
    ''' </summary>
    Public Function OpenDebtorProps(debtor As DebtorInfo, tabName As String) As DebtorInfo Implements IPacketRequestBridge.OpenDebtorProps
        Using ofrm As DebtorForm = If(String.IsNullOrEmpty(tabName), New DebtorForm(ManProcId), New DebtorForm(ManProcId, tabName))
            If ofrm.ShowDialog(_owner) = DialogResult.OK AndAlso tabName = "OpenDebtorContactInfoTab" Then
                debtor.JuridicalAddress.индекс = If(ofrm.DebtorRow.Ispost_indexNull, String.Empty, ofrm.DebtorRow.post_index)
                debtor.JuridicalAddress.субъект.id = If(ofrm.DebtorRow.Isid_regionNull(), 0, ofrm.DebtorRow.id_region)
                debtor.JuridicalAddress.субъект.text = If(ofrm.DebtorRow.Isregion1Null() OrElse String.IsNullOrEmpty(ofrm.DebtorRow.region1), String.Empty, ofrm.DebtorRow.region1)
                debtor.JuridicalAddress.город.id = "0"
                debtor.JuridicalAddress.город.text = If(ofrm.DebtorRow.IscityNull OrElse String.IsNullOrEmpty(ofrm.DebtorRow.city), String.Empty, ofrm.DebtorRow.city)
                debtor.JuridicalAddress.улица.id = "0"
                debtor.JuridicalAddress.улица.text = If(ofrm.DebtorRow.Isa_addressNull OrElse String.IsNullOrEmpty(ofrm.DebtorRow.a_address), String.Empty, ofrm.DebtorRow.a_address)
                debtor.JuridicalAddress.полныйАдрес = StringUtils.GetFullAddress(debtor.JuridicalAddress.индекс, debtor.JuridicalAddress.субъект.text, debtor.JuridicalAddress.город.text, debtor.JuridicalAddress.улица.text)


                debtor.PostAddress.индекс = If(ofrm.DebtorRow.Ispost_index2Null, String.Empty, ofrm.DebtorRow.post_index2)
                debtor.PostAddress.субъект.id = If(ofrm.DebtorRow.Isid_region_factNull(), 0, ofrm.DebtorRow.id_region_fact)
                debtor.PostAddress.субъект.text = If(ofrm.DebtorRow.Isregion2Null() OrElse String.IsNullOrEmpty(ofrm.DebtorRow.region2), String.Empty, ofrm.DebtorRow.region2)
                debtor.PostAddress.город.id = "0"
                debtor.PostAddress.город.text = If(ofrm.DebtorRow.Iscity2Null OrElse String.IsNullOrEmpty(ofrm.DebtorRow.city2), String.Empty, ofrm.DebtorRow.city2)
                debtor.PostAddress.улица.id = "0"
                debtor.PostAddress.улица.text = If(ofrm.DebtorRow.Isa_address2Null OrElse String.IsNullOrEmpty(ofrm.DebtorRow.a_address2), String.Empty, ofrm.DebtorRow.a_address2)
                debtor.PostAddress.полныйАдрес = StringUtils.GetFullAddress(debtor.PostAddress.индекс, debtor.PostAddress.субъект.text, debtor.PostAddress.город.text, debtor.PostAddress.улица.text)

            End If
            Return debtor
        End Using
    End Function

    ''' <summary>
    ''' Computes the path once per spouse under the debtor folder resolved in the constructor, then
    ''' serves it from the cache.
    ''' </summary>
    Public Function GetSpouseFolder(spouseId As Guid) As String Implements IPacketRequestBridge.GetSpouseFolder
        If _spouseFolderPathDic.ContainsKey(spouseId) Then
            Return _spouseFolderPathDic(spouseId)
        End If
        Dim spouseFolderPath = OBVEVO.Data.BO.FileStorageBO.GetSpouseFolderPath(_debtorFolderPath, spouseId)
        _spouseFolderPathDic.Add(spouseId, spouseFolderPath)
        Return spouseFolderPath
    End Function

    ''' <summary>
    ''' Returns Nothing when both the id and the token come back unchanged, which signals that there
    ''' is nothing to save. Otherwise it writes the new values into the given manager and returns
    ''' it.
    ''' </summary>
    Public Function EditApiInfo(manager As OBVEVO.Domain.PacketRequest.ManagerInfo) As OBVEVO.Domain.PacketRequest.ManagerInfo Implements IPacketRequestBridge.EditApiInfo
        Dim bridge As New ResultDocsBridge(ManagerId, manager.INN, _owner)
        Dim rpAuth As New ManagerRPAuthData With {
                    .ApiId = manager.RpssApiId,
                    .ApiToken = manager.RpssApiToken
                }
        Dim controller As New RPAuthDataController()
        Dim rpAuth2 = controller.EditRPAuthData(rpAuth, bridge, _owner, True, True)
        If rpAuth2.ApiToken = rpAuth.ApiToken AndAlso rpAuth2.ApiId = rpAuth.ApiId Then
            Return Nothing
        Else
            manager.RpssApiId = rpAuth2.ApiId
            manager.RpssApiToken = rpAuth2.ApiToken
        End If
        Return manager
    End Function

    ''' <summary>
    ''' The certificate dialog runs on the owner's UI thread through Invoke. Without a Form owner,
    ''' no dialog is shown and Nothing is returned.
    ''' </summary>
    Public Function GetCertificateNumber(files As IEnumerable(Of String), selectedCertificate As String) As String Implements IPacketRequestBridge.GetCertificateNumber
        Dim sigCertificateDocControl As New CertificateForDocsController()
        Dim ownerForm As Form = TryCast(_owner, Form)
        Dim foundCerts As String
        If ownerForm IsNot Nothing Then
            foundCerts = CStr(ownerForm.Invoke(New Func(Of String)(Function() sigCertificateDocControl.GetFormCertificateForDocs(files.ToArray(), selectedCertificate, String.Empty, _owner))))
        Else
            foundCerts = Nothing
        End If
        Return foundCerts
    End Function

    ''' <summary>
    ''' Отправка письма через АПИ почты
    ''' </summary>
    Public Sub CreateRpssMails(mailOuts As MailOutInfo(), manager As OBVEVO.Domain.PacketRequest.ManagerInfo) Implements IPacketRequestBridge.CreateRpssMails
        ' Runs only when the owner is a Form; otherwise no letters are sent. The whole sequence
        ' runs on the UI thread: sending tasks are queued first, the log form's start callback is
        ' set to the dispatcher, and the modal log form then drives the sending. The module is
        ' disposed only after that form closes.
        Dim ownerForm As Form = TryCast(_owner, Form)
        If ownerForm IsNot Nothing Then
            ownerForm.Invoke(New System.Action(Sub()
                                            Using logForm = New FormLogProcess
                                                logForm.Text = "Отправка писем с помощью API Почты России"

                                                Using rpss As New valvinia.[mod].rpss.binded.RPSSModule
                                                    Dim sendingDispatcher As New AsyncSendingDispatcher(AddressOf logForm.SendMessage, AddressOf rpss.SendLetter)
                                                    For Each mailOut In mailOuts
                                                        sendingDispatcher.AppendSendingTask(mailOut, manager)
                                                    Next
                                                    logForm.StartProccess = AddressOf sendingDispatcher.StartSending
                                                    logForm.ShowDialog(_owner)
                                                End Using
                                            End Using
                                        End Sub))
        End If
    End Sub
    Public Function GetInfoEmail() As String Implements IPacketRequestBridge.GetInfoEmail
        Return OBVEVO.Common.Settings.Instance.InfoEmail
    End Function

    ''' <summary>
    ''' The license is reloaded after the purchase page opens so support-dependent checks see any
    ''' change.
    ''' </summary>
    Public Sub ShowActivateSupportForm() Implements IPacketRequestBridge.ShowActivateSupportForm
        LicenseManager3.OpenDordadorBuyPage()
        WorkspaceState.InitializeLicense()
    End Sub

    ''' <summary>
    ''' If the default-browser shell call throws, the error is logged and the URL is opened in
    ''' Internet Explorer instead.
    ''' </summary>
    Public Sub OpenSite(url As String) Implements IPacketRequestBridge.OpenSite
        Try
            WinAPIWrapper.ShellExecute(url)
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при открытии сайта в браузере по умолчанию. URL: {0}, Сообщение об ошибке: {1}", url, ex.Message)
            Process.Start("iexplore.exe", url)
        End Try
    End Sub

    ''' <summary>
    ''' Editing is refused only in the Pro edition with a positive debtor limit; every other
    ''' combination allows it.
    ''' </summary>
    Public Function IsEnableToEditDebtorInn() As Boolean Implements IPacketRequestBridge.IsEnableToEditDebtorInn
        If OBVEVO.Common.Common.g_IsPro AndAlso Launcher.Host.MaxDebtors > 0 Then
            Return False
        Else
            Return True
        End If
    End Function

End Class
End Namespace
