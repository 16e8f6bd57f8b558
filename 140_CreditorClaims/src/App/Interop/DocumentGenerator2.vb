' Builds Word documents through a generation context and a generator, then optionally copies them
' into the file store, archives them and opens them for the user. Each of the three entry points
' follows the same order: load the document row, fill the internal dataset, prepare the generator,
' optionally make a packet request, generate the file or files, then copy, archive and open. A
' packet request result is linked to an archived document only when both exist. Flags on
' Settings.Instance decide whether archiving happens, whether per-contact files are merged into
' one, and how a single document is opened.
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports log4net
Imports OBVEVO.Reports
Imports OBVEVO.Reports.BO
Imports OBVEVO.Common
Imports CreditorClaims

Namespace App.Interop
Public Class DocumentGenerator2
    ''' <summary>
    ''' Shared logger for the class; only the start of single-document generation is logged.
    ''' </summary>
    Private Shared ReadOnly Log As ILog = log4net.LogManager.GetLogger(GetType(DocumentGenerator2))

    ''' <summary>
    ''' Генерация файла в ворде, сохранение в файловой системе, сохранение в архиве документов
    ''' </summary>
    ''' <param name="genContact">
    ''' Id связанного контакта.
    ''' </param>
    ''' <param name="setDateSendEfrsb">Выполняется установка дат отправки и публикации сообщений для документов ЕФРСБ</param>
    ''' <param name="isLoadAnswer">строится ли анкета – вопросник</param>
    ''' <param name="ods">Объект данных</param>
    ''' <param name="contr">Объект монитора</param>
    ''' <param name="additionalText">Дополнительный текст на лицевой стороне</param>
    Public Shared Sub GenerateAndOpenDocument(ByVal Rep As GenerationContext, ByVal generator As BaseGenerator,
                                        ByVal manProcId As Guid, ByVal procedureId As Guid, ByVal deptorId As Guid,
                                        ByVal managerId As Guid, ByVal documentBornDept As Guid, ByVal genContact As Guid,
            ByVal procedureKind As [Enum], ByVal efrsbSettings As String,
            ByVal insertInDB As Boolean,
            ByVal efrsbSended As Boolean,
            ByVal ods As InternalDS, ByVal contr As MailOutManager, ByVal flashDeclensionFIO As String,
            ByVal setDateSendEfrsb As Boolean,
            ByVal documentId As Guid,
            Optional ByVal additionalText As String = "", Optional ByVal isLoadAnswer As Boolean = False,
            Optional ByVal ownerWindow As IWin32Window = Nothing)

        Log.Debug("Начата генерация документа")
        ' The same row is passed to the packet request, to generation and to archiving.
        Dim documentRow As DocumentDS.DocumentRow = DocumentBO.GetRowById(documentId)

        ' Stays Nothing unless efrsbSended is set, and then the archive link at the end is
        ' skipped.
        Dim documentDB As ActionDocumentForm.MailOutResult = Nothing

        If efrsbSended Then
            ' Here the packet request runs before the dataset is filled and the generator
            ' prepared; the per-contact method does it after preparation.
            documentDB = DocumentGenerationHelper.PacketRequest(Rep, generator, setDateSendEfrsb, documentRow, manProcId, contr, ownerWindow)
        End If

        DocumentGenerationHelper.FillInternalDs(Rep, ods, isLoadAnswer, Nothing)

        DocumentGenerationHelper.PrepareGenerator(Rep, generator, manProcId, documentId, procedureId, procedureKind, efrsbSettings,
                            additionalText)

        ' Generation reads the cached properties in Rep.paramCache.Props; an empty or null path
        ' ends the method after the generator is released.
        Dim resultPath As String = GenerationBO.GenerateDocument2(documentRow, generator, Rep.paramCache.Props, "", "")


        ' Release comes before the empty-path check, so it also runs when no file was produced.
        DocumentGenerationHelper.ReleaseGenerator(Rep, flashDeclensionFIO)

        If String.IsNullOrEmpty(resultPath) Then Exit Sub

        If insertInDB Then
            ' The returned copy replaces resultPath, so archiving and opening below use the copied
            ' file, not the generated one.
            resultPath = GenerationBO.CopyFileInFS(resultPath, documentId, managerId, deptorId,
                                                            procedureId)
        End If

        If Settings.Instance.SaveDocumentInDocumentArchive Then
            Dim docArchiveId As Guid = DocumentGenerationHelper.ArchiveDocument(generator, documentRow, documentBornDept, resultPath,
                                                       ownerWindow)

            ' Guid.Empty from ArchiveDocument means nothing to link, so the request result stays
            ' unrelated.
            If Not documentDB Is Nothing AndAlso docArchiveId <> Guid.Empty Then
                DocumentGenerationHelper.RelatePacketRequestDocumentAndDocArchiveDocument(documentDB, docArchiveId)
            End If
        End If

        ' Открыть документ Word
        If Settings.Instance.AGenerateDocsInHtml Then
            ' HTML mode opens the file through the Word helper with every flag False; otherwise
            ' the shell opens it with its associated application.
            ComBO.OpenWordDocument(resultPath, False, False, False, False, False, "")
        Else
            Process.Start(resultPath)
        End If

    End Sub

    ''' <summary>
    ''' Генерация документов для списка контактов
    ''' </summary>
    ''' <param name="efrsbSended">Выполняется отправка</param>
    ''' <param name="isLoadAnswer">строится ли анкета – вопросник</param>
    ''' <param name="ods">Объект данных</param>
    ''' <param name="contr">Объект монитора</param>
    Public Shared Sub GenerateDocumentsForContacts(ByVal Rep As GenerationContext, ByVal generator As BaseGenerator,
                                        ByVal manProcId As Guid, ByVal documentBornDept As Guid,
            ByVal isLoadAnswer As Boolean,
            ByVal insertInDB As Boolean,
            ByVal efrsbSended As Boolean, ByVal ods As InternalDS, ByVal contr As MailOutManager,
            ByVal setDateSendEfrsb As Boolean,
            ByVal documentId As Guid, ByVal resultPath() As String, ByVal replaceInFolder As System.Collections.ArrayList,
            Optional ByVal groupByAdress As Boolean = False,
            Optional ByVal mergeDocuments As Boolean = False, Optional ByVal numerateDoc As Boolean = False,
            Optional ByVal clearHash As Boolean = False,
            Optional ByVal ownerWindow As IWin32Window = Nothing)

        Dim documentRow As DocumentDS.DocumentRow = DocumentBO.GetRowById(documentId)

        ' replaceInFolder is handed both to dataset filling and to generation below.
        DocumentGenerationHelper.FillInternalDs(Rep, ods, isLoadAnswer, replaceInFolder)

        ' This overload gets only the manager-procedure and document ids plus an empty string,
        ' without procedure kind or EFRSB settings.
        DocumentGenerationHelper.PrepareGenerator(Rep, generator, manProcId, documentId, "")

        Dim resultsData As IEnumerable(Of ActionDocumentForm.MailOutResult) = Nothing

        If efrsbSended Then
            ' The results come back as a sequence that is later paired with generated files by
            ' position.
            resultsData = DocumentGenerationHelper.PacketRequest(Rep, generator, clearHash, replaceInFolder, contr, documentRow,
                                        resultPath, setDateSendEfrsb, groupByAdress, mergeDocuments, numerateDoc,
                                        ownerWindow)
        End If

        Dim listPath As IList(Of String) = GenerationBO.GenerateDocumentForListContact2(documentRow, generator,
            resultPath, replaceInFolder)

        ' A Nothing or empty list ends the method before archiving, merging, copying or opening.
        If listPath Is Nothing OrElse Not (listPath.Any()) Then Return
        If Settings.Instance.SaveDocumentInDocumentArchive Then
            For iteration = 0 To listPath.Count - 1
                Dim docArchiveId As Guid = DocumentGenerationHelper.ArchiveDocument(generator, documentRow, documentBornDept, listPath(iteration),
                                                           ownerWindow)

                ' Each generated file is archived on its own; linking needs a non-empty archive id
                ' and at least one request result.
                If docArchiveId <> Guid.Empty AndAlso Not resultsData Is Nothing AndAlso resultsData.Any Then
                    ' Pairing by index: with 3 files and 2 results, files 0 and 1 are linked and
                    ' file 2 is archived without a link.
                    If resultsData.Count - 1 >= iteration Then
                        DocumentGenerationHelper.RelatePacketRequestDocumentAndDocArchiveDocument(resultsData(iteration), docArchiveId)
                    End If
                End If
            Next
        End If

        ' Merging happens after archiving, so the archive holds the separate files while the file
        ' store and the user get the merged one.
        If Settings.Instance.ASomeContactInPackage Then
            ' Объединение всех файлов ВОРД в один
            Dim genPath As String = GeneratorUtil.GenerateTmpFileName(
                GenerationBO.GetDocumentName(documentRow.name, String.Empty), True, GeneratorUtil.FileExtension.Doc)
            ' The temporary file name is built from the document name with a Doc extension, and
            ' the merged result replaces the whole list.
            Dim tmpPath As String = ComBO.MoreWordInSingle(genPath, New System.Collections.ArrayList(listPath))
            listPath = New List(Of String) From {
                tmpPath
            }
        End If
        If insertInDB Then
            Dim iteration As Integer
            For iteration = 0 To listPath.Count - 1
                ' Ids come from the generator rather than from parameters; each entry is replaced
                ' by its copied path.
                listPath(iteration) = GenerationBO.CopyFileInFS(listPath(iteration), documentId,
                                                                generator.ManagerID, generator.DeptorID, generator.ProcedureID)
            Next
        End If

        For Each itm As String In listPath
            ' One process per path; after merging this opens a single file.
            Process.Start(itm)
        Next
    End Sub


    ''' <summary>
    ''' Генерирует многолистный документ и сохраняет его в архив документов
    ''' </summary>
    Public Shared Sub GenerateMergedDocument(ByVal Rep As GenerationContext, ByVal generator As BaseGenerator, ByVal procid As Guid,
                                                   ByVal ods As InternalDS, ByVal contr As MailOutManager,
                                                   ByVal procedureKind As [Enum],
                                                   ByVal efrsbSettings As String, ByVal flashString As String,
                                                   ByVal insertInDB As Boolean,
                                                   ByVal efrsbSended As Boolean,
                                                   ByVal setDateSendEfrsb As Boolean,
                                                   ByVal childDocumentId As Guid,
                                                   ByVal textArr As System.Collections.ArrayList,
                                                   ByVal datesSend As DateTime,
                                                   ByVal alldoc As System.Collections.ArrayList,
                                                   ByVal datesPubl As System.Collections.ArrayList,
                                                   Optional ByVal word As String = "",
                                                   Optional ByVal isLoadAnswer As Boolean = False,
                                                   Optional ByVal ownerWindow As IWin32Window = Nothing)

        ' The row comes from childDocumentId, while preparation and the file copy below use
        ' generator.DocumentID.
        Dim documentRow As DocumentDS.DocumentRow = DocumentBO.GetRowById(childDocumentId)

        DocumentGenerationHelper.FillInternalDs(Rep, ods, isLoadAnswer, Nothing)

        ' Ids are taken from generator itself rather than from the procid argument.
        DocumentGenerationHelper.PrepareGenerator(Rep, generator, generator.ManProcID, generator.DocumentID, generator.ProcedureID, procedureKind, efrsbSettings, "")

        Dim resultsData As ActionDocumentForm.MailOutResult = Nothing

        If efrsbSended Then
            ' This overload takes neither a document row nor the generator's ids, unlike the
            ' single-document call.
            resultsData = DocumentGenerationHelper.PacketRequest(Rep, generator, setDateSendEfrsb, ownerWindow)
        End If

        ' The merged document is built from the document name, textArr, datesPubl, alldoc and
        ' word; the generator is not passed in.
        Dim resultPath As String = GenerationBO.GenerateMoreInSingleDocument2(
            documentRow.name, textArr, datesPubl, alldoc, word)

        ' As in the single-document path, the release precedes the empty-path exit.
        DocumentGenerationHelper.ReleaseGenerator(Rep, flashString)

        If String.IsNullOrEmpty(resultPath) Then Exit Sub

        ' With insertInDB the stored copy replaces resultPath, so it is the copy that gets
        ' archived and opened.
        If insertInDB Then resultPath = GenerationBO.CopyFileInFS(resultPath, generator.DocumentID,
                                                                     generator.ManagerID,
                                                                     generator.DeptorID, generator.ProcedureID)
        If Settings.Instance.SaveDocumentInDocumentArchive Then
            ' procid fills the argument that the other methods give documentBornDept.
            Dim docArchiveId As Guid = DocumentGenerationHelper.ArchiveDocument(generator, documentRow, procid, resultPath, ownerWindow)

            ' A link is made only when a packet request was sent and archiving returned a
            ' non-empty id.
            If Not resultsData Is Nothing AndAlso docArchiveId <> Guid.Empty Then
                DocumentGenerationHelper.RelatePacketRequestDocumentAndDocArchiveDocument(resultsData, docArchiveId)

            End If
        End If

        ' Always opened through the shell here; unlike the single-document method there is no HTML
        ' branch.
        Process.Start(resultPath)
    End Sub
End Class
End Namespace
