' Turns a packet of generated HTML request letters into PDF files: each letter is written to a
' temp HTML file, opened in a hidden Word instance and saved as PDF into a dated output folder.
' GenerateRequests drives the run. It first calls PostProcess, which swaps manager-signature
' placeholders for a VML image shape whose PNG and file list go into a temp folder. It then saves
' either one combined PDF or one PDF per document, and at the end closes Word and deletes the temp
' files it recorded. The Word application and the current document live in fields shared by
' OpenInWord, SaveAsPdf and CloseWord, so a document must be open before SaveAsPdf runs. Names
' combine a prefix chosen by recipient kind, the debtor's short name or the spouse's declined
' name, and the current date.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports GARTARO.NameDeclension.Core
Imports OBVEVO.Analytics
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain
Imports OBVEVO.Domain.Declension
Imports OBVEVO.Domain.Logs
Imports OBVEVO.Reports
Imports Word = Microsoft.Office.Interop.Word

Namespace CreditorClaims
''' <summary>
''' Генератор запросов.
''' </summary>
Public Class RequestPackageGenerator
#Region "Private fields"

    ''' <summary>
    ''' Ссылка на элемент логгирования.
    ''' </summary>
    Private ReadOnly Logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(RequestPackageGenerator))

    ''' <summary>
    ''' Ссылка на элемент логгирования оптимизации.
    ''' </summary>
    Protected ReadOnly OptimizationLog As log4net.ILog = OBVEVO.Common.OptimizationLog.Log

    ''' <summary>
    ''' Окно-владелец.
    ''' </summary>
    Protected ReadOnly Owner As IWin32Window

    ''' <summary>
    ''' Идентификатор процедуры.
    ''' </summary>
    Protected ReadOnly ProcedureId As Guid

    ''' <summary>
    ''' Идентификатор должника.
    ''' </summary>
    Protected ReadOnly DebtorId As Guid

    ''' <summary>
    ''' Идентификатор пользователя.
    ''' </summary>
    Protected ReadOnly UserId As Guid

    ''' <summary>
    ''' Краткое наименование должника.
    ''' </summary>
    Protected DebtorShortName As String

    ''' <summary>
    ''' тип генерации писем
    ''' </summary>
    Protected ReadOnly Recipient As PartyKind = PartyKind.Debtor

    ''' <summary>
    ''' признак массовой генерации
    ''' </summary>
    Protected ReadOnly IsBankRequest As Boolean

    ''' <summary>
    ''' описание пакета запросов
    ''' </summary>
    Protected ReadOnly RequestDescription As String

    ''' <summary>
    ''' объявление переменной приложения Word
    ''' </summary>
    Protected WordApplication = Nothing

    ''' <summary>
    ''' объявление переменной документа Word
    ''' </summary>
    Protected WordDocument = Nothing

    ''' <summary>
    ''' путь к последнему сохраненному PDF файлу
    ''' </summary>
    Private LastSavedPdfPath As String = Nothing
#End Region
#Region "Constructor"

    ''' <summary>
    ''' Stores the identifiers and recipient kind that drive folder prefixes, file names and log
    ''' entries, and loads the debtor's short name once for later file and folder names.
    ''' </summary>
    Public Sub New(ByVal ownerWindow As IWin32Window, ByVal procedureGuid As Guid, ByVal debtorGuid As Guid, ByVal userGuid As Guid, ByVal requestRecipient As PartyKind, Optional ByVal bankRequest As Boolean = False)
        Owner = ownerWindow
        ProcedureId = procedureGuid
        DebtorId = debtorGuid
        UserId = userGuid
        Recipient = requestRecipient
        IsBankRequest = bankRequest
        ' Must run after Recipient and IsBankRequest are assigned, because GetRequestDescription
        ' reads both; the text is used only as the analytics label in GenerateRequests.
        RequestDescription = GetRequestDescription()

        ' Takes the first debtor row returned for DebtorId.
        Dim debtor = DeptorBO.GetById(DebtorId).Deptor(0)
        DebtorShortName = OBVEVO.Data.BO.DeptorBO.GetShortDebtorName(debtor)
    End Sub

#End Region

#Region "Protected methods"

    ''' <summary>
    '''  Сохраняет отчет.
    ''' </summary>
    Public Sub GenerateRequests(ByVal request As PacketDocumentRequest)
        ' задает счетчик
        Dim counter = 0
        ' получает объект приложения Word
        WordApplication = CreateObject("Word.Application")
        ' The Word instance is late-bound and shared through the WordApplication field, which
        ' OpenInWord and SaveAsPdf rely on.
        If WordApplication Is Nothing Then
            Throw New Exception()
        End If
        ' Declared outside the Try so the Finally block can still clean up whatever paths were
        ' recorded before a failure.
        Dim tempFiles As String() = Nothing
        Try

        ' задает путь к папке временных файлов
        tempFiles = New String(request.DocNames.Count) {}
        ' This folder name must equal the one InsertManagerSign builds from GetFolderPrefix plus
        ' "_files". PostProcess writes the sign image and manifest there, and the
        ' html links to it by a relative path.
        Dim pathForFiles = Path.Combine(Path.GetTempPath(), String.Format("{0}_files", GetFolderPrefix()))
        ' The array has DocNames.Count + 1 slots, because VB array bounds are upper indexes; the
        ' extra last slot holds the signature-image folder so DeleteTempFiles removes it with the
        ' HTML files.
        tempFiles(request.DocNames.Count) = pathForFiles
        ' производит постобработку
        PostProcess(request)

        ' PostProcess has already rewritten the content at this point, so both save branches write
        ' HTML that contains the signature shape.
        CS.Progress.ShowMessage($"Путь до сохраненных файлов:{vbCrLf}{request.PathToSave}")
        CS.Progress.ShowMessage("Создаём объект Word.Application..")

        ' проверяет вариант сохранения
        If request.SaveAsOne Then
            ' Only the analytics label differs between the branches; counter is passed ByRef and
            ' starts at 0, so the first temp HTML path lands in slot 0.
            GoogleAnalytics.Instance() _
                .SendAction("Пакетная генерация запросов", "Сохранить в PDF", $"{RequestDescription}, Одним файлом")

            ' производит сохранение объединенного файла
            SaveAsSingleFile(tempFiles, request, counter)
        Else
            GoogleAnalytics.Instance() _
                .SendAction("Пакетная генерация запросов", "Сохранить в PDF", $"{RequestDescription}, Отдельными файлами")

            ' производит сохранение отдельных файлов
            SaveAsSeparateFiles(tempFiles, request, counter)
        End If

        Finally
        ' выгружает документ и приложение Word
        CloseWord(WordDocument, WordApplication)
        ' CloseWord takes the document by value, so clearing its parameter does not touch this
        ' field; it is reset here instead.
        WordDocument = Nothing

        ' удаляет временные файлы
        If tempFiles IsNot Nothing Then DeleteTempFiles(tempFiles)
        End Try

        ' Runs only when the Try finishes without an unhandled exception, since an exception
        ' leaves after the Finally block.
        CS.Progress.CloseP()

        ' Opens the output folder through the shell, for example in Explorer, once all PDFs are
        ' written.
        If request.OpenAfterSave Then
            System.Diagnostics.Process.Start(request.PathToSave)
        End If
    End Sub

    ''' <summary>
    ''' Сохраняет объединенный отчет.
    ''' </summary>
    Private Sub SaveAsSingleFile(ByVal files() As String, ByVal request As PacketDocumentRequest, ByRef index As Integer)
        ' Builds one base name that is used for the temp HTML file and for the PDF.
        Dim fileName = New StringBuilder()
        Try
            fileName.Append("Пакет_запросов")
            Dim tempFile, pdfFile As String
            ' For spouse packets the name uses the spouse's full name declined to the dative case;
            ' otherwise it uses the debtor's short name, normalized for file names.
            If Recipient = PartyKind.Spouse AndAlso Not String.IsNullOrEmpty(request.SpouseFIO) Then
                ' получает объединенное название
                fileName.Append("_по_")

                ' склоняет ФИО супруга
                Dim spouseFio = request.SpouseFIO
                ' IIf evaluates both arguments, so both declension calls run; ЯвляетсяФИО only
                ' decides which result is kept.
                Dim declinable As Slepov.Russian.Morpher.IСклоняемое = New Slepov.Russian.Morpher.Склонятель().Проанализировать(request.SpouseFIO)
                If declinable IsNot Nothing Then spouseFio = CType(IIf(declinable.ЯвляетсяФИО, MorpherDeclension.ExclusionWordsName.GetFIOToPadezh(request.SpouseFIO, Padezh.Dative, CBool(declinable.РодЧисло)),
                                                           DeclensionUtils.GetTextToPadezh(request.SpouseFIO, Padezh.Dative)), System.String)

                ' Keeps the first word whole and only the first letters of the second and third
                ' words. With the parts X, Y and Z the name becomes Пакет_запросов_по_X_YZ_
                ' followed by the date.
                Dim fioParts = spouseFio.Split(CType(" ", Char))
                If fioParts.Length > 0 Then fileName.AppendFormat("{0}_", fioParts(0))
                If fioParts.Length > 1 AndAlso Not String.IsNullOrWhiteSpace(fioParts(1)) Then fileName.Append(fioParts(1).Substring(0, 1))
                If fioParts.Length > 2 AndAlso Not String.IsNullOrWhiteSpace(fioParts(2)) Then fileName.Append(fioParts(2).Substring(0, 1))
                fileName.Append("_")
            Else
                ' для должника именительный падеж
                fileName.AppendFormat("_для_{0}_", Util.NormalizeFileNameWithSpacesDots(DebtorShortName))
            End If

            ' Appends the current date as eight digits (day, month, year) with the dots removed.
            fileName.Append(String.Format(DateTime.Now.ToString("dd.MM.yyyy").Replace(".", "")))

            ' указывает путь к временному файлу
            tempFile = Path.Combine(Path.GetTempPath(), String.Format("{0}.html", fileName))
            CS.Progress.ShowMessage($"Создаем временный файл{vbCrLf}{String.Format("{0}.html", fileName)}")

            ' Records the temp file in the slot given by index so the Finally block in
            ' GenerateRequests deletes it.
            files(index) = tempFile

            ' удаляет временный файл
            If File.Exists(tempFile) Then File.Delete(tempFile)

            OptimizationLog.InfoFormat("Начали запись файла {0}", tempFile)
            ' записывает в файл
            Using writer = New StreamWriter(tempFile, False, Encoding.UTF8, 65536)
                ' Writes the single combined Content string; ContentList is not used in this
                ' branch.
                writer.Write(request.Content)
            End Using
            OptimizationLog.InfoFormat("Завершили запись файла {0}", tempFile)

            OptimizationLog.InfoFormat("Начали открытие файла в Word {0}", tempFile)
            ' открывает Word
            OpenInWord(tempFile)
            OptimizationLog.InfoFormat("Завершили открытие файла в Word {0}", tempFile)

            ' The PDF takes the temp file's base name and is placed in the user's chosen folder.
            pdfFile = Path.Combine(request.PathToSave, Path.GetFileNameWithoutExtension(tempFile) & ".pdf")

            CS.Progress.ShowMessage($"Создаем PDF файл{vbCrLf}{Path.GetFileNameWithoutExtension(pdfFile) & ".pdf"}")

            ' сохраняет в PDF
            If File.Exists(pdfFile) Then
                ' Cancel skips saving entirely, and no combined PDF is written.
                If Alert.OkCancel(Owner, "Пакет документов сохранялся ранее, предыдущие документы будут заменены новыми") Then
                    SaveAsPdf(pdfFile, tempFile, fileName.ToString())
                End If
            Else
                SaveAsPdf(pdfFile, tempFile, fileName.ToString())
            End If
        Catch ex As Exception
            ' Errors are logged and shown here and not rethrown, so GenerateRequests still closes
            ' Word and cleans up normally.
            Progress.ShowMessage($"Произошла ошибка при сохранении {fileName.ToString()}")
            Logger.Error($"Произошла ошибка при сохранении {fileName.ToString()}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Получает полное название файла.
    ''' </summary>
    Private Function GetPdfFileName(ByVal sourcePath As String, ByVal targetFolder As String) As String
        ' Produces the PDF path used for separate files.
        Dim name As String = Path.GetFileNameWithoutExtension(sourcePath)

        ' The name is normalized again after the spouse suffix was joined to it. The current date
        ' is then appended, as in Запрос_X_YZ → Запрос_X_YZ_<date>.pdf.
        name = Util.NormalizeFileNameWithSpacesDots(name)
        name = String.Format("{0}_{1}", name, DateTime.Now.ToString("dd.MM.yyyy").Replace(".", ""))

        Return Path.Combine(targetFolder, name & ".pdf")
    End Function

    ''' <summary>
    ''' Сохраняет отдельные отчеты.
    ''' </summary>
    Private Sub SaveAsSeparateFiles(ByVal files() As String, ByVal request As PacketDocumentRequest, ByRef index As Integer)
        ' задает признак перезаписи
        Dim overwrite As Boolean = False

        ' Built once and shared by every document in the packet, with the same dative-name scheme
        ' as SaveAsSingleFile but without a trailing date; GetPdfFileName adds the date later.
        Dim suffix = New StringBuilder()
        ' Only PDFs whose save actually finished are collected here; this list is handed to
        ' OnDocumentsSaved.
        Dim savedFiles As New List(Of String)

        ' формирует название заголовка, если сохраняем пакет для супругов
        If Recipient = PartyKind.Spouse AndAlso Not String.IsNullOrEmpty(request.SpouseFIO) Then
            suffix.Append("_по_")
            ' склоняет ФИО супруга
            Dim spouseFio = request.SpouseFIO
            Dim declinable As Slepov.Russian.Morpher.IСклоняемое = New Slepov.Russian.Morpher.Склонятель().Проанализировать(request.SpouseFIO)
            If declinable IsNot Nothing Then spouseFio = CType(IIf(declinable.ЯвляетсяФИО, MorpherDeclension.ExclusionWordsName.GetFIOToPadezh(request.SpouseFIO, Padezh.Dative, CBool(declinable.РодЧисло)),
                                                       DeclensionUtils.GetTextToPadezh(request.SpouseFIO, Padezh.Dative)), System.String)

            Dim fioParts = spouseFio.Split(CType(" ", Char))
            If fioParts.Length > 0 Then suffix.AppendFormat("{0}_", fioParts(0))
            If fioParts.Length > 1 AndAlso Not String.IsNullOrWhiteSpace(fioParts(1)) Then suffix.Append(fioParts(1).Substring(0, 1))
            If fioParts.Length > 2 AndAlso Not String.IsNullOrWhiteSpace(fioParts(2)) Then suffix.Append(fioParts(2).Substring(0, 1))
        End If

        ' запускает цикл по каждому файлу
        For Each content In request.ContentList
            ' задает название файла
            Dim docName = String.Empty
            Try
                ' DocNames is indexed with the same index that walks ContentList, so the two lists
                ' must stay aligned and in the same order.
                docName = Util.NormalizeFileNameWithSpacesDots(request.DocNames(index))

                ' указывает путь к временному файлу
                Dim tempFile = Path.Combine(Path.GetTempPath(), String.Format("{0}{1}.html", docName, suffix))
                CS.Progress.ShowMessage($"Создаем временный файл {String.Format("{0}{1}.html", docName, suffix)}")
                ' Each document fills its own slot, from index 0 up to DocNames.Count - 1.
                files(index) = tempFile

                ' удаляет временный файл
                If File.Exists(tempFile) Then File.Delete(tempFile)

                OptimizationLog.InfoFormat("Начали запись файла {0}", tempFile)
                ' записывает в файл
                Using writer = New StreamWriter(tempFile, False, Encoding.UTF8, 65536)
                    writer.Write(content)
                End Using
                OptimizationLog.InfoFormat("Завершили запись файла {0}", tempFile)

                OptimizationLog.InfoFormat("Начали открытие файла в Word {0}", tempFile)
                ' открывает в Word
                OpenInWord(tempFile)
                OptimizationLog.InfoFormat("Завершили открытие файла в Word {0}", tempFile)

                Dim pdfFile As String = GetPdfFileName(tempFile, request.PathToSave)

                CS.Progress.ShowMessage($"Создаем PDF файл {Path.GetFileNameWithoutExtension(pdfFile) & ".pdf"}")
                ' The overwrite question is asked once per packet. After OK, later existing PDFs
                ' are replaced without asking; Cancel stops the loop, and the documents saved so
                ' far stay.
                If File.Exists(pdfFile) AndAlso Not overwrite Then
                    If Alert.OkCancel(Owner, "Пакет документов сохранялся ранее, предыдущие документы будут заменены новыми. Продолжить?") Then
                        overwrite = True
                    Else
                        Exit For
                    End If
                End If

                ' Saves when the user agreed or the file is new. LastSavedPdfPath is Nothing
                ' unless SaveAsPdf completed, so skipped or failed saves are left out.
                If overwrite OrElse Not File.Exists(pdfFile) Then
                    SaveAsPdf(pdfFile, tempFile, docName)
                    If LastSavedPdfPath IsNot Nothing Then savedFiles.Add(LastSavedPdfPath)
                End If
            Catch ex As Exception
                ' A failure affects only this document; the loop goes on with the next one.
                CS.Progress.ShowMessage($"Произошла ошибка при сохранении {docName}")
                Logger.Error($"Произошла ошибка при сохранении {docName}", ex)
            End Try
            ' The index advances even after an error, which keeps DocNames and the temp slots
            ' aligned with ContentList.
            index += 1
        Next
        ' Called even after Exit For, with only the PDFs saved before the cancel.
        OnDocumentsSaved(savedFiles, request)
    End Sub

    ''' <summary>
    ''' Производит постобработку.
    ''' </summary>
    Protected Overridable Sub OnDocumentsSaved(ByVal files As List(Of String), ByVal request As PacketDocumentRequest)

    End Sub

#Region "Save file"

    ''' <summary>
    ''' Открывает файл в word application
    ''' </summary>
    ''' <param name="fullPath">Полный путь к файлу</param>
    Private Sub OpenInWord(ByVal fullPath As String)
        Try
            ' Closes the previous document without saving and releases its COM reference, so only
            ' one document is open in Word at a time.
            If WordDocument IsNot Nothing Then
                WordDocument.Close(False)
                Runtime.InteropServices.Marshal.ReleaseComObject(WordDocument)
                WordDocument = Nothing
            End If
            ' Opens the HTML read-only and hidden as a web page so Word renders the VML signature
            ' shape and its linked files; the result becomes the document that SaveAsPdf saves.
            WordDocument = WordApplication.Documents.Open(fullPath, ConfirmConversions:=False, ReadOnly:=True, AddToRecentFiles:=False, Revert:=True, Visible:=False, OpenAndRepair:=False, NoEncodingdialog:=True, DocumentDirection:=Word.WdDocumentViewDirection.wdDocumentViewLtr, Format:=Word.WdOpenFormat.wdOpenFormatWebPages)
        Catch ex As Exception
            Progress.ShowMessage($"Не удалось открыть {Path.GetFileName(fullPath)} в Word")
            Logger.Error("Произошла ошибка при открытии html в Word", ex)
            ' Rethrown so the calling loop logs the failure for this document and skips its PDF.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Сохраняет файл в PDF.
    ''' </summary>
    Private Sub SaveAsPdf(ByVal pdfPath As String, ByVal htmlPath As String, ByVal documentName As String)
        ' Cleared first, so callers can tell whether this call succeeded by checking the field
        ' afterwards.
        LastSavedPdfPath = Nothing
        Try
            ' Paths over 255 characters are shortened by trimming the file name so that folder
            ' plus name stays within 249 characters.
            If pdfPath.Length > 255 Then
                ' если слишком длинный путь для сохранения, пытаемся сохранить с более коротким названием
                Dim shortName As String = Path.GetFileName(pdfPath)
                Dim folder As String = Left(pdfPath, pdfPath.Length - shortName.Length)
                ' Example: folder 240 characters (including its trailing separator) and name 60
                ' characters give excess 240 + 60 - 249 = 51. The name without extension is cut to
                ' 60 - 51 = 9 characters, then ".pdf" is added, so the path becomes 240 + 13 =
                ' 253.
                Dim excess As Integer = shortName.Length + folder.Length - 249
                ' When the folder alone is too long, even trimming the whole name is not enough,
                ' and the save is given up.
                If excess <= shortName.Length Then
                    shortName = Left(Path.GetFileNameWithoutExtension(shortName), shortName.Length - excess)
                    shortName = shortName + ".pdf"
                    pdfPath = Path.Combine(folder, shortName)
                    If File.Exists(pdfPath) Then
                        ' This check is needed because the shortened name can match an existing
                        ' file even when the original name did not.
                        If Alert.OkCancel(Owner, "Пакет документов сохранялся ранее, предыдущие документы будут заменены новыми") Then
                            WordDocument.SaveAs(pdfPath, 17)
                        Else
                            Return
                        End If
                    Else
                        WordDocument.SaveAs(pdfPath, 17)
                    End If
                Else
                    Throw New PathTooLongException()
                End If
            Else
                WordDocument.SaveAs(pdfPath, 17)
            End If

            LastSavedPdfPath = pdfPath
            ' Records the generated document in the procedure's log only after a successful save.
            LogsController.AddInfoToLogAboutGenerationDocument(ProcedureId, UserId, documentName, pdfPath, Nothing, ActionType.GenerateDocument, SectionType.Documents, "Document")
        Catch pathException As PathTooLongException
            ' Too-long paths are reported to the user and not rethrown, so the caller goes on;
            ' LastSavedPdfPath stays Nothing.
            Alert.Warning(Owner, "Слишком длинный путь. Укажите другой путь для сохранения документов.")
            Logger.Error($"Не удалось создать PDF файл {Path.GetFileNameWithoutExtension(htmlPath) & ".pdf"}", pathException)
            Progress.ShowMessage($"Не удалось создать PDF файл {Path.GetFileNameWithoutExtension(htmlPath) & ".pdf"}")
        Catch ex As Exception
            Logger.Error($"Не удалось создать PDF файл {Path.GetFileNameWithoutExtension(htmlPath) & ".pdf"}", ex)
            Progress.ShowMessage($"Не удалось создать PDF файл {Path.GetFileNameWithoutExtension(htmlPath) & ".pdf"}")
            ' Other errors are rethrown to the calling save method, which logs them for that
            ' document.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Закрывает документ и application
    ''' </summary>
    Private Sub CloseWord(ByVal document As Object, ByVal application As Object)
        Progress.ShowMessage("Выгружаем объект Word.Application..")
        ' Each step has its own Try, so a failure to close the document still lets Word quit and
        ' the COM references be released.
        Try
            document.Close()
        Catch ex As Exception
            Logger.Error("Не удалось закрыть документ word после сохранения запросов в pdf", ex)
        End Try
        If document IsNot Nothing Then Runtime.InteropServices.Marshal.ReleaseComObject(document)
        document = Nothing

        Try
            application.Quit()
        Catch ex As Exception
            Logger.Error("Не удалось закрыть word application после сохранения запросов в pdf", ex)
        End Try
        If application IsNot Nothing Then Runtime.InteropServices.Marshal.ReleaseComObject(application)
        application = Nothing
    End Sub

    ''' <summary>
    ''' Удаляет временные файлы.
    ''' </summary>
    Private Sub DeleteTempFiles(ByVal files() As String)
        ' Slots that were never filled are Nothing; File.Exists and Directory.Exists return False
        ' for them, so they are skipped.
        For Each filePath In files
            Try
                If File.Exists(filePath) Then
                    Progress.ShowMessage("Удаляем временные файлы..")
                    File.Delete(filePath)
                ElseIf Directory.Exists(filePath) Then
                    Progress.ShowMessage("Удаляем временные файлы..")
                    ' The signature-image folder is removed together with its contents.
                    Directory.Delete(filePath, True)
                End If
            Catch ex As Exception
                ' A file that cannot be deleted is only logged, and the loop continues with the
                ' rest.
                Logger.Error($"Не удалось удалить {filePath}..", ex)
                Progress.ShowMessage($"Не удалось удалить {filePath}..")
            End Try
        Next
    End Sub

#End Region

    ''' <summary>
    ''' Проверяет наличие папки.
    ''' </summary>
    Public Function FolderExists(ByVal folderPath As String) As Boolean
        Return Directory.Exists(folderPath)
    End Function

    ''' <summary>
    ''' Проверка наличия папки.
    ''' </summary>
    Public Function ConfirmCreateFolder(ByVal folderPath As String) As Boolean
        ' Returns True only when the user agrees and the folder exists afterwards; if creation
        ' fails, the error is shown and logged and the result is False.
        If Alert.OkCancel(Owner, $"Папки с названием {Path.GetFileName(folderPath)} не существует. Создать и продолжить?") Then
            Try
                Directory.CreateDirectory(folderPath)
            Catch ex As Exception
                Dim message As String = $"Не удалось создать путь {folderPath}"
                Alert.ErrorMessage(Owner, ex)
                Logger.Error(message, ex)
            End Try
            Return Directory.Exists(folderPath)
        Else
            Return False
        End If
    End Function

    Private Function GetRequestDescription() As String
        ' The bank flag takes priority over the recipient kind; any other recipient kind yields an
        ' empty description.
        If IsBankRequest Then
            Return "пакет запросов в банки"
        Else
            Select Case Recipient
                Case PartyKind.Debtor
                    Return "пакет запросов в КО"
                Case PartyKind.Spouse
                    Return "пакет запросов по супругам"
                Case PartyKind.Subsidiary
                    Return "пакет запросов по КДЛ"
                Case Else
                    Return String.Empty
            End Select
        End If
    End Function

    ''' <summary>
    ''' Used for the output folder name and for the temp signature folder. Debtor and any unlisted
    ''' kind share the plain "Запросы" prefix.
    ''' </summary>
    Private Function GetFolderPrefix() As String
        Dim prefix As String = String.Empty
        Select Case Recipient
            Case PartyKind.Spouse
                prefix = "Запросы_по_супругам"
            Case PartyKind.Subsidiary
                prefix = "Запросы_субсидиарная_ответственность"
            Case Else
                prefix = "Запросы"
        End Select
        Return prefix
    End Function

    Private Function GetBankFolderPrefix() As String
        Return "Запросы_в_банк"
    End Function

#End Region

#Region "Public methods"

    ''' <summary>
    ''' Создает путь для сохранения.
    ''' </summary>
    Public Function GetOutputFolder() As String
        ' Output folder pattern: <prefix>_<normalized debtor short name>_<date as eight digits>,
        ' placed under the procedure's outcomes path. The folder is created when missing, so
        ' repeated runs on the same day reuse it.
        Dim folderPath = FileStorageBO.GetOutcomesPath(ProcedureId)
        Dim folderName As New StringBuilder()

        If IsBankRequest Then
            folderName.AppendFormat("{0}_", GetBankFolderPrefix())
        Else
            folderName.AppendFormat("{0}_", GetFolderPrefix())
        End If

        folderName.AppendFormat("{0}_", Util.NormalizeFileNameWithSpacesDots(DebtorShortName))
        folderName.Append(DateTime.Now.ToString("dd.MM.yyyy").Replace(".", ""))
        folderPath = Path.Combine(folderPath, folderName.ToString())
        If Not Directory.Exists(folderPath) Then Directory.CreateDirectory(folderPath)
        Return CType(IIf(String.IsNullOrEmpty(folderPath), String.Empty, folderPath), System.String)
    End Function

    ''' <summary>
    ''' Открывает путь для сохранения.
    ''' </summary>
    Public Sub OpenPath(ByVal folderPath As String)
        System.Diagnostics.Process.Start(folderPath)
    End Sub

#End Region

#Region "Post process"

    ''' <summary>
    ''' Выполняет постобработку.
    ''' </summary>
    Private Sub PostProcess(ByVal request As PacketDocumentRequest)
        ' When Content is not a String, the packet is treated as a list. An empty or missing
        ' ContentList falls back to Content.
        Dim isList = Not TypeOf request.Content Is String

        Dim modifiedContentList As New List(Of String)
        If isList AndAlso request.ContentList IsNot Nothing AndAlso request.ContentList.Any() Then
            For Each content As String In request.ContentList
                ' Every document gets the same signature limit of 110 by 110.
                modifiedContentList.Add(InsertManagerSign(110, 110, content))
            Next
            ' Replaces the list on the request, so the later save steps read the rewritten HTML.
            request.ContentList = modifiedContentList
        Else
            If request.Content IsNot Nothing Then
                request.Content = InsertManagerSign(110, 110, request.Content)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Вставляет подпись и изображение.
    ''' </summary>
    Private Function InsertManagerSign(ByVal maxWidth As Integer, ByVal maxHeight As Integer, ByVal html As String) As String
        ' обрабатывает включение картинок, поиск создает два объекта RegEx
        ' проверяет условно наличие двух шаблонов
        ' - <div class="manager-sign-img-container" data-container-id="28025"
        ' идем до конца тэга div </div>
        Dim signContainerRegex As New Regex("(<div class=""manager-sign-img-container"")(.*?)(</div>)", 1 & 2)
        ' - <img data-src='manager_sign.png' ...
        Dim signImagePattern As String = "<img data-src='manager_sign.png'(.*?) />"
        ' The img placeholder pattern is kept as a string because it is used again in
        ' Regex.Replace below.
        Dim signImageRegex As New Regex(signImagePattern)

        ' проверяем на соответствие
        If Not signContainerRegex.IsMatch(html) AndAlso Not signImageRegex.IsMatch(html) Then Return html

        ' задает счетчик
        Dim shapeId As Integer = 0

        ' Takes the manager of the first manager-procedure row linked to ProcedureId.
        Dim manager = ManagerBO.GetById(ManagerProcedureBO.GetByManProcId(ProcedureId).ManagerProcedure(0).manager_id).Manager(0)

        Dim filesFolderName As String = String.Concat(GetFolderPrefix(), "_files")
        ' GenerateRequests computes this same folder path, so the Finally block deletes the image
        ' and manifest written here.
        Dim tempImageFoldePath As String = Path.Combine(Path.GetTempPath(), filesFolderName)

        Dim shapeTag As String = String.Empty
        ' Without a stored signature the HTML is returned unchanged, placeholders included.
        If Not manager.Issign_imageNull Then
            Using stream As New MemoryStream(manager.sign_image)
                Using image = Drawing.Image.FromStream(stream)
                ' To make it smaller
                Dim objImage = image
                Dim scaleWidth As Integer = maxWidth
                Dim scaleHeight As Integer = maxHeight
                Dim percentage As Double = 0.0
                ' The scaled size sets only the width and height written into the shape tag; the
                ' PNG saved below is the decoded image itself.
                Dim scaledSize As Drawing.Size = GeneratorUtil.ProportionalScaleImage(objImage, scaleWidth, scaleHeight, percentage)
                shapeTag = GeneratorUtil.CreateShapeTagById("manager_sign.png", scaledSize.Width, scaledSize.Height, shapeId, tempImageFoldePath)

                Dim titlePattern As String = "o:title=""(.*?)"""
                Dim titleRegex As New Regex(titlePattern)
                ' Removes any o:title attribute from the generated shape.
                shapeTag = titleRegex.Replace(shapeTag, String.Empty)

                ' изменяет размеры и сохраняет подпись и изображение во временную папку
                Dim signPath As String = Path.Combine(tempImageFoldePath, "manager_sign.png")
                ' Creates the folder if needed; it has no effect when the folder already exists
                ' from an earlier document in the same packet.
                Directory.CreateDirectory(tempImageFoldePath)
                objImage.Save(signPath, Drawing.Imaging.ImageFormat.Png)
                End Using
            End Using
        Else
            Return html
        End If

        ' меняем на новое
        For Each signMatch As Match In signContainerRegex.Matches(html)
            ' String.Replace swaps every occurrence of the matched container text.
            html = html.Replace(signMatch.Value, shapeTag)
        Next

        If signImageRegex.Match(html).Success Then
            ' Every img placeholder becomes a line break followed by the shape.
            html = Regex.Replace(html, signImagePattern, "<br/>" & shapeTag)
        End If

        ' добавляем строку для открытия Word
        html = Regex.Replace(html, "<html", "<html xmlns:v=""urn:schemas-microsoft-com:vml"" xmlns:o=""urn:schemas-microsoft-com:office:office""")

        ' добавляем ссылки на изображения в шапку документа
        If html.Contains("filelist.xml") OrElse Not html.Contains("<style>") Then Return html

        ' Adds the header links only when the document has a <style> tag and no file list link
        ' yet, so running it again does not duplicate them. The relative folder name resolves
        ' because the HTML is written to the same temp directory.
        Dim tempInlineImagesScript As String = "<link rel=""File-List"" href=""" & filesFolderName & "\filelist.xml"">"
        tempInlineImagesScript = tempInlineImagesScript & "<link rel=""Edit-Time-Data"" href=""" & filesFolderName & "\editdata.mso"">"
        tempInlineImagesScript = tempInlineImagesScript & "<!--[if !mso]>"
        tempInlineImagesScript = tempInlineImagesScript & "<style>"
        tempInlineImagesScript = tempInlineImagesScript & "v\: * {behavior:url(#default#VML);}"
        tempInlineImagesScript = tempInlineImagesScript & "</style>"
        tempInlineImagesScript = tempInlineImagesScript & "<![endif]-->"

        ' The link block is placed in front of each <style> tag.
        html = Regex.Replace(html, "<style>", tempInlineImagesScript & "<style>")

        ' записывает файлы-изображения в temp папку в файл filelist
        GeneratorUtil.WriteImageManifest(New ArrayList From {"manager_sign.png"}, Guid.Empty, tempImageFoldePath, filesFolderName)

        ' Returns the HTML with the signature shape, namespaces and links in place; the image and
        ' manifest are already on disk.
        Return html
    End Function

#End Region

End Class
End Namespace
