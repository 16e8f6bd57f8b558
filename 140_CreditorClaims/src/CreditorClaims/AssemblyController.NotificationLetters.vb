' Exports creditor-meeting notification letters as separate files and, in archive mode, packages
' them with optional detached signatures into a ZIP archive for the Russian Post "Отправка"
' service, then opens a locally installed preparation utility when the licence allows it.
' ExportNotificationLetters drives this flow: it saves each document, writes the file name and
' title into the participant's delivery details, signs the saved files and builds the archive
' under a name from BuildArchiveFileName. It then hands the archive to RunPostalUtilityIfLicensed,
' which guards LaunchPostalUtility. Other members register outgoing mail records, embed the
' manager's signature image into HTML templates, edit representatives, open meeting document
' templates and read procedure data through the shared AMAState. Progress messages are shown
' throughout, and the progress window is closed when the export ends.
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization
Imports log4net
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports OBVEVO.Data
Imports OBVEVO.Domain.CreditorMeetings
Imports OBVEVO.Domain.CreditorMeetings.Delivery
Imports OBVEVO.Domain.CreditorMeetings.Member

Namespace ManagerProcedureForms

    Partial Public Class AssemblyController
        Inherits GridViewBase

        ''' <summary>
        ''' The file names, documents and participant models are matched by position, so all three
        ''' must be in the same order, with at least as many names and models as documents. iIndex
        ''' walks names and models and can step back when a duplicate is removed. iDocNumber counts
        ''' documents from 1 and never steps back, so it can skip numbers.
        ''' </summary>
        Public Sub ExportNotificationLetters(fileNamesJson As String,
                                             documentsJson As String,
                                             notificationSettings As ModelForGenerateNotificationInPDF,
                                             lstOfModels As List(Of ModelMeetingParticipantForMeetingNotification))

            Dim listOfFileNames As List(Of String) = JsonConvert.DeserializeObject(Of List(Of String))(fileNamesJson)
            Dim listOfDocuments As List(Of String) = JsonConvert.DeserializeObject(Of List(Of String))(documentsJson)
            Dim iIndex As Integer = 0
            Dim iDocNumber As Integer = 0
            Dim docPath As String
            Dim docFileName As String
            Dim dictionaryOfDeliveryDetails As New Dictionary(Of String, DeliveryDetails)
            ' By default, files go straight into the user's chosen folder. In archive mode this
            ' variable is pointed at a temporary staging folder instead, and the archive itself is
            ' still written to the user's folder.
            Dim folderPostalForm103 As String = notificationSettings.путьДоФХ

            If notificationSettings.сохранитьКакАрхив Then

                'Если включено, то создаем папку Архива для отправки для Почты России

                Dim root As String = Path.GetTempPath()
                Dim folderId As Guid = Guid.NewGuid()

                ' A new GUID in "N" format (32 hex digits, no hyphens) gives each export its own
                ' staging folder under the temp path, so leftovers from another run cannot mix
                ' into the archive.
                folderPostalForm103 = Path.Combine(root, folderId.ToString("N"), "ZIP-Archive")

                If Not Directory.Exists(folderPostalForm103) Then
                    Directory.CreateDirectory(folderPostalForm103)
                End If

            End If

            Progress.ShowMessage("Сохраняем документы отдельными файлами")

            For Each item In listOfDocuments

                iDocNumber += 1
                docFileName = String.Empty
                ' Embedded double quotes are stripped from the name taken from the JSON list
                ' before it is used as a file name.
                docFileName = (listOfFileNames(iIndex).Replace("""", ""))

                'Проставляем номер конверта Письма, так как он должен совпадать с имененм документа
                If notificationSettings.сохранитьКакАрхив Then lstOfModels(iIndex).данныеКонтактаДляПочтовогоОтправления.LETTER_REG_NUMBER = iDocNumber

                Dim listOfModels As New List(Of ModelMeetingParticipantForMeetingNotification)
                listOfModels.Add(lstOfModels(iIndex))

                ' In archive mode, the requested name is replaced by a numbered one that matches
                ' the envelope number set just above. For example, the third document whose name
                ' contains "заочно" becomes "Уведомление_о_СК_заочно_3".
                If notificationSettings.сохранитьКакАрхив Then
                    If docFileName.Contains("заочно") Then
                        docFileName = $"Уведомление_о_СК_заочно_{iDocNumber}"
                    Else
                        docFileName = $"Уведомление_о_СК_очно_{iDocNumber}"
                    End If
                End If

                ' The returned path is used only when it is non-empty and the file exists.
                ' Otherwise the participant gets no file name or title, and no path is queued for
                ' signing.
                docPath = SaveNotificationFile(item, docFileName, notificationSettings, lstOfModels(iIndex), folderPostalForm103, True)

                If Not String.IsNullOrEmpty(docPath) AndAlso File.Exists(docPath) Then
                    docFileName = Path.GetFileName(docPath)

                    'Добавляем данные в отправление Писем
                    lstOfModels(iIndex).данныеКонтактаДляПочтовогоОтправления.FILE_NAME = docFileName
                    ' The letter title is the saved file name without its extension, and the
                    ' duplicate message below reports it.
                    lstOfModels(iIndex).данныеКонтактаДляПочтовогоОтправления.LETTER_TITLE = Path.GetFileNameWithoutExtension(docFileName)

                    'Проверяем, чтобы путь был уникальный
                    If Not dictionaryOfDeliveryDetails.ContainsKey(docPath) Then
                        'Добавляем данные в отправление Писем
                        dictionaryOfDeliveryDetails.Add(docPath, lstOfModels(iIndex).данныеКонтактаДляПочтовогоОтправления)
                    Else
                        Dim nameOfPdfFile As String = lstOfModels(iIndex).данныеКонтактаДляПочтовогоОтправления.LETTER_TITLE
                        Progress.ShowMessage($"PDF файл по пути ""{docPath}"" уже существует, поэтому отправление ""{nameOfPdfFile}"" не будет добавлено.")
                        'Удаляем дубликаты
                        listOfModels.Remove(lstOfModels(iIndex))
                        ' On a duplicate path, the participant and its file name are removed, so
                        ' the later entries shift down one slot. Stepping iIndex back cancels the
                        ' increment below, so the next document pairs with the entry that moved
                        ' into this slot. For example, a duplicate at index 2 leaves iIndex at 2
                        ' for the next pass.
                        lstOfModels.Remove(lstOfModels(iIndex))
                        listOfFileNames.RemoveAt(iIndex)
                        iIndex -= 1
                    End If
                End If

                iIndex += 1

            Next

            If notificationSettings.сохранитьКакАрхив Then
                Try
                    ' The literal "Без сертификата" means no signing. Any other value is taken as
                    ' a certificate serial number to look up in the certificate store.
                    If notificationSettings.сертификат <> "Без сертификата" Then

                        'Подписываем файлы
                        Dim certificate As MIRENOR.API.Interfaces.DigitalSignature.ICertificate
                        Dim certificateStore As MIRENOR.API.Service.DigitalSignature.CertificateStore = New MIRENOR.API.Service.DigitalSignature.CertificateStore()
                        certificate = certificateStore.FindBySerialNum(notificationSettings.сертификат)

                        Progress.ShowMessage("Сохраняем файлы подписи...")
                        'Создаем файл sig цифровой подписи
                        For Each item In dictionaryOfDeliveryDetails.Keys
                            ' Each signature is a detached file next to its document, with ".sig"
                            ' appended to the full name, so "a.pdf" gets "a.pdf.sig". Only the
                            ' deduplicated paths in the dictionary are signed.
                            Dim filePathToSave As String = item & ".sig"
                            certificate.Sign(item, filePathToSave)
                            Progress.ShowMessage("Сохранили файл подписи " + filePathToSave)
                        Next

                    End If

                    Progress.ShowMessage("Формируем XLSX-файл и ZIP-Архив для онлайн отправки писем...")

                    'Создаем XLSX-файл Архива для отправки и ZIP-Архива для отправки
                    Dim lstOfDeliveryDetails As List(Of DeliveryDetails) = lstOfModels.Select(Function(item) item.данныеКонтактаДляПочтовогоОтправления).ToList()
                    Dim mirenorLstDeliveryDetails As List(Of MIRENOR.API.Models.DeliveryDetails) = lstOfDeliveryDetails.Select(Function(item) New MIRENOR.API.Models.DeliveryDetails(item)).ToList()
                    ' The ZIP is written to the user's output folder rather than the staging
                    ' folder, so the recursive delete below does not remove it.
                    Dim zipArchivePath = Path.Combine(notificationSettings.путьДоФХ, BuildArchiveFileName() & ".zip")

                    ' The XLSX list and ZIP archive are built from the staging folder contents, so
                    ' this call must run before that folder is deleted.
                    MIRENOR.API.Service.MIRENORZipService.MakePostalArchive(mirenorLstDeliveryDetails, folderPostalForm103, zipArchivePath)
                    Progress.ShowMessage("Сохранили XLSX-файл и ZIP-Архив для онлайн отправки писем...")

                    'Удаляем временные папки и файлы
                    Progress.ShowMessage("Удаляем временные файлы...")
                    ' The recursive delete removes the staged documents and their signature files
                    ' together.
                    Directory.Delete(folderPostalForm103, True)
                    ' The Boolean result is not used. Unlicensed or failed launches only show
                    ' their own warnings.
                    RunPostalUtilityIfLicensed(zipArchivePath)

                    ' Process.Start on the .zip path opens it with whatever program the shell
                    ' associates with the extension.
                    If notificationSettings.открытьПапкуПослеСохранения Then Process.Start(zipArchivePath)

                Catch ex As Exception
                    ' A failure anywhere in signing, archiving, cleanup or launch is logged and
                    ' shown without being rethrown, and every later step in the block is skipped.
                    TypeLogger.Error("Произошла ошибка при формировании архива писем для сервиса ""Отправка"" Почты России из раздела Собраний Кредиторов.", ex)
                    Alert.Error("Произошла ошибка при формировании архива писем для сервиса ""Отправка"" Почты России", ex)
                End Try

            Else
                If notificationSettings.открытьПапкуПослеСохранения Then
                    ' Outside archive mode, the output folder itself is opened in the shell.
                    Process.Start(notificationSettings.путьДоФХ)
                End If
            End If

            ' The progress window is closed on both the archive and plain paths, including after a
            ' caught archive error.
            Progress.CloseP()

        End Sub

        ''' <summary>
        ''' Builds the archive name from a fixed prefix, the initials of the procedure type, a
        ''' file-safe debtor short name and a timestamp, joined with "_". Empty parts are left out.
        ''' For example, type "Конкурсное производство" contributes "КП", and short name "Alpha
        ''' Beta" contributes "Beta_Alpha".
        ''' </summary>
        Public Function BuildArchiveFileName() As String

            Dim debtor = BO.DeptorBO.GetDebtorInfo(AMAState.DebtorID)
            Dim frmdata = OBVEVO.Data.BO.ManagerProcedureBO.GetManagerProcedureInfo(AMAState.ManProcId)

            Dim strNotification As String = "Уведомление_о_собрании_кредиторов"

            Dim parts As New List(Of String) From {strNotification}

            Dim dateTimeString As String

            If Not String.IsNullOrWhiteSpace(frmdata.видПроцедуры) Then
                Dim strParnersProc = frmdata.видПроцедуры.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                ' Each word of the procedure type gives its first letter in upper case. Splitting
                ' with RemoveEmptyEntries means Substring(0, 1) never sees an empty word.
                Dim strProcTypeForFileName As String = String.Concat(strParnersProc.Select(Function(x) x.Substring(0, 1).ToUpper).ToArray())
                If Not String.IsNullOrWhiteSpace(strProcTypeForFileName) Then parts.Add(strProcTypeForFileName)
            End If

            If Not String.IsNullOrWhiteSpace(debtor.ShortName) Then parts.Add(MakeSafeFileStem(debtor.ShortName).Trim())

            ' The format uses only dots, underscores and digits
            ' (day.month.year_hour_minute_second), which are all valid in file names, and the
            ' seconds keep repeated exports apart.
            dateTimeString = DateTime.Now.ToString("dd.MM.yyyy_HH_mm_ss")
            If Not String.IsNullOrEmpty(dateTimeString) Then parts.Add(dateTimeString.Trim())

            Return String.Join("_", parts)

        End Function

        ''' <summary>
        ''' The utility is launched only for a full, non-trial licence with active support that has
        ''' not expired. Otherwise the method returns False without showing any message.
        ''' </summary>
        Private Function RunPostalUtilityIfLicensed(archivePath As String) As Boolean

            Dim retValue As Boolean = False

            If Not (OBVEVO.Common.Common.g_IsLite OrElse Launcher.Host.IsSupportExpired OrElse Launcher.Host.IsTrial) AndAlso Not Launcher.Host.IsExpired Then

                Progress.ShowMessage("Запуск утилиты подготовки писем для сервиса ""Отправка"" Почты России...")
                retValue = LaunchPostalUtility(archivePath)

            End If

            Return retValue
        End Function

        ''' <summary>
        ''' Checks the archive and the utility paths, warning the user and returning False if either
        ''' is unusable. It then runs the utility synchronously and returns True only when the exit
        ''' code is 0.
        ''' </summary>
        Private Function LaunchPostalUtility(archivePath As String) As Boolean

            Dim retValue As Boolean = False

            'Находим форму, чтобы показать сообщение DialogBox
            Dim form As IWin32Window = Nothing

            If Application.OpenForms.Count > 0 Then
                ' The most recently opened form becomes the owner of warning dialogs. With no open
                ' forms, the owner stays Nothing.
                form = Application.OpenForms(Application.OpenForms.Count - 1)
            End If

            ' ToLower makes the ".zip" and ".exe" extension checks case-insensitive.
            If String.IsNullOrEmpty(archivePath) OrElse
               Not File.Exists(archivePath) OrElse
               Not archivePath.ToLower.EndsWith(".zip") Then

                Alert.Warning(form, "Сформированный архив документов не найден по заданному пути.")
                Return False

            End If

            Dim utilsPath As String = GetPostalUtilityPath()

            If String.IsNullOrEmpty(utilsPath) OrElse
               Not File.Exists(utilsPath) OrElse
               Not utilsPath.ToLower.EndsWith(".exe") Then

                Alert.Warning(form, "На вашем компьютере не установлена «Утилита подготовки писем для Почты России», поэтому архив в утилите не будет открыт.")
                Return False

            End If

            ' The statistic is sent before the process starts, so it is recorded even if the
            ' launch then fails.
            SendStatistic(Interop.Datamart.DMStatisticSections.StartMIRENORUtilFromCreditorMeetingsNotifications)

            Dim procStartInfo As ProcessStartInfo = New ProcessStartInfo

            procStartInfo.FileName = utilsPath
            procStartInfo.WorkingDirectory = Path.GetDirectoryName(utilsPath)
            ' The whole "--archive_path=..." token is quoted so that a path containing spaces
            ' stays one argument. The change_archive flag is passed as false.
            procStartInfo.Arguments = $"""--archive_path={archivePath}"" --change_archive=false"

            Dim handle As Process = New Process()

            Dim exitCode As Integer = -1

            Try
                Using handle

                    handle.StartInfo = procStartInfo
                    handle.Start()
                    ' WaitForExit blocks the calling thread until the user closes the utility, and
                    ' ExitCode is valid only after that.
                    handle.WaitForExit()

                    exitCode = handle.ExitCode

                End Using

                ' The -1 preset never counts as success, so only an actual exit code of 0 yields
                ' True.
                retValue = exitCode = 0

            Catch ex As Exception
                TypeLogger.ErrorFormat("Произошла ошибка во время запуска утилиты подготовки писем для Почты России. (Путь до утилиты: {0}).{1}{2}", utilsPath, vbNewLine, ex)
                Alert.Warning(form, $"Произошла ошибка во время запуска утилиты подготовки писем для Почты России.{vbNewLine}{vbNewLine}{ex.Message}")
                Return False
            End Try

            Return retValue

        End Function

        Private Sub SendStatistic(section As Interop.Datamart.DMStatisticSections)

            ' Statistics are sent only when the shared controller instance is a MainController.
            ' Otherwise nothing happens.
            Dim oAMACntr = TryCast(OBVEVO.UIBase.AMABaseController.Instance, MainController)

            If oAMACntr IsNot Nothing Then
                oAMACntr.DoSendStatisticToDatamart(section, Nothing)
            End If

        End Sub

        Private Function GetPostalUtilityPath() As String
            ' Registry.GetValue returns Nothing when the key is absent and String.Empty when the
            ' key exists without an InstallRoot value. In the second case, Path.Combine yields
            ' just the executable name, which LaunchPostalUtility then checks with File.Exists.
            Dim oPathFromReg = Microsoft.Win32.Registry.GetValue(String.Format("HKEY_LOCAL_MACHINE\SOFTWARE\{0}\Утилита подготовки писем для Почты России\", "ООО_LORDATEC"), "InstallRoot", String.Empty)

            If oPathFromReg Is Nothing Then
                Return String.Empty
            End If

            Return Path.Combine(oPathFromReg.ToString, "MIRENOR.App.exe")
        End Function

        ''' <summary>
        ''' Removes characters that are invalid in file names and splits the result on spaces.
        ''' Exactly two words are swapped and joined with "_", for example "A/B C" becomes "AB C"
        ''' and then "C_AB". Any other word count is joined in order, so "X Y Z" becomes "X_Y_Z".
        ''' </summary>
        Private Function MakeSafeFileStem(ByVal strTitleName As String) As String
            If String.IsNullOrWhiteSpace(strTitleName) Then Return String.Empty

            Dim strCrop As String
            Dim invalidChars As Char() = System.IO.Path.GetInvalidFileNameChars()
            ' Regex.Escape keeps the invalid characters literal inside the character class, so
            ' every one of them is removed.
            Dim invalidRegStr = "[" & Regex.Escape(New String(invalidChars)) & "]"
            Dim strNew As String = Regex.Replace(strTitleName, invalidRegStr, "")

            Dim parts As String() = strNew.Trim().Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)

            If parts.Length = 2 Then
                strCrop = parts(1) + "_" + parts(0)
            Else
                strCrop = String.Join("_", parts)
            End If

            Return strCrop
        End Function

        ''' <summary>
        ''' Возвращает номер письма для Уведомления о собрании кредиторов (заочное собрание)
        ''' </summary>
        Public Function RegisterMailOutRecord(participant As ModelMeetingParticipantForMeetingNotification,
                                              documentTitle As String) As String

            ' The next mail number is read before the row is created. The same number is stored in
            ' the row, written back to the participant's delivery details and returned.
            Dim mailNumber = BO.MailOutBO.GetNextMailNumber(AMAState.ManProcId, Nothing)

            'Укороченное название документа для экономии места в Доставочной таблице (ограничение 100 символов)
            Const filenameShortening As String = "Уведомление о собрании кредиторов (заочное собрание)"

            Dim ds As New MailOutDS

            Dim newRow As MailOutDS.MailOutRow = BO.MailOutBO.NewMailOutRow(ds)

            newRow.mail_id = Guid.NewGuid()
            newRow.manproc_id = AMAState.ManProcId
            newRow.is_list = False
            newRow.send_date = Date.Now()
            newRow.mail_number = mailNumber
            newRow.sender = participant.наименованиеКредитора
            newRow.sender_address = participant.адресКредитора
            newRow.type_envelope = Settings.Instance.AMailRegistryTypeEnvelope
            ' The request type is stored as the string "0".
            newRow.type_request = CStr(0)
            Dim docName As String = documentTitle
            ' A title that starts with the long meeting name is cut to that name. Otherwise,
            ' everything from the first "(" onward is removed, so "Письмо (копия)" becomes "Письмо
            ' " with the trailing space kept. A "(" at position 0 leaves the title whole, because
            ' startpos must be greater than 0.
            If documentTitle.StartsWith(filenameShortening) Then
                docName = filenameShortening
            Else
                Dim startpos As Integer = documentTitle.IndexOf("(")
                Dim lenght As Integer = 0
                If startpos > 0 Then
                    lenght = documentTitle.Length - startpos
                End If
                If startpos > 0 AndAlso lenght > 0 Then
                    docName = documentTitle.Remove(startpos, lenght)
                End If
            End If
            newRow.document_name = docName
            ds.MailOut.AddMailOutRow(newRow)
            ' Nothing is persisted until Create runs, after the row has been added to the dataset.
            BO.MailOutBO.Create(ds)

            Progress.ShowMessage($"Создали запись в делопроизводстве для кредитора {vbNewLine}{participant.наименованиеКредитора}")

            participant.данныеКонтактаДляПочтовогоОтправления.LETTER_REG_NUMBER = newRow.mail_number

            Return newRow.mail_number

        End Function

        ''' <summary>
        ''' Заменяет шаблон подписи в кастомном шаблоне на подпись менеджера (картинку и/или печать)
        ''' </summary>
        ''' <param name="width">Ширина изображения подписи или печати</param>
        ''' <param name="height">Высота изображения подписи или печати</param>
        ''' <param name="customTemplate">Шаблон</param>
        ''' <returns>Измененный шаблон</returns>
        Private Function InsertManagerSignature(ByVal width As Integer,
                                                ByVal height As Integer,
                                                ByVal customTemplate As String) As String

            Const ManagerSignSourse = "<div class=""manager-sign-img-container"""
            ' The non-greedy group ends each match at the first "</div>". Without
            ' RegexOptions.Singleline, "." does not cross line breaks, so a container split over
            ' several lines is not matched.
            Const ManagerSignPattern = "(" & ManagerSignSourse & ")(.*?)(</div>)"

            Dim regSignTemplate As New Regex(ManagerSignPattern, RegexOptions.IgnoreCase Or RegexOptions.Multiline)

            Const ManagerSignImagePattern = "<img data-src='manager_sign.png'(.*?) />"
            Dim regSignImageTemplate As New Regex(ManagerSignImagePattern)

            'Если в шаблоне нет подписи/изображения, то на этом конец
            If Not regSignTemplate.IsMatch(customTemplate) AndAlso Not regSignImageTemplate.IsMatch(customTemplate) Then
                Return customTemplate
            End If

            Dim shapeID = 0
            ' The manager is taken from the first procedure row for the current procedure.
            Dim mngr = BO.ManagerBO.GetById(BO.ManagerProcedureBO.GetByManProcId(AMAState.ManProcId).ManagerProcedure(0).manager_id)

            Dim customTemplateNamesPart = "_files"
            Dim customTemplatesTmpPath As String = IO.Path.Combine(System.IO.Path.GetTempPath(), customTemplateNamesPart)

            Dim imageTag As String = String.Empty

            ' Without a stored signature image, the template comes back unchanged even when it
            ' contains placeholders.
            If Not mngr.Manager(0).Issign_imageNull Then
                Using ms As New System.IO.MemoryStream(mngr.Manager(0).sign_image)
                    Using origImage As Image = Image.FromStream(ms)

                    ' The image is scaled proportionally to fit the given width and height.
                    Dim proportionalSize As Size = OBVEVO.Reports.GeneratorUtil.ProportionalScaleImage(origImage,
                                                                                                         width,
                                                                                                         height,
                                                                                                         0)
                    imageTag = OBVEVO.Reports.GeneratorUtil.CreateShapeTagById("manager_sign.png",
                                                                                proportionalSize.Width,
                                                                                proportionalSize.Height,
                                                                                shapeID,
                                                                                customTemplatesTmpPath)
                    ' The o:title attribute is stripped from the generated shape tag.
                    Dim maxTitlePattern = "o:title=""(.*?)"""
                    Dim regExTitle As New Regex(maxTitlePattern)
                    imageTag = regExTitle.Replace(imageTag, String.Empty)

                    Dim pathToFile As String = IO.Path.Combine(customTemplatesTmpPath, "manager_sign.png")
                    ' The image is saved as manager_sign.png in the temporary "_files" folder,
                    ' which the relative "_files\..." links added below point to. CreateDirectory
                    ' does nothing if the folder already exists.
                    System.IO.Directory.CreateDirectory(customTemplatesTmpPath)

                    origImage.Save(pathToFile, System.Drawing.Imaging.ImageFormat.Png)
                    End Using
                End Using
            Else
                Return customTemplate
            End If

            ' Each matched signature container, including its contents, is replaced by the image
            ' tag.
            For Each roleMatch As Match In regSignTemplate.Matches(customTemplate)
                customTemplate = customTemplate.Replace(roleMatch.Value, imageTag)
            Next

            If regSignImageTemplate.Match(customTemplate).Success Then
                ' Each bare image placeholder is replaced by a line break followed by the image
                ' tag.
                customTemplate = Regex.Replace(customTemplate, ManagerSignImagePattern, "<br/>" & imageTag)
            End If

            ' The VML and Office namespaces are added to each case-sensitive "<html" occurrence so
            ' the shape tag is recognised.
            customTemplate = Regex.Replace(customTemplate, "<html", "<html xmlns:v=""urn:schemas-microsoft-com:vml"" xmlns:o=""urn:schemas-microsoft-com:office:office""")

            Dim xmlFiles = "filelist.xml"
            'B-47230 Проверка наличия контента, необходимого для последующей вставки, для недопущения дублей
            If Not customTemplate.Contains(xmlFiles) AndAlso customTemplate.Contains("<style>") Then
                Dim additionalStyles = "<link rel=""File-List"" href=""" & customTemplateNamesPart & "\filelist.xml"">"
                additionalStyles = additionalStyles & "<link rel=""Edit-Time-Data"" href=""" & customTemplateNamesPart & "\editdata.mso"">"
                additionalStyles += "<!--[if !mso]><style>v\: * {behavior:url(#default#VML);}</style><![endif]-->"

                customTemplate = Regex.Replace(customTemplate, "<style>", additionalStyles & "<style>")
            End If

            Dim xmlData As ArrayList = New ArrayList({"manager_sign.png"})
            ' The manifest listing manager_sign.png is written into the same temporary folder that
            ' the links reference.
            OBVEVO.Reports.GeneratorUtil.WriteImageManifest(xmlData, Guid.Empty,
                                                             customTemplatesTmpPath,
                                                             customTemplateNamesPart)

            Return customTemplate
        End Function

#Region "Process Participants"

        ''' <summary>
        ''' Добавление представителя
        ''' </summary>
        Public Sub AddRepresentative(person As String)
            ' The JSON is deserialized into a CreditorMember and added under the current
            ' procedure.
            Dim participant As CreditorMember = JsonConvert.DeserializeObject(Of CreditorMember)(person)
            GARTARO.Data.CS.CreditorMeeting.AssemblyAdapter.AddRepresentative(AMAState.ManProcId, participant)
        End Sub

        ''' <summary>
        ''' Редактирование представителя
        ''' </summary>
        Public Sub EditRepresentative(person As String)
            Dim json_serializer As JavaScriptSerializer = New JavaScriptSerializer()
            ' JavaScriptSerializer turns a JSON object into a Dictionary(Of String, Object). Any
            ' other JSON shape makes CType throw an InvalidCastException.
            Dim oRouteComplete As Dictionary(Of String, Object) = CType(json_serializer.DeserializeObject(person), Dictionary(Of String, Object))
            GARTARO.Data.CS.CreditorMeeting.AssemblyAdapter.EditRepresentative(AMAState.ManProcId, oRouteComplete)
        End Sub

        ''' <summary>
        ''' Получение представителя по Id
        ''' </summary>
        Public Function GetRepresentativeById(representativeId As String) As String
            Logger.WarnFormat("AssemblyController начали выполнение GetRepresentativeById")
            ' New Guid throws a FormatException when the id is not a valid GUID string.
            Return OBVEVO.Model.Assembly.JsonDBFactory.GetRepresentativesByID(New Guid(representativeId))
        End Function

#End Region

        ''' <summary>
        ''' Получение шаблонов документов собрания заданной группы
        ''' </summary>
        Public Function GetTemplatesByGroup() As String
            Logger.WarnFormat("AssemblyController начали выполнение GetTemplatesByGroup")
            Return OBVEVO.Model.Assembly.JsonDBFactory.GetTemplatesByGroup(AMAState.ProcedureID, AssemblyType)
        End Function

        ''' <summary>
        ''' Редактирование шаблона документа
        ''' </summary>
        Public Sub OpenAssemblyDocument(groupId As String, documentId As String)
            ' This fixed group id opens the web document browser with an empty document id instead
            ' of the document dialog.
            If groupId = "000000d1-0000-0000-0000-000000000000" Then
                OpenWebDocumentBrowser(groupId, String.Empty)
                Return
            End If
            Try
                Dim cache = CurrentState.AssemblySourceCache

                Dim currentAssemblyType = BO.DocumentBO.GetAssemblyTypeByDocumentGroup(New Guid(groupId))
                Dim currentAssemblyDate = GetCurrentAssemblyDate(currentAssemblyType)

                ' While the dialog is open, the stored current assembly date and id are switched
                ' to the cached meeting so the document is built for that meeting. The date is
                ' switched back after the dialog closes.
                If currentAssemblyDate <> cache.AssemblyDate Then
                    BO.ManagerProcedureBO.SetCurrentAssemblyDate(WorkspaceState.CurrentManagerId, AMAState.ProcedureID, AMAState.DebtorID, cache.AssemblyDate, False)
                    BO.ManagerProcedureBO.SetCurrentAssemblyIdByType(WorkspaceState.CurrentManagerId, AMAState.ProcedureID, AMAState.DebtorID, cache.AssemblyID, AssemblyType)
                End If

                ' View must be a Form, because both the constructor and ShowDialog cast it to one.
                Dim dialog = New ActionDocumentForm(AMAState.ManProcId, New Guid(documentId), New Guid(groupId), CType(View, Form), True, WorkspaceState.CurrentUser.Id, Nothing, "")
                dialog.ShowDialog(CType(View, Form))

                If currentAssemblyDate <> cache.AssemblyDate Then
                    BO.ManagerProcedureBO.SetCurrentAssemblyDate(WorkspaceState.CurrentManagerId, AMAState.ProcedureID, AMAState.DebtorID, currentAssemblyDate, False)
                    BO.ManagerProcedureBO.SetCurrentAssemblyIdByType(WorkspaceState.CurrentManagerId, AMAState.ProcedureID, AMAState.DebtorID, cache.AssemblyID, AssemblyType)
                End If
            Catch ex As Exception
                Alert.Error("Не найден шаблон документа", ex)
            End Try

        End Sub

        ''' <summary>
        ''' Редактирование шаблона документа собрания
        ''' </summary>
        Public Sub OpenWebDocumentBrowser(groupId As String, documentId As String)

            Try
                Dim cache = CurrentState.AssemblySourceCache

                ' The browser receives the cached meeting JSON and callbacks for converting,
                ' printing and opening Word documents, and it is disposed when its dialog closes.
                Using browser = New OBVEVO.WebForms.WebDocumentsBrowser(groupId,
                                                                         AMAState.ManProcId,
                                                                         cache.Json, AddressOf HtmlToWord,
                                                                         AddressOf PrintHtmlWordDocument,
                                                                         AddressOf OpenWordDocument)
                    browser.ShowDialog(CType(View, Form))
                End Using
            Catch ex As Exception
                Alert.Error("Не найден шаблон документа", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Получение текущей даты собрания
        ''' </summary>
        Private Function GetCurrentAssemblyDate(meetingType As BO.AssemblyType) As Date
            Logger.WarnFormat("AssemblyController начали выполнение GetCurrentAssemblyDate")
            Dim manProcDs = BO.ManagerProcedureBO.GetByManProcId(AMAState.ManProcId)
            ' The main assembly date wins. The builder date is used only for a Builders meeting
            ' when the main date is null, and Date.MinValue means neither applies.
            Dim assemblyDate = Date.MinValue
            If Not manProcDs.ManagerProcedure(0).Isassembly_dateNull Then
                assemblyDate = manProcDs.ManagerProcedure(0).assembly_date
            ElseIf Not manProcDs.ManagerProcedure(0).Isassembly_builder_dateNull And meetingType = BO.AssemblyType.Builders Then
                assemblyDate = manProcDs.ManagerProcedure(0).assembly_builder_date
            End If
            Logger.WarnFormat("AssemblyController закончили выполнение GetCurrentAssemblyDate")
            Return assemblyDate
        End Function

        ''' <summary>
        ''' The builder date replaces the main date whenever it is present, whichever of the two is
        ''' later, and Date.MinValue means both are null.
        ''' </summary>
        Private Function GetLatestAssemblyDate() As Date
            Logger.WarnFormat("AssemblyController начали выполнение GetCurrentAssemblyDate")
            Dim manProcDs = BO.ManagerProcedureBO.GetByManProcId(AMAState.ManProcId)
            Dim assemblyDate = Date.MinValue
            If Not manProcDs.ManagerProcedure(0).Isassembly_dateNull Then
                assemblyDate = manProcDs.ManagerProcedure(0).assembly_date
            End If
            If Not manProcDs.ManagerProcedure(0).Isassembly_builder_dateNull Then
                assemblyDate = manProcDs.ManagerProcedure(0).assembly_builder_date
            End If
            Logger.WarnFormat("AssemblyController закончили выполнение GetCurrentAssemblyDate")
            Return assemblyDate
        End Function

        Public Function GetProcedureId() As String
            Logger.WarnFormat("AssemblyController начали выполнение GetProcedureId")
            ' An empty ProcedureID is returned as the empty GUID string without a lookup.
            ' Otherwise, the mapped system procedure id is returned.
            If Not AMAState.ProcedureID = Guid.Empty Then
                Dim id = BO.ProcedureBO.GetSystemProcedureIdById(AMAState.ProcedureID)
                Logger.WarnFormat("AssemblyController закончили выполнение GetProcedureId")
                Return id.ToString
            Else
                Logger.WarnFormat("AssemblyController закончили выполнение GetProcedureId")
                Return AMAState.ProcedureID.ToString
            End If
        End Function

        Public Function GetDebtorName() As String
            Logger.WarnFormat("AssemblyController начали выполнение GetDebtorName")
            Return OBVEVO.Model.Assembly.JsonDBFactory.GetDebtorName(AMAState.DebtorID)
        End Function

        Public Function GetActionId(documentId As String) As String
            Logger.WarnFormat("AssemblyController начали выполнение GetActionId")
            Dim actionDocument = BO.ActionDocumentBO.GetByDocumentAndProcedure(AMAState.ProcedureID, New Guid(documentId))
            ' Only the first action document found is used, and an empty string means none exists.
            If (actionDocument.ActionDocument.Count > 0) Then
                Logger.WarnFormat("AssemblyController закончили выполнение GetActionId")
                Return actionDocument.ActionDocument(0).action_id.ToString()
            End If
            Logger.WarnFormat("AssemblyController закончили выполнение GetActionId")
            Return String.Empty
        End Function

        Public Function GetDebtorAddress() As String
            Logger.WarnFormat("AssemblyController начали выполнение GetDebtorAddress")
            Return OBVEVO.Model.Assembly.JsonDBFactory.GetDebtorAddress(AMAState.DebtorID)
        End Function


    End Class

End Namespace
