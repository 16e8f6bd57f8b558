' Builds bank request documents and, after the base generator has saved them, appends extra pages
' to each saved request file: the court ruling effective on the procedure start date and the
' manager's passport scan. The constructor reads the procedure record once to get the passport
' path and the procedure type. OnPackageSaved runs the court-ruling step before the passport step,
' and skips both when the package is saved as a single file. Each attachment goes through
' AddAttachmentKeyWords, which turns images into PDF and merges the result after the request
' pages. The merged file overwrites the request, with a backup kept for rollback, and temporary
' PDFs are deleted afterwards.
Imports System.IO
Imports GARTARO.Domain
Imports GARTARO.FileStore.Core.Controllers
Imports GARTARO.PacketRequest.Core
Imports log4net
Imports OBVEVO.Common
Imports OBVEVO.Data
Namespace ManagerProcedureForms
''' <summary>
''' Формирует документы запроса ПГЗ по банкам с вложениями: определением суда и сканом паспорта АУ.
''' </summary>
Public Class ManagerDocumentRequestBuilder
    Inherits RequestPackageGenerator

    Private _logger As ILog = LogManager.GetLogger(GetType(ManagerDocumentRequestBuilder))
    ''' <summary>
    ''' Full path of the passport scan. It stays Nothing when no procedure row is found or when no
    ''' matching scan exists on disk.
    ''' </summary>
    Private ReadOnly _pathProperty As String = Nothing
    ''' <summary>
    ''' Keeps its default value when no procedure row is found, so the 9/10/11 check in
    ''' AddManagerPassportKeyWords then fails.
    ''' </summary>
    Private ReadOnly _managerProcedureType As DBCommon.ManagerProcedureType

    ''' <summary>
    ''' Конструктор класса.
    ''' </summary>
    ''' <param name="owner">Указатель на родительское окно.</param>
    ''' <param name="debtorId">Идентификатор должника.</param>
    ''' <param name="reportId">Идентификатор документа.</param>
    ''' <param name="folderId">ИД папки в которой расположен документ.</param>
    ''' <param name="kind">Вид стороны.</param>
    Public Sub New(owner As IWin32Window,
                   debtorId As Guid, reportId As Guid,
                   folderId As Guid, kind As PartyKind)
        MyBase.New(owner, debtorId, reportId, folderId, kind, True)

        ' _managerProcedureId comes from the base class. Only the first returned row is used.
        Dim dsManagerProc = BO.ManagerProcedureBO.GetByManProcId(_managerProcedureId)

        If dsManagerProc.ManagerProcedure.Any Then
            Dim managerId As Guid = dsManagerProc.ManagerProcedure(0).manager_id
            _pathProperty = GetManagerPassportPath(managerId)
            _managerProcedureType = DBCommon.GetProcedureType(dsManagerProc.ManagerProcedure(0).procedure_id, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Возвращает путь к скану паспорта АУ.
    ''' </summary>
    ''' <param name="managerId">Идентификатор АУ.</param>
    ''' <returns>Путь к скану паспорта АУ или Nothing, если скан не найден.</returns>
    Public Function GetManagerPassportPath(managerId As Guid) As String
        ' Loads all document scans of the manager and picks the first whose Type equals "паспорт"
        ' by plain string comparison.
        Dim documentScanBridge As New ManagerDocumentScanBridge()
        Dim documentScanList = New ManagerDocScanController(documentScanBridge, managerId).LoadDocuments()
        Dim documentType As String = "паспорт"

        'сканы бумажной версии
        Dim documentScan = documentScanList.DocumentsList.FirstOrDefault(Function(scan) scan.Type = documentType)
        ' A scan record whose file is missing from disk is treated as no scan.
        If documentScan IsNot Nothing AndAlso File.Exists(documentScan.FilePath) Then
            Return documentScan.FilePath
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Дополняет документ запроса вложением.
    ''' </summary>
    ''' <param name="files">Пути файлов основных вложений запроса.</param>
    ''' <param name="options">Объект доступа к настройкам подготовки документа запроса.</param>
    Protected Overrides Sub OnPackageSaved(files As List(Of String), options As PacketDocumentRequest)
        ' Only split packages receive attachments. AddManagerPassportKeyWords checks SaveAsOne
        ' again.
        If Not options.SaveAsOne Then
            AddCourtDocKeyWords(files, options)

            AddManagerPassportKeyWords(files, options)
        End If
    End Sub

    ''' <summary>
    ''' Добавляет определение суда, где назначен АУ, в качестве вложения в документ запроса (для старых ПГЗ по банкам).
    ''' </summary>
    ''' <param name="files">Пути файлов основных вложений запроса.</param>
    ''' <param name="options">Объект доступа к настройкам подготовки документа запроса.</param>
    Private Sub AddCourtDocKeyWords(files As List(Of String), options As PacketDocumentRequest)
        If options.AddCourtDoc Then
            Dim courtDocNotFound As Boolean = False
            Dim pathCourtDoc As String = Nothing
            ' Date.MinValue means no start date was loaded. That case also suppresses the
            ' not-found warning when the lookup failed or no row exists.
            Dim procedureStart = Date.MinValue

            ' Lookup errors are logged and swallowed. pathCourtDoc then stays Nothing and no file
            ' receives the ruling.
            Try
                Dim dsManagerProc = BO.ManagerProcedureBO.GetByManProcId(_managerProcedureId)

                If dsManagerProc.ManagerProcedure.Any Then
                    ' Загружаем дату начала процедуры.
                    procedureStart = dsManagerProc.ManagerProcedure(0).procedure_start
                    ' Загружаем судебный акт на дату начала процедуры.
                    Dim courtDocInfo As CourtDocInfo = CourtDocumentsBO.GetCourtDocByDateAndManProcId(procedureStart, _managerProcedureId)

                    If courtDocInfo IsNot Nothing Then
                        ' Возвращаем полный путь до файла.
                        pathCourtDoc = CourtDocumentsBO.GetCourtDocFullPath(courtDocInfo)
                    End If
                End If
            Catch ex As Exception
                _logger.Error("Произошла ошибка при загрузке судебного акта для старого ПГЗ по банкам.", ex)
            End Try

            ' With a start date loaded but no ruling path, the first iteration sets
            ' courtDocNotFound and the later ones skip it. For example, three files give one
            ' warning after the loop, and an empty list gives none.
            For Each requestFile In files
                Try
                    If Not String.IsNullOrEmpty(pathCourtDoc) Then
                        ' True requests four-pages-per-sheet scaling, which applies only when the
                        ' ruling is a PDF.
                        AddAttachmentKeyWords(requestFile, pathCourtDoc, True)
                    ElseIf Not courtDocNotFound AndAlso procedureStart <> Date.MinValue Then
                        courtDocNotFound = True
                    End If
                Catch ex As Exception
                    ' A failure on one request file is logged and the loop goes on with the
                    ' remaining files.
                    _logger.ErrorFormat("Произошла ошибка при добавлении судебного акта в запрос старого ПГЗ по банкам (файл: {0}). Ошибка: {1}", requestFile, ex)
                End Try
            Next

            If courtDocNotFound Then
                ShowCourtDocNotFoundError(procedureStart)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Проверяет и добавляет в запрос скан паспорта АУ (для старых ПГЗ по банкам).
    ''' </summary>
    ''' <param name="files">Пути файлов основных вложений запроса.</param>
    ''' <param name="options">Объект доступа к настройкам подготовки документа запроса.</param>
    Private Sub AddManagerPassportKeyWords(files As List(Of String), options As PacketDocumentRequest)
        ' Only procedure type values 9, 10 and 11 get the passport attached.
        Dim isFirstTypeProcedure As Boolean =
            _managerProcedureType = 9 OrElse _managerProcedureType = 10 OrElse _managerProcedureType = 11
        ' File existence is checked again here, because the file may have gone since the
        ' constructor resolved the path.
        Dim managerPassportPathExists As Boolean = Not String.IsNullOrEmpty(_pathProperty) AndAlso File.Exists(_pathProperty)

        If Not options.SaveAsOne AndAlso options.AddManagerPassport AndAlso managerPassportPathExists AndAlso isFirstTypeProcedure Then
            For Each requestFile In files
                Try
                    ' The passport is appended at its original page size.
                    AddAttachmentKeyWords(requestFile, _pathProperty, False)
                Catch ex As Exception
                    _logger.ErrorFormat("Произошла ошибка при добавлении скана паспорта АУ в запрос старого ПГЗ по банкам (файл: {0}). Ошибка: {1}", requestFile, ex)
                End Try
            Next
        End If
    End Sub


    ''' <summary>
    ''' The extension is compared in upper case. ".pdf" is merged directly, and ".jpg", ".jpeg",
    ''' ".tiff" and ".png" are converted first. Any other extension, for example ".tif" or ".bmp",
    ''' returns False without touching the request.
    ''' </summary>
    Private Function AddAttachmentKeyWords(attachmentFile As String, pathPDFFile As String, Optional bDoScalling As Boolean = False) As Boolean
        If Path.GetExtension(pathPDFFile).ToUpper = ".PDF" Then
            Return AttachPDFToKeyWords(attachmentFile, pathPDFFile, bDoScalling)
        Else
            Dim ext As String = Path.GetExtension(pathPDFFile).ToUpper
            If New String() {".JPG", ".JPEG", ".TIFF", ".PNG"}.Contains(ext) Then
                ' Images are converted without scaling, whatever bDoScalling says.
                Return AttachImageToKeyWords(attachmentFile, pathPDFFile, False)
            Else
                Return False
            End If
        End If
    End Function

    Private Function AttachImageToKeyWords(attachmentFile As String, pathImageFile As String, Optional bDoScalling As Boolean = False) As Boolean
        ' The converted image goes to the fixed file tempImage.pdf in the temp folder. Finally
        ' deletes it whether the merge succeeded or failed.
        Dim pathPDFFile As String = Path.Combine(Path.GetTempPath(), "tempImage.pdf")
        Try
            PDFUtils.CreatePdfFromImages(New String() {pathImageFile}, pathPDFFile)
            Return AttachPDFToKeyWords(attachmentFile, pathPDFFile, bDoScalling)
        Catch ex As Exception
            _logger.Error("Произошла ошибка при добавлении изображения в PDF запроса.", ex)
            Return False
        Finally
            DeleteAttachment(pathPDFFile)
        End Try
    End Function

    Private Function AttachPDFToKeyWords(attachmentFile As String, pathPDFFile As String, Optional bDoScalling As Boolean = False) As Boolean
        ' Добавляем PDF-файл к документу запроса.
        Dim mergedPDfPath As String = Nothing
        Dim backupPDFPath As String = Nothing
        Dim scallPDFPath As String = Nothing
        Dim pdfShallDeleted As String = Nothing
        Dim bShallDeleteBackup As Boolean = True

        Try
            mergedPDfPath = Path.Combine(Path.GetTempPath(), "doc_merged.pdf")

            ' Scaled output goes to doc_scalled.pdf. A scaling failure returns False before the
            ' request file is touched.
            If bDoScalling Then
                scallPDFPath = Path.Combine(Path.GetTempPath(), "doc_scalled.pdf")

                If Not ScaleDown4XPagesKeyWords(pathPDFFile, scallPDFPath) Then
                    Return False
                End If
                pdfShallDeleted = scallPDFPath
            Else
                pdfShallDeleted = pathPDFFile
            End If
            ' The request pages come first and the attachment pages follow.
            PDFUtils.MergeFromPDFToPDF(New String() {attachmentFile, pdfShallDeleted}, mergedPDfPath)

            ' The GUID makes each backup name unique, so a backup kept after a failed restore is
            ' never overwritten by a later call.
            backupPDFPath = Path.Combine(Path.GetTempPath(), "doc_backup_" & Guid.NewGuid().ToString("N") & ".pdf")

            ' The backup is taken only after the merge has succeeded. If the merge throws,
            ' backupPDFPath is still Nothing, so the restore attempt fails and is only logged,
            ' while the request file is still unchanged.
            File.Copy(attachmentFile, backupPDFPath)

            ' True allows overwriting the existing request file with the merged result.
            File.Copy(mergedPDfPath, attachmentFile, True)

            Return True
        Catch ex As Exception
            _logger.Error("Произошла ошибка при замене документа запроса на документ с прикреплённым файлом PDF.", ex)

            Try
                ' Пробуем вернуть резервную копию.
                File.Copy(backupPDFPath, attachmentFile, True)
            Catch err As Exception
                _logger.Error($"Произошла ошибка при восстановлении документа запроса. Резервную копию документа можно найти по пути: '{backupPDFPath}'.", err)
                ' The backup stays on disk when the restore fails, so the path written to the log
                ' still leads to a file.
                bShallDeleteBackup = False
            End Try

            Return False
        Finally
            If bShallDeleteBackup Then
                DeleteAttachment(backupPDFPath)
            End If

            ' DeleteAttachments skips Nothing entries, so an unset scallPDFPath when no scaling
            ' was done is harmless.
            DeleteAttachments({mergedPDfPath, scallPDFPath})
        End Try
    End Function

    ''' <summary>
    ''' Turns a scaling exception into a logged False, which AttachPDFToKeyWords uses to abort
    ''' before any copying.
    ''' </summary>
    Private Function ScaleDown4XPagesKeyWords(inputFile As String, outputFile As String) As Boolean
        Try
            PDFUtils.ScaleDown4XPages(inputFile, outputFile)
        Catch ex As Exception
            _logger.Error("Произошла ошибка при размещении 4-х страниц документа на одном листе в документе PDF", ex)
            Return False
        End Try

        Return True
    End Function

    Private Sub DeleteAttachments(attachments As IEnumerable(Of String))
        If attachments Is Nothing OrElse Not attachments.Any Then
            Return
        End If

        For Each attachment In attachments.Where(Function(item) Not String.IsNullOrEmpty(item))
            DeleteAttachment(attachment)
        Next
    End Sub

    ''' <summary>
    ''' Deletion errors are logged rather than thrown, so cleanup inside Finally cannot replace the
    ''' caller's return value with an exception.
    ''' </summary>
    Private Sub DeleteAttachment(attachment As String)
        If String.IsNullOrEmpty(attachment) Then
            Return
        End If

        Try
            If File.Exists(attachment) Then
                File.Delete(attachment)
            End If
        Catch ex As Exception
            _logger.ErrorFormat("Ошибка при попытке удалить файл '{0}'. Причина: '{1}'.", attachment, ex)
        End Try
    End Sub

    Private Sub ShowCourtDocNotFoundError(procedureStart As Date)
        ' _owner comes from the base class. The date uses the short date format of the current
        ' culture.
        Alert.Warning(_owner, $"Файл определения суда об утверждении управляющего на дату {procedureStart.ToShortDateString()} не найден на диске.")
    End Sub

End Class
End Namespace
