/*
 * Turns a Word-readable report file into a watermarked, encrypted PDF and can open it.
 * CreateOutputhDocument extracts the watermark image through ImageUtils and has a hidden Word
 * instance save the source as PDF beside it. It then deletes the source, passes the PDF to
 * PDFUtils for the watermark and encryption, and returns the final path. GenerateReport is the
 * entry point that logs and rethrows; CreateOutputhDocument itself logs conversion errors and
 * returns an empty string instead.
 */
using iTextSharp.text.pdf;
using log4net;
using System;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using iTextSharp.text;
using Word = Microsoft.Office.Interop.Word;

namespace OBVEVO.Reports.CS.ReportLib.PDFGenerator
{
    public class PDFTrialGenerator
    {
        private static ILog _log = LogManager.GetLogger(typeof(PDFTrialGenerator));

        private string OutputFilePath { get; set; }

        private string Content { get; set; }

        private string DocumentName { get; set; }

        /// <summary>
        /// documenName is the source document path; a ".html.doc" part in it is replaced to form
        /// the PDF path.
        /// </summary>
        public PDFTrialGenerator(string documenName)
        {
            DocumentName = documenName;
        }

        /// <summary>
        /// isNeedOpenDocument decides whether the finished PDF is opened through PDFUtils. The
        /// returned string is the final PDF path, or empty.
        /// </summary>
        public string GenerateReport(bool isNeedOpenDocument = true)
        {
            try
            {
                return CreateOutputhDocument(isNeedOpenDocument);
            }
            catch (Exception e)
            {
                _log.ErrorFormat("Ошибка генерации отчета: {0}", e.Message);
                throw;
            }
        }

        /// <summary>
        /// Keeps, in order, only digits, the А–я and A–z ranges and the | character, so "Report
        /// 1.doc" becomes "Report1doc".
        /// </summary>
        private string NameStringReplaser(string path)
        {
            string strValue = string.Empty;
            Regex r = new Regex("[0-9А-я|0-9A-z]");
            strValue = r.Matches(path).Cast<Match>().Aggregate(strValue, (current, m) => current + m.Value);
            return strValue;
        }

        /// <summary>
        /// Appends the current UTC millisecond (0–999), giving for example "Report1doc-347".
        /// </summary>
        private string FormatDocumentName(string namePart)
        {
            int msec = DateTime.UtcNow.Millisecond;
            return string.Format("{0}-{1}", NameStringReplaser(namePart), msec);
        }

        /// <summary>
        /// Writes Content as UTF-8 into the system temp folder under the formatted name, which also
        /// replaces DocumentName.
        /// </summary>
        private void WriteContentToHtmlFile()
        {
            DocumentName = FormatDocumentName(DocumentName);
            OutputFilePath = System.IO.Path.Combine(System.IO.Path.GetTempPath(), DocumentName);
            File.WriteAllText(OutputFilePath, Content, Encoding.UTF8);
        }

        public string CreateOutputhDocument(bool isNeedOpenDocument = true)
        {
            Word.Application application = null;
            Word.Document document = null;

            // The watermark image is extracted to the shared temp path before Word starts.
            var tmpImagePath = ImageUtils.GetWatermarkPath();

            OutputFilePath = DocumentName;


            // Every ".html.doc" is removed and ".pdf" is added, so "C:\Temp\Report.html.doc"
            // becomes "C:\Temp\Report.pdf". A name without that part only gains ".pdf", so "a.doc"
            // becomes "a.doc.pdf".
            var tmpDocumentName = string.Format("{0}.pdf", DocumentName.Replace(".html.doc", ""));

            try
            {
                application = (Word.Application)Microsoft.VisualBasic.Interaction.CreateObject("Word.Application");
                application.Visible = false;

                if (OfficeUtils.CheckOfficeVersionUsingCom(application))
                {
                    application.Options.ConfirmConversions = false;
                    document = application.Documents.Open(OutputFilePath);
                    document.SaveAs(tmpDocumentName, Microsoft.Office.Interop.Word.WdSaveFormat.wdFormatPDF);
                    document.Close(false);

                    if (File.Exists(OutputFilePath))
                    {
                        File.Delete(OutputFilePath);
                    }

                // Watermarking comes before encryption, and each step returns the path of a new
                // file.
                string watterMarkedPdfPath = PDFUtils.GetWattermarkedPdfPath(
                tmpDocumentName,
                tmpImagePath);
                    var result = PDFUtils.EncryptPdfAndGetPath(watterMarkedPdfPath);
                    if (isNeedOpenDocument)
                    {
                        PDFUtils.OpenPdfFile(result);
                    }

                    // Returning here still runs the finally block, which quits Word.
                    return result;
                }
            }
            catch (Exception e)
            {
                _log.ErrorFormat("Ошибка при формировании документа: {0}", e.Message);
            }
            finally
            {
                if (application != null && document != null)
                {
                    application.Quit();
                    if (Marshal.IsComObject((object)document)) Marshal.ReleaseComObject((object)document);
                    if (Marshal.IsComObject((object)application)) Marshal.ReleaseComObject((object)application);
                }

                application = null;
            }

            GC.Collect();
            GC.WaitForPendingFinalizers();
            ImageUtils.DeleteWatermarkImageAfterGeneration(tmpImagePath);
            // An empty result means the version check rejected Word or an error was logged.
            return string.Empty;
        }
    }
}
