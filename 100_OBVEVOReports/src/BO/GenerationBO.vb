' Generates procedure documents from report generators and either stores them compressed in the
' document archive or passes them to the user's file storage, and it also reopens archived
' documents. Word and Excel templates are rendered by GenerationController into temporary files.
' Other templates produce an HTML buffer that is converted to Word, with a separate footer file
' written first for numbered documents. Batch paths fill one parameter table per contact or agenda
' item and keep document ids, generators and tables in parallel lists by index. The per-item files
' are later merged into one package with ComBO.MoreWordInSingle. Before a generator renders, the
' generation methods replace its Params table with the caller's table by clearing it and merging
' into it.
Imports System.IO
Imports System.Collections.Generic
Imports System.Data
Imports System.Windows.Forms
Imports System.Xml.XPath
Imports System.Xml
Imports System.Xml.Xsl
Imports OBVEVO.Data.BO
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.FM
Imports System.Text.RegularExpressions
Imports OBVEVO.Domain.CreditorMeetings
Imports OBVEVO.Model.Assembly
Imports OBVEVO.Model.Assembly.Interfaces
Imports log4net

Namespace BO
    ''' <summary>
    ''' Holds only shared members; apart from the shared logger there is no state between calls, so
    ''' every method gets its ids, generators and parameter tables from its arguments.
    ''' </summary>
    Public Class GenerationBO
        Private Shared logger As ILog = LogManager.GetLogger(GetType(GenerationBO))

        ''' <summary>
        ''' Reopens an archived document by its archive row id, choosing the spreadsheet or the Word
        ''' opener from the source template's extend value.
        ''' </summary>
        Public Shared Sub OpenDocument(ByVal row_id As Guid, _
            Optional ByVal isTrial As Boolean = False, _
            Optional ByVal isTestAU As Boolean = False, _
            Optional ByVal isOldReportAUInPDF As Boolean = False, _
            Optional ByVal fileNamePdf As String = "", _
            Optional ByVal userId As Guid = Nothing)

            logger.Debug("Начато открытие документа")

            Dim ds As DocumentArchiveDS = DocumentArchiveBO.GetByID(row_id)

            ' An unknown row_id gives an empty table, and the call then does nothing.
            If ds.DocumentArchive.Count > 0 Then
                Dim rw As DocumentArchiveDS.DocumentArchiveRow = ds.DocumentArchive(0)

                ' The spreadsheet opener is used only when extend equals "excel" exactly. Any
                ' other value opens as Word, using the manager of the row's procedure.
                If DocumentBO.GetById(rw.document_id).Document(0).extend = "excel" Then
                    GeneratorUtil.OpenExcelDocument(rw.document_name, rw.document, rw.zipped_data, "", True)
                Else
                    Dim content As String = _
                        GeneratorUtil.OpenWordDocument( _
                            ManagerProcedureBO.GetByManProcId(rw.manproc_id).ManagerProcedure(0).manager_id, _
                            rw.document_id, _
                            rw.document_name, _
                            rw.document, _
                            rw.zipped_data, _
                            "", True, _
                            isTrial, _
                            isTestAU,
                            isOldReportAUInPDF,
                            fileNamePdf)

                    ' Only Word openings are logged, with the content string returned by the
                    ' opener and userId as the acting user.
                    LogsController.AddInfoToLogAboutGenerationDocument(rw.manproc_id,
                                                                       userId,
                                                                       rw.document_name,
                                                                       content,
                                                                       Nothing,
                                                                       Domain.Logs.ActionType.GenerateDocument,
                                                                       Domain.Logs.SectionType.Documents,
                                                                       "Document")
                End If
            End If
        End Sub

        ''' <summary>
        ''' Генерация отчета
        ''' </summary>
        ''' <param name="action_id">Идентификатор операции</param>
        ''' <param name="document_id">Идентификатор документа</param>
        ''' <param name="gen">Генератор документа</param>
        ''' <param name="date_created">Дата создания документа</param>
        ''' <param name="param">Настройки документа</param>
        ''' <param name="copy_flag">Флаг указывающий нужно ли предлагать пользователю выбор расположения файла</param>
        ''' <param name="file_postfix">Добавка к имени документа</param>
        ''' <param name="isTrial">Используется ли пробный вариант отчета</param>
        Public Shared Function GenerateDocument( _
            ByVal action_id As Guid, _
            ByVal document_id As Guid, _
            ByVal gen As BaseGenerator, _
            ByVal date_created As Date, _
            ByVal param As InternalDS.PropsDataTable, _
            ByVal copy_flag As Boolean, _
            ByVal author_id As Guid, _
            Optional ByVal file_postfix As String = "", _
            Optional ByVal isTrial As Boolean = False, _
            Optional ByVal document_name As String = "") As Guid?
            ' The generator already carries the procedure, manager and debtor ids, so the storage
            ' and archive calls below take them from it.
            Dim ManProcID As Guid = gen.ManProcID
            Dim ManagerID As Guid = gen.ManagerID
            Dim ProcedureID As Guid = gen.ProcedureID
            Dim DeptorID As Guid = gen.DeptorID
            Dim isNamed As Boolean = Not String.IsNullOrEmpty(document_name)
            ' Row 0 is read directly, so document_id must exist in the template table.
            Dim docrw As DocumentDS.DocumentRow = DocumentBO.GetById(document_id).Document(0)

            ' The postfix is cut to its first 100 characters before it becomes part of the name; a
            ' 130-character postfix keeps characters 0 to 99.
            If file_postfix.Length > 100 Then
                file_postfix = file_postfix.Remove(100, file_postfix.Length - 100)
            End If

            ' A caller-supplied name is used verbatim. Otherwise the template name is combined
            ' with the postfix by GetDocumentName, e.g. "Notice" and "Contact A" give "Notice
            ' (Contact A)" before normalization.
            If Not isNamed Then
                document_name = GetDocumentName(docrw.name, file_postfix)
            End If

            Dim groupRows = DocumentGroupValuesBO.GetByDocumentId(docrw.document_id).DocumentGroupValues

            ' Only generated names get a date suffix. When the template belongs to the document
            ' group whose id is built from 3, " от " and today's short date are appended, so a
            ' caller-named document keeps its name unchanged.
            If groupRows.Count > 0 AndAlso groupRows.FirstOrDefault(Function(x) x.documentgroup_id = Util.ConvertLongToGuid(3)) IsNot Nothing AndAlso Not isNamed Then
                document_name &= " от " & Date.Now.ToShortDateString()
            End If

            Dim doctype As Integer = docrw.type

            ' DataTable does not override Equals, so this compares references, and a different
            ' table replaces the generator's rows. AcceptChanges runs on the caller's DataSet
            ' first, so the merged rows arrive unchanged and the caller's pending changes are
            ' committed as a side effect.
            If Not gen.Params.Equals(param) Then
                gen.Params.Clear()

                If (param.DataSet IsNot Nothing) Then param.DataSet.AcceptChanges()
                gen.Params.Merge(param)
            End If

            Try
                ' The template's extend value picks one of three pipelines by suffix: Word, Excel,
                ' or any other value, which is treated as an HTML buffer produced by the
                ' generator.
                If docrw.extend.EndsWith("word") Then
                    Dim file_name As String = String.Empty

                    ' With copy_flag the document goes to a location the user confirms and is not
                    ' archived. Guid.Empty then tells the caller nothing was stored, while Nothing
                    ' means generation was aborted or failed.
                    If copy_flag Then
                        ' The default folder follows the template's group. The checks run in order
                        ' and later matches overwrite earlier ones, so a group listed both for
                        ' committee and assembly documents ends in the assembly folder.
                        Dim dirName As String = String.Empty
                        Dim groupRow = DocumentGroupValuesBO.GetRowByDocumentId(document_id)

                        If groupRow IsNot Nothing AndAlso DocumentGroupBO.DocumentsOnCommCreditors.Contains(groupRow.documentgroup_id) Then
                            dirName = "Комитет кредиторов"
                        End If

                        If groupRow IsNot Nothing AndAlso DocumentGroupBO.DocumentsOnWorkerCreditors.Contains(groupRow.documentgroup_id) Then
                            dirName = "Собрания работников"
                        End If

                        If groupRow IsNot Nothing Then
                            If DocumentGroupBO.DocumentOnAssembly.Contains(groupRow.documentgroup_id) OrElse DocumentGroupBO.DocumentsOnBuildings.Contains(groupRow.documentgroup_id) Then
                                dirName = "Собрания кредиторов"
                            End If
                        End If

                        ' When SelectFileName reports success, generation writes directly to the
                        ' chosen path, named after document_name.
                        If CommonFM.SelectFileName(ManagerID, ProcedureID, DeptorID, document_id, document_name, file_name, dirName, "doc") Then
                            Dim GenCont As New OBVEVO.Reports.CS.ReportLib.GenerationController(gen.UserDocument, False, file_name)

                            If GenCont.Generate() Then
                                ' пользователь просто закрыл окно или произошел сбой при генерации отчета
                                Return Nothing
                            End If

                            ' After writing to the user's chosen path nothing is archived, hence
                            ' Guid.Empty.
                            Return Guid.Empty
                        Else
                            ' пользователь выбрал файл, но не имеет прав на запись в него
                            Return Guid.Empty
                        End If
                    Else
                        ' Without copy_flag the document is rendered into a temporary .doc file,
                        ' which is read back and archived below.
                        file_name = _
                             GeneratorUtil.GenerateTmpFileName(document_name, True, GeneratorUtil.FileExtension.DOC)
                        Dim GenCont As New OBVEVO.Reports.CS.ReportLib.GenerationController(gen.UserDocument, False, file_name, False)

                        If GenCont.Generate() Then
                            ' пользователь просто закрыл окно или произошел сбой при генерации отчета
                            Return Nothing
                        End If
                    End If

                    ' The generator's user document, serialized to XML, is stored as UTF-8 next to
                    ' the file bytes in the archive row.
                    Dim gen_cont As String = gen.UserDocument.ConvertToXmlDOM().InnerXml

                    ' With AGenerateDocsInHtml set, the rendered file's path is kept. Otherwise
                    ' the path returned by ComBO.HtmlToWord is the one read.
                    file_name = IIf(Settings.Instance.AGenerateDocsInHtml, file_name, ComBO.HtmlToWord(file_name, False, False)).ToString()

                    Dim fst As New FileStream(file_name, FileMode.Open, FileAccess.Read)
                    Dim docAsArray As Byte()
                    docAsArray = New BinaryReader(fst).ReadBytes(CInt(fst.Length))

                    ' Word output is compressed before insert, and the final True passed to Insert
                    ' matches that. The Excel branch stores raw bytes and passes False.
                    docAsArray = ZippedData.Compress(docAsArray)

                    ' Insert returns the new archive row id, which becomes this function's result.
                    Return DocumentArchiveBO.Insert(ManProcID, action_id, document_id, date_created, _
                                                    date_created, document_name, doctype, docAsArray, _
                                                    Text.Encoding.UTF8.GetBytes(gen_cont), True)
                ElseIf docrw.extend.EndsWith("excel") Then
                    ' Mirrors the Word branch, with these differences: the target folder is not
                    ' derived from the document group, no conversion runs, the stream is closed
                    ' after reading, and the bytes go to the archive uncompressed.
                    Dim file_name As String = String.Empty

                    If copy_flag Then
                        If CommonFM.SelectFileName(ManagerID, ProcedureID, DeptorID, document_id, document_name, file_name, String.Empty, "xls") Then
                            Dim GenCont As New OBVEVO.Reports.CS.ReportLib.GenerationController(gen.UserDocument, False, file_name)

                            If GenCont.Generate() Then
                                ' пользователь просто закрыл окно или произошел сбой при генерации отчета
                                Return Nothing
                            End If

                            Return Guid.Empty
                        Else
                            ' пользователь выбрал файл, но не имеет прав на запись в него
                            Return Guid.Empty
                        End If
                    Else
                        file_name = _
                            GeneratorUtil.GenerateTmpFileName(document_name, True, GeneratorUtil.FileExtension.XLS)

                        Dim GenCont As New OBVEVO.Reports.CS.ReportLib.GenerationController(gen.UserDocument, False, file_name, False)

                        If GenCont.Generate() Then
                            ' пользователь просто закрыл окно или произошел сбой при генерации отчета
                            Return Nothing
                        End If
                    End If

                    Dim gen_cont As String = gen.UserDocument.ConvertToXmlDOM().InnerXml

                    Dim fst As New FileStream(file_name, FileMode.Open, FileAccess.Read)
                    Dim docAsArray As Byte()
                    docAsArray = New BinaryReader(fst).ReadBytes(CInt(fst.Length))

                    fst.Close()

                    Return DocumentArchiveBO.Insert(ManProcID, _
                                                    action_id, _
                                                    document_id, _
                                                    date_created, _
                                                    date_created, _
                                                    document_name, _
                                                    doctype, _
                                                    docAsArray, _
                                                    Text.Encoding.UTF8.GetBytes(gen_cont), _
                                                    False)

                Else
                    ' Other templates are produced as an in-memory buffer. OutputBuffer also fills
                    ' gen_cont with the content string that is archived next to the bytes.
                    Dim gen_cont As String = String.Empty
                    Dim bytes As Byte() = gen.OutputBuffer(gen_cont)

                    ' Numbered documents need a separate footer. The Sub overload first renders
                    ' the template whose id is built from 341 into footer.html in the support
                    ' folder. The private Function overload then converts the main HTML to Word
                    ' and archives or copies it.
                    If BaseGenerator.IsDocWithNumbering(document_id) Then
                        GenerateFooter(Util.ConvertLongToGuid(341), ManProcID,
                                       ManagerID, ProcedureID, DeptorID, gen.SupportFolderName, copy_flag, Date.Now, False, False)

                        ' The private overload converts the buffer, archives it or copies it to
                        ' storage depending on copy_flag, and its result is returned unchanged.
                        Return GenerateFooter(ManProcID, bytes, gen, copy_flag, ManagerID, ProcedureID,
                            action_id, document_id, DeptorID, author_id, date_created, _
                            document_name, doctype, gen_cont, isTrial, False)
                    Else
                        ' Without numbering, copy_flag sends the raw buffer to CopyAndOpen, which
                        ' converts it and copies it to the user's storage. Otherwise the buffer is
                        ' compressed and archived directly.
                        If copy_flag Then
                            CopyAndOpen(ManagerID, ProcedureID, document_id, DeptorID, _
                                author_id, bytes, False, document_name, False)
                            Return Guid.Empty
                        Else
                            bytes = ZippedData.Compress(bytes)
                            Return DocumentArchiveBO.Insert(ManProcID, action_id, document_id, date_created, _
                                                date_created, document_name, doctype, bytes, _
                                                Text.Encoding.UTF8.GetBytes(gen_cont), True)
                        End If
                    End If
                End If

            Catch ex As IO.IOException
                ' IO and access errors are reported to the user, and the function then falls
                ' through and returns Nothing, the same result as an aborted generation.
                Alert.ErrorMessage(Nothing, ex)

            Catch ex As UnauthorizedAccessException
                Alert.ErrorMessage(Nothing, ex)

            End Try
        End Function

        ''' <summary>
        ''' Делает копию файла по пути, выбранному пользователем
        ''' </summary>
        ''' <param name="documentPath">Путь до файла</param>
        ''' <returns>Путь до копии</returns>
        ''' <remarks></remarks>
        Public Shared Function CopyFileInFS(ByVal documentPath As String,
                                            ByVal docId As Guid,
                                            ByVal managerId As Guid,
                                            ByVal debtorId As Guid,
                                            ByVal procedureId As Guid) As String
            ' The copy keeps the source extension. Its name loses a trailing underscore-and-digits
            ' suffix, and the save dialog starts in the procedure folder for the document's group.
            Dim docExt = IO.Path.GetExtension(documentPath)
            Dim fileName As String = RemoveTimeTicksFromName(IO.Path.GetFileNameWithoutExtension(documentPath))
            Dim defDir = GetVfsProcedureFolderPath(docId, managerId, debtorId, procedureId)

            Dim newFilePath As String = GetNewFilePath(fileName, docExt, defDir)

            ' A blank result means the dialog was cancelled or gave no usable name. The source
            ' path is then returned unchanged, so a caller sees whether a copy was made only by
            ' comparing paths.
            If Not String.IsNullOrWhiteSpace(newFilePath) Then
                ' The overwrite flag lets an existing file at the chosen path be replaced.
                IO.File.Copy(documentPath, newFilePath, True)

                Return newFilePath
            End If

            Return documentPath
        End Function

        Public Shared Function RemoveTimeTicksFromName(ByVal fileName As String) As String
            ' Null and empty names are returned unchanged.
            If String.IsNullOrEmpty(fileName) Then
                Return fileName
            End If

            'удаление временных меток в конце строки
            Dim reg As String = "(_\d+)$"
            ' The pattern matches an underscore followed by digits at the very end.
            ' "Notice_637812" yields the match "_637812" and the result "Notice"; a name without
            ' that ending is returned as is.
            Dim match As Match = Regex.Match(fileName, reg)

            If match Is Nothing OrElse String.IsNullOrEmpty(match.Value) Then
                Return fileName
            End If

            Return fileName.Replace(match.Value, String.Empty)
        End Function

        ''' <summary>
        ''' Shows a modal save dialog and returns the chosen path, or Nothing when the user cancels.
        ''' </summary>
        Public Shared Function GetNewFilePath(ByVal defFileName As String, ByVal defFileExt As String, Optional ByVal defDir As String = Nothing) As String
            Using d = New SaveFileDialog
                d.CheckPathExists = True

                ' The extension sets both the dialog's default extension and its only filter
                ' entry. With an empty extension the dialog has no filter.
                If Not String.IsNullOrEmpty(defFileExt) Then
                    d.DefaultExt = defFileExt
                    d.Filter = String.Format("Файл {0} |*{0}", defFileExt)
                End If

                ' A folder that does not exist is ignored, and the dialog then starts in its own
                ' default folder.
                If Not String.IsNullOrEmpty(defDir) AndAlso IO.Directory.Exists(defDir) Then
                    d.InitialDirectory = defDir
                End If

                If Not String.IsNullOrEmpty(defFileName) Then
                    d.FileName = defFileName
                End If

                If d.ShowDialog = Windows.Forms.DialogResult.OK Then
                    ' A chosen name without an extension gets defFileExt appended after a dot.
                    ' When there is no extension to add, the result is Nothing, so callers do not
                    ' receive an extensionless path.
                    If String.IsNullOrEmpty(IO.Path.GetExtension(d.FileName)) Then
                        If String.IsNullOrEmpty(defFileExt) Then
                            Return Nothing
                        Else
                            Return String.Format("{0}.{1}", d.FileName.Trim(), defFileExt)
                        End If
                    Else

                        Return d.FileName
                    End If
                End If
            End Using

            Return Nothing
        End Function

        ''' <summary>
        ''' Starts from the procedure's storage folder and, when the document belongs to a known
        ''' group, appends a subfolder for that group, creating it if missing.
        ''' </summary>
        Private Shared Function GetVfsProcedureFolderPath(ByVal docId As Guid, ByVal managerId As Guid, ByVal debtorId As Guid, ByVal procedureId As Guid) As String
            ' Папка процедуры
            Dim recycleName As String = FileStorageBO.GetProcedureFolderPath(managerId, debtorId, procedureId, Nothing)

            ' Имя папки типа документа
            Dim docGroupName As String = String.Empty

            ' Ищем, к какой группе относится документ
            Dim groupRow = DocumentGroupValuesBO.GetRowByDocumentId(docId)

            ' The checks do not exclude each other; each later match overwrites the name.
            ' Precedence is therefore report documents, then assembly, building and
            ' creditors-registry documents, then worker documents, then committee documents.
            If groupRow IsNot Nothing Then
                If DocumentGroupBO.DocumentsOnCommCreditors.Contains(groupRow.documentgroup_id) Then
                    docGroupName = "Комитет кредиторов"
                End If

                If DocumentGroupBO.DocumentsOnWorkerCreditors.Contains(groupRow.documentgroup_id) Then
                    docGroupName = "Собрания работников"
                End If

                If DocumentGroupBO.DocumentOnAssembly.Contains(groupRow.documentgroup_id) OrElse _
                   DocumentGroupBO.DocumentsOnBuildings.Contains(groupRow.documentgroup_id) OrElse CommonFM.IsCreditorsRegistry(docId) Then
                    docGroupName = "Собрания кредиторов"
                End If

                ' IsReportAU is checked last, so it overrides any group match above. Like the
                ' others, it is consulted only when the document has a group row.
                If CommonFM.IsReportAU(docId) Then
                    docGroupName = "Отчеты"
                End If
            End If

            ' With no match, the bare procedure folder is returned and no directory is created.
            If Not String.IsNullOrEmpty(docGroupName) Then
                recycleName = IO.Path.Combine(recycleName, docGroupName)

                If Not IO.Directory.Exists(recycleName) Then
                    IO.Directory.CreateDirectory(recycleName)
                End If
            End If

            Return recycleName
        End Function

        ''' <summary>
        ''' Renders the template once per contact into temporary files and returns their paths.
        ''' Contacts and params are read in parallel, so params must have at least as many entries
        ''' as contacts.
        ''' </summary>
        Public Shared Function GenerateDocumentForListContact2(ByVal documentRow As DocumentDS.DocumentRow, _
             ByVal gen As BaseGenerator, _
                ByVal contacts As String(), _
                ByVal params As ArrayList) As IList(Of String)
            Dim count_contact As Integer = contacts.Count

            Dim newParamList As New List(Of String)
            Dim word As Object = Nothing

            Try
                ' When documents are not kept as HTML, one Word automation instance is created up
                ' front. It is used late-bound and shared by every GenerateDocument2 call instead
                ' of one instance per contact.
                If Not Settings.Instance.AGenerateDocsInHtml Then
                    word = CreateObject("Word.Application", "")
                End If

                For index As Integer = 0 To count_contact - 1
                    Dim docName = GetDocumentName(documentRow.name, contacts(index))
                    ' Each contact gets its own temporary support folder named after its document,
                    ' so footers and saved files of different contacts are kept apart.
                    gen.SupportFolderName = GeneratorUtil.GenerateTmpFolderName(docName, True)
                    ' The newlogo value in this contact's table is refreshed from the generator
                    ' before rendering.
                    SetNewLogo(gen, params(index))
                    Dim item = GenerationBO.GenerateDocument2(documentRow, gen, params(index), "", docName, word)

                    ' Aborted or failed generations return Nothing and are left out. The result
                    ' can then be shorter than contacts, and its entries no longer line up with
                    ' contacts by index.
                    If Not String.IsNullOrEmpty(item) Then
                        newParamList.Add(item)
                    End If
                Next
            Finally
                ' The Finally block also runs when a generation throws. A failing Quit is
                ' swallowed so that ReleaseComObject still runs on the instance.
                If word IsNot Nothing Then
                    Try
                        word.Quit()
                    Catch
                        ' ignored
                    End Try

                    Runtime.InteropServices.Marshal.ReleaseComObject(word)
                End If

                word = Nothing
            End Try

            Return newParamList

        End Function

        ''' <summary>
        ''' params arrives as Object and is converted to a props table implicitly. Only the first
        ''' row whose dataname is "newlogo" is updated, and nothing happens when there is no such
        ''' row.
        ''' </summary>
        Private Shared Sub SetNewLogo(ByVal gen As BaseGenerator, params As Object)

            Dim propsNew As InternalDS.PropsDataTable = params
            ' Set new logo
            Dim pr As InternalDS.PropsRow = (From p In propsNew Where p.dataname = "newlogo").FirstOrDefault()
            If pr IsNot Nothing Then pr.value = gen.GetNewlogoValue()
        End Sub

        ''' <summary>
        ''' Archive-free variant of GenerateDocument: it names and parameterizes the same way but
        ''' returns a file path instead of an archive id. It returns Nothing on abort or on IO and
        ''' access errors.
        ''' </summary>
        Public Shared Function GenerateDocument2( _
            ByVal documentRow As DocumentDS.DocumentRow, _
            ByVal gen As BaseGenerator, _
            ByVal param As InternalDS.PropsDataTable, _
            Optional ByVal file_postfix As String = "", _
            Optional ByVal document_name As String = "", _
            Optional ByVal wordObj As Object = Nothing) As String

            Dim ManProcID As Guid = gen.ManProcID
            Dim ManagerID As Guid = gen.ManagerID
            Dim ProcedureID As Guid = gen.ProcedureID
            Dim DeptorID As Guid = gen.DeptorID

            ' Same 100-character postfix cap, naming rule and group date suffix as in
            ' GenerateDocument.
            If file_postfix.Length > 100 Then
                file_postfix = file_postfix.Remove(100, file_postfix.Length - 100)
            End If

            Dim isNamed As Boolean = Not String.IsNullOrEmpty(document_name)

            If Not isNamed Then
                document_name = GetDocumentName(documentRow.name, file_postfix)
            End If

            Dim groupRows = DocumentGroupValuesBO.GetByDocumentId(documentRow.document_id).DocumentGroupValues

            If groupRows.Any() AndAlso groupRows.FirstOrDefault(Function(x) x.documentgroup_id = Util.ConvertLongToGuid(3)) IsNot Nothing AndAlso Not isNamed Then
                document_name = document_name & " от " & Date.Now.ToShortDateString()
            End If

            Dim doctype As Integer = documentRow.type

            ' Same parameter swap as in GenerateDocument: a different table is copied into the
            ' generator after its DataSet's changes are committed.
            If Not gen.Params.Equals(param) Then
                gen.Params.Clear()

                If (param.DataSet IsNot Nothing) Then param.DataSet.AcceptChanges()
                gen.Params.Merge(param)
            End If

            Try
                ' Word and Excel templates are rendered into temp files, and their paths are
                ' returned directly without conversion.
                If documentRow.extend.EndsWith("word") Then
                    Dim file_name As String = _
                        GeneratorUtil.GenerateTmpFileName( _
                            document_name, True, GeneratorUtil.FileExtension.DOC)

                    Dim GenCont As New OBVEVO.Reports.CS.ReportLib.GenerationController(gen.UserDocument, False, file_name, False)

                    If GenCont.Generate() Then
                        ' пользователь просто закрыл окно или произошел сбой при генерации отчета
                        Return Nothing
                    End If

                    Return file_name
                ElseIf documentRow.extend.EndsWith("excel") Then
                    Dim file_name As String = _
                        GeneratorUtil.GenerateTmpFileName( _
                            document_name, True, GeneratorUtil.FileExtension.XLS)

                    Dim GenCont As New OBVEVO.Reports.CS.ReportLib.GenerationController(gen.UserDocument, False, file_name, False)

                    If GenCont.Generate() Then
                        ' пользователь просто закрыл окно или произошел сбой при генерации отчета
                        Return Nothing
                    End If

                    Return file_name
                Else
                    Dim gen_cont As String = String.Empty
                    Dim bytes As Byte() = gen.OutputBuffer(gen_cont)

                    ' For numbered documents the footer file is written into the support folder
                    ' first, with copy_flag False, so it sits under the temp folder. The escaped
                    ' link and filelist markup in the buffer is then restored.
                    If BaseGenerator.IsDocWithNumbering(documentRow.document_id) Then
                        GenerateFooter(Util.ConvertLongToGuid(341), ManProcID,
                                       ManagerID, ProcedureID, DeptorID, gen.SupportFolderName, False, Date.Now, False, False)

                        PrepareContentDocWithNumbering(bytes)
                    End If

                    ' Other templates are saved through SaveDataDocumentToFolder2 into the
                    ' generator's support folder, and the caller's Word instance is passed along
                    ' when one exists.
                    Return GeneratorUtil.SaveDataDocumentToFolder2(ManagerID, documentRow.document_id, gen.SupportFolderName, bytes, False, True, wordObj)
                End If

            Catch ex As IO.IOException
                Alert.ErrorMessage(Nothing, ex)
                Return Nothing

            Catch ex As UnauthorizedAccessException
                Alert.ErrorMessage(Nothing, ex)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Builds one parameter set per contact and agenda item. For each, it appends the bulletin
        ''' document id, a new generator and a copied props table to three lists at the same index.
        ''' agendaParticipants records, per contact, the agenda numbers that got bulletins;
        ''' GenerateAndOpenPackageDocuments later walks that dictionary and consumes the lists in
        ''' the same order.
        ''' </summary>
        Public Shared Sub GenerateParamsForBulletins( _
            ByVal _ManProcID As Guid, _
            ByVal _ManagerID As Guid, _
            ByVal _ProcedureID As Guid, _
            ByVal _DeptorID As Guid, _
            ByVal _ActionID As Guid, _
            ByVal list_agenda As IList, _
            ByVal paramCacheTemp As InternalDS, _
            ByVal contacts As ArrayList, _
            ByRef list_document_id As ArrayList, _
            ByRef list_gen As ArrayList, _
            ByRef list_params As ArrayList, _
            ByRef agendaParticipants As Dictionary(Of Guid, List(Of String)), _
            Optional ByVal isOnlyAgenda As Boolean = False, _
            Optional ByVal participantList As List(Of OBVEVO.Domain.CreditorMeetings.AssemblyParticipant) = Nothing)

            For Each ctr In contacts
                Dim consultant_id As Guid = CType(ctr, Guid)
                Dim ctrds As ContactDS, repr_list As List(Of String), iItem As Integer

                ' A contact already in agendaParticipants is skipped entirely, so a repeated call
                ' adds no second set of bulletins for it.
                If Not agendaParticipants.ContainsKey(consultant_id) Then
                    ctrds = ContactBO.GetById(consultant_id, Nothing, Nothing)
                    repr_list = New List(Of String)
                    ' iItem is the 1-based position in list_agenda and advances for every item,
                    ' including skipped ones; the third agenda item passes 3 to GetXMLAgenda.
                    iItem = 1

                    For Each agenda As AssemblyBO.AgendaItem In list_agenda
                        ' With isOnlyAgenda, only items marked InAgenda or with bulletin type 8 or
                        ' 9 are used; without it, every item is used.
                        If Not isOnlyAgenda OrElse agenda.InAgenda OrElse ((agenda.BulletinType = 9) OrElse (agenda.BulletinType = 8)) Then
                            ' Without a participant list every selected item yields a bulletin.
                            ' With one, a bulletin is added only when the contact is found,
                            ' appears in the list and holds a positive claim that may vote on this
                            ' item; only those cases are recorded in repr_list.
                            Dim add_bul As Boolean = participantList Is Nothing

                            If Not participantList Is Nothing Then
                                If ctrds.Contact.Count > 0 Then
                                    Dim creditor = participantList.FirstOrDefault(Function(c) c.ID = consultant_id)

                                    If creditor IsNot Nothing Then
                                        Dim sum As Decimal = CDec(creditor.ClaimSum) + CDec(creditor.ClaimPawnSum)

                                        If sum > Decimal.Zero Then
                                            ' Precedence gives ((Not secured) AndAlso ClaimSum >
                                            ' 0) OrElse secured. A creditor with ClaimSum 0 and
                                            ' ClaimPawnSum 500 has a total of 500 and gets
                                            ' bulletins only for items with secured creditor
                                            ' votes. A creditor with ClaimSum 200 qualifies for
                                            ' both kinds.
                                            If Not agenda.IsWithSecuredCreditorVotes AndAlso CDec(creditor.ClaimSum) > Decimal.Zero OrElse agenda.IsWithSecuredCreditorVotes Then
                                                repr_list.Add(agenda.Number)
                                                add_bul = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                            If add_bul Then
                                Dim doc_id As Guid = DBCommon.GetDocumentIdByBylletin(agenda.BulletinType, agenda.IdBulletinUser)

                                ' Each bulletin works on its own copy of the shared cache, so
                                ' values set for one contact or item do not carry into the next.
                                Dim paramCache As InternalDS = paramCacheTemp.Copy()
                                Dim gen As New DocumentGenerator(doc_id, _ManProcID, _ManagerID, _ProcedureID, _DeptorID, _ActionID, Guid.Empty, False, False)
                                ' Parameters the bulletin template needs but the cache lacks are
                                ' merged in. Rows whose param_id is already in the cache keep the
                                ' cached value.
                                gen.PrepareParameters(doc_id)

                                For Each propRow As InternalDS.PropsRow In gen.Params
                                    If Not PropsBO.IsParamID(paramCache.Props, propRow.param_id) Then
                                        paramCache.Merge(New InternalDS.PropsRow() {propRow})
                                    End If
                                Next

                                ' The default view exposes only visible rows, ordered by
                                ' datasource and then dataname.
                                paramCache.Props.DefaultView.RowFilter = "visible=True"
                                paramCache.Props.DefaultView.Sort = "datasource,dataname"
                                SetParamsForCreditor(consultant_id, paramCache.Props)

                                SetParamsForAgendaAndRepr(_ManProcID, consultant_id, paramCache.Props, agenda, doc_id)

                                ' повестка собрания
                                Dim pr As InternalDS.PropsRow = PropsBO.FindPropsRow(paramCache.Props, Util.ConvertLongToGuid(300))

                                ' The row found through the id built from 300 receives the agenda
                                ' XML of the procedure's current assembly for this item position.
                                If pr IsNot Nothing Then

                                    Dim _asv As IAssemblyDocService = New AssemblyDocService, _
                                        asmid As Guid = AssemblyBO.GetCurrentAssemblyWithoutType(_ManProcID).assembly_id

                                    pr.value = _asv.GetXMLAgenda(asmid, iItem)
                                End If

                                list_document_id.Add(doc_id)
                                list_gen.Add(gen)
                                ' The props table is copied again when stored, so the list entry
                                ' does not share rows with paramCache.
                                list_params.Add(paramCache.Props.Copy())
                            End If
                        End If

                        iItem = iItem + 1
                    Next

                    ' Contacts with no recorded agenda numbers are not added, so a later call
                    ' processes them again.
                    If repr_list.Count > 0 Then
                        agendaParticipants.Add(consultant_id, repr_list)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Fills one props table per contact from the same template props, filling the creditor
        ''' fields and then the agenda and representative fields for each.
        ''' </summary>
        Public Shared Sub SetParamsForAgendaAndRepr(ByVal _ManProcID As Guid, _
            ByVal contactsId As ArrayList, _
            ByVal props As InternalDS, _
            ByVal agenda As AssemblyBO.AgendaItem, _
            ByVal document_id As Guid, _
            ByRef params As ArrayList, _
            ByRef contactsName As ArrayList)
            ' Each contact gets a fresh copy of props, and a snapshot is added to params. A
            ' contact that ContactBO does not find adds an empty name.
            ' params and contactsName line up with contactsId by index.
            Dim paramCacheTemp As InternalDS = props.Copy()

            For Each ctr As Object In contactsId
                Dim contact As Guid = CType(ctr, Guid)
                paramCacheTemp = props.Copy()
                contactsName.Add(SetParamsForCreditor(contact, paramCacheTemp.Props))
                SetParamsForAgendaAndRepr(_ManProcID, contact, paramCacheTemp.Props, agenda, document_id)
                params.Add(paramCacheTemp.Props.Copy())
            Next
        End Sub


        ''' <summary>
        ''' Параметры для пресс-релиза и сообщения о созыве собрания
        ''' </summary>
        ''' <param name="props"></param>
        ''' <param name="agenda"></param>
        ''' <param name="document_id"></param>
        ''' <remarks></remarks>
        Public Shared Sub SetParamsForAgendaAndRepr(ByVal _ManProcID As Guid, ByVal contact_id As Guid, _
            ByVal props As InternalDS.PropsDataTable, _
            ByVal agenda As AssemblyBO.AgendaItem, _
            ByVal document_id As Guid)
            ' Fills the agenda fields from the item when one is given. It fills the representative
            ' fields from the current assembly of the type implied by the document's group.
            Dim pr As InternalDS.PropsRow = Nothing

            If Not agenda Is Nothing Then
                ' A lookup that finds no row is skipped, so a template receives only the fields it
                ' declares.
                pr = PropsBO.FindPropsRowWithIntTail(props, "agenda.result", "result", "agenda")
                If Not pr Is Nothing Then pr.value = agenda.Result

                pr = PropsBO.FindPropsRowWithIntTail(props, "agenda.type", "type", "agenda")
                If Not pr Is Nothing Then pr.value = DBCommon.BulletinName(agenda.BulletinType, agenda.IdBulletinUser)

                pr = PropsBO.FindPropsRowWithIntTail(props, "agenda.number", "number", "agenda")
                If Not pr Is Nothing Then pr.value = agenda.Number

                pr = PropsBO.FindPropsRowWithIntTail(props, "agenda.name", "name", "agenda")
                If Not pr Is Nothing Then pr.value = agenda.Title

                pr = PropsBO.FindPropsRowWithIntTail(props, "agenda.table_variants", "table_variants", "agenda")
                If Not pr Is Nothing Then pr.value = AssemblyBO.GetAgendaVariants(agenda)
            End If

            ' Guid.Empty from GetCurrentAssemblyID means there is no current assembly of that
            ' type.
            Dim AType As AssemblyType = DocumentBO.GetAssemblyTypeByDocumentGroup(document_id)
            Dim _assembly_id As Guid = AssemblyBO.GetCurrentAssemblyID(_ManProcID, AType)

            ' Without a current assembly the representative fields are left untouched rather than
            ' cleared.
            If Not (_assembly_id = Guid.Empty) Then

                Dim representatives As AssemblyRepresentativeDS = New AssemblyAdapter(_assembly_id).Участники
                Dim repr_current As AssemblyRepresentativeDS.AssemblyRepresentativeRow = Nothing

                ' The first representative row for this contact with the vote flag set is used.
                ' Without one, the name, address, passport, document and status fields are set to
                ' empty strings.
                For Each candidate_repr As AssemblyRepresentativeDS.AssemblyRepresentativeRow In representatives.AssemblyRepresentative
                    If candidate_repr.repr_id = contact_id AndAlso candidate_repr._canvote Then
                        repr_current = candidate_repr
                        Exit For
                    End If
                Next

                pr = PropsBO.FindPropsRowWithIntTail(props, "representative.name", "name", "representative")
                If Not pr Is Nothing Then pr.value = If(repr_current IsNot Nothing, repr_current.name, "")

                pr = PropsBO.FindPropsRowWithIntTail(props, "representative.address", "address", "representative")
                If Not pr Is Nothing Then pr.value = If(repr_current IsNot Nothing, repr_current.address, "")

                pr = PropsBO.FindPropsRowWithIntTail(props, "representative.passport", "passport", "representative")
                If Not pr Is Nothing Then pr.value = If(repr_current IsNot Nothing, repr_current.passport, "")

                pr = PropsBO.FindPropsRowWithIntTail(props, "representative.document", "document", "representative")
                If Not pr Is Nothing Then pr.value = If(repr_current IsNot Nothing, repr_current.document, "")

                pr = PropsBO.FindPropsRowWithIntTail(props, "representative.status", "status", "representative")
                If Not pr Is Nothing Then pr.value = If(repr_current IsNot Nothing, AssemblyRepresentativeBO.GetTextStatus(CType(repr_current.status, StatusRepr), repr_current.custom_status), "")

                pr = PropsBO.FindPropsRowWithIntTail(props, "representative.summa", "summa", "representative")
                ' Sum and percent depend only on contact_id, not on whether a voting
                ' representative was found; an empty id gives empty strings.
                If Not pr Is Nothing Then pr.value = If(contact_id <> Guid.Empty, (Util.FormatCurrency(AssemblyBO.GetReprSumma(_ManProcID, _assembly_id, contact_id))), "")

                pr = PropsBO.FindPropsRowWithIntTail(props, "representative.percent", "percent", "representative")

                If Not pr Is Nothing Then
                    If (contact_id <> Guid.Empty) Then
                        Dim totalsArgs As New RegistryTotalsArgs(_ManProcID, Nothing)
                        ' The share is formatted with three decimals, so 0.12345 becomes 12.345%
                        ' in the current culture's format.
                        pr.value = FormatPercent(AssemblyRepresentativeBO.GetReprPercent(totalsArgs, _assembly_id, contact_id), 3, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                    Else
                        pr.value = ""
                    End If
                End If
            End If
        End Sub

#Region "Создание параметров (контактная информация)"
        ''' <summary>
        ''' Writes the contact into two rows. The row built from 316 gets an XML fragment with the
        ''' full name and id in CDATA sections, and its cdata flag is turned off. The row built from
        ''' 509 gets the plain full name, which is also returned. An unknown contact leaves both
        ''' rows untouched and returns an empty string.
        ''' </summary>
        Public Shared Function SetParamsForCreditor(ByVal contact_id As Guid, ByVal props As InternalDS.PropsDataTable) As String
            Dim creditor As String = String.Empty
            Dim pr As InternalDS.PropsRow = Nothing
            Dim contact As ContactDS = ContactBO.GetById(contact_id, Nothing, Nothing)

            If contact.Contact.Count > 0 Then
                Dim rw As ContactDS.ContactRow = contact.Contact(0)

                Dim xmlDoc As New XmlDocument, node As XmlNode
                node = xmlDoc.AppendChild(xmlDoc.CreateElement("Creditor"))
                ' Replacing "]]>" with "]] >" keeps a name from closing the CDATA section early,
                ' so "A]]>B" is stored as "A]] >B".
                node.AppendChild(xmlDoc.CreateElement("Name")).AppendChild( _
                    xmlDoc.CreateCDataSection(ContactBO.GetFullName(rw).Replace("]]>", "]] >")))
                creditor = ContactBO.GetFullName(rw)
                node.AppendChild(xmlDoc.CreateElement("ID")).AppendChild( _
                    xmlDoc.CreateCDataSection(rw.contact_id.ToString.Replace("]]>", "]] >")))

                pr = PropsBO.FindPropsRow(props, Util.ConvertLongToGuid(316))

                If Not pr Is Nothing Then
                    pr.value = xmlDoc.OuterXml
                    pr.cdata = False
                End If

                pr = PropsBO.FindPropsRow(props, Util.ConvertLongToGuid(509))
                If Not pr Is Nothing Then pr.value = creditor
            End If

            Return creditor
        End Function

#End Region

        ''' <summary>
        ''' Turns the HTML buffer of a numbered document into a Word file, then copies it to storage
        ''' or archives it compressed. The temporary HTML and Word files are deleted in every case.
        ''' </summary>
        Private Shared Function GenerateFooter( _
            ByVal _ManProcID As Guid, _
            ByVal content As Byte(), _
            ByVal gen As BaseGenerator, _
            ByVal copy_flag As Boolean, _
            ByVal _ManagerID As Guid, _
            ByVal _ProcedureID As Guid, _
            ByVal _ActionID As Guid, _
            ByVal _DocumentID As Guid, _
            ByVal _DeptorID As Guid, _
            ByVal _AuthorID As Guid, _
            ByVal _DateCreated As Date, _
            ByVal file_name As String, _
            ByVal doc_type As Integer, _
            ByVal gen_cont As String, _
            Optional ByVal isTrial As Boolean = False, _
            Optional ByVal isAddToOneFile As Boolean = False) As Guid
            ' The buffer is unescaped before saving, so the link to the file list is real markup
            ' in the saved HTML.
            PrepareContentDocWithNumbering(content)

            Dim supportfolder As String = gen.SupportFolderName, _
                htmlFile As String = GeneratorUtil.SaveDataDocumentToFolder( _
                    _ManagerID, _DocumentID, supportfolder, content, False, True), _
                fs As FileStream = Nothing, _
                file_word As String = Nothing
            Try


                ' When conversion returns no file, nothing is stored and Guid.Empty is returned.
                file_word = ComBO.HtmlToWord(htmlFile, False, False)

                If Not file_word Is Nothing Then
                    If copy_flag Then
                        Dim isReportAuOrFinAnalizDoc As Boolean = GeneratorUtil.IsReportAUOrFinAnalizDoc(_DocumentID)
                        ' Only a trial run of a report or financial analysis document that is
                        ' being added to one file is opened as PDF; that case returns before the
                        ' copy.
                        If isTrial Then
                            If isReportAuOrFinAnalizDoc Then
                                If isAddToOneFile Then
                                    ComBO.OpenDocumentInPDF(file_word)
                                    Return Guid.Empty
                                End If
                            End If
                        End If
                        CommonFM.CopyFileToStorage(_ManagerID, _ProcedureID, _DeptorID, _DocumentID, file_word, file_name, "doc")
                    Else
                        fs = File.OpenRead(file_word)

                        ' The array is sized from the stream length, with Length - 1 as the upper
                        ' bound, and is filled by a single Read call.
                        Dim filedata(CInt(fs.Length - 1)) As Byte
                        fs.Read(filedata, 0, filedata.Length)
                        fs.Close()

                        filedata = ZippedData.Compress(filedata)

                        ' file_name here is the name shown in the archive, not a path.
                        Return DocumentArchiveBO.Insert(_ManProcID, _ActionID, _DocumentID, _
                                                        _DateCreated, _DateCreated, file_name, doc_type, _
                                                        filedata, Text.Encoding.UTF8.GetBytes(gen_cont), True)
                    End If
                End If

            Finally
                If fs IsNot Nothing Then
                    fs.Close()
                End If

                ' The Finally block also runs on the early return after OpenDocumentInPDF, so the
                ' temp files are deleted there too.
                File.Delete(htmlFile)

                If file_word IsNot Nothing Then
                    File.Delete(file_word)
                End If
            End Try

            Return Guid.Empty
        End Function

#Region "Работа с XML-шаблоном для Повестки Собрания Кредиторов"

        'Подготавливает XML повестки собрания кредиторов, применяя XSL-шаблон к данным процедуры
        Public Shared Function GetDefaultAgendaXml(ByVal file_agenda As String, ByVal ManProcID As Guid) As XmlDocument
            ' Without an existing XSL file the result is an empty XmlDocument. Otherwise the
            ' procedure's action report XML is transformed to a string and parsed back, so the
            ' stylesheet must produce well-formed XML with one root.
            Dim xmlXslResult As New XmlDocument
            If (Not String.IsNullOrEmpty(file_agenda)) AndAlso (File.Exists(file_agenda)) Then
                Dim swXslResult As New System.IO.StringWriter
                Dim xslTransform As New Xsl.XslCompiledTransform()
                Dim xwXslResult As XmlWriter = New XmlTextWriter(swXslResult)

                xslTransform.Load(file_agenda, Nothing, New UserXmlResolver)

                xslTransform.Transform(OMGenerator.CreateActionReportXml(ManProcID, Guid.Empty, Guid.Empty), Nothing, xwXslResult)
                xmlXslResult.LoadXml(swXslResult.ToString)
            End If

            Return xmlXslResult
        End Function

        Public Shared Sub GeneratePetitionToCourtForOneOrMoreProcedure( _
            ByVal action_id As Guid, _
            ByVal document_id As Guid, _
            ByVal gen As BaseGenerator, _
            ByVal date_created As Date, _
            ByVal author_id As Guid, _
            ByVal document_name As String, _
            ByVal param As InternalDS.PropsDataTable, _
                  Optional ByVal isPDF As Boolean = False, _
                  Optional ByVal pdfFilePath As String = "", _
                  Optional ByVal isOneDoc As Boolean = False)

            Dim ManProcID As Guid = gen.ManProcID
            Dim ManagerID As Guid = gen.ManagerID
            Dim ProcedureID As Guid = gen.ProcedureID
            Dim DeptorID As Guid = gen.DeptorID

            ' Row 0 is read directly, so document_id must exist.
            Dim docrw As DocumentDS.DocumentRow = DocumentBO.GetById(document_id).Document(0)

            Try
                If Not gen.Params.Equals(param) Then
                    gen.Params.Clear()

                    If (param.DataSet IsNot Nothing) Then param.DataSet.AcceptChanges()
                    gen.Params.Merge(param)
                End If

                Dim file_name As String = GeneratorUtil.GenerateTmpFileName(document_name, True, GeneratorUtil.FileExtension.DOC)
                ' A window opens only for a single document and only for Word output. For PDF,
                ' opening depends on isOneDoc alone, after a successful conversion.
                Dim isShowOpenWindow As Boolean = isOneDoc And (Not isPDF)

                Dim genController As New OBVEVO.Reports.CS.ReportLib.GenerationController(gen.UserDocument, False, file_name, False)
                genController.Generate()

                If isPDF Then
                    ' The extension is appended here, so callers pass pdfFilePath without it:
                    ' "petition" becomes "petition.pdf".
                    pdfFilePath &= ".pdf"
                    If ComBO.TryConvertDocToPdf(file_name, pdfFilePath) Then
                        If isOneDoc Then
                            System.Diagnostics.Process.Start(pdfFilePath)
                        End If
                    End If
                Else
                    ' document_name is used as the destination path; the temp file is copied over
                    ' any existing file there and then deleted.
                    File.Copy(file_name, document_name, True)
                    File.Delete(file_name)
                    If isShowOpenWindow Then
                        System.Diagnostics.Process.Start(document_name)
                    End If
                End If

            Catch ex As IO.IOException
                Alert.ErrorMessage(Nothing, ex)

            Catch ex As UnauthorizedAccessException
                Alert.ErrorMessage(Nothing, ex)

            End Try
        End Sub
#End Region

#Region "Формирование документа со списком контактных лиц"

        ''' <summary>
        ''' Consumes the lists built by GenerateParamsForBulletins. docIndex walks them in step with
        ''' each participant's agenda numbers, in the dictionary's enumeration order, so the lists
        ''' must hold each participant's entries contiguously.
        ''' </summary>
        Public Shared Sub GenerateAndOpenPackageDocuments(ByVal manproc_id As Guid, _
                  ByVal manager_id As Guid, _
                  ByVal procedure_id As Guid, _
                  ByVal action_id As Guid, _
                  ByVal base_document_id As Guid, _
                  ByVal list_document_id As ArrayList, _
                  ByVal deptor_id As Guid, _
                  ByVal list_gen As ArrayList, _
                  ByVal date_created As Date, _
                  ByVal contacts As ArrayList, _
                  ByVal list_params As ArrayList, _
                  ByVal copy_flag As Boolean, _
                  ByVal author_id As Guid, _
                  ByVal agendaParticipants As Dictionary(Of Guid, List(Of String)))

            Dim listGenerate As New ArrayList
            Dim contentBrowser As String = String.Empty
            Dim doc As DocumentDS.DocumentRow = DocumentBO.GetById(base_document_id).Document(0)
            Dim docIndex As Integer = 0

            For Each participant As KeyValuePair(Of Guid, List(Of String)) In agendaParticipants
                Dim agendaNumbers As List(Of String) = participant.Value
                ' firstIndex marks where this participant's files start in listGenerate. One file
                ' is added per agenda number, so with participant A holding two numbers and B
                ' three, B's slice covers indices 2 to 4.
                Dim firstIndex As Integer = docIndex

                For Each agendaNumber As String In participant.Value
                    Dim documentId As Guid = CType(list_document_id(docIndex), Guid)
                    Dim gen As BaseGenerator = CType(list_gen(docIndex), BaseGenerator)

                    ' Each stored generator is refilled from its own props table before rendering.
                    gen.Params.Clear()
                    gen.Params.DataSet.Merge(list_params(docIndex))

                    Dim browserDocName As String = GeneratorUtil.GenerateTmpFileName(DocumentBO.GetById(documentId).Document(0).name, True, GeneratorUtil.FileExtension.DOC)
                    ' Generators with a user document render through GenerationController; the
                    ' others write their HTML buffer to the file. contentBrowser ends up holding
                    ' the content of the last document rendered.
                    If Not gen.UserDocument Is Nothing Then
                        contentBrowser = gen.UserDocument.ConvertToXmlDOM().InnerXml
                        Dim GenCont As New OBVEVO.Reports.CS.ReportLib.GenerationController(gen.UserDocument, False, browserDocName, False)
                        GenCont.Generate()
                    Else
                        Dim browser As New GenerationProgressHandler(gen)
                        Util.FlushContentToFile(gen.OutputBuffer(contentBrowser), browserDocName)
                    End If

                    listGenerate.Add(browserDocName)
                    docIndex += 1
                Next

                ' Without copy_flag, each participant's documents are merged into one Word file
                ' named after the contact and archived under the base document, with the content
                ' of the participant's last document.
                If Not copy_flag Then
                    ' The participant must resolve to a contact, since row 0 is read directly.
                    Dim contactName As String = ContactBO.GetFullName(ContactBO.GetById(participant.Key, Nothing, Nothing).Contact(0))
                    Dim docName As String = GetDocumentName(doc.name, contactName)
                    Dim packageFileName As String = GeneratorUtil.GenerateTmpFileName(docName, True, GeneratorUtil.FileExtension.DOC)
                    packageFileName = ComBO.MoreWordInSingle(packageFileName, listGenerate.GetRange(firstIndex, agendaNumbers.Count))

                    Dim fst As New FileStream(packageFileName, FileMode.Open, FileAccess.Read)
                    Dim docAsArray() As Byte
                    docAsArray = New BinaryReader(fst).ReadBytes(CInt(fst.Length))

                    docAsArray = ZippedData.Compress(docAsArray)

                    DocumentArchiveBO.Insert(manproc_id, action_id, base_document_id, date_created, _
                                             date_created, docName, doc.type, docAsArray, _
                                             Text.Encoding.UTF8.GetBytes(contentBrowser), True)
                End If
            Next

            ' After all participants are processed, every generated file from all of them is
            ' merged once and opened or saved through OpenWordDocPackage.
            OpenWordDocPackage(manproc_id, manager_id, procedure_id, DocumentBO.GetById(base_document_id).Document(0).name, _
                               base_document_id, deptor_id, listGenerate, copy_flag, False)
        End Sub

        ''' <summary>
        ''' Works in two modes. When contacts are not packaged and windows may be shown, each
        ''' contact goes through GenerateDocument and may be opened from the archive. Otherwise each
        ''' contact is rendered to a temp HTML file, archived unless copy_flag and isOpen are both
        ''' set, and the files may be merged into one package afterwards.
        ''' </summary>
        Public Shared Function GenerateDocumentForListContact( _
            ByVal manproc_id As Guid, _
            ByVal manager_id As Guid, _
            ByVal procedure_id As Guid, _
            ByVal action_id As Guid, _
            ByVal document_id As Guid, _
            ByVal deptor_id As Guid, _
            ByVal gen As BaseGenerator, _
            ByVal date_created As Date, _
            ByVal contacts As ArrayList, _
            ByVal params As ArrayList, _
            ByVal copy_flag As Boolean, _
            ByVal author_id As Guid, _
            ByVal isSomeContactInPackage As Boolean, _
            ByVal isOpen As Boolean, _
            Optional ByVal numDoc As Integer = 0, _
            Optional ByVal isShowOpenWindow As Boolean = True) As List(Of Guid)
            Dim newParamList As New List(Of Guid)

            Dim doc As DocumentDS.DocumentRow = DocumentBO.GetById(document_id).Document(0)
            Dim doc_id As Guid
            Dim browserFileName As String
            Dim newParamListBrowser As New ArrayList
            Dim contentBrowser As String = String.Empty

            For index As Integer = 0 To contacts.Count - 1

                ' isShowOpenWindow False also routes unpackaged contacts to the second mode.
                If Not isSomeContactInPackage AndAlso isShowOpenWindow Then
                    If contacts.Count = 1 Then
                        ' Nothing from GenerateDocument, when generation is aborted or an IO or
                        ' access error was caught, becomes Guid.Empty. With one contact, numDoc
                        ' picks which entry of params is used; with several, params lines up with
                        ' contacts by index.
                        doc_id = GenerationBO.GenerateDocument(action_id, document_id, gen, date_created, params(numDoc), copy_flag, author_id, CStr(contacts(0)), False, "").GetValueOrDefault()
                    Else
                        doc_id = GenerationBO.GenerateDocument(action_id, document_id, gen, date_created, params(index), copy_flag, author_id, CStr(contacts(index)), False, "").GetValueOrDefault()
                    End If
                    ' A document is opened only when it was archived, meaning copy_flag is off,
                    ' and isOpen and isShowOpenWindow are both set.
                    If Not copy_flag Then
                        If isOpen Then
                            If isShowOpenWindow Then
                                GenerationBO.OpenDocument(doc_id, False, False, False, "", gen.AuthorID)
                            End If
                        End If
                    End If
                    ' In this mode Guid.Empty entries from copied or failed generations are kept,
                    ' so the result lines up with contacts.
                    newParamList.Add(doc_id)
                Else
                    gen.Params.Clear()
                    gen.Params.DataSet.Merge(params(index))
                    ' browserFileName is the temp name with ".html" appended; it is the file
                    ' written, listed for the package and archived.
                    Dim browserDocName As String = GeneratorUtil.GenerateTmpFileName(doc.name, True, GeneratorUtil.FileExtension.HTML)
                    browserFileName = browserDocName & ".html"
                    If Not gen.UserDocument Is Nothing Then
                        contentBrowser = gen.UserDocument.ConvertToXmlDOM().InnerXml
                        Dim GenCont As New OBVEVO.Reports.CS.ReportLib.GenerationController(gen.UserDocument, False, browserFileName, False)
                        GenCont.Generate()
                    Else
                        ' Besides the HTML file, buffer-based generators write the logo files, the
                        ' manager's signature image and an image manifest under the same document
                        ' name.
                        Dim browser As New GenerationProgressHandler(gen)
                        Dim browserBuffer() As Byte = gen.OutputBuffer(contentBrowser)

                        ' сохранение файла
                        GeneratorUtil.WriteContentToFile(browserFileName, browserBuffer, False)

                        ' список файлов логотипа
                        Dim logoFiles As New ArrayList


                        ' запись логотипового файла в хранилище
                        GeneratorUtil.WriteLogo(manager_id, browserDocName, logoFiles)

                        ' запись изображения подписи менеджера в хранилище
                        GeneratorUtil.WriteManagerSignToDisk(manager_id, browserDocName)

                        ' запись файла со списком изображений документа
                        GeneratorUtil.WriteImageManifest(logoFiles, document_id, browserDocName, browserDocName)


                    End If


                    newParamListBrowser.Add(browserFileName)


                    ' The file is archived unless copy_flag and isOpen are both set. The archive
                    ' name combines the template name with the contact value as postfix, and only
                    ' archived documents add an id here.
                    If Not copy_flag OrElse Not isOpen Then
                        Dim fst As New FileStream(browserFileName, FileMode.Open, FileAccess.Read)

                        Dim docAsArray() As Byte
                        docAsArray = New BinaryReader(fst).ReadBytes(CInt(fst.Length))

                        docAsArray = ZippedData.Compress(docAsArray)

                        doc_id = DocumentArchiveBO.Insert(manproc_id, action_id, document_id, date_created, _
                                 date_created, GetDocumentName(doc.name, CStr(contacts(index))), doc.type, docAsArray, _
                                 Text.Encoding.UTF8.GetBytes(contentBrowser), True)

                        newParamList.Add(doc_id)

                    End If
                End If

            Next

            ' The collected HTML files are merged and opened or saved only when packaging was
            ' requested and isOpen and isShowOpenWindow are both set.
            If isSomeContactInPackage And isOpen Then
                If isShowOpenWindow Then
                    GenerationBO.OpenWordDocPackage(manproc_id, manager_id,
                          procedure_id, doc.name, document_id, deptor_id, newParamListBrowser, copy_flag, False)
                End If
            End If
            Return newParamList

        End Function

        ''' <summary>
        ''' Merges the given files into one document. Without copy_flag the merged temp file is
        ''' opened. With it, the user picks a location that defaults to a folder derived from the
        ''' document group, and the merged file is written there and opened.
        ''' </summary>
        Public Shared Sub OpenWordDocPackage(ByVal manproc_id As Guid, _
                                            ByVal manager_id As Guid, _
                                            ByVal procedure_id As Guid, _
                                            ByVal doc_name As String, _
                                            ByVal document_id As Guid, _
                                            ByVal deptor_id As Guid, _
                                            ByVal files As ArrayList, _
                                            ByVal copy_flag As Boolean, _
                                            Optional ByVal isTrial As Boolean = False)

            Dim browserDocOneFileName As String = GeneratorUtil.GenerateTmpFileName(GetDocumentName(doc_name, String.Empty), True, GeneratorUtil.FileExtension.HTML)


            If Not copy_flag Then
                GeneratorUtil.OpenWordDocument(ComBO.MoreWordInSingle(browserDocOneFileName, files), document_id, isTrial, False)
            Else
                Dim dirName As String = String.Empty
                Dim groupRow = DocumentGroupValuesBO.GetRowByDocumentId(document_id)

                If groupRow IsNot Nothing AndAlso DocumentGroupBO.DocumentsOnCommCreditors.Contains(groupRow.documentgroup_id) Then
                    dirName = "Комитет кредиторов"
                End If

                If groupRow IsNot Nothing AndAlso DocumentGroupBO.DocumentsOnWorkerCreditors.Contains(groupRow.documentgroup_id) Then
                    dirName = "Собрания работников"
                End If

                If groupRow IsNot Nothing Then
                    If DocumentGroupBO.DocumentOnAssembly.Contains(groupRow.documentgroup_id) OrElse DocumentGroupBO.DocumentsOnBuildings.Contains(groupRow.documentgroup_id) Then
                        dirName = "Собрания кредиторов"
                    End If
                End If

                ' The document whose id is built from 10565 overrides any group folder with the
                ' nested outgoing-correspondence folder.
                If document_id = Util.ConvertLongToGuid(10565) Then
                    dirName = "Корреспонденция\Исходящие"
                End If

                ' If the user cancels the selection, nothing is merged or opened.
                If CommonFM.SelectFileName(manager_id, procedure_id, deptor_id, document_id, GetDocumentName(doc_name, String.Empty), browserDocOneFileName, dirName, "doc") Then
                    ComBO.MoreWordInSingle(browserDocOneFileName, files)
                    ComBO.OpenWordDocument(browserDocOneFileName, False, False, False, False, False, "")
                End If
            End If
        End Sub

        ''' <summary>
        ''' Renders every entry of the three parallel lists and merges them into one document. With
        ''' copy_flag it is opened from the chosen location; otherwise it is archived under the base
        ''' document.
        ''' </summary>
        Public Shared Function GenerateMoreInSingleDocument(ByVal manproc_id As Guid, ByVal manager_id As Guid,
                  ByVal procedure_id As Guid, _
                  ByVal action_id As Guid, _
                  ByVal base_document_id As Guid, _
                  ByVal list_document_id As ArrayList, _
                  ByVal deptor_id As Guid, _
                  ByVal list_gen As ArrayList, _
                  ByVal date_created As Date, _
                  ByVal list_params As ArrayList, _
                  ByVal copy_flag As Boolean, _
                  ByVal author_id As Guid, _
                  Optional ByVal file_prefix As String = "") As Guid

            Dim doc As DocumentDS.DocumentRow = DocumentBO.GetById(base_document_id).Document(0)
            Dim doc_name As String = GetDocumentName(doc.name, file_prefix)

            Dim doc_type As Integer = doc.type, gen As BaseGenerator = Nothing, params As InternalDS.PropsDataTable = Nothing
            Dim listGenerate As New ArrayList
            Dim browserDocName As String = String.Empty

            Dim browserDocOneFileName As String = GeneratorUtil.GenerateTmpFileName(doc_name, True, GeneratorUtil.FileExtension.DOC)
            Dim content As String = String.Empty

            ' With copy_flag the save location is asked for before any rendering, and a cancelled
            ' dialog returns Guid.Empty with nothing generated. Without a prefix the suggested
            ' name is empty.
            If copy_flag Then
                Dim saveName As String = CStr(IIf(file_prefix = "", "", doc_name))
                Dim dirName As String = String.Empty
                Dim groupRow = DocumentGroupValuesBO.GetRowByDocumentId(base_document_id)

                If groupRow IsNot Nothing AndAlso DocumentGroupBO.DocumentsOnCommCreditors.Contains(groupRow.documentgroup_id) Then
                    dirName = "Комитет кредиторов"
                End If

                If groupRow IsNot Nothing AndAlso DocumentGroupBO.DocumentsOnWorkerCreditors.Contains(groupRow.documentgroup_id) Then
                    dirName = "Собрания работников"
                End If

                If groupRow IsNot Nothing Then
                    If DocumentGroupBO.DocumentOnAssembly.Contains(groupRow.documentgroup_id) OrElse DocumentGroupBO.DocumentsOnBuildings.Contains(groupRow.documentgroup_id) Then
                        dirName = "Собрания кредиторов"
                    End If
                End If
                If Not CommonFM.SelectFileName(manager_id, procedure_id, deptor_id, base_document_id, saveName, browserDocOneFileName, dirName, "doc") Then
                    Return Guid.Empty
                End If
            End If


            For index As Integer = 0 To list_document_id.Count - 1
                ' The entries of list_document_id are template ids; each temp file is named after
                ' its template.
                Dim contact As Guid = CType(list_document_id(index), Guid)
                gen = CType(list_gen(index), BaseGenerator)
                params = CType(list_params(index), InternalDS.PropsDataTable)

                gen.Params.Clear()
                gen.Params.DataSet.Merge(params)

                browserDocName = GeneratorUtil.GenerateTmpFileName(DocumentBO.GetById(contact).Document(0).name, True, GeneratorUtil.FileExtension.DOC)
                If Not gen.UserDocument Is Nothing Then
                    content = gen.UserDocument.ConvertToXmlDOM().InnerXml
                    Dim GenCont As New OBVEVO.Reports.CS.ReportLib.GenerationController(gen.UserDocument, False, browserDocName, False)
                    GenCont.Generate()
                Else
                    Dim browser As New GenerationProgressHandler(gen)
                    Dim browserBuffer() As Byte = gen.OutputBuffer(content)
                    Call Util.FlushContentToFile(browserBuffer, browserDocName)
                End If

                listGenerate.Add(browserDocName)
            Next

            If copy_flag Then
                ComBO.MoreWordInSingle(browserDocOneFileName, listGenerate)
                ComBO.OpenWordDocument(browserDocOneFileName, False, False, False, False, False, "")

                Return Guid.Empty
            Else
                ' MoreWordInSingle returns the merged file's path, which is read back, compressed
                ' and archived. content holds the XML of the last rendered document.
                browserDocOneFileName = ComBO.MoreWordInSingle(browserDocOneFileName, listGenerate)
                Dim fst2 As New FileStream(browserDocOneFileName, FileMode.Open, FileAccess.Read)

                Dim docAsArray2() As Byte
                docAsArray2 = New BinaryReader(fst2).ReadBytes(CInt(fst2.Length))

                docAsArray2 = ZippedData.Compress(docAsArray2)

                Return DocumentArchiveBO.Insert(manproc_id, _
                                                action_id, _
                                                base_document_id, _
                                                date_created, _
                                                date_created, _
                                                doc_name, _
                                                doc_type, _
                                                docAsArray2, _
                                                Text.Encoding.UTF8.GetBytes(content), _
                                                True)
            End If
        End Function

#End Region

        ''' <summary>
        ''' With a prefix the result is "name (prefix)", e.g. "Letter" and "Contact B" give "Letter
        ''' (Contact B)"; both forms pass through NormalizeFileName.
        ''' </summary>
        Public Shared Function GetDocumentName(ByVal name As String, ByVal prefix As String) As String
            If String.IsNullOrEmpty(prefix) Then
                Return Util.NormalizeFileName(name)
            Else
                Return Util.NormalizeFileName(String.Format("{0} ({1})", name, prefix))
            End If
        End Function

        ''' <summary>
        ''' Runs the same rendering loop without dialogs or archiving and returns the path of the
        ''' merged temp document.
        ''' </summary>
        Public Shared Function GenerateMoreInSingleDocument2(ByVal doc_name As String, _
                                                        ByVal list_document_id As ArrayList, _
                                                        ByVal list_gen As ArrayList, _
                                                        ByVal list_params As ArrayList, _
                                                        Optional ByVal file_prefix As String = "") As String

            Dim fileName As String = GeneratorUtil.GenerateTmpFileName(GetDocumentName(doc_name, file_prefix), True, GeneratorUtil.FileExtension.DOC)

            Dim textDocumentFiles As ArrayList = New ArrayList

            For index As Integer = 0 To list_document_id.Count - 1
                Dim contact As Guid = CType(list_document_id(index), Guid)
                Dim gen As BaseGenerator = CType(list_gen(index), BaseGenerator)
                Dim params As InternalDS.PropsDataTable = CType(list_params(index), InternalDS.PropsDataTable)

                Dim userContent As String = String.Empty
                gen.Params.Clear()
                gen.Params.DataSet.Merge(params)

                Dim textDocumentFile As String = GeneratorUtil.GenerateTmpFileName(DocumentBO.GetById(contact).Document(0).name, True, GeneratorUtil.FileExtension.DOC)

                If Not gen.UserDocument Is Nothing Then
                    userContent = gen.UserDocument.ConvertToXmlDOM().InnerXml
                    Dim GenCont As New OBVEVO.Reports.CS.ReportLib.GenerationController(gen.UserDocument, False, textDocumentFile, False)
                    GenCont.Generate()
                Else
                    Dim browser As New GenerationProgressHandler(gen)
                    Dim browserBuffer() As Byte = gen.OutputBuffer(userContent)
                    Call Util.FlushContentToFile(browserBuffer, textDocumentFile)
                End If

                textDocumentFiles.Add(textDocumentFile)
            Next

            Return ComBO.MoreWordInSingle(fileName, textDocumentFiles)
        End Function

#Region "Копирование документа во временный файл и открытие его в Word или Excel"
        ''' <summary>
        ''' Writes the buffer to a temporary HTML file, converts it to Excel, or to Word unless HTML
        ''' output is configured, and copies the result to the user's storage under DefaultName.
        ''' Both temp files are deleted afterwards.
        ''' </summary>
        Public Shared Sub CopyAndOpen( _
            ByVal manager_id As Guid, _
            ByVal procedure_id As Guid, _
            ByVal document_id As Guid, _
            ByVal deptor_id As Guid, _
            ByVal author_id As Guid, _
            ByVal content As Byte(), _
            ByVal isExcel As Boolean, _
            ByVal DefaultName As String, _
            Optional ByVal zipped_data As Boolean = False)

            Dim document_name As String = _
                GeneratorUtil.GenerateTmpFileName("TemporaryFile", _
                    True, GeneratorUtil.FileExtension.HTML)
            ' The last argument is Not isExcel, so the Word and Excel paths ask the saver for
            ' different handling of the same HTML.
            Dim htmlFile As String = _
                GeneratorUtil.SaveDataDocumentToFolder(manager_id, _
                    document_id, document_name, content, zipped_data, Not isExcel)

            Dim file_word_or_excel As String = String.Empty

            Try
                Dim ext As String

                If isExcel Then
                    file_word_or_excel = ComBO.HtmlToExcel(htmlFile, 0)
                    ext = "xls"
                Else
                    ' When HTML output is configured, the file to copy is the HTML file itself, so
                    ' the Finally block deletes the same path twice; File.Delete does not throw
                    ' for a file that is already gone.
                    file_word_or_excel = IIf(Settings.Instance.AGenerateDocsInHtml, htmlFile, ComBO.HtmlToWord(htmlFile, False, False)).ToString()
                    ext = "doc"
                End If

                ' A Nothing result from the converter skips the copy but still deletes the HTML
                ' file.
                If file_word_or_excel IsNot Nothing Then
                    CommonFM.CopyFileToStorage(manager_id, procedure_id, deptor_id, document_id, file_word_or_excel, DefaultName, ext)
                End If

            Finally
                File.Delete(htmlFile)

                If file_word_or_excel IsNot Nothing Then
                    File.Delete(file_word_or_excel)
                End If
            End Try
        End Sub
#End Region

#Region "Создание колонтитула(footer.html) для документа с нумерацией"
        ''' <summary>
        ''' Renders the template DocumentID with a new generator and writes it as footer.html into
        ''' the main document's support folder. With copy_flag, NameMainFile is the folder itself.
        ''' Otherwise it is a folder name under the temp folder, so "Notice_1" gives
        ''' TempFolder\Notice_1\footer.html.
        ''' </summary>
        Public Shared Sub GenerateFooter(ByVal DocumentID As Guid, ByVal ManProcID As Guid, ByVal ManagerID As Guid, ByVal ProcedureID As Guid, _
            ByVal DeptorID As Guid, ByVal NameMainFile As String, ByVal copy_flag As Boolean, ByVal date_created As Date, Optional isFooterRegistry As Boolean = False, _
            Optional ByVal isShowManagerSign As Boolean = False)
            Dim context As New GenerationContext
            Dim gen As BaseGenerator = New DocumentGenerator(DocumentID, ManProcID, ManagerID, ProcedureID, DeptorID, Guid.Empty, Guid.Empty, False, False)
            gen.FooterLinkName = NameMainFile
            gen.PrepareParameters(DocumentID)
            ' Registry footers get an extra visible parameter holding date_created as a short date
            ' followed by " г.".
            If isFooterRegistry Then
                gen.Params.AddPropsRow(DocumentID, "preconstructed", "registrynew.date", "Дата, на которую формируется новый реестр кредиторов", _
                                                     7, date_created.ToShortDateString + " г.", Util.ConvertLongToGuid(270), True, True)
            End If
            ' Unless the signature is requested, the manager_sign_min row is removed, so the
            ' footer renders without it.
            If Not isShowManagerSign Then

                Dim propsManagerSign As InternalDS.PropsRow
                propsManagerSign = (From p In gen.Params Where p.dataname = "manager_sign_min").FirstOrDefault()
                If Not IsNothing(propsManagerSign) Then
                    gen.Params.RemovePropsRow(propsManagerSign)

                End If
            End If
            context.paramCache.Merge(CType(gen.Params, InternalDS.PropsDataTable))
            context.paramCache.Props.DefaultView.RowFilter = "visible=True"
            context.paramCache.Props.DefaultView.Sort = "datasource,dataname"
            Dim sHtml As String = String.Empty
            Dim ContDoc As Byte()
            ContDoc = gen.OutputBuffer(sHtml)

            Dim sSupportFolderPath As String
            Dim sDocName As String = "footer"
            If copy_flag Then
                sSupportFolderPath = NameMainFile
                sSupportFolderPath = System.IO.Path.Combine(sSupportFolderPath, GeneratorUtil.SetHtmlExtension(sDocName))
            Else
                sSupportFolderPath = System.IO.Path.Combine(Settings.Instance.TempFolder, NameMainFile)
                sSupportFolderPath = System.IO.Path.Combine(sSupportFolderPath, GeneratorUtil.SetHtmlExtension(sDocName))
            End If
            ' The folder is created when missing. In GenerateDocument and GenerateDocument2 the
            ' footer is written before the main document is saved into the same folder.
            If Not (System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(sSupportFolderPath))) Then
                System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(sSupportFolderPath))
            End If
            ' The bytes are decoded with the system default encoding, passed to InsertWordXMLNS,
            ' and written with fileEncoding as DecodeHtmlBytes leaves it.
            Dim fileEncoding As System.Text.Encoding = Text.Encoding.Default
            Dim sHtmlUTF8 As String = GeneratorUtil.DecodeHtmlBytes(ContDoc, False, fileEncoding)
            GeneratorUtil.InsertWordXMLNS(sHtmlUTF8)
            GeneratorUtil.WriteTextToFile(sHtmlUTF8, fileEncoding, sSupportFolderPath)
        End Sub


        ''' <summary>
        ''' Restores two escaped fragments in the HTML: "&amp;lt;link" becomes "&lt;link", and a
        ''' closing filelist.xml quote followed by "&amp;gt;" becomes the quote followed by "&gt;".
        ''' The caller's array is zeroed, and the ByRef variable then points to newly encoded bytes,
        ''' so any other holder of the old array sees only zeros.
        ''' </summary>
        Public Shared Sub PrepareContentDocWithNumbering(ByRef content As Byte())
            Dim fileEncoding As System.Text.Encoding = Text.Encoding.Default
            ' The default encoding is used in both directions, so characters it cannot represent
            ' do not survive the round trip.
            Dim document As String = fileEncoding.GetString(content)
            document = document.Replace("&lt;link", "<link")
            document = document.Replace("filelist.xml""&gt;", "filelist.xml"">")
            Array.Clear(content, 0, content.Length)
            content = fileEncoding.GetBytes(document)
        End Sub

#End Region
    End Class
End Namespace
