/*
 * Produces documents from report templates and then stores each one as a compressed record,
 * exports it to a folder the user picks, or merges several into one Word file. The single-document
 * entry points (SaveDocument, RenderDocument, PrintOrSaveDocument) first copy the caller's field
 * table into the report's abjs table. They then branch on the template path's ending: two endings
 * are produced through ReportGenerator into a typed file path, and any other through the report's
 * byte rendering. The batch methods walk parallel ArrayLists of page ids, reports and field tables
 * by a shared index, render each entry to a temporary file and hand the collected paths to
 * WordDocumentHelper.MergeDocuments. GenerateGroupedDocuments and PrepareParticipantTables fill
 * those lists per participant and set row values through BuildMeetingXml and FillBulletinFields.
 */
using System;
using System.IO;
using System.Xml;
using System.Data;
using System.Linq;
using System.Xml.Xsl;
using System.Xml.XPath;
using System.Windows.Forms;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using System.Text;
using log4net;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using OBVEVO.Domain.CreditorMeetings;
using OBVEVO.Domain.Logs;
using AmaCore;
using App.Resources;
using App.Storage;
using App.Import;
using App.Elements;
using AppointmentSync;
using DataAccess;
using InternalDataSet = CreditorRegistry.InternalDataSet;
using FlagTable = CreditorRegistry.InternalDataSet.FlagTable;
using FlagRow2 = CreditorRegistry.InternalDataSet.FlagRow2;
using DocumentRow = CreditorRegistry.DocumentDataSet.DocumentRow;
using BulletinDraft = AppointmentSync.BulletinRepository.BulletinDraft;

namespace Reports
{
    /// <summary>
    /// Exposed to COM. Every member that does work is static; the constructor is the only instance
    /// member and it is empty.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class DocumentGenerator
    {
        /// <summary>
        /// Shared logger. Only GenerateDocument writes to it, once at entry.
        /// </summary>
        private static readonly ILog log = LogManager.GetLogger(typeof(DocumentGenerator));

        /// <summary>
        /// COM can only create a class that has a public parameterless constructor, so this one
        /// stays even though it does nothing.
        /// </summary>
        public DocumentGenerator()
        {

        }

        /// <summary>
        /// Loads the record by id and works only on its first row. If the page template's path has
        /// the spreadsheet ending, the row's values go to SaveToDestination. Otherwise the method
        /// builds the file through the record's procedure and writes an audit entry. The three
        /// option flags and outputPath reach only GenerateDocumentFile, and userId is used only for
        /// the audit entry.
        /// </summary>
        public static void GenerateDocument(Guid recordId, bool firstOption = false, bool secondOption = false, bool thirdOption = false, string outputPath = "", Guid userId = default(Guid))
        {
            log.Debug(StringTable.bkH());

            // список документов для формирования
            CreditorRegistry.P records = RecordGateway.LoadRecord(recordId);
            // When the count checked here is zero, the method returns without doing anything and
            // without an error.
            if (records.A.g > 0)
            {
                CreditorRegistry.P.eun record = records.A[0];
                // The template path's ending selects the spreadsheet branch.
                if (PageGateway.LoadPagesById(record.b).DocumentTable[0].Path.EndsWith(StringTable.bkh()))
                {
                    // This branch writes no audit entry. Only the non-spreadsheet branch below
                    // records one.
                    DocumentExporter.SaveToDestination(record.F, record.E, record.G, StringTable.ao(), true);
                }
                else
                {
                    // The procedure is resolved through the record's a value, and its first row's
                    // A value is passed as the first argument. The returned string becomes the
                    // text of the audit entry that follows.
                    string text = DocumentExporter.GenerateDocumentFile(DataSync.ProcedureService.LoadByIdentifier(record.a).A[0].A, record.b, record.F, record.E, record.G, StringTable.ao(), true, firstOption, secondOption, thirdOption, outputPath);
                    // new Guid() is Guid.Empty, so no related object id is recorded with this
                    // audit entry.
                    App.Data4.AuditStore.A(record.a, userId, record.F, text, new Guid(), ActionType.GenerateDocument, SectionType.Documents, StringTable.asG());
                }
            }
        }

        /// <summary>
        /// Returns the id of the inserted record when the document is stored. It returns Guid.Empty
        /// after most folder exports, and null when a ReportGenerator call returns true or when an
        /// I/O or access exception is caught and shown. Other exceptions propagate to the caller.
        /// GenerateDocumentBatch turns a null result into Guid.Empty.
        /// </summary>
        public static Guid? SaveDocument(Guid parentId, Guid pageId, ReportBase report, DateTime documentDate, FlagTable fields, bool saveToFolder, Guid accountId, string title = "", bool processTrackedOnly = false, string fileName = "")
        {
            // These four ids are read from the report once. Each branch below passes them on to
            // the path prompt or to the record insert.
            Guid objectId = report.abjx;
            Guid query = report.RecordId;
            Guid documentCreatorId = report.GetPrimaryGuid();
            Guid column = report.abks;

            // flag is true when the caller supplied a file name. In that case the name is used as
            // given: it is neither derived from the page title nor given a date suffix.
            bool flag = !String.IsNullOrEmpty(fileName);
            DocumentRow page = PageGateway.LoadPagesById(pageId).DocumentTable[0];


            // Titles longer than 100 characters are cut to their first 100. For example, a
            // 130-character title loses its last 30 characters. The title only matters when no
            // file name was supplied.
            if (title.Length > 100)
            {
                title = title.Remove(100, title.Length - 100);
            }
            if (!flag)
            {
                fileName = FormatDocumentTitle(page.Title, title);
            }
            // Rows linked to the page are loaded. If any of them has an a value equal to
            // GuidFromLong(3L), a derived name gets a separator and today's short date appended,
            // for example "Title" becomes "Title" + separator + date.
            CreditorRegistry.q.euy linked = RecordLoader.LoadByGuid(page.Id).A;
            if (linked.J > 0 && linked.FirstOrDefault(item => item.a == CommonHelpers.GuidFromLong(3L)) != null && !flag)
            {
                fileName += StringTable.Vi() + DateTime.Now.ToShortDateString();
            }



            // The page's position is captured here so it can be stored with the inserted record.
            int position = page.Position;
            // The caller's rows replace the report's rows, unless the two tables are equal by
            // Equals.
            if (!report.abjs.Equals(fields))
            {
                report.abjs.Clear();
                if (fields.DataSet != null)
                {
                    // AcceptChanges commits pending changes in the caller's whole DataSet.
                    // DataTable.Merge keeps each row's state, so this makes the merged rows arrive
                    // unchanged instead of added or modified.
                    fields.DataSet.AcceptChanges();
                }
                report.abjs.Merge(fields);
            }
            // Each return inside the try sets result first, so the catch blocks only need to set
            // it to null.
            Guid? result;
            try
            {
                // First template kind. ReportGenerator writes the document to a file, and the
                // file's contents are then exported or stored.
                if (page.Path.EndsWith(StringTable.bkI()))
                {
                    string text = string.Empty;

                    // Folder mode stores nothing. The document is written straight to a path the
                    // user confirms.
                    if (saveToFolder)
                    {
                        // The subfolder is chosen by the page kind. The checks run in order and a
                        // later match overwrites an earlier one, so the Legacy/Excluded name wins
                        // over the Reserved name, which wins over the System name. If nothing
                        // matches, the name stays empty.
                        string folderName = string.Empty;

                        CreditorRegistry.q.euz pageKind = RecordLoader.FindRowByGuid(pageId);
                        if (pageKind != null && RecordQueries.SystemGuids.Contains(pageKind.a))
                        {
                            folderName = StringTable.aKL();
                        }
                        if (pageKind != null && RecordQueries.ReservedGuids.Contains(pageKind.a))
                        {
                            folderName = StringTable.aKl();
                        }
                        if (pageKind != null && (RecordQueries.LegacyGuids.Contains(pageKind.a) || RecordQueries.ExcludedGuids.Contains(pageKind.a)))
                        {
                            folderName = StringTable.aKk();
                        }

                        // Returns null only when the path prompt succeeds and
                        // ReportGenerator.Confirm returns true. Any other outcome, including a
                        // cancelled prompt, returns Guid.Empty.
                        if (PathHelper2.PromptSavePath(query, documentCreatorId, column, pageId, fileName, ref text, folderName, StringTable.bki())
                            && new ReportGenerator((IComNode)report.abjw, false, text).Confirm())
                        {
                            result = default(Guid?);
                            return result;
                        }
                        result = new Guid?(Guid.Empty);
                        return result;
                    }
                    else
                    {
                        // Non-folder mode writes to a temporary typed path. Here a true result
                        // from Confirm is treated as a failure and ends with a null result.
                        text = DocumentExporter.BuildTypedFilePath(fileName, true, DocumentExporter.FileKind.Temporary);
                        bool failed = new ReportGenerator((IComNode)report.abjw, false, text, false).Confirm();
                        if (failed)
                        {
                            result = default(Guid?);
                            return result;
                        }
                        // The report's XML is captured after generation and stored alongside the
                        // file bytes.
                        string innerXml = report.abjw.ToXml().InnerXml;
                        // Interaction.IIf is an ordinary method, so both of its arguments are
                        // evaluated first. ExportPdf therefore runs whatever the UseMailSsl
                        // setting is, and the setting only chooses whether the stored file is the
                        // generated file or the PDF.
                        text = (Interaction.IIf(AppConfig.k().UseMailSsl, text, WordDocumentHelper.ExportPdf(text, false, false))).ToString();
                        // The whole file is read into memory. The cast to int limits files to
                        // int.MaxValue bytes.
                        FileStream fileStream = new FileStream(text, FileMode.Open, FileAccess.Read);
                        byte[] array = new BinaryReader(fileStream).ReadBytes((int)fileStream.Length);
                        // Files of this kind are compressed before the insert. The spreadsheet
                        // branch below stores its bytes uncompressed and passes false as the last
                        // flag.
                        array = ZipHelper.Compress(array);
                        result = new Guid?(RecordGateway.InsertRecord(objectId, parentId, pageId, documentDate, documentDate, fileName, (long)position, array, Encoding.UTF8.GetBytes(innerXml), true));
                    }
                }
                else if (page.Path.EndsWith(StringTable.bkh()))
                {
                    // Spreadsheet template. It works like the branch above, but it uses no
                    // page-kind subfolder, a different prompt argument and the Backup file kind,
                    // and it stores the raw bytes.
                    string excelFile = string.Empty;
                    if (saveToFolder)
                    {
                        // Same return convention as the first branch: null after a successful
                        // prompt combined with Confirm returning true, and Guid.Empty otherwise.
                        if (PathHelper2.PromptSavePath(query, documentCreatorId, column, pageId, fileName, ref excelFile, string.Empty, StringTable.bkJ())
                            && new ReportGenerator((IComNode)report.abjw, false, excelFile).Confirm())
                        {
                            result = default(Guid?);
                            return result;
                        }
                        result = new Guid?(Guid.Empty);
                        return result;
                    }
                    else
                    {
                        excelFile = DocumentExporter.BuildTypedFilePath(fileName, true, DocumentExporter.FileKind.Backup);
                        bool failed = new ReportGenerator((IComNode)report.abjw, false, excelFile, false).Confirm();
                        if (failed)
                        {
                            result = default(Guid?);
                            return result;
                        }
                        // Captured after generation so that the stored XML matches the produced
                        // file.
                        string innerXml2 = report.abjw.ToXml().InnerXml;
                        FileStream fileStream2 = new FileStream(excelFile, FileMode.Open, FileAccess.Read);
                        byte[] array2 = new BinaryReader(fileStream2).ReadBytes((int)fileStream2.Length);
                        fileStream2.Close();
                        // The stream is closed before the insert, and the content is stored
                        // without compression.
                        result = new Guid?(RecordGateway.InsertRecord(objectId, parentId, pageId, documentDate, documentDate, fileName, (long)position, array2, Encoding.UTF8.GetBytes(innerXml2), false));
                    }
                }
                else
                {
                    // Any other template path is rendered to bytes. The ref argument receives the
                    // HTML text, which is later stored as the record's XML payload.
                    string html = string.Empty;
                    byte[] array3 = report.RenderToBytes(ref html);
                    // Known products take a two-step route. First a companion HTML report of type
                    // GuidFromLong(341L) is written into the report's output folder, then
                    // ConvertAndStore converts the main content to PDF and stores or exports it.
                    if (ReportBase.IsKnownProduct(pageId))
                    {
                        // saveToFolder is passed as absoluteFolder. In folder mode the output
                        // folder is used as it is; otherwise it is combined under the configured
                        // temp folder.
                        ExportReportHtml(CommonHelpers.GuidFromLong(341L), objectId, query, documentCreatorId, column, report.GetOutputFolder(), saveToFolder, DateTime.Now, false, false);
                        // processFile is passed as false, so ConvertAndStore never takes its
                        // ProcessFile branch from here. In folder mode it returns Guid.Empty.
                        result = new Guid?(ConvertAndStore(objectId, array3, report, saveToFolder, query, documentCreatorId, parentId, pageId, column, accountId, documentDate, fileName, position, html, processTrackedOnly, false));
                    }
                    else if (saveToFolder)
                    {
                        // In folder mode the bytes are published as a non-spreadsheet document
                        // without the archive flag, and nothing is stored.
                        PublishDocument(query, documentCreatorId, pageId, column, accountId, array3, false, fileName, false);
                        result = new Guid?(Guid.Empty);
                    }
                    else
                    {
                        // The compressed bytes are stored, with the rendered HTML kept as UTF-8
                        // bytes.
                        array3 = ZipHelper.Compress(array3);
                        result = new Guid?(RecordGateway.InsertRecord(objectId, parentId, pageId, documentDate, documentDate, fileName, (long)position, array3, Encoding.UTF8.GetBytes(html), true));
                    }
                }
            }
            catch (IOException ex)
            {
                // The ProjectData calls keep the Visual Basic Err object in step with the
                // exception. The exception is shown to the user and swallowed, and the method
                // returns null.
                ProjectData.SetProjectError(ex);
                IOException ex2 = ex;
                MessageDisplay.ShowException(null, ex2);
                result = default(Guid?);
                ProjectData.ClearProjectError();
            }
            catch (UnauthorizedAccessException ex3)
            {
                ProjectData.SetProjectError(ex3);
                UnauthorizedAccessException ex4 = ex3;
                MessageDisplay.ShowException(null, ex4);
                result = default(Guid?);
                ProjectData.ClearProjectError();
            }
            // Only reached after a branch that assigned result, or after a catch block.
            return result;
        }

        /// <summary>
        /// Renders a single document and returns the path of the file it produced, without storing
        /// a record. It returns null on a generation failure or a caught I/O or access exception.
        /// The application argument is handed to BuildAndArchiveWithArgs, so a batch caller such as
        /// RenderDocuments can reuse one COM instance for many documents.
        /// </summary>
        public static string RenderDocument(DocumentRow page, ReportBase report, FlagTable fields, string title = "", string fileName = "", object application = null)
        {
            // Only the record and creator ids reach the export calls below. objectId and column
            // are used only by the HTML companion export.
            Guid objectId = report.abjx;
            Guid recordId = report.RecordId;
            Guid documentCreatorId = report.GetPrimaryGuid();
            Guid column = report.abks;

            // Same 100-character cut as in SaveDocument. Here it runs before the file-name check,
            // which gives the same result.
            if (title.Length > 100)
            {
                title = title.Remove(100, title.Length - 100);
            }

            // A supplied file name is used as given and is never date-suffixed.
            bool flag = !String.IsNullOrEmpty(fileName);
            if (!flag)
            {
                fileName = FormatDocumentTitle(page.Title, title);
            }

            // Same date-suffix rule as SaveDocument, tested with Any instead of a count.
            CreditorRegistry.q.euy linked = RecordLoader.LoadByGuid(page.Id).A;
            if (linked.Any() && linked.FirstOrDefault(item => item.a == CommonHelpers.GuidFromLong(3L)) != null && !flag)
            {
                fileName += StringTable.Vi() + DateTime.Now.ToShortDateString();
            }

            // Добавляем в дата сет ключи
            if (!report.abjs.Equals(fields))
            {
                report.abjs.Clear();
                if (fields.DataSet != null)
                {
                    fields.DataSet.AcceptChanges();
                }
                report.abjs.Merge(fields);
            }
            string result;
            try
            {
                // The two file-based kinds return the temporary path written by ReportGenerator. A
                // true result from Confirm means failure and yields null.
                if (page.Path.EndsWith(StringTable.bkI()))
                {
                    // Формируем выходной Word документ
                    string text = DocumentExporter.BuildTypedFilePath(fileName, true, DocumentExporter.FileKind.Temporary);
                    bool failed = new ReportGenerator((IComNode)report.abjw, false, text, false).Confirm();
                    if (failed)
                    {
                        result = null;
                        return result;
                    }
                    result = text;
                    return result;
                }
                else if (page.Path.EndsWith(StringTable.bkh()))
                {
                    // Формируем выходной Excel документ
                    string text2 = DocumentExporter.BuildTypedFilePath(fileName, true, DocumentExporter.FileKind.Backup);
                    bool failed = new ReportGenerator((IComNode)report.abjw, false, text2, false).Confirm();
                    if (failed)
                    {
                        result = null;
                        return result;
                    }
                    result = text2;
                    return result;
                }
                else
                {
                    // Other templates are rendered to bytes. The HTML text returned through ref is
                    // not used further in this method.
                    string text3 = string.Empty;
                    byte[] pdfBytes = report.RenderToBytes(ref text3);
                    // For known products the companion HTML is written under the temp folder,
                    // because absoluteFolder is false. The tokens are replaced in the bytes before
                    // they are archived.
                    if (ReportBase.IsKnownProduct(page.Id))
                    {
                        ExportReportHtml(CommonHelpers.GuidFromLong(341L), objectId, recordId, documentCreatorId, column, report.GetOutputFolder(), false, DateTime.Now, false, false);
                        ReplaceTokens(ref pdfBytes);
                    }
                    // The returned string is the path of the archived output. Passing false and
                    // true follows the non-spreadsheet archive call used in PublishDocument.
                    result = DocumentExporter.BuildAndArchiveWithArgs(recordId, page.Id, report.GetOutputFolder(), pdfBytes, false, true, RuntimeHelpers.GetObjectValue(application));
                    return result;
                }
            }
            catch (IOException ex)
            {
                // The exception is shown to the user and swallowed, and the caller gets null
                // instead of a path.
                ProjectData.SetProjectError(ex);
                IOException ex2 = ex;
                MessageDisplay.ShowException(null, ex2);
                result = null;
                ProjectData.ClearProjectError();
                return result;
            }
            catch (UnauthorizedAccessException ex3)
            {
                ProjectData.SetProjectError(ex3);
                UnauthorizedAccessException ex4 = ex3;
                MessageDisplay.ShowException(null, ex4);
                result = null;
                ProjectData.ClearProjectError();
                return result;
            }
        }

        /// <summary>
        /// Copies a produced file to a location the user picks. The suggested name is the source
        /// name with invalid characters removed, and the start folder is the page's resolved output
        /// folder. For example, with C:\t\a.docx the dialog suggests a cleaned "a" with extension
        /// ".docx". Choosing a path copies the file with overwrite and returns the new path;
        /// cancelling returns the source path unchanged.
        /// </summary>
        public static string BuildOutputPath(string sourceFile, Guid pageId, Guid recordId, Guid creatorId, Guid columnId)
        {
            string extension = Path.GetExtension(sourceFile);
            string text = StripInvalidCharacters(Path.GetFileNameWithoutExtension(sourceFile));
            // Resolving the folder can create the page-kind subfolder on disk, even if the user
            // later cancels the dialog.
            string text2 = ResolveOutputFolder(pageId, recordId, creatorId, columnId);
            string text3 = PromptSavePath(text, extension, text2);
            string result;
            // PromptSavePath returns null on cancel, so a null or blank value falls back to the
            // original file.
            if (!String.IsNullOrWhiteSpace(text3))
            {
                File.Copy(sourceFile, text3, true);
                result = text3;
            }
            else
            {
                result = sourceFile;
            }
            return result;
        }

        /// <summary>
        /// Removes the text of the first regex match and every other occurrence of that same text.
        /// Other substrings that the pattern would match differently are kept. For example, if the
        /// first match is "ab", then "xabyab" becomes "xy". Null and empty input are returned
        /// unchanged.
        /// </summary>
        public static string StripInvalidCharacters(string name)
        {
            string result;
            if (string.IsNullOrEmpty(name))
            {
                result = name;
            }
            else
            {
                // The pattern comes from the string table and is applied as given.
                string pattern = StringTable.bkj();
                Match match = Regex.Match(name, pattern);
                if (match == null || string.IsNullOrEmpty(match.Value))
                {
                    result = name;
                }
                else
                {
                    // String.Replace removes every occurrence of the matched text, not only the
                    // position where it matched.
                    result = name.Replace(match.Value, string.Empty);
                }
            }
            return result;
        }

        /// <summary>
        /// Shows a modal save dialog, which needs a UI thread, and returns the chosen full path. It
        /// returns null when the user cancels, or when the chosen name has no extension and none
        /// was supplied. If the chosen name lacks an extension, the supplied one is added through
        /// the string-table format.
        /// </summary>
        public static string PromptSavePath(string fileName, string extension, string initialDirectory = null)
        {
            string result;

            // The using block disposes the dialog on every path out, including the early returns
            // inside it.
            using (SaveFileDialog saveFileDialog = new SaveFileDialog())
            {
                // CheckPathExists makes the dialog reject folders that do not exist, so the
                // returned path's directory exists when the dialog closes.
                saveFileDialog.CheckPathExists = true;
                // The default extension and filter are set only when an extension is given.
                // Otherwise the dialog shows its own defaults.
                if (!String.IsNullOrEmpty(extension))
                {
                    saveFileDialog.DefaultExt = extension;
                    saveFileDialog.Filter = String.Format(StringTable.bkK(), extension);
                }
                // An initial directory that does not exist is ignored instead of being passed to
                // the dialog.
                if (!String.IsNullOrEmpty(initialDirectory) && Directory.Exists(initialDirectory))
                {
                    saveFileDialog.InitialDirectory = initialDirectory;
                }
                if (!String.IsNullOrEmpty(fileName))
                {
                    saveFileDialog.FileName = fileName;
                }
                if (saveFileDialog.ShowDialog() == DialogResult.OK)
                {
                    // A user can type a name with no extension. The caller's extension then
                    // completes it, and when the caller gave none the result is null.
                    if (String.IsNullOrEmpty(Path.GetExtension(saveFileDialog.FileName)))
                    {
                        if (String.IsNullOrEmpty(extension))
                        {
                            result = null;
                            return result;
                        }
                        // The chosen name is trimmed before it is combined with the extension.
                        result = String.Format(StringTable.aVJ(), saveFileDialog.FileName.Trim(), extension);
                        return result;
                    }
                    else
                    {
                        result = saveFileDialog.FileName;
                        return result;
                    }
                }
            }
            // Reached only when the dialog did not return OK.
            result = null;
            return result;
        }

        /// <summary>
        /// Starts from the document path for the record, creator and column, adds a subfolder
        /// chosen by the page kind, and creates that subfolder if it is missing. The checks run in
        /// order and later matches overwrite earlier ones: the image kind wins over all, then the
        /// Legacy/Excluded/folder kinds, then Reserved, then System.
        /// </summary>
        private static string ResolveOutputFolder(Guid pageId, Guid recordId, Guid creatorId, Guid columnId)
        {
            string result = DocumentPaths.GetDocumentPath(recordId, creatorId, columnId, null);
            string path = string.Empty;

            // An unknown page leaves the subfolder empty, and the base document path is returned
            // as it is.
            CreditorRegistry.q.euz pageKind = RecordLoader.FindRowByGuid(pageId);
            if (pageKind != null)
            {
                if (RecordQueries.SystemGuids.Contains(pageKind.a))
                {
                    path = StringTable.aKL();
                }
                if (RecordQueries.ReservedGuids.Contains(pageKind.a))
                {
                    path = StringTable.aKl();
                }
                // Unlike the other copies of this check in this class, it also accepts pages that
                // PathHelper2.IsFolderKind reports true for.
                if (RecordQueries.LegacyGuids.Contains(pageKind.a) || RecordQueries.ExcludedGuids.Contains(pageKind.a) || PathHelper2.IsFolderKind(pageId))
                {
                    path = StringTable.aKk();
                }
                if (PathHelper2.IsImageKind(pageId))
                {
                    path = StringTable.aKM();
                }
            }

            // The folder is created only when a subfolder was chosen. The base path itself is
            // returned without any existence check.
            if (!string.IsNullOrEmpty(path))
            {
                result = Path.Combine(result, path);
                if (!Directory.Exists(result))
                {
                    Directory.CreateDirectory(result);
                }
            }
            return result;
        }

        /// <summary>
        /// Renders one document per title and returns the paths that were produced. fieldTables
        /// runs in parallel with titles and needs at least as many entries. Renders that return
        /// null or empty are left out, so the list can be shorter than titles. An empty titles
        /// array gives an empty list.
        /// </summary>
        public static IList<string> RenderDocuments(DocumentRow page, ReportBase report, string[] titles, ArrayList fieldTables)
        {
            // titles.Count() uses LINQ on the array and equals its Length.
            int value = titles.Count();
            List<string> list = new List<string>();
            // One COM object is shared by all renders. It is created only when UseMailSsl is off,
            // and otherwise stays null and is passed through as null.
            object obj = null;
            try
            {
                if (!AppConfig.k().UseMailSsl)
                {
                    obj = RuntimeHelpers.GetObjectValue(Interaction.CreateObject(StringTable.bKA(), StringTable.ao()));
                }
                // checked arithmetic cannot overflow here, because Count is at least zero. With
                // zero titles num is -1 and the loop body never runs.
                int num = checked(value - 1);

                for (int i = 0; i <= num; i++)
                {

                    // The title is formatted once here and passed as the file name, so
                    // RenderDocument skips its own formatting and its date suffix.
                    string text = FormatDocumentTitle(page.Title, titles[i]);
                    // Each document gets its own stamped output folder on the shared report, set
                    // before rendering so the archive step writes into it.
                    report.SetOutputFolder(DocumentExporter.BuildStampedPath(text, true));
                    // The image path is written into this entry's field table before
                    // RenderDocument merges that table into the report. Doing it in the other
                    // order would leave the old value in the report.
                    ApplyImagePath(report, RuntimeHelpers.GetObjectValue(fieldTables[i]));
                    string text2 = RenderDocument(page, report, (FlagTable)fieldTables[i], StringTable.ao(), text, RuntimeHelpers.GetObjectValue(obj));
                    if (!string.IsNullOrEmpty(text2))
                    {
                        list.Add(text2);
                    }
                }
            }
            finally
            {
                // The finally block releases the COM object even when a render throws.
                if (obj != null)
                {
                    try
                    {
                        // The method named in the string table is called without arguments before
                        // the object is released. Any exception from that call is swallowed, so
                        // the release below still runs.
                        NewLateBinding.LateCall(obj, null, StringTable.BuG(),
                            (Object[]) new Object[0], 
                            (string[]) null, 
                            (Type[]) null, 
                            (Boolean[]) null, 
                            true);
                    }
                    catch (Exception projectError)
                    {
                        ProjectData.SetProjectError(projectError);
                        ProjectData.ClearProjectError();
                    }
                    // ReleaseComObject drops the runtime's reference so the external process can
                    // end. Setting obj to null afterwards keeps it from being used again.
                    Marshal.ReleaseComObject(RuntimeHelpers.GetObjectValue(obj));
                }
                obj = null;
            }
            return list;
        }

        /// <summary>
        /// Sets the c value of the first row whose B equals the string-table key, comparing in
        /// binary, case-sensitive mode, to the report's item image path. If no row matches, nothing
        /// changes.
        /// </summary>
        private static void ApplyImagePath(ReportBase report, object fields)
        {
            FlagTable table = (FlagTable)fields;
            FlagRow2 row = table.FirstOrDefault(item => Operators.CompareString(item.B, StringTable.bnC(), false) == 0);
            if (row != null)
            {
                row.c = report.GetItemImagePath();
            }
        }

        /// <summary>
        /// Renders each report into its own temporary file named after its page title and merges
        /// all the files into one document named from the title and suffix. It returns the path
        /// given back by WordDocumentHelper.MergeDocuments. pageIds, reports and fieldTables are
        /// parallel lists read by the same index.
        /// </summary>
        public static string MergeDocuments(string title, ArrayList pageIds, ArrayList reports, ArrayList fieldTables, string suffix = "")
        {
            // The target path is built before the loop, so it does not depend on the per-item
            // renders.
            string text = DocumentExporter.BuildTypedFilePath(FormatDocumentTitle(title, suffix), true, DocumentExporter.FileKind.Temporary);
            ArrayList arrayList = new ArrayList();


            int num = checked(pageIds.Count - 1);

            for (int i = 0; i <= num; i++)
            {
                object obj = pageIds[i];
                // A null entry becomes Guid.Empty, which is then looked up like any other page id.
                Guid pageId = (obj == null) ? default(Guid) : ((Guid)obj);
                ReportBase report = (ReportBase)reports[i];
                FlagTable fields = (FlagTable)fieldTables[i];
                string value = string.Empty;
                // The report's rows are cleared and the item's rows merged in through the table's
                // DataSet, so they land in the table with the matching name. Unlike SaveDocument,
                // no AcceptChanges is done first.
                report.abjs.Clear();
                report.abjs.DataSet.Merge(fields);
                // Each item's file name comes from its own page's title, not from the merged
                // title.
                string text2 = DocumentExporter.BuildTypedFilePath(PageGateway.LoadPagesById(pageId).DocumentTable[0].Title, true, DocumentExporter.FileKind.Temporary);
                // Reports with an abjw object are produced through ReportGenerator. The others are
                // rendered to bytes and written directly to the path.
                if (report.abjw != null)
                {
                    value = report.abjw.ToXml().InnerXml;
                    new ReportGenerator((IComNode)report.abjw, false, text2, false).Confirm();
                }
                else
                {
                    new ProgressPresenter(report);
                    CommonHelpers.WriteBytesToFile(report.RenderToBytes(ref value), text2);
                }
                arrayList.Add(text2);
            }
            // The order of the files in the merged document follows the order of pageIds.
            return WordDocumentHelper.MergeDocuments(text, arrayList);
        }

        /// <summary>
        /// Renders every item of every group, stores one merged record per group when saveToFolder
        /// is false, and then passes all the rendered files to StoreDocuments. pageIds, reports and
        /// dataTables are consumed one entry per string in the groups, in dictionary enumeration
        /// order, so their order and total count must match the groups.
        /// </summary>
        public static void StoreGroupedDocuments(Guid objectId, Guid recordId, Guid creatorId, Guid parentId, Guid pageId, ArrayList pageIds, Guid columnId, ArrayList reports, DateTime documentDate, ArrayList fieldTables, ArrayList dataTables, bool saveToFolder, Guid accountId, Dictionary<Guid, List<string>> groups)
        {
            ArrayList arrayList = new ArrayList();
            string xmlData = string.Empty;
            DocumentRow page = PageGateway.LoadPagesById(pageId).DocumentTable[0];
            // num2 is the shared index into the parallel lists. It runs on across group boundaries
            // and is never reset.
            int num = 0;
            int num2 = 0;
            // Groups are processed in the dictionary's enumeration order, which decides which list
            // entries belong to each group.
            foreach (KeyValuePair<Guid, List<string>> current in groups)
            {

                foreach (string item in current.Value)
                {

                    object obj = pageIds[num2];
                    Guid itemPageId = (obj == null) ? default(Guid) : ((Guid)obj);
                    ReportBase report = (ReportBase)reports[num2];
                    // The report's rows are cleared. The next call loads this item's data table
                    // into the report's DataSet.
                    report.abjs.Clear();
                    DataSet dataSet = report.abjs.DataSet;
                    string methodName = StringTable.bkk();
                    object[] arguments = new object[]
                    {
                        dataTables[num2]
                    };
                    bool[] copyBack = new bool[]
                    {
                        true
                    };
                    // Late-bound call of the named method on the DataSet, with the data table as
                    // its only argument. After the call, copyBack[0] tells whether the parameter
                    // was passed by reference, and only then is the possibly replaced argument
                    // written back into dataTables.
                    NewLateBinding.LateCall(dataSet, null, methodName, arguments, 
                        null, null, copyBack, true);
                    if (copyBack[0])
                    {
                        dataTables[num2] = RuntimeHelpers.GetObjectValue(RuntimeHelpers.GetObjectValue(arguments[0]));
                    }
                    // Each rendered file is named after its own page's title.
                    string text = DocumentExporter.BuildTypedFilePath(PageGateway.LoadPagesById(itemPageId).DocumentTable[0].Title, true, DocumentExporter.FileKind.Temporary);
                    if (report.abjw != null)
                    {
                        xmlData = report.abjw.ToXml().InnerXml;
                        new ReportGenerator((IComNode)report.abjw, false, text, false).Confirm();
                    }
                    else
                    {
                        new ProgressPresenter(report);
                        CommonHelpers.WriteBytesToFile(report.RenderToBytes(ref xmlData), text);
                    }
                    // Files are appended in rendering order, which the per-group range below
                    // depends on.
                    arrayList.Add(text);
                    num2 = checked(num2 + 1);
                }
                // Only in the non-folder mode is each group merged separately and stored as a
                // record. Folder mode just collects files.
                if (!saveToFolder)
                {
                    // The group key is looked up as an address, and its first row's formatted text
                    // becomes the suffix of the record's title.
                    string text2 = AddressRepository.FormatWithParts(AddressRepository.LoadByKey(current.Key, null, null).A[0]);
                    string fname = FormatDocumentTitle(page.Title, text2);
                    string destFileName = DocumentExporter.BuildTypedFilePath(fname, true, DocumentExporter.FileKind.Temporary);

                    // The range takes this group's files, which are the last entries added to
                    // arrayList.
                    destFileName = WordDocumentHelper.MergeDocuments(destFileName, arrayList.GetRange(checked(arrayList.Count - current.Value.Count), current.Value.Count));
                    // The whole merged file is read and compressed before the insert, like the
                    // other stored Word outputs.
                    FileStream fileStream = new FileStream(destFileName, FileMode.Open, FileAccess.Read);
                    byte[] array5 = new BinaryReader(fileStream).ReadBytes((int)fileStream.Length);
                    array5 = ZipHelper.Compress(array5);
                    // The stored XML is the one captured from the most recently rendered item,
                    // which is the last item of this group.
                    RecordGateway.InsertRecord(objectId, parentId, pageId, documentDate, documentDate, fname, (long)page.Position, array5, Encoding.UTF8.GetBytes(xmlData), true);
                    num = checked(num + 1);
                }
            }
            // This runs in both modes. Without the folder option, the files of all groups are
            // merged again and opened or exported; with it, the user picks a destination.
            StoreDocuments(objectId, recordId, creatorId, page.Title, pageId, columnId, arrayList, saveToFolder, false);
        }

        /// <summary>
        /// Runs once per title and returns the ids of the records it stored. When mergeFiles is
        /// false and generateEach is true, each title goes through SaveDocument and, optionally,
        /// GenerateDocument. Otherwise each title is rendered to its own file and usually stored
        /// directly. At the end, if mergeFiles, storeFiles and generateEach are all true, the
        /// collected files are merged through StoreDocuments.
        /// </summary>
        public static List<Guid> GenerateDocumentBatch(
            Guid objectId, 
            Guid recordId, 
            Guid creatorId, 
            Guid parentId, 
            Guid pageId, 
            Guid columnId, 
            ReportBase report, 
            DateTime documentDate, 
            ArrayList titles, 
            ArrayList fieldTables, 
            bool saveToFolder, 
            Guid accountId, 
            bool mergeFiles, 
            bool storeFiles, 
            int tableIndex = 0, 
            bool generateEach = true)
        {
            // The list can contain Guid.Empty entries for saves that failed or were exported to a
            // folder.
            List<Guid> list = new List<Guid>();
            DocumentRow page = PageGateway.LoadPagesById(pageId).DocumentTable[0];
            ArrayList arrayList = new ArrayList();
            string xmlData = string.Empty;
            checked
            {
                // Inside checked, an empty titles list gives num2 = -1 and no iterations.
                int num2 = titles.Count - 1;
                for(int i = 0; i <= num2; i++)
                {
                    // This branch is taken only when mergeFiles is false and generateEach is true.
                    // Every other combination uses the render-and-store branch below.
                    if (!mergeFiles && generateEach != false)
                    {
                        Guid item;
                        // With a single title, the table at tableIndex is used instead of the
                        // first one. For example, a caller with three tables and tableIndex = 2
                        // renders the third table.
                        if (titles.Count == 1)
                        {
                            // A null result from SaveDocument, after a generation failure, a
                            // caught I/O or access error or a folder save, becomes Guid.Empty.
                            item = SaveDocument(parentId, pageId, report, documentDate, (FlagTable)fieldTables[tableIndex], saveToFolder, accountId, Conversions.ToString(titles[0]), false, StringTable.ao()).GetValueOrDefault();
                        }
                        else
                        {
                            item = SaveDocument(parentId, pageId, report, documentDate, (FlagTable)fieldTables[i], saveToFolder, accountId, 
                                Conversions.ToString(titles[i]), 
                                false, StringTable.ao()).GetValueOrDefault();
                        }
                        // Follow-up generation happens only when the document was stored rather
                        // than exported, and only when storeFiles is set. generateEach is always
                        // true at this point because of the branch condition.
                        if (!saveToFolder)
                        {
                            if (storeFiles)
                            {
                                if (generateEach)
                                {
                                    // The new record id goes to GenerateDocument, with the
                                    // report's reportId recorded as the acting user in the audit
                                    // entry.
                                    GenerateDocument(item, false, false, false, StringTable.ao(), report.reportId);
                                }
                            }
                        }
                        list.Add(item);
                    }
                    else
                    {
                        // Same late-bound load of the field table as in StoreGroupedDocuments,
                        // including the write-back when the parameter is passed by reference.
                        report.abjs.Clear();
                        DataSet dataSet = report.abjs.DataSet;
                        string methodName = StringTable.bkk();
                        object[] arguments = new object[]
                        {
                            fieldTables[i]
                        };
                        bool[] copyBack = new bool[]
                        {
                            true
                        };
                        NewLateBinding.LateCall(dataSet, null, methodName, arguments, null, null, copyBack, true);
                        if (copyBack[0])
                        {
                            fieldTables[i] = RuntimeHelpers.GetObjectValue(RuntimeHelpers.GetObjectValue(arguments[0]));
                        }
                        // text is the base path for the page's title. The suffix from the string
                        // table is added to it to get the file path that is written and stored.
                        string text = DocumentExporter.BuildTypedFilePath(page.Title, true, DocumentExporter.FileKind.Default);
                        string path = string.Concat(text, StringTable.mu());
                        // Reports with an abjw object go through ReportGenerator. The others are
                        // rendered to bytes, written to the path, and followed by HTML export,
                        // thumbnail extraction and a manifest on the base path.
                        if (report.abjw != null)
                        {
                            xmlData = report.abjw.ToXml().InnerXml;
                            new ReportGenerator((IComNode)report.abjw, false, path, false).Confirm();
                        }
                        else
                        {
                            new ProgressPresenter(report);
                            byte[] pdfBytes = report.RenderToBytes(ref xmlData);
                            // The rendered bytes are written first, then the three steps below run
                            // against the base path.
                            DocumentExporter.RewriteHtmlContent(path, pdfBytes, false);
                            ArrayList arrayList2 = new ArrayList();
                            DocumentExporter.ExportPageHtml(recordId, text, arrayList2);
                            DocumentExporter.ExtractThumbnail(recordId, text);
                            DocumentExporter.WriteManifest(arrayList2, pageId, text, text);
                        }
                        arrayList.Add(path);
                        // The file is stored unless both saveToFolder and storeFiles are set. For
                        // example, saveToFolder true with storeFiles false still inserts a record.
                        if (!saveToFolder || !storeFiles)
                        {
                            FileStream fileStream = new FileStream(path, FileMode.Open, FileAccess.Read);
                            byte[] array5 = new BinaryReader(fileStream).ReadBytes((int)fileStream.Length);
                            array5 = ZipHelper.Compress(array5);
                            // The record is named after the page title combined with this entry's
                            // title, and it carries the XML of the most recent render.
                            Guid item = RecordGateway.InsertRecord(objectId, parentId, pageId, documentDate, documentDate, FormatDocumentTitle(page.Title, Conversions.ToString(titles[i])), 
                                (long)page.Position, array5, Encoding.UTF8.GetBytes(xmlData), true);
                            list.Add(item);
                        }
                    }
                }
            }
            // The collected paths are merged only for the merge mode. If the loop stored nothing,
            // an empty list is passed on to StoreDocuments.
            if (mergeFiles && storeFiles)
            {
                if (generateEach)
                {
                    StoreDocuments(objectId, recordId, creatorId, page.Title, pageId, columnId, arrayList, saveToFolder, false);
                }
            }
            return list;
        }

        /// <summary>
        /// Without the folder option, the files are merged into a default-kind path and handed to
        /// OpenOrExport together with openAfter. With the folder option, the user is asked for a
        /// destination in a page-kind subfolder, and only a confirmed prompt leads to merging into
        /// that path and converting the result.
        /// </summary>
        public static void StoreDocuments(
            Guid objectId, 
            Guid recordId, 
            Guid creatorId, 
            string title, 
            Guid pageId, 
            Guid columnId, 
            ArrayList files, 
            bool saveToFolder, 
            bool openAfter = false)
        {
            // This default path is the merge target in non-folder mode. In folder mode the prompt
            // can replace it through ref.
            string destFileName = DocumentExporter.BuildTypedFilePath(FormatDocumentTitle(title, string.Empty), true, DocumentExporter.FileKind.Default);
            checked
            {
                if (!saveToFolder)
                {
                    DocumentExporter.OpenOrExport(WordDocumentHelper.MergeDocuments(destFileName, files), pageId, openAfter, false);
                    return;
                }
                // The subfolder rules match those in SaveDocument, plus one check below that
                // overrides all of them for a single page id.
                string folderName = string.Empty;

                CreditorRegistry.q.euz pageKind = RecordLoader.FindRowByGuid(pageId);
                if (pageKind != null && RecordQueries.SystemGuids.Contains(pageKind.a))
                {
                    folderName = StringTable.aKL();
                }
                if (pageKind != null && RecordQueries.ReservedGuids.Contains(pageKind.a))
                {
                    folderName = StringTable.aKl();
                }
                if (pageKind != null && (RecordQueries.LegacyGuids.Contains(pageKind.a) || RecordQueries.ExcludedGuids.Contains(pageKind.a)))
                {
                    folderName = StringTable.aKk();
                }
                // The page GuidFromLong(10565L) always gets its own subfolder name, whatever its
                // kind matched above.
                if (pageId == CommonHelpers.GuidFromLong(10565L))
                {
                    folderName = StringTable.bkL();
                }

                // If the prompt is cancelled, nothing is merged or written.
                if (PathHelper2.PromptSavePath(recordId, creatorId, columnId, pageId, FormatDocumentTitle(title, string.Empty), ref destFileName, folderName, StringTable.bki()))
                {
                    WordDocumentHelper.MergeDocuments(destFileName, files);
                    WordDocumentHelper.ConvertDocument(destFileName, false, false, false, false, false, StringTable.ao());
                }
            }
        }

        /// <summary>
        /// Renders every report into a temporary file, merges them, and then either writes the
        /// merge to a user-chosen path, returning Guid.Empty, or stores it and returns the new
        /// record's id. In folder mode the user is asked first, and cancelling returns Guid.Empty
        /// before anything is rendered.
        /// </summary>
        public static Guid MergeAndStoreDocuments(Guid objectId, Guid recordId, Guid creatorId, Guid parentId, Guid pageId, ArrayList pageIds, Guid columnId, ArrayList reports, DateTime documentDate, ArrayList fieldTables, bool saveToFolder, Guid accountId, string suffix = "")
        {
            DocumentRow page = PageGateway.LoadPagesById(pageId).DocumentTable[0];
            string title = FormatDocumentTitle(page.Title, suffix);
            int position = page.Position;
            ReportBase report = null;
            FlagTable fields = null;
            ArrayList arrayList = new ArrayList();
            string empty = string.Empty;
            // This path is used as the merge target in non-folder mode. In folder mode the prompt
            // can replace it through ref.
            string text = DocumentExporter.BuildTypedFilePath(title, true, DocumentExporter.FileKind.Temporary);
            string text2 = string.Empty;
            if (saveToFolder)
            {
                // The suggested name is the StringTable.ao() value when suffix equals that value
                // in a binary comparison, and the formatted title otherwise.
                string destFileName = Conversions.ToString(Interaction.IIf(
                    Operators.CompareString(suffix, StringTable.ao(), false) == 0, 
                    StringTable.ao(), 
                    title));
                string folderName = string.Empty;
                CreditorRegistry.q.euz pageKind = RecordLoader.FindRowByGuid(pageId);
                if (pageKind != null && RecordQueries.SystemGuids.Contains(pageKind.a))
                {
                    folderName = StringTable.aKL();
                }
                if (pageKind != null && RecordQueries.ReservedGuids.Contains(pageKind.a))
                {
                    folderName = StringTable.aKl();
                }
                if (pageKind != null && (RecordQueries.LegacyGuids.Contains(pageKind.a) || RecordQueries.ExcludedGuids.Contains(pageKind.a))
                    )
                {
                    folderName = StringTable.aKk();
                }
                if (!PathHelper2.PromptSavePath(recordId, creatorId, columnId, pageId, destFileName, ref text, folderName, StringTable.bki()))
                {
                    Guid result = Guid.Empty;
                    return result;
                }
            }

            // The three lists are read in parallel by the same index, so each needs at least
            // pageIds.Count entries.
            int last = checked(pageIds.Count - 1);
            for (int num = 0; num <= last; num++)
            {
                object obj = pageIds[num];
                Guid itemPageId = (obj == null) ? default(Guid) : ((Guid)obj);
                report = (ReportBase)reports[num];
                fields = (FlagTable)fieldTables[num];
                // The report's rows are cleared and replaced by this entry's rows through the
                // table's DataSet, without committing changes first.
                report.abjs.Clear();
                report.abjs.DataSet.Merge(fields);
                empty = DocumentExporter.BuildTypedFilePath(PageGateway.LoadPagesById(itemPageId).DocumentTable[0].Title, true, DocumentExporter.FileKind.Temporary);
                if (report.abjw != null)
                {
                    text2 = report.abjw.ToXml().InnerXml;
                    new ReportGenerator((IComNode)report.abjw, false, empty, false).Confirm();
                }
                else
                {
                    new ProgressPresenter(report);
                    CommonHelpers.WriteBytesToFile(report.RenderToBytes(ref text2), empty);
                }
                arrayList.Add(empty);
            }
            // In folder mode the merged file is written to the chosen path and converted there. No
            // record is stored.
            if (saveToFolder)
            {
                WordDocumentHelper.MergeDocuments(text, arrayList);
                WordDocumentHelper.ConvertDocument(text, false, false, false, false, false, StringTable.ao());
                Guid result = Guid.Empty;
                return result;
            }
            // MergeDocuments may return a different path from the one it was given, so that return
            // value is the file read below.
            text = WordDocumentHelper.MergeDocuments(text, arrayList);
            FileStream fileStream = new FileStream(text, FileMode.Open, FileAccess.Read);
            byte[] array = new BinaryReader(fileStream).ReadBytes((int)fileStream.Length);
            array = ZipHelper.Compress(array);
            // The record carries the XML of the last rendered report and the formatted page title.
            Guid result2 = RecordGateway.InsertRecord(objectId, parentId, pageId, documentDate, documentDate, title, (long)position, array, Encoding.UTF8.GetBytes(text2), true);
            return result2;
        }

        /// <summary>
        /// Builds a file name from a title and an optional suffix. A null or empty suffix gives the
        /// sanitized title alone. Otherwise the title and suffix are combined through the
        /// string-table format and the whole result is sanitized, so characters in the suffix are
        /// cleaned as well.
        /// </summary>
        public static string FormatDocumentTitle(string title, string suffix)
        {
            string result;
            if (string.IsNullOrEmpty(suffix))
            {
                result = CommonHelpers.SanitizeFileName(title);
            }
            else
            {
                result = CommonHelpers.SanitizeFileName(String.Format(StringTable.aLU(), title, suffix));
            }
            return result;
        }

        /// <summary>
        /// Writes the content to an archive file, turns it into the form to export, and hands that
        /// file to PathHelper2.ExportDocument with the caller's file name. Spreadsheets get a
        /// numbered copy; other documents become a PDF or stay as they are, depending on
        /// UseMailSsl. The temporary files are deleted in finally whether or not the export
        /// succeeds.
        /// </summary>
        public static void PublishDocument(
            Guid recordId, 
            Guid creatorId, 
            Guid pageId, 
            Guid columnId, 
            Guid accountId, 
            byte[] content, 
            bool isSpreadsheet, 
            string fileName, 
            bool archiveFlag = false)
        {
            // BuildAndArchive may return a different path, and that path is the one deleted in
            // finally.
            string destFileName = DocumentExporter.BuildTypedFilePath(StringTable.TT(), true, DocumentExporter.FileKind.Default);
            destFileName = DocumentExporter.BuildAndArchive(recordId, pageId, destFileName, content, archiveFlag, !isSpreadsheet);
            string excelFile = null;
            try
            {
                string folderName;
                // The folder argument passed to the export depends only on isSpreadsheet.
                if (isSpreadsheet)
                {
                    excelFile = WordDocumentHelper.SaveNumberedCopy(destFileName, 0);
                    folderName = StringTable.bkJ();
                }
                else
                {
                    folderName = StringTable.bki();
                    // IIf evaluates both arguments, so ExportPdf runs even when the original file
                    // is the one chosen.
                    excelFile = Conversions.ToString(Interaction.IIf(
                        AppConfig.k().UseMailSsl, 
                        destFileName, 
                        WordDocumentHelper.ExportPdf(destFileName, false, false)));
                }
                // A null result from SaveNumberedCopy skips the export, and no error is raised.
                if (excelFile != null)
                {
                    PathHelper2.ExportDocument(recordId, creatorId, columnId, pageId, excelFile, fileName, folderName);
                }
            }
            finally
            {
                // When UseMailSsl picked the original file, both deletes target the same path.
                // File.Delete does not throw when the file is already gone.
                File.Delete(destFileName);
                if (excelFile != null)
                {
                    File.Delete(excelFile);
                }
            }
        }

        /// <summary>
        /// Builds a report of the given type and writes its rendered HTML as a text file into the
        /// folder. The folder is used as it is when absoluteFolder is true, and combined under the
        /// configured temp folder otherwise. Optionally a date row is added, and by default the row
        /// matched by a fixed key is removed before rendering.
        /// </summary>
        public static void ExportReportHtml(Guid reportTypeId, Guid objectId, Guid recordId, Guid creatorId, Guid columnId, string folder, bool absoluteFolder, DateTime date, bool addDateRow = false, bool keepHiddenRow = false)
        {
            SelectionState selection = new SelectionState();
            // A new report is created for every call. Its rows come from Synchronize, not from the
            // caller.
            ReportBase report = new App.Reporting2.SubscriptionReport(reportTypeId, objectId, recordId, creatorId, columnId, Guid.Empty, Guid.Empty, false, false);
            // The folder is also assigned to the report's applicationName before synchronizing.
            report.applicationName = folder;
            report.Synchronize(reportTypeId);
            if (addDateRow)
            {
                // The date row's value is the short date followed by a suffix from the string
                // table.
                report.abjs.A(reportTypeId, StringTable.bkl(), StringTable.bkM(), StringTable.bkm(), 7, string.Concat(date.ToShortDateString(), StringTable.Ti()), CommonHelpers.GuidFromLong(270L), true, true);
            }
            // When keepHiddenRow is false, the first row whose B equals the key, compared in
            // binary mode, is removed through the report table's a method.
            if (!keepHiddenRow)
            {
                FlagRow2 row = report.abjs.FirstOrDefault(item => Operators.CompareString(item.B, StringTable.dvU(), false) == 0);
                if (!Information.IsNothing(row))
                {
                    report.abjs.a(row);
                }
            }

            // The report's rows are copied into the SelectionState, whose default view is given
            // the shared filter and sort.
            selection.abhe.Merge(report.abjs);
            selection.abhe.amdi.DefaultView.RowFilter = StringTable.bkN();
            selection.abhe.amdi.DefaultView.Sort = StringTable.bkn();
            string xmlData = string.Empty;
            // The report itself is rendered. Only its bytes are used; the XML returned through ref
            // is not used.
            byte[] bytes = report.RenderToBytes(ref xmlData);
            string text = StringTable.bkO();
            string text2;
            if (absoluteFolder)
            {
                text2 = folder;
                text2 = Path.Combine(text2, DocumentExporter.AddDefaultExtension(text));
            }
            else
            {
                // A relative folder is placed under the configured temp folder.
                text2 = Path.Combine(AppConfig.k().TempFolder(), folder);
                text2 = Path.Combine(text2, DocumentExporter.AddDefaultExtension(text));
            }
            // Missing parent directories are created before the file is written.
            if (!Directory.Exists(Path.GetDirectoryName(text2)))
            {
                Directory.CreateDirectory(Path.GetDirectoryName(text2));
            }
            // DecodeBytes starts from Encoding.Default and may replace it through ref. The file is
            // then written with whatever encoding it ends up with.
            Encoding encoding = Encoding.Default;
            string content = DocumentExporter.DecodeBytes(bytes, false, ref encoding);
            // The decoded text is normalized in place through ref before it is written.
            DocumentExporter.NormalizeMarkup(ref content);
            DocumentExporter.WriteTextFile(content, encoding, text2);
        }

        /// <summary>
        /// Decodes the bytes with Encoding.Default, applies two fixed text replacements, and gives
        /// the caller a new array through ref. The caller's original array is zeroed first, so any
        /// other reference to it sees zeros afterwards. Characters that the system code page cannot
        /// represent do not survive the round trip, and the new array's length can differ from the
        /// old one.
        /// </summary>
        public static void ReplaceTokens(ref byte[] content)
        {
            string text = Encoding.Default.GetString(content);
            text = text.Replace(StringTable.bko(), StringTable.bkP());
            text = text.Replace(StringTable.bkp(), StringTable.bkQ());
            // This clears the old buffer before the reference is swapped. Only the array passed in
            // is affected.
            Array.Clear(content, 0, content.Length);
            content = Encoding.Default.GetBytes(text);
        }

        /// <summary>
        /// Replaces the tokens, archives the content into the report's output folder and converts
        /// it to PDF. In folder mode the PDF is exported, or passed to ProcessFile when
        /// processTrackedOnly, processFile and the page's tracked type are all true; this returns
        /// Guid.Empty. Otherwise the PDF is stored and the new record id returned. If ExportPdf
        /// returns null, the result is Guid.Empty.
        /// </summary>
        private static Guid ConvertAndStore(
            Guid objectId, 
            byte[] content, 
            ReportBase report, 
            bool saveToFolder, 
            Guid recordId, 
            Guid creatorId, 
            Guid parentId, 
            Guid pageId, 
            Guid columnId, 
            Guid accountId, 
            DateTime documentDate, 
            string fileName, 
            int position, 
            string xmlData, 
            bool processTrackedOnly = false, 
            bool processFile = false)
        {
            // The content is changed through ref, so the archived file contains the replaced text.
            ReplaceTokens(ref content);
            string text = report.GetOutputFolder();
            // This archive file is temporary and is always deleted in finally.
            string text2 = DocumentExporter.BuildAndArchive(recordId, pageId, text, content, false, true);
            FileStream fileStream = null;
            string text3 = null;
            Guid result;
            try
            {
                text3 = WordDocumentHelper.ExportPdf(text2, false, false);
                // A null PDF path skips both folder export and storing, and the method falls
                // through to return Guid.Empty.
                if (text3 != null)
                {
                    if (saveToFolder)
                    {
                        bool flag = DocumentExporter.IsTrackedType(pageId);
                        // All three conditions must hold before ProcessFile runs instead of the
                        // export. SaveDocument always passes processFile as false.
                        if (processTrackedOnly && flag && processFile)
                        {
                            WordDocumentHelper.ProcessFile(text3);
                            result = Guid.Empty;
                            return result;
                        }
                        PathHelper2.ExportDocument(recordId, creatorId, columnId, pageId, text3, fileName, StringTable.bki());
                        result = Guid.Empty;
                        return result;
                    }
                    else
                    {
                        // The stream is kept in a variable so that finally can close it if reading
                        // or compressing throws.
                        fileStream = File.OpenRead(text3);
                        // The checked cast throws OverflowException for a PDF longer than
                        // int.MaxValue bytes.
                        byte[] array = new byte[checked((int)fileStream.Length)];
                        fileStream.Read(array, 0, array.Length);
                        fileStream.Close();
                        array = ZipHelper.Compress(array);
                        // The return inside try still runs finally, so the record is inserted
                        // before the temporary files are deleted.
                        Guid result2 = RecordGateway.InsertRecord(objectId, parentId, pageId, documentDate, documentDate, fileName, (long)position, array, Encoding.UTF8.GetBytes(xmlData), true);
                        return result2;
                    }
                }
            }
            finally
            {
                if (fileStream != null)
                {
                    fileStream.Close();
                }
                // Deleting the archive and PDF here happens on every path, including early returns
                // and exceptions.
                File.Delete(text2);
                if (text3 != null)
                {
                    File.Delete(text3);
                }
            }
            result = Guid.Empty;
            return result;
        }

        /// <summary>
        /// Applies an XSLT stylesheet to the report XML built for the record and returns the result
        /// as an XmlDocument. A stylesheet path that is missing or does not exist gives an empty
        /// document instead of an error.
        /// </summary>
        public static XmlDocument TransformToXml(string stylesheetPath, Guid recordId)
        {
            XmlDocument xmlDocument = new XmlDocument();
            if (!string.IsNullOrEmpty(stylesheetPath) && File.Exists(stylesheetPath))
            {
                StringWriter stringWriter = new StringWriter();
                XslCompiledTransform xslCompiledTransform = new XslCompiledTransform();
                XmlWriter xmlWriter = new XmlTextWriter(stringWriter);
                // The stylesheet is loaded with default settings and a LocalFileResolver, which
                // resolves its includes and imports.
                xslCompiledTransform.Load(stylesheetPath, null, new LocalFileResolver());
                // The transform writes into a string buffer, which is parsed again below.
                xslCompiledTransform.Transform(App.Reporting2.ReportBuilder.BuildReportXml(recordId, Guid.Empty, Guid.Empty), null, xmlWriter);
                // The transform output must be well-formed XML, or LoadXml throws XmlException.
                xmlDocument.LoadXml(stringWriter.ToString());
            }
            return xmlDocument;
        }

        /// <summary>
        /// Builds, for each participant not yet in groups, one report and one field table per
        /// qualifying bulletin, appending them to pageIds, reports and tables. When participants is
        /// given, the qualifying bulletins' display texts are collected and added to groups under
        /// the participant id. When participants is null, reports are still built, but the list
        /// stays empty, so no group entry is added.
        /// </summary>
        public static void GenerateGroupedDocuments(
            Guid procedureId, 
            Guid recordId, 
            Guid creatorId, 
            Guid columnId, 
            Guid accountId, 
            IList bulletins, 
            InternalDataSet fields,
            ArrayList participantIds, 
            ref ArrayList pageIds, 
            ref ArrayList reports, 
            ref ArrayList tables, 
            ref Dictionary<Guid, List<string>> groups, 
            bool onlyEnabled = false, 
            List<AssemblyParticipant> participants = null)
        {
            checked
            {
                // A null id becomes Guid.Empty and is processed like any other key.
                foreach (object obj in participantIds)
                {
                    Guid key = (obj == null) ? default(Guid) : ((Guid)obj);
                    // Ids already in groups are skipped, so a repeated participant does not
                    // produce duplicates and Dictionary.Add never sees a duplicate key.
                    if (!groups.ContainsKey(key))
                    {
                        CreditorRegistry.BankContactCollection contacts = AddressRepository.LoadByKey(key, null, null);
                        List<string> list = new List<string>();
                        // num is the bulletin's position counting from 1. It advances for every
                        // bulletin, including skipped ones, so the numbers follow the order of the
                        // list.
                        int num = 1;
                        // Each bulletin in the list is cast to BulletinDraft, so a list holding
                        // other types throws InvalidCastException.
                        foreach (BulletinDraft bulletin in bulletins)
                        {
                            // With onlyEnabled false every bulletin passes. With onlyEnabled true
                            // a bulletin passes when it is enabled or its type is Bulletin9 or
                            // Bulletin8.
                            if ((onlyEnabled && bulletin.IsEnabled()) || (!onlyEnabled || bulletin.BulletinType() == Agenda.BulletinTypes.Bulletin9 || bulletin.BulletinType() == Agenda.BulletinTypes.Bulletin8))
                            {
                                // flag starts true only when no participant list was given. In
                                // that case the claim check is skipped and the bulletin is always
                                // rendered.
                                bool flag = participants == null;
                                if (!flag && contacts.A.ab > 0)
                                {
                                    AssemblyParticipant assemblyParticipant = participants.Cast<AssemblyParticipant>()
                                        .FirstOrDefault(id => id.ID == key);
                                    // A bulletin needs a matching participant with a positive
                                    // total claim. Unlocked bulletins also need a positive
                                    // ClaimSum. For example, ClaimSum 0 with ClaimPawnSum 500
                                    // qualifies only for locked bulletins, and ClaimSum 100
                                    // qualifies for both.
                                    if (assemblyParticipant != null && (assemblyParticipant.ClaimSum + assemblyParticipant.ClaimPawnSum) > 0m && ((!bulletin.IsLocked() && assemblyParticipant.ClaimSum > 0m) || bulletin.IsLocked()))
                                    {
                                        list.Add(bulletin.DisplayText());
                                        flag = true;
                                    }
                                }
                                // If a participant list was given but no contact was found, flag
                                // stays false and the bulletin is skipped.
                                if (flag)
                                {
                                    Guid guid = App.Data4.RecordHelper.GetBulletinDocumentId(bulletin.BulletinType(), bulletin.ReferenceId());
                                    // Each bulletin works on its own copy of the shared fields, so
                                    // changes here never reach fields or another bulletin's table.
                                    InternalDataSet bulletinFields = (InternalDataSet)fields.Copy();
                                    App.Reporting2.SubscriptionReport report = new App.Reporting2.SubscriptionReport(guid, procedureId, recordId, creatorId, columnId, accountId, Guid.Empty, false, false);
                                    report.Synchronize(guid);
                                    // Rows from the synchronized report are added only when their
                                    // Identifier is not already in the copy, so the caller's
                                    // values take precedence.
                                    foreach (FlagRow2 row in report.abjs)
                                    {
                                        if (!ItemFinder.ContainsGuid(bulletinFields.amdi, row.Identifier))
                                        {
                                            bulletinFields.Merge(new FlagRow2[]
                                            {
                                                row
                                            });
                                        }
                                    }
                                    // The shared filter and sort are applied to the copy's default
                                    // view, as in ExportReportHtml.
                                    bulletinFields.amdi.DefaultView.RowFilter = StringTable.bkN();
                                    bulletinFields.amdi.DefaultView.Sort = StringTable.bkn();
                                    // The participant's contact data is written into the copy
                                    // before the bulletin fields, and the returned text is
                                    // discarded.
                                    BuildMeetingXml(key, bulletinFields.amdi);
                                    FillBulletinFields(procedureId, key, bulletinFields.amdi, bulletin, guid);
                                    // If the row with id GuidFromLong(300L) is present, it gets a
                                    // number formatted from the latest bulletin for the procedure
                                    // and this bulletin's position.
                                    FlagRow2 numberRow = ItemFinder.FindByGuid(bulletinFields.amdi, CommonHelpers.GuidFromLong(300L));
                                    if (numberRow != null)
                                    {
                                        App.Shared.IReportBuilder builder = new Analysis.Dialogs.MeetingReportBuilder();
                                        Guid bulletinId = BulletinRepository.FindLatestBulletin(procedureId).A;
                                        numberRow.c = builder.Format(bulletinId, num);
                                    }
                                    // The three lists grow together by one entry each, which keeps
                                    // the indexes that later readers use in step.
                                    pageIds.Add(guid);
                                    reports.Add(report);
                                    // A further copy of the table is stored, detached from the
                                    // working copy.
                                    tables.Add(bulletinFields.amdi.Copy());
                                }
                            }
                            num++;
                        }
                        // A participant is grouped only if at least one bulletin passed the claim
                        // check.
                        if (list.Count > 0)
                        {
                            groups.Add(key, list);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// For each participant, starts from a fresh copy of fields, fills in the contact and
        /// bulletin rows for pageId, and appends one snapshot table and one formatted address text.
        /// tables and texts therefore grow in step: entry i of each belongs to the i-th
        /// participant.
        /// </summary>
        public static void PrepareParticipantTables(
            Guid procedureId, 
            ArrayList participantIds, 
            InternalDataSet fields, 
            BulletinDraft bulletin, 
            Guid pageId, 
            ref ArrayList tables, 
            ref ArrayList texts)
        {
            // Each participant gets a fresh working copy, and the Copy() below snapshots the
            // result, so every entry in tables reflects exactly one participant.
            InternalDataSet participantFields = (InternalDataSet)fields.Copy();
            checked
            {
                // A null id becomes Guid.Empty. BuildMeetingXml then finds no contacts for it and
                // appends its empty result.
                foreach (object obj in participantIds)
                {
                    Guid participantId = (obj == null) ? default(Guid) : ((Guid)obj);
                    participantFields = (InternalDataSet)fields.Copy();
                    // The address text is recorded in texts and also written into the
                    // participant's rows.
                    texts.Add(BuildMeetingXml(participantId, participantFields.amdi));
                    FillBulletinFields(procedureId, participantId, participantFields.amdi, bulletin, pageId);
                    tables.Add(participantFields.amdi.Copy());
                }
            }
        }

        /// <summary>
        /// Writes bulletin and participant values into rows found by prefix and index. If bulletin
        /// is non-null, up to five rows receive its notes, name, display text, title and joined
        /// bulletins. Then the meeting bulletin for the page's stage is looked up. If one exists,
        /// member-based rows are filled from the participant's member record, or set to
        /// StringTable.ao() when no member is found. Rows that are missing are skipped.
        /// </summary>
        public static void FillBulletinFields(Guid procedureId, Guid participantId, FlagTable fields, BulletinDraft bulletin, Guid pageId)
        {
            FlagRow2 row;
            // With a null bulletin, only the stage-based rows below are filled.
            if (bulletin != null)
            {
                row = ItemFinder.FindByPrefixAndIndex(fields, StringTable.bkq(), StringTable.bkR(), StringTable.bkr());
                if (row != null)
                {
                    row.c = bulletin.Notes();
                }
                row = ItemFinder.FindByPrefixAndIndex(fields, StringTable.bkS(), StringTable.vy(), StringTable.bkr());
                if (row != null)
                {
                    row.c = App.Data4.RecordHelper.GetBulletinName(bulletin.BulletinType(), bulletin.ReferenceId());
                }
                row = ItemFinder.FindByPrefixAndIndex(fields, StringTable.bks(), StringTable.CachedString957(), StringTable.bkr());
                if (row != null)
                {
                    row.c = bulletin.DisplayText();
                }
                row = ItemFinder.FindByPrefixAndIndex(fields, StringTable.bkT(), StringTable.Ks(), StringTable.bkr());
                if (row != null)
                {
                    row.c = bulletin.Title();
                }
                row = ItemFinder.FindByPrefixAndIndex(fields, StringTable.bkt(), StringTable.bkU(), StringTable.bkr());
                if (row != null)
                {
                    row.c = BulletinRepository.JoinBulletins(bulletin);
                }
            }
            // The procedure stage comes from the page kind, and that stage selects the bulletin
            // whose members are read.
            ProcedureStage stage = PageGateway.GetPageKind(pageId);
            Guid guid = BulletinRepository.GetBulletinId(procedureId, stage);
            // Guid.Empty means no bulletin was found for the stage, and none of the member rows
            // change.
            if (guid != Guid.Empty)
            {
                Analysis.Dialogs.ItemStatusHelper helper = new Analysis.Dialogs.ItemStatusHelper(guid);

                CreditorRegistry.F members = helper.w();

                // The member is the first whose A equals the participant id and whose F is true. A
                // null result sends every member row to the fallback value.
                CreditorRegistry.F.erd member = members.A.Where(item => item.A == participantId && item.F).FirstOrDefault();

                row = ItemFinder.FindByPrefixAndIndex(fields, StringTable.bku(), StringTable.Ks(), StringTable.bkV());
                if (row != null)
                {
                    if (member != null)
                    {
                        row.c = member.B;
                    }
                    else
                    {
                        row.c = StringTable.ao();
                    }
                }
                row = ItemFinder.FindByPrefixAndIndex(fields, StringTable.bkv(), StringTable.WD(), StringTable.bkV());
                if (row != null)
                {
                    if (member != null)
                    {
                        row.c = member.e;
                    }
                    else
                    {
                        row.c = StringTable.ao();
                    }
                }
                row = ItemFinder.FindByPrefixAndIndex(fields, StringTable.bkW(), StringTable.bjP(), StringTable.bkV());
                if (row != null)
                {
                    if (member != null)
                    {
                        row.c = member.D;
                    }
                    else
                    {
                        row.c = StringTable.ao();
                    }
                }
                row = ItemFinder.FindByPrefixAndIndex(fields, StringTable.bkw(), StringTable.bkX(), StringTable.bkV());
                if (row != null)
                {
                    if (member != null)
                    {
                        row.c = member.b;
                    }
                    else
                    {
                        row.c = StringTable.ao();
                    }
                }
                row = ItemFinder.FindByPrefixAndIndex(fields, StringTable.bkx(), StringTable.CachedString773(), StringTable.bkV());
                if (row != null)
                {
                    if (member != null)
                    {
                        // The member's C value is cast through int to CreditorRole, and its label
                        // is built together with its c value.
                        row.c = RecordService2.GetKindLabel((CreditorRole)(int)member.C, member.c);
                    }
                    else
                    {
                        row.c = StringTable.ao();
                    }
                }
                // These last two rows depend only on whether the participant id is non-empty, not
                // on whether a member was found.
                row = ItemFinder.FindByPrefixAndIndex(fields, StringTable.bkY(), StringTable.bky(), StringTable.bkV());
                if (row != null)
                {
                    if (participantId != Guid.Empty)
                    {
                        row.c = CommonHelpers.DecimalToText(BulletinRepository.CalculateBulletinValue(procedureId, guid, participantId));
                    }
                    else
                    {
                        row.c = StringTable.ao();
                    }
                }
                row = ItemFinder.FindByPrefixAndIndex(fields, StringTable.bkZ(), StringTable.bkz(), StringTable.bkV());
                if (row != null)
                {
                    if (participantId != Guid.Empty)
                    {
                        Reporting.Assignment assignment = new Reporting.Assignment(procedureId, null);
                        // FormatPercent multiplies by 100 and keeps three decimals, so a ratio of
                        // 0.12345 becomes 12.345% with the culture's separators.
                        row.c = Strings.FormatPercent(RecordService2.ComputeRatio(assignment, guid, participantId), 3, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault);
                        // The ratio row is the last step, so this return only skips the fallback
                        // assignment below.
                        return;
                    }
                    row.c = StringTable.ao();
                }
            }
        }

        /// <summary>
        /// Builds an XML fragment from the participant's first contact: a root element with two
        /// children, each holding a CDATA section. The first holds the formatted address and the
        /// second the contact's A value, both with the same string-table replacement applied. The
        /// XML goes into row GuidFromLong(316L), which is then disabled, and the unreplaced address
        /// into row GuidFromLong(509L). Returns the formatted address, or an empty string when the
        /// participant has no contacts.
        /// </summary>
        public static string BuildMeetingXml(Guid participantId, FlagTable fields)
        {
            string text = string.Empty;
            FlagRow2 row = null;
            CreditorRegistry.BankContactCollection contacts = AddressRepository.LoadByKey(participantId, null, null);
            // With no contacts, no row is touched and the empty string is returned.
            if (contacts.A.ab > 0)
            {
                CreditorRegistry.BankContactCollection.ContactRow contact = contacts.A[0];
                XmlDocument xmlDocument = new XmlDocument();
                XmlNode xmlNode = xmlDocument.AppendChild(xmlDocument.CreateElement(StringTable.tH()));
                // CDATA keeps the address text as it is inside the XML, apart from the replacement
                // made before it is inserted.
                xmlNode.AppendChild(xmlDocument.CreateElement(StringTable.TY())).AppendChild(xmlDocument.CreateCDataSection(AddressRepository.FormatWithParts(contact).Replace(StringTable.bLA(), StringTable.bLa())));
                text = AddressRepository.FormatWithParts(contact);
                // The second child holds the contact's A value as a string, with the same
                // replacement applied.
                xmlNode.AppendChild(xmlDocument.CreateElement(StringTable.bLB())).AppendChild(xmlDocument.CreateCDataSection(contact.A.ToString().Replace(StringTable.bLA(), StringTable.bLa())));
                row = ItemFinder.FindByGuid(fields, CommonHelpers.GuidFromLong(316L));
                if (row != null)
                {
                    row.c = xmlDocument.OuterXml;
                    // The row is disabled after its value is set.
                    row.IsEnabled = false;
                }
                // This row receives the address without the replacement that the XML applies.
                row = ItemFinder.FindByGuid(fields, CommonHelpers.GuidFromLong(509L));
                if (row != null)
                {
                    row.c = text;
                }
            }
            return text;
        }

        /// <summary>
        /// Generates the document into a temporary file and then either transforms it to the target
        /// path or copies it to fileName. Either way it can open the result afterwards. The result
        /// of ReportGenerator.Confirm is ignored here, so the copy or transform still runs. I/O and
        /// access exceptions are shown to the user and swallowed, and nothing is returned.
        /// </summary>
        public static void PrintOrSaveDocument(
            Guid parentId, 
            Guid pageId, 
            ReportBase report, 
            DateTime documentDate, 
            Guid accountId, 
            string fileName, 
            FlagTable fields, 
            bool transform = false, 
            string targetPath = "", 
            bool openAfter = false)
        {
            Guid objectId = report.abjx;
            Guid recordId = report.RecordId;
            Guid documentCreatorId = report.GetPrimaryGuid();
            Guid column = report.abks;
            DocumentRow page = PageGateway.LoadPagesById(pageId).DocumentTable[0];
            try
            {
                // Same table replacement as SaveDocument. It sits inside the try here, so its I/O
                // errors are caught too.
                if (!report.abjs.Equals(fields))
                {
                    report.abjs.Clear();
                    if (fields.DataSet != null)
                    {
                        fields.DataSet.AcceptChanges();
                    }
                    report.abjs.Merge(fields);
                }
                // fileName serves both as the base for the temporary name and as the final copy
                // destination.
                string text = DocumentExporter.BuildTypedFilePath(fileName, true, DocumentExporter.FileKind.Temporary);
                // Outside the transform branch, flag equals openAfter. The transform branch checks
                // openAfter directly.
                bool flag = openAfter && !transform;
                new ReportGenerator((IComNode)report.abjw, false, text, false).Confirm();
                if (transform)
                {
                    // The string-table suffix is appended to targetPath before the transform, and
                    // the result is opened only when the transform reports success.
                    targetPath += StringTable.BLU();
                    bool transformed = WordDocumentHelper.TryTransformPair(text, targetPath);
                    if (transformed)
                    {
                        if (openAfter)
                        {
                            Process.Start(targetPath);
                        }
                    }
                }
                else
                {
                    // The copy overwrites any existing file, and the temporary file is removed
                    // afterwards. If the copy throws, the delete is skipped and the exception goes
                    // to the catch blocks.
                    File.Copy(text, fileName, true);
                    File.Delete(text);
                    if (flag)
                    {
                        Process.Start(fileName);
                    }
                }
            }
            catch (IOException ex)
            {
                // The error is shown to the user. Because the method returns nothing, the caller
                // cannot tell that it failed.
                ProjectData.SetProjectError(ex);
                IOException ex2 = ex;
                MessageDisplay.ShowException(null, ex2);
                ProjectData.ClearProjectError();
            }
            catch (UnauthorizedAccessException ex3)
            {
                ProjectData.SetProjectError(ex3);
                UnauthorizedAccessException ex4 = ex3;
                MessageDisplay.ShowException(null, ex4);
                ProjectData.ClearProjectError();
            }
        }
    }
}
