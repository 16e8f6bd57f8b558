' Generates documents from a template, can copy the result to local reporting and to the document
' archive, and then opens it. The template row is loaded by templateID, the internal dataset is
' filled and the generator is prepared through DocumentGenerationHelper, and then the file is
' produced. When addReportRespLetter is set, a mail-out result is also created; once the archive
' returns an attachment ID, that result is linked to it. The context and generator objects are
' passed through every helper call, so preparation must happen before generation. The two
' single-file methods call ReleaseGenerator right after it.
Imports OBVEVO.Reports
Imports OBVEVO.Reports.BO
Imports App.Analytics.History
Imports ManagerProcedureForms

Namespace BackgroundTasks
    ''' <summary>
    ''' Класс бизнес-объектов, отвечающий за методы связанные с
    ''' генерацией документов пакета запросов.
    ''' </summary>
    Public Class DocumentGenerationService

        ''' <summary>
        ''' Shared logger for the class; the only message it writes is the debug entry at the start
        ''' of GenerateAndOpenDocument.
        ''' </summary>
        Private Shared ReadOnly logger As log4net.ILog = _
            log4net.LogManager.GetLogger(GetType(DocumentGenerationService))

        ''' <summary>
        ''' метод генерацияи документа
        ''' </summary>
        ''' <param name="context">объект контекста выполнения отчета</param>
        ''' <param name="TaskShedularID">ID  задачи</param>
        ''' <param name="procedureID">ID в.у.</param>
        ''' <param name="deptorID">ID должника</param>
        ''' <param name="managerID">ID управляющего</param>
        ''' <param name="documentID">ID  документа в.у. Это тот документ,
        '''  в котором сгенерированный документ будет  прикреплен</param>
        ''' <param name="bookmarkGroup">"Код группы закладки, или имя переменной, для создания рехнего шаблона"</param>
        ''' <param name="sBookmarkKey">наименование закладки для вставки подстановки</param>
        ''' <param name="saveToLocalReporting">нужно ли сохранять документ в мест.отчетность
        ''' если saveToLocalReporting = true тогда сохраняется в мест.отч</param>
        ''' <param name="ds">датасет в который будет помещен шаблон</param>
        ''' <param name="templateID">ID  шаблона документа</param>
        Public Shared Sub GenerateAndOpenDocument(context As GenerationContext, generator As BaseGenerator,
                                                  TaskShedularID As Guid, procedureID As Guid, deptorID As Guid,
                                                  managerID As Guid, documentID As Guid, FileStoreLinkID As Guid,
                                                  bookmarkGroup As [Enum], sBookmarkKey As String,
                                                  saveToLocalReporting As Boolean,
                                                  addReportRespLetter As Boolean, ds As OBVEVO.Data.InternalDS,
                                                  mailOutHelper As MailOutCreator, mainContactCategoryName As String,
                                                  isEmptyAmPackage As Boolean, templateID As Guid, Optional mainContactBankCard As String = "",
                                                  Optional generateAllInOneFile As Boolean = False,
                                                  Optional ByVal ownerForm As IWin32Window = Nothing)
            logger.Debug("Начата генерация документа")

            ' The row loaded by templateID is the template to generate from and also feeds the
            ' packet request. documentID is a different record: the archive document the generated
            ' file is attached to.
            Dim documentRow As OBVEVO.Data.DocumentDS.DocumentRow = OBVEVO.Data.BO.DocumentBO.GetRowById(templateID)
            ' Stays Nothing unless addReportRespLetter is set, and a Nothing value later stops the
            ' archive link step.
            Dim dataPackage As ActionEditForm.MailOutResult = Nothing

            If addReportRespLetter Then
                ' Here the packet request is built before FillInternalDs and PrepareGenerator run;
                ' the contact variant builds it after preparing the generator.
                dataPackage = App.Interop.DocumentGenerationHelper.PacketRequest(context, generator, isEmptyAmPackage, documentRow, TaskShedularID, mailOutHelper,
                                                                          ownerForm)
            End If

            Dim generateFileName As String

            'Создаем папку ответа контрагента при необходимости
            App.Interop.DocumentGenerationHelper.FillInternalDs(context, ds, generateAllInOneFile, Nothing)
            'генерация документа
            ' Перед генерацией устанавливаем для DM сведения о конкретной задаче
            App.Interop.DocumentGenerationHelper.PrepareGenerator(context, generator, TaskShedularID, templateID, procedureID, bookmarkGroup, sBookmarkKey, mainContactBankCard)

            ' Builds the file from the template row, the generator and the cached properties in
            ' context.paramCache; the two empty strings and Nothing are passed as they stand. The
            ' returned path drives every later step.
            generateFileName = GenerationBO.GenerateDocument2(documentRow, generator, context.paramCache.Props, "",
                                                              "", Nothing)

            ' Runs before the result is checked, so the generator is released even when no file
            ' name came back.
            App.Interop.DocumentGenerationHelper.ReleaseGenerator(context, mainContactCategoryName)

            ' A Nothing or empty file name skips copying, archiving and opening without any
            ' message.
            If Not [String].IsNullOrEmpty(generateFileName) Then
                If saveToLocalReporting Then
                    ' CopyFileInFS returns a new path that replaces generateFileName, so archiving
                    ' and opening both work on the copy rather than on the generated temporary
                    ' file.
                    generateFileName = GenerationBO.CopyFileInFS(generateFileName, templateID, managerID,
                                                                 deptorID, procedureID)
                End If

                ' Archiving is driven by the global setting, not by a parameter of this method.
                If OBVEVO.Common.Settings.Instance.SaveDocumentInDocumentArchive Then

                    ' A Guid.Empty result is treated as no attachment, and the link is made only
                    ' when both the attachment and dataPackage exist.
                    Dim attachmentID = App.Interop.DocumentGenerationHelper.ArchiveDocument(generator, documentRow, documentID, generateFileName, ownerForm)
                    If dataPackage IsNot Nothing AndAlso attachmentID <> Guid.Empty Then
                        App.Interop.DocumentGenerationHelper.RelatePacketRequestDocumentAndDocArchiveDocument(dataPackage, attachmentID)
                    End If
                End If

                ' With AGenerateDocsInHtml set, the file is opened through ComBO.OpenWordDocument
                ' with every flag False. Otherwise Process.Start hands the path to the shell,
                ' which opens it with the associated application.
                If (OBVEVO.Common.Settings.Instance.AGenerateDocsInHtml) Then ComBO.OpenWordDocument(generateFileName, False, False, False, False, False, "") Else System.Diagnostics.Process.Start(generateFileName)
            End If

        End Sub

        ''' <summary>
        ''' Produces one generated file per contact instead of a single document. The contact arrays
        ''' go both to the packet request and to the generator, and the files can optionally be
        ''' merged into one Word document before being copied and opened.
        ''' </summary>
        Public Shared Sub GenerateAndOpenContactDocuments(context As GenerationContext,
                                                          generator As BaseGenerator,
                                                          TaskShedularID As Guid,
                                                          documentID As Guid,
                                                          generateAllInOneFile As Boolean,
                                                          saveToLocalReporting As Boolean,
                                                          addReportRespLetter As Boolean,
                                                          ds As OBVEVO.Data.InternalDS,
                                                          mailOutHelper As MailOutCreator,
                                                          bLoadPartner As Boolean,
                                                          templateID As Guid,
                                                          contacts As String(),
                                                          dtContacts As ArrayList,
                                                          Optional isPrintBankCard As Boolean = False,
                                                          Optional printCategoryName As Boolean = False,
                                                          Optional printAllContacts As Boolean = False,
                                                          Optional isEmptyAmPackage As Boolean = False,
                                                          Optional ByVal ownerForm As IWin32Window = Nothing)
            ' Template row for templateID, used both for the packet request and for
            ' GenerateDocumentForListContact2.
            Dim documentRow = OBVEVO.Data.BO.DocumentBO.GetRowById(templateID)

            'Создаем папки ответа крионтрагентов при необходимости
            App.Interop.DocumentGenerationHelper.FillInternalDs(context, ds, generateAllInOneFile, dtContacts)
            ' Only the task, the template and an empty string are passed here; no procedure ID,
            ' bookmark group or bookmark key is set for the contact run.
            App.Interop.DocumentGenerationHelper.PrepareGenerator(context, generator, TaskShedularID, templateID, "")
            Dim dataPackage As IEnumerable(Of ActionEditForm.MailOutResult) = Nothing
            If addReportRespLetter Then
                ' Returns a sequence of mail-out results. It is matched to the generated files by
                ' position when they are linked in the archive loop.
                dataPackage = App.Interop.DocumentGenerationHelper.PacketRequest(context, generator, isEmptyAmPackage, dtContacts,
                                                                          mailOutHelper, documentRow,
                                                                          contacts, bLoadPartner,
                                                                          isPrintBankCard, printCategoryName, printAllContacts, ownerForm)
            End If
            ' A Nothing or empty result skips archiving, merging, copying and opening altogether.
            Dim generateFileNames = GenerationBO.GenerateDocumentForListContact2(documentRow, generator, contacts, dtContacts)
            If generateFileNames IsNot Nothing AndAlso generateFileNames.Any() Then
                If OBVEVO.Common.Settings.Instance.SaveDocumentInDocumentArchive Then
                    ' Each generated file is archived separately, before any merge, so the archive
                    ' holds the per-contact files. For example, 3 files and 2 results: files 0 and
                    ' 1 get linked, and file 2 is archived without a link because Count - 1 = 1 <
                    ' 2.
                    For i As Integer = 0 To generateFileNames.Count - 1
                        Dim attachmentID = App.Interop.DocumentGenerationHelper.ArchiveDocument(generator, documentRow, documentID,
                                                                                      generateFileNames(i), ownerForm)
                        If attachmentID <> Guid.Empty AndAlso dataPackage IsNot Nothing AndAlso dataPackage.Any() AndAlso dataPackage.Count - 1 >= i Then
                            App.Interop.DocumentGenerationHelper.RelatePacketRequestDocumentAndDocArchiveDocument(dataPackage(i), attachmentID)
                        End If
                    Next
                End If

                ' With ASomeContactInPackage set, all files are merged into one Word document. Its
                ' temporary name comes from the template name with the Doc extension.
                If OBVEVO.Common.Settings.Instance.ASomeContactInPackage Then
                    Dim bigWordDocument As String
                    bigWordDocument = ComBO.MoreWordInSingle(
                        GeneratorUtil.GenerateTmpFileName(GenerationBO.GetDocumentName(documentRow.name, (String.Empty)),
                                                          True, GeneratorUtil.FileExtension.Doc),
                        New ArrayList(generateFileNames))
                    ' Replacing the list with a one-element list means the copy and open steps
                    ' below handle only the merged file.
                    generateFileNames = New List(Of String) From {bigWordDocument}
                End If

                If saveToLocalReporting Then
                    ' The entries are replaced in place with the copied paths. The manager, debtor
                    ' and procedure IDs are read from the generator because this method takes no
                    ' such parameters.
                    For i = 0 To generateFileNames.Count - 1
                        generateFileNames(i) = GenerationBO.CopyFileInFS(generateFileNames(i), templateID,
                                                                         generator.ManagerID, generator.DeptorID,
                                                                         generator.ProcedureID)
                    Next
                End If
                ' Each file is opened separately through the shell, and the AGenerateDocsInHtml
                ' setting is not consulted here.
                For Each f As String In generateFileNames
                    System.Diagnostics.Process.Start(f)
                Next
            End If

        End Sub

        ''' <summary>
        ''' метод генерации нескольких документов в одном файле
        ''' </summary>
        ''' <param name="context">объект контекста выполнения отчета</param>
        ''' <param name="documentID">ID  документа в.у., к которому прикрепляется сгенерированный документ</param>
        ''' <param name="ds">датасет в который будет помещен шаблон</param>
        ''' <param name="bookmarkGroup">"Код группы закладки, или имя переменной, для создания рехнего шаблона"</param>
        ''' <param name="sBookmarkKey">наименование закладки для вставки подстановки</param>
        ''' <param name="saveToLocalReporting">нужно ли сохранять документ в мест.отчетность</param>
        ''' <param name="templateID">ID  шаблона документа</param>
        Public Shared Sub GenerateAndOpenMoreInSingleDocument(context As GenerationContext, generator As BaseGenerator,
                                                              documentID As Guid, ds As OBVEVO.Data.InternalDS,
                                                              mailOutHelper As MailOutCreator, bookmarkGroup As [Enum],
                                                              sBookmarkKey As String, mainContactCategoryName As String,
                                                              saveToLocalReporting As Boolean,
                                                              addReportRespLetter As Boolean, isEmptyAmPackage As Boolean,
                                                              templateID As Guid, documentFiles As ArrayList,
                                                              sonDoc As DateTime, documentParams As ArrayList,
                                                              documentTitles As ArrayList, Optional fileName As String = "",
                                                              Optional generateAllInOneFile As Boolean = False,
                                                              Optional ByVal ownerForm As IWin32Window = Nothing)
            ' Template row for templateID. Only its name is used for the merge, but the whole row
            ' is passed on to ArchiveDocument.
            Dim documentRow = OBVEVO.Data.BO.DocumentBO.GetRowById(templateID)
            Dim generateFileName As String

            'Создаем папку ответа контрагента при необходимости
            App.Interop.DocumentGenerationHelper.FillInternalDs(context, ds, generateAllInOneFile, Nothing)
            ' Unlike the other methods, the task, template and procedure IDs here come from
            ' generator, not from parameters.
            App.Interop.DocumentGenerationHelper.PrepareGenerator(context, generator, generator.ManProcID, generator.DocumentID,
                                                   generator.ProcedureID, bookmarkGroup, sBookmarkKey, "")
            ' Unlike the other methods, the mail-out result here comes from
            ' CreateReportResponseLetter rather than from PacketRequest; it stays Nothing when
            ' addReportRespLetter is False.
            Dim dataPackage As ActionEditForm.MailOutResult = Nothing
            If addReportRespLetter Then
                dataPackage = App.Interop.DocumentGenerationHelper.CreateReportResponseLetter(context, generator, isEmptyAmPackage, ownerForm)
            End If

            ' Merges the already generated documentFiles into one file under the template's name.
            ' It uses documentTitles and documentParams, and fileName when given.
            generateFileName = GenerationBO.GenerateMoreInSingleDocument2(documentRow.name, documentFiles, documentTitles, documentParams, fileName)

            ' The generator is released once the merged file exists, whether or not a name came
            ' back.
            App.Interop.DocumentGenerationHelper.ReleaseGenerator(context, mainContactCategoryName)

            ' An empty merge result skips copying, archiving and opening.
            If Not [String].IsNullOrEmpty(generateFileName) Then
                If saveToLocalReporting Then
                    ' generator.DocumentID is passed where the other methods pass templateID,
                    ' which matches the IDs used in PrepareGenerator above.
                    generateFileName = GenerationBO.CopyFileInFS(generateFileName, generator.DocumentID, generator.ManagerID,
                                                                 generator.DeptorID, generator.ProcedureID)
                End If

                If OBVEVO.Common.Settings.Instance.SaveDocumentInDocumentArchive Then
                    ' A Guid.Empty attachment, or a missing response letter, leaves the archived
                    ' file unlinked.
                    Dim attachmentID = App.Interop.DocumentGenerationHelper.ArchiveDocument(generator, documentRow, documentID, generateFileName, ownerForm)
                    If dataPackage IsNot Nothing AndAlso attachmentID <> Guid.Empty Then
                        App.Interop.DocumentGenerationHelper.RelatePacketRequestDocumentAndDocArchiveDocument(dataPackage, attachmentID)
                    End If
                End If

                ' The merged file is always opened through the shell here, regardless of the
                ' AGenerateDocsInHtml setting.
                System.Diagnostics.Process.Start(generateFileName)
            End If
        End Sub

    End Class
End Namespace
