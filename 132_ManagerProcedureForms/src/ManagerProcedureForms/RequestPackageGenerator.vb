' Generates a package of request documents as PDFs through Word automation. Generate starts Word,
' and InsertManagerSign swaps sign placeholders in the HTML for a VML image stored in a temp
' "<prefix>_files" folder. Each HTML string is then written to a temp file, opened in Word by
' OpenTempHtml and saved by SaveDocument. Single-file mode saves options.Content as one PDF;
' separate mode saves each ContentList entry under the matching DocNames entry and then calls
' OnPackageSaved. Word and its current document live in fields shared by these methods, so one
' document is open at a time, and temp paths collected in a shared array are deleted after Word is
' released.
Imports System.IO
Imports System.Text.RegularExpressions
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports OBVEVO.Data
Imports OBVEVO.Domain.Declension
Imports OBVEVO.Domain.Logs
Imports GARTARO.NameDeclension.Core

Namespace ManagerProcedureForms
Public Class RequestPackageGenerator
    'Основные переменные в процедуре генерации
    Private ReadOnly _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(RequestPackageGenerator))
    ''' <summary>
    ''' Receives the timing messages written around saving and opening each temp file.
    ''' </summary>
    Protected ReadOnly _optimizationLog As log4net.ILog = OptimizationLog.Log
    Protected ReadOnly _owner As System.Windows.Forms.IWin32Window 'Форма, от которой вызывается процедура
    Protected ReadOnly _managerProcedureId As Guid 'идентификатор процедуры
    Protected ReadOnly _debtorId As Guid 'идентификатор должника
    Protected ReadOnly _initiatorId As Guid 'идентификатор пользователя
    Protected _debtorShortName As String 'краткое имя должника
    ''' <summary>
    ''' The initializer is always replaced by the constructor's argument, since only the constructor
    ''' assigns this read-only field.
    ''' </summary>
    Protected ReadOnly _recipientKind As PartyKind = PartyKind.Debtor 'Кому отправляются запросы
    Protected ReadOnly _isBankRequest As Boolean 'флаг генерации запросов в банки
    Protected ReadOnly _requestTitle As String 'наименование процедуры генерации
    ''' <summary>
    ''' Переменная word приложения для обработки документов
    ''' </summary>
    Protected _wordApplication As Object = Nothing
    ''' <summary>
    ''' The document currently open in Word; OpenTempHtml replaces it and SaveDocument saves it.
    ''' </summary>
    Protected _wordDocument As Object = Nothing
    ''' <summary>
    ''' Path written by the latest SaveDocument call, or Nothing when that call wrote no file.
    ''' </summary>
    Private _lastSavedPath As String = Nothing

    ''' <summary>
    ''' Создание объекта класса RequestPackageGenerator
    ''' </summary>
    ''' <param name="owner">Контекст вызывающей формы</param>
    ''' <param name="managerProcedureId">Идентификатор процедуры</param>
    ''' <param name="debtorId">Идентификатор должника</param>
    ''' <param name="initiatorId">Идентифкатор пользователя</param>
    ''' <param name="isBankRequest">Флаг генерации запросов в банки</param>
    ''' <param name="recipientKind">Получатель документа</param>
   Public Sub New(owner As System.Windows.Forms.IWin32Window, managerProcedureId As Guid, debtorId As Guid, initiatorId As Guid, recipientKind As PartyKind, Optional isBankRequest As Boolean = False)
        _owner = owner
        _managerProcedureId = managerProcedureId
        _debtorId = debtorId
        _initiatorId = initiatorId
        _recipientKind = recipientKind
        _isBankRequest = isBankRequest
        ' GetRequestTitle reads _isBankRequest and _recipientKind, so it must run after both are
        ' assigned.
        _requestTitle = GetRequestTitle()
        ' Takes the first row of the debtor lookup; the short name is computed once and reused in
        ' file and folder names.
        Dim debtorRow = BO.DeptorBO.GetById(_debtorId).Deptor(0)
        _debtorShortName = BO.DeptorBO.GetShortDebtorName(debtorRow)
    End Sub

    ''' <summary>
    ''' Базовая процедура генерации
    ''' </summary>
    Public Sub Generate(options As PacketDocumentRequest)
        ' Shared slot counter into tempFiles, passed ByRef to the save methods; single-file mode
        ' leaves it at 0.
        Dim index As Integer = 0
        _wordApplication = CreateObject("Word.Application")
        If _wordApplication Is Nothing Then
            Throw New Exception()
        End If
        ' Signs are inserted before any temp HTML is written so every file already holds the image
        ' markup; on failure Word and the progress window are closed before rethrowing.
        Try
            InsertManagerSign(options)
        Catch
            ReleaseWord(_wordDocument, _wordApplication)
            _wordDocument = Nothing
            Progress.CloseP()
            Throw
        End Try
        ' Same folder name that ReplaceSignPlaceholders writes the sign image into, so it is
        ' recorded here for deletion.
        Dim tempFolder As String = Path.Combine(Path.GetTempPath, GetFolderPrefix() & "_files")
        ' One slot per document plus extra slots, with slot Count holding the folder: 3 doc names
        ' give 5 slots, 0 to 2 for HTML files, 3 for the folder, and 4 stays Nothing, which
        ' DeleteTempFiles skips because the Exists checks return False for it.
        Dim tempFiles() As String = New String(options.DocNames.Count + 1) {}
        tempFiles(options.DocNames.Count) = tempFolder
        Progress.ShowMessage(String.Format("Путь до сохраненных файлов:" & vbCrLf & "{0}", options.PathToSave))
        Progress.ShowMessage("Создаём объект Word.Application..")
        If options.SaveAsOne Then
            OBVEVO.Analytics.GoogleAnalytics.Instance().SendAction("Пакетная генерация запросов", "Сохранить в PDF", $"{_requestTitle}, Одним файлом")
            SaveAsSingleFile(tempFiles, options, index)
        Else
            OBVEVO.Analytics.GoogleAnalytics.Instance().SendAction("Пакетная генерация запросов", "Сохранить в PDF", $"{_requestTitle}, Отдельными файлами")
            SaveAsSeparateFiles(tempFiles, options, index)
        End If

        ' ReleaseWord takes its arguments ByVal, so the field is cleared here to drop the released
        ' reference.
        ReleaseWord(_wordDocument, _wordApplication)
        _wordDocument = Nothing
        DeleteTempFiles(tempFiles)
        Progress.CloseP()
        If options.OpenAfterSave Then
            ' Opens the destination folder with the shell's default handler.
            Process.Start(options.PathToSave)
        End If
    End Sub

    ''' <summary>
    ''' Процедура генерации в один файл
    ''' </summary>
    Private Sub SaveAsSingleFile(tempFiles() As String, options As PacketDocumentRequest, ByRef index As Integer)
        Dim fileName As New Text.StringBuilder
        ' Any failure, including Word open or save errors rethrown from the helpers, is only
        ' reported and logged, so Generate still goes on to release Word.
        Try
            fileName.Append("Пакет_запросов")

            ' Spouse packages are named after the spouse in the accusative case; all others after
            ' the debtor's short name.
            If _recipientKind = PartyKind.Spouse AndAlso Not String.IsNullOrEmpty(options.SpouseFIO) Then

                fileName.Append("_по_")
                Dim _spouseFio As String = options.SpouseFIO


                ' The analyzer decides whether the string is a full name; full names are declined
                ' using their gender and number, other text is declined as plain text, and a
                ' Nothing result keeps the name as entered.
                Dim obj As Slepov.Russian.Morpher.IСклоняемое = New Slepov.Russian.Morpher.Склонятель().Проанализировать(options.SpouseFIO)
                If obj IsNot Nothing Then
                    _spouseFio = IIf(obj.ЯвляетсяФИО, MorpherDeclension.ExclusionWordsName.GetFIOToPadezh(options.SpouseFIO, Padezh.Accusative, obj.РодЧисло), DeclensionUtils.GetTextToPadezh(options.SpouseFIO, Padezh.Accusative))
                End If
                ' Keeps the first word and the initials of the next two: a declined "Surname Name
                ' Patronymic" appends "Surname_NP", then an underscore before the date.
                Dim splitFio() As String = _spouseFio.Split(" ")
                If splitFio.Length > 0 Then fileName.AppendFormat("{0}_", splitFio(0))
                If splitFio.Length > 1 AndAlso Not String.IsNullOrWhiteSpace(splitFio(1)) Then fileName.Append(splitFio(1).Substring(0, 1))
                If splitFio.Length > 2 AndAlso Not String.IsNullOrWhiteSpace(splitFio(2)) Then fileName.Append(splitFio(2).Substring(0, 1))
                fileName.Append("_")
            Else
                fileName.AppendFormat("_для_{0}_", Util.NormalizeFileNameWithSpacesDots(_debtorShortName))
            End If
            ' Date suffix as ddMMyyyy digits, the dots of dd.MM.yyyy removed.
            fileName.Append(DateTime.Now.ToString("dd.MM.yyyy").Replace(".", ""))

            ' Despite the variable name this is the temp HTML path; the PDF goes to
            ' options.PathToSave under the same base name.
            Dim _realDocumentReceiverPdfPath As String = Path.Combine(Path.GetTempPath(), String.Format("{0}.html", fileName))
            Progress.ShowMessage(String.Format("Создаем временный файл" & vbCrLf & "{0}", String.Format("{0}.html", fileName)))
            ' Recorded in slot 0 so Generate deletes it afterwards.
            tempFiles(index) = _realDocumentReceiverPdfPath
            If File.Exists(_realDocumentReceiverPdfPath) Then File.Delete(_realDocumentReceiverPdfPath)
            _optimizationLog.InfoFormat("Начали запись файла {0}", _realDocumentReceiverPdfPath)
            Using _realDocumentReceiverHtmlWr As New IO.StreamWriter(_realDocumentReceiverPdfPath, False, System.Text.Encoding.UTF8, 65536)
                _realDocumentReceiverHtmlWr.Write(options.Content)
            End Using
            _optimizationLog.InfoFormat("Завершили запись файла {0}", _realDocumentReceiverPdfPath)
            _optimizationLog.InfoFormat("Начали открытие файла в Word {0}", _realDocumentReceiverPdfPath)

            OpenTempHtml(_realDocumentReceiverPdfPath)
            _optimizationLog.InfoFormat("Завершили открытие файла в Word {0}", _realDocumentReceiverPdfPath)


            Dim _savePath = System.IO.Path.Combine(options.PathToSave, System.IO.Path.GetFileNameWithoutExtension(_realDocumentReceiverPdfPath) + ".pdf")
            Progress.ShowMessage(String.Format("Создаем PDF файл" & vbCrLf & "{0}", System.IO.Path.GetFileNameWithoutExtension(_savePath) + ".pdf"))
            ' An existing package is overwritten only after the user confirms; on Cancel nothing
            ' is saved.
            If File.Exists(_savePath) Then
                If Alert.OkCancel(_owner, "Пакет документов сохранялся ранее, предыдущие документы будут заменены новыми") Then
                    SaveDocument(_savePath, _realDocumentReceiverPdfPath, fileName.ToString)
                End If
            Else
                SaveDocument(_savePath, _realDocumentReceiverPdfPath, fileName.ToString)
            End If

        Catch ex As Exception
            Progress.ShowMessage(String.Format("Произошла ошибка при сохранении {0}", fileName.ToString))
            _log.Error(String.Format("Произошла ошибка при сохранении {0}", fileName.ToString), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Процедура сборки имени файла для пакета
    ''' </summary>
    Private Function BuildPdfPath(htmlPath As String, folder As String) As String
        ' Normalizes the HTML base name and appends "_" plus the ddMMyyyy digits, giving
        ' "<name>_<date>.pdf" inside folder.
        Dim result As String = Path.GetFileNameWithoutExtension(htmlPath)
        result = Util.NormalizeFileNameWithSpacesDots(result)
        result = String.Format("{0}_{1}", result, DateTime.Now.ToString("dd.MM.yyyy").Replace(".", ""))
        Return Path.Combine(folder, result & ".pdf")
    End Function

    ''' <summary>
    ''' Процедура генерации документов отдельно
    ''' </summary>
    Private Sub SaveAsSeparateFiles(tempFiles() As String, options As PacketDocumentRequest, ByRef index As Integer)
        ' Set once the user agrees to overwrite, so the prompt appears at most once per package.
        Dim allowWriteLePdf As Boolean = False
        Dim fileSuffix As New Text.StringBuilder

        ' Same spouse suffix as in single-file mode but with no trailing underscore, because
        ' BuildPdfPath adds one before the date.
        If _recipientKind = PartyKind.Spouse AndAlso Not String.IsNullOrEmpty(options.SpouseFIO) Then
            fileSuffix.Append("_по_")
            Dim _spouseFio As String = options.SpouseFIO


            Dim obj As Slepov.Russian.Morpher.IСклоняемое = New Slepov.Russian.Morpher.Склонятель().Проанализировать(options.SpouseFIO)
            If obj IsNot Nothing Then
                _spouseFio = IIf(obj.ЯвляетсяФИО, MorpherDeclension.ExclusionWordsName.GetFIOToPadezh(options.SpouseFIO, Padezh.Accusative, obj.РодЧисло), DeclensionUtils.GetTextToPadezh(options.SpouseFIO, Padezh.Accusative))
            End If
            Dim splitFio() As String = _spouseFio.Split(" ")
            If splitFio.Length > 0 Then fileSuffix.AppendFormat("{0}_", splitFio(0))
            If splitFio.Length > 1 AndAlso Not String.IsNullOrWhiteSpace(splitFio(1)) Then fileSuffix.Append(splitFio(1).Substring(0, 1))
            If splitFio.Length > 2 AndAlso Not String.IsNullOrWhiteSpace(splitFio(2)) Then fileSuffix.Append(splitFio(2).Substring(0, 1))
        End If
        Dim docs As New List(Of String)
        ' ContentList and DocNames are paired by index, so index must advance for every entry,
        ' including ones that failed.
        For Each content As String In options.ContentList
            Dim bankName As String = String.Empty
            Try
                bankName = Util.NormalizeFileNameWithSpacesDots(options.DocNames(index))
                Dim _realDocumentReceiverPdfPath As String = Path.Combine(Path.GetTempPath(), String.Format("{0}{1}.html", bankName, fileSuffix))
                Progress.ShowMessage(String.Format("Создаем временный файл {0}", String.Format("{0}{1}.html", bankName, fileSuffix)))
                ' The slot equals the document's position, matching the layout Generate allocated.
                tempFiles(index) = _realDocumentReceiverPdfPath
                If File.Exists(_realDocumentReceiverPdfPath) Then File.Delete(_realDocumentReceiverPdfPath)

                _optimizationLog.InfoFormat("Начали запись файла {0}", _realDocumentReceiverPdfPath)
                Using _realDocumentReceiverHtmlWr As New IO.StreamWriter(_realDocumentReceiverPdfPath, False, System.Text.Encoding.UTF8, 65536)
                    _realDocumentReceiverHtmlWr.Write(content)
                End Using
                _optimizationLog.InfoFormat("Завершили запись файла {0}", _realDocumentReceiverPdfPath)
                _optimizationLog.InfoFormat("Начали открытие файла в Word {0}", _realDocumentReceiverPdfPath)
                OpenTempHtml(_realDocumentReceiverPdfPath)

                _optimizationLog.InfoFormat("Завершили открытие файла в Word {0}", _realDocumentReceiverPdfPath)
                Dim _savePath = BuildPdfPath(_realDocumentReceiverPdfPath, options.PathToSave)
                Progress.ShowMessage(String.Format("Создаем PDF файл {0}", System.IO.Path.GetFileNameWithoutExtension(_savePath) + ".pdf"))
                ' Cancel stops the loop; documents saved before it still reach OnPackageSaved.
                If File.Exists(_savePath) AndAlso Not allowWriteLePdf Then
                    If Alert.OkCancel(_owner, "Пакет документов сохранялся ранее, предыдущие документы будут заменены новыми. Продолжить?") Then
                        allowWriteLePdf = True
                    Else
                        Exit For
                    End If
                End If
                If allowWriteLePdf OrElse Not File.Exists(_savePath) Then
                    SaveDocument(_savePath, _realDocumentReceiverPdfPath, bankName)
                    ' _lastSavedPath is Nothing when SaveDocument wrote no file, so only written
                    ' PDFs are collected, under their final, possibly shortened, names.
                    If _lastSavedPath IsNot Nothing Then docs.Add(_lastSavedPath)
                End If

            Catch ex As Exception
                Progress.ShowMessage(String.Format("Произошла ошибка при сохранении {0}", bankName))
                _log.Error(String.Format("Произошла ошибка при сохранении {0}", bankName), ex)
            End Try
            index += 1
        Next
        OnPackageSaved(docs, options)
    End Sub

    ''' <summary>
    ''' This is a hook for subclasses. It is called only in separate-files mode, after the loop,
    ''' with the paths of documents that SaveDocument wrote.
    ''' </summary>
    Protected Overridable Sub OnPackageSaved(savedFiles As List(Of String), ByVal options As PacketDocumentRequest)
    End Sub

    ''' <summary>
    ''' Closes and releases the previous document first so Word holds one open document; the HTML is
    ''' opened read-only, hidden and as a web page, and failures are rethrown so the caller skips
    ''' saving.
    ''' </summary>
    Private Sub OpenTempHtml(ByVal htmlPath As String)
        If _wordDocument IsNot Nothing Then
            Try
                _wordDocument.Close()
            Catch ex As Exception
                _log.Error("Не удалось закрыть документ word после сохранения запросов в pdf", ex)
            End Try
            System.Runtime.InteropServices.Marshal.ReleaseComObject(_wordDocument)
            _wordDocument = Nothing
        End If
        Try
            'Не проверяем существование файла AKA TOO SLOW
            _wordDocument = _wordApplication.Documents.Open(FileName:=htmlPath, ConfirmConversions:=False, ReadOnly:=True, AddToRecentFiles:=False, Revert:=True, Visible:=False, OpenAndRepair:=False, NoEncodingdialog:=True, DocumentDirection:=Word.WdDocumentViewDirection.wdDocumentViewLtr, Format:=Word.WdOpenFormat.wdOpenFormatWebPages)
        Catch ex As Exception
            Progress.ShowMessage(String.Format("Не удалось открыть {0} в Word", Path.GetFileName(htmlPath)))
            _log.Error("Произошла ошибка при открытии html в Word", ex)
            Throw
        End Try

    End Sub

    Private Sub SaveDocument(savePath As String, htmlPath As String, ByVal documentName As String)
        ' Cleared first so callers can tell from _lastSavedPath whether this call wrote a file.
        _lastSavedPath = Nothing
        Try
            ' Paths over 255 characters get the name cut so the total is 253: a 270-character path
            ' with a 40-character name has a 230-character folder and excess 21, the base name is
            ' cut to 19 characters, plus ".pdf" gives 23. A folder longer than 249 makes excess
            ' exceed the name and raises PathTooLongException.
            If savePath.Length > 255 Then
                Dim fileName As String = Path.GetFileName(savePath)
                Dim folder As String = Left(savePath, savePath.Length - fileName.Length)
                Dim excess As Integer = fileName.Length + folder.Length - 249
                If excess <= fileName.Length Then
                    fileName = Left(Path.GetFileNameWithoutExtension(fileName), fileName.Length - excess)
                    fileName = fileName & ".pdf"
                    savePath = Path.Combine(folder, fileName)
                    ' The shortened name may match an existing file that the caller's check did
                    ' not cover, so the user is asked again.
                    If File.Exists(savePath) Then
                        If Alert.OkCancel(_owner, "Пакет документов сохранялся ранее, предыдущие документы будут заменены новыми") Then
                            _wordDocument.SaveAs(savePath, 17)
                        Else
                            Exit Sub
                        End If
                    Else
                        _wordDocument.SaveAs(savePath, 17)
                    End If
                Else
                    Throw New PathTooLongException
                End If
            Else
                _wordDocument.SaveAs(savePath, 17)
            End If
            _lastSavedPath = savePath
            ' Each written PDF is logged as a generated document of the procedure for the
            ' initiating user.
            LogsController.AddInfoToLogAboutGenerationDocument(_managerProcedureId, _initiatorId, documentName, savePath, Guid.Empty, ActionType.GenerateDocument, SectionType.Documents, "Document")

        Catch ex As PathTooLongException
            Alert.Warning(_owner, "Слишком длинный путь. Укажите другой путь для сохранения документов.")
            _log.Error(String.Format("Не удалось создать PDF файл {0}", System.IO.Path.GetFileNameWithoutExtension(htmlPath) + ".pdf"), ex)
            Progress.ShowMessage(String.Format("Не удалось создать PDF файл {0}", System.IO.Path.GetFileNameWithoutExtension(htmlPath) + ".pdf"))
        Catch ex As Exception
            _log.Error(String.Format("Не удалось создать PDF файл {0}", System.IO.Path.GetFileNameWithoutExtension(htmlPath) + ".pdf"), ex)
            Progress.ShowMessage(String.Format("Не удалось создать PDF файл {0}", System.IO.Path.GetFileNameWithoutExtension(htmlPath) + ".pdf"))
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Closes the document and quits Word, logging failures, then releases both COM objects; the
    ''' Nothing assignments only affect the ByVal parameters.
    ''' </summary>
    Private Sub ReleaseWord(document As Object, application As Object)
        Progress.ShowMessage("Выгружаем объект Word.Application..")
        Try
            document.Close()
        Catch ex As Exception
            _log.Error("Не удалось закрыть документ word после сохранения запросов в pdf", ex)
        End Try
        If document IsNot Nothing Then System.Runtime.InteropServices.Marshal.ReleaseComObject(document)
        document = Nothing
        Try
            application.Quit()
        Catch ex As Exception
            _log.Error("Не удалось закрыть word application после сохранения запросов в pdf", ex)
        End Try
        If application IsNot Nothing Then System.Runtime.InteropServices.Marshal.ReleaseComObject(application)
        application = Nothing
    End Sub

    ''' <summary>
    ''' Entries may be files or the sign folder, which is deleted recursively; Nothing or missing
    ''' entries are skipped, and a failure is logged without stopping the rest.
    ''' </summary>
    Private Sub DeleteTempFiles(tempFiles() As String)
        For Each fileToDelete As String In tempFiles
            Try
                If File.Exists(fileToDelete) Then
                    Progress.ShowMessage("Удаляем временные файлы..")
                    File.Delete(fileToDelete)
                ElseIf IO.Directory.Exists(fileToDelete) Then
                    Progress.ShowMessage("Удаляем временные файлы..")
                    Directory.Delete(fileToDelete, True)
                End If
            Catch ex As Exception
                _log.Error(String.Format("Не удалось удалить {0}..", fileToDelete), ex)
                Progress.ShowMessage(String.Format("Не удалось удалить {0}..", fileToDelete))
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Adds "(n)" before the extension until no file exists; the Max expression yields the
    ''' incremented counter, so with "a.pdf" and "a(1).pdf" present it returns "a(2).pdf".
    ''' </summary>
    Private Function GetUniqueFileName(ByVal filePath As String) As String
        Dim counter As Integer = 0
        Dim name As String = Path.GetFileNameWithoutExtension(filePath)
        Dim extension As String = Path.GetExtension(filePath)
        Dim folder As String = Path.GetDirectoryName(filePath)
        Dim result As String = filePath
        While File.Exists(result)
            Dim newName As String = String.Format("{0}({1})", name, System.Math.Max(System.Threading.Interlocked.Increment(counter), counter - 1))
            result = IO.Path.Combine(folder, newName & extension)
        End While
        Return result
    End Function

    Public Function FolderExists(ByVal folderPath As String) As Boolean
        Return IO.Directory.Exists(folderPath)
    End Function

    ''' <summary>
    ''' Creates the folder only after confirmation; the result reflects whether it exists
    ''' afterwards, so a failed creation shows the error and returns False.
    ''' </summary>
    Public Function EnsureFolderExists(ByVal folderPath As String) As Boolean
        If Alert.OkCancel(_owner, String.Format("Папки с названием {0} не существует. Создать и продолжить?", Path.GetFileName(folderPath))) Then
            Try
                IO.Directory.CreateDirectory(folderPath)
            Catch ex As Exception
                Dim message As String = String.Format("Не удалось создать путь {0}", folderPath)
                Alert.ErrorMessage(_owner, ex)
                _log.Error(message, ex)
            End Try
            Return IO.Directory.Exists(folderPath)
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Title used as the analytics label in Generate; the bank flag takes precedence over the
    ''' recipient kind, and other kinds give an empty title.
    ''' </summary>
    Private Function GetRequestTitle() As String
        Dim title As String
        If _isBankRequest Then
            title = "пакет запросов в банки"
        Else
            Select Case _recipientKind
                Case PartyKind.Debtor : title = "пакет запросов в КО"
                Case PartyKind.Spouse : title = "пакет запросов по супругам"
                Case PartyKind.Subsidiary : title = "пакет запросов по КДЛ"
                Case Else : title = String.Empty
            End Select
        End If
        Return title
    End Function

    ''' <summary>
    ''' Shared by the temp sign folder and the output folder name, so both use the same prefix for a
    ''' recipient kind.
    ''' </summary>
    Private Function GetFolderPrefix() As String
        Dim result As String = String.Empty
        Select Case _recipientKind
            Case PartyKind.Spouse : result = "Запросы_по_супругам"
            Case PartyKind.Subsidiary : result = "Запросы_субсидиарная_ответственность"
            Case Else
                result = "Запросы"
        End Select
        Return result
    End Function

    Private Function GetBankFolderPrefix() As String
        Return "Запросы_в_банк"
    End Function

    ''' <summary>
    ''' Builds "&lt;prefix&gt;_&lt;short debtor name&gt;_&lt;ddMMyyyy&gt;" under the procedure's
    ''' outcomes path and creates it if missing, so runs on the same day reuse one folder.
    ''' </summary>
    Public Function CreateOutputFolder() As String
        Dim result As String = BO.FileStorageBO.GetOutcomesPath(_managerProcedureId)
        Dim _folderName As New Text.StringBuilder
        If _isBankRequest Then
            _folderName.AppendFormat("{0}_", GetBankFolderPrefix())
        Else
            _folderName.AppendFormat("{0}_", GetFolderPrefix())
        End If
        _folderName.AppendFormat("{0}_", Util.NormalizeFileNameWithSpacesDots(_debtorShortName))
        _folderName.Append(DateTime.Now.ToString("dd.MM.yyyy").Replace(".", ""))
        result = IO.Path.Combine(result, _folderName.ToString)
        If Not IO.Directory.Exists(result) Then IO.Directory.CreateDirectory(result)
        Return IIf(String.IsNullOrEmpty(result), String.Empty, result)
    End Function

    Public Sub OpenPath(ByVal folderPath As String)
        Process.Start(folderPath)
    End Sub

    Private Sub InsertManagerSign(ByVal options As PacketDocumentRequest)
        ' Content is checked by type: when it is not a String and ContentList has entries, each
        ' entry is processed and the list replaced; otherwise Content alone is processed if
        ' present.
        Dim fileContentIsList = Not (TypeOf (options.Content) Is String)
        Dim resultContentList As New List(Of String)
        If fileContentIsList AndAlso (options.ContentList IsNot Nothing AndAlso options.ContentList.Any()) Then
            For Each content In options.ContentList
                resultContentList.Add(Me.ReplaceSignPlaceholders(110, 110, content))
            Next
            options.ContentList = resultContentList
            Exit Sub
        End If
        If (options.Content IsNot Nothing) Then
            options.Content = Me.ReplaceSignPlaceholders(110, 110, options.Content)
        End If
    End Sub

    Private Function ReplaceSignPlaceholders(ByVal maxWidth As Integer, ByVal maxHeight As Integer, ByVal html As String) As String
        ' Without Singleline, ".*?" stops at line breaks, so a container matches only when its
        ' opening tag and the first following "</div>" are on one line; nested divs end at that
        ' first "</div>".
        Dim containerRegex As New Regex("(<div class=""manager-sign-img-container"")(.*?)(</div>)", RegexOptions.IgnoreCase Or RegexOptions.Multiline)
        Dim imgPattern As String = "<img data-src='manager_sign.png'(.*?) />"
        Dim imgRegex As New Regex(imgPattern)
        ' Returns early when there is nothing to replace, skipping the manager lookup and the
        ' image file.
        If (Not containerRegex.IsMatch(html) AndAlso Not imgRegex.IsMatch(html)) Then
            Return html
        End If

        Dim ID As Integer = 0
        ' Uses the manager of the procedure's first row.
        Dim manager As ManagerDS.ManagerRow = BO.ManagerBO.GetById(BO.ManagerProcedureBO.GetByManProcId(_managerProcedureId).ManagerProcedure(0).manager_id).Manager(0)
        Dim filesFolderName As String = GetFolderPrefix() & "_files"
        Dim filesFolderAbsolute As String = Path.Combine(Path.GetTempPath, filesFolderName)
        Dim shapeTag As String = String.Empty
        If manager.Issign_imageNull Then
            Return html
        End If
        ' The stored sign bytes are decoded, sized by ProportionalScaleImage from the given
        ' limits, turned into a VML shape tag pointing at manager_sign.png in the temp files
        ' folder, and saved there as PNG; every call writes the same file name.
        Using signStream As New MemoryStream(manager.sign_image)
            Using _bitmapImgGen As Drawing.Image = Drawing.Image.FromStream(signStream)
            Dim size = OBVEVO.Reports.GeneratorUtil.ProportionalScaleImage(CType(_bitmapImgGen, Drawing.Image), maxWidth, maxHeight, 0)
            shapeTag = OBVEVO.Reports.GeneratorUtil.CreateShapeTagById("manager_sign.png", size.Width, size.Height, CStr(ID), filesFolderAbsolute)
            Dim titlePattern = "o:title=""(.*?)"""
            Dim titleRegex = New Regex(titlePattern)
            ' Strips o:title attributes from the generated shape tag.
            shapeTag = titleRegex.Replace(shapeTag, String.Empty)
            Dim signPath = Path.Combine(filesFolderAbsolute, "manager_sign.png")
            Directory.CreateDirectory(filesFolderAbsolute)
            _bitmapImgGen.Save(signPath, System.Drawing.Imaging.ImageFormat.Png)
            End Using
        End Using
        For Each itertor As Match In containerRegex.Matches(html)
            ' Each whole container, up to its first closing div, is replaced by the shape.
            html = html.Replace(itertor.Value, shapeTag)
        Next

        If imgRegex.Match(html).Success Then
            ' Bare img placeholders become a line break followed by the shape.
            html = Regex.Replace(html, imgPattern, "<br/>" & shapeTag)
        End If

        ' Declares the VML and Office namespaces used by the shape tag on every "<html"
        ' occurrence.
        html = Regex.Replace(html, "<html", "<html xmlns:v=""urn:schemas-microsoft-com:vml"" xmlns:o=""urn:schemas-microsoft-com:office:office""")

        ' The folder links are added only when none exist yet and a "<style>" tag is present,
        ' before every "<style>"; the relative href resolves because the HTML is written to the
        ' temp path that also holds the folder.
        If html.Contains("filelist.xml") = False Then
            If html.Contains("<style>") Then
                Dim forOfficeFolder As String = "<link rel=""File-List"" href=""" & filesFolderName & "\filelist.xml"">"
                forOfficeFolder = forOfficeFolder & "<link rel=""Edit-Time-Data"" href=""" & filesFolderName & "\editdata.mso"">"
                forOfficeFolder = forOfficeFolder & "<!--[if !mso]><style>v\: * {behavior:url(#default#VML);}</style><![endif]-->"
                html = Regex.Replace(html, "<style>", forOfficeFolder & "<style>")
            End If
        End If

        ' Writes the manifest for the files folder listing the sign image, which the filelist.xml
        ' link refers to.
        OBVEVO.Reports.GeneratorUtil.WriteImageManifest(New ArrayList({"manager_sign.png"}), Guid.Empty, filesFolderAbsolute, filesFolderName)

        Return html
    End Function

End Class

End Namespace
