/*
 * Converts one prepared Word-readable file into a PDF at a given path through a hidden Word
 * instance, then puts it through PDFUtils encryption. The constructor stores the source path and
 * the target path. GenerateNotification runs CreateOutputhDocument, which opens the source, saves
 * the PDF, deletes the source and moves the encrypted file to the target path. Errors inside the
 * conversion are logged and not rethrown.
 */
using log4net;
using System;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using Word = Microsoft.Office.Interop.Word;

namespace OBVEVO.Reports.CS.ReportLib.PDFGenerator
{
    public class PDFNotificationMeetingGenerator
    {
        private static ILog _log = LogManager.GetLogger(typeof(PDFTrialGenerator));

        private string OutputFilePath { get; set; }

        private string Content { get; set; }

        private string DocumentName { get; set; }

        private string TempFile { get; set; }

        /// <summary>
        /// tempFile is the source document to convert; documenName is the full path the PDF is
        /// written to.
        /// </summary>
        public PDFNotificationMeetingGenerator(string tempFile, string documenName)
        {
            DocumentName = documenName;
            TempFile = tempFile;
        }

        public void GenerateNotification()
        {
            try
            {
                CreateOutputhDocument();
            }
            catch (Exception e)
            {
                _log.ErrorFormat("Ошибка генерации уведмолений по собраниям: {0}", e.Message);
                throw;
            }
        }

        /// <summary>
        /// Keeps, in order, only the characters in the class: digits, the А–я and A–z ranges and
        /// the | character. For example, "Report 1.doc" becomes "Report1doc".
        /// </summary>
        private string NameStringReplaser(string path)
        {
            string strValue = string.Empty;
            Regex r = new Regex("[0-9А-я|0-9A-z]");
            strValue = r.Matches(path).Cast<Match>().Aggregate(strValue, (current, m) => current + m.Value);
            return strValue;
        }

        /// <summary>
        /// Appends the current UTC millisecond (0–999) to the cleaned name, so "Report 1.doc" at
        /// millisecond 347 gives "Report1doc-347".
        /// </summary>
        private string FormatDocumentName(string namePart)
        {
            int msec = DateTime.UtcNow.Millisecond;
            return string.Format("{0}-{1}", NameStringReplaser(namePart), msec);
        }

        /// <summary>
        /// Replaces DocumentName with the formatted name and writes Content as UTF-8 to that
        /// relative path, which resolves against the current working directory.
        /// </summary>
        private void WriteContentToHtmlFile()
        {
            DocumentName = FormatDocumentName(DocumentName);
            OutputFilePath = DocumentName;
            File.WriteAllText(OutputFilePath, Content, Encoding.UTF8);
        }

        public void CreateOutputhDocument()
        {
            Word.Application application = null;
            Word.Document document = null;

            // The stored source path is copied into OutputFilePath, and the PDF goes to the path
            // held in DocumentName.
            OutputFilePath = TempFile;

            var tmpImagePath = DocumentName;
            try
            {
                application = (Word.Application)Microsoft.VisualBasic.Interaction.CreateObject("Word.Application");
                application.Visible = false;

                if (OfficeUtils.CheckOfficeVersionUsingCom(application))
                {
                    application.Options.ConfirmConversions = false;
                    document = application.Documents.Open(OutputFilePath);
                    document.SaveAs(tmpImagePath, Microsoft.Office.Interop.Word.WdSaveFormat.wdFormatPDF);
                    document.Close(false);

                    if (File.Exists(OutputFilePath))
                    {
                        File.Delete(OutputFilePath);
                    }

                    // The file whose path PDFUtils.EncryptPdfAndGetPath returns is moved to the
                    // target path.
                    File.Move(PDFUtils.EncryptPdfAndGetPath(tmpImagePath), tmpImagePath);
                }
            }
            catch (Exception e)
            {
                // Exceptions are only logged here, so GenerateNotification's catch does not see
                // conversion errors.
                _log.ErrorFormat("Ошибка при формировании документа: {0}", e.Message);
            }
            finally
            {
                if (application != null && document != null)
                {
                    application.Quit();
                    if (Marshal.IsComObject(document)) Marshal.ReleaseComObject(document);
                    if (Marshal.IsComObject(application)) Marshal.ReleaseComObject(application);
                }

                application = null;
            }

            GC.Collect();
            GC.WaitForPendingFinalizers();
        }
    }
}
