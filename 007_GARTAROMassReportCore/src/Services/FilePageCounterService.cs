/*
 * Counts the pages of a document in three ways. A PDF is read through iTextSharp, a Word file
 * through a hidden Word instance started by COM automation, and a Word OpenXML package through the
 * page count stored in its extended properties. Each method rethrows on failure, so callers get
 * either a count or an exception.
 */
using System;

using iTextSharp.text.pdf;

using Microsoft.Office.Interop.Word;

using System.Runtime.InteropServices;

using Word = Microsoft.Office.Interop.Word;
using DocOpenXml = DocumentFormat.OpenXml.Packaging;

namespace GARTARO.MassReport.Core.Services
{
    class FilePageCounterService
    {
        public int GetPdfPageCount(string filePath)
        {
            int pageCount = 0;
            PdfReader pdfFile = null;

            try
            {
                // The reader is closed in finally on both paths, and a file iTextSharp cannot read
                // ends in an exception.
                pdfFile = new PdfReader(filePath);

                pageCount = pdfFile.NumberOfPages;
            }
            catch (Exception e)
            {
                pageCount = -1;

                throw e;
            }
            finally
            {
                pdfFile?.Close();
            }

            return pageCount;
        }

        public int GetWordPageCount(string filePath)
        {
            int pageCount = 0;

            Word._Application wordApp = null;
            Word._Document doc = null;

            try
            {
                // Each call starts its own Word instance. Repaginate makes Word lay out the
                // document before the page statistic is read.
                Word._Application word = (Word._Application)Microsoft.VisualBasic.Interaction.CreateObject("Word.Application");

                word.Visible = false;
                wordApp = word;

                //Опна документа Word
                doc = wordApp.Documents.Open(filePath);

                //Перерусчет страниц
                doc.Repaginate();

                object missing = System.Type.Missing;
                pageCount = doc.ComputeStatistics(Word.WdStatistic.wdStatisticPages, ref missing);
            }
            catch (Exception)
            {
                pageCount = -1;

                throw;
            }
            finally
            {
                // The document is closed without saving before Word quits. Both COM references are
                // released even when opening or counting failed.
                if (doc != null)
                    doc.Close(false, Type.Missing, Type.Missing);

                if (wordApp != null)
                    wordApp.Quit(Type.Missing, Type.Missing, Type.Missing);

                if (doc != null)
                    Marshal.ReleaseComObject(doc);

                if (wordApp != null)
                    Marshal.ReleaseComObject(wordApp);
            }

            return pageCount;
        }

        public int GetWordPageCountOpenXml(string filePath)
        {
            int pageCount = 0;

            try
            {
                using (DocOpenXml.WordprocessingDocument wDoc = DocOpenXml.WordprocessingDocument.Open(filePath, false))
                {
                    // Pages is the value stored in the file when it was last saved, not a new
                    // layout. A missing properties part or Pages element gives 0, and non-numeric
                    // text makes int.Parse throw.
                    string pages = wDoc.ExtendedFilePropertiesPart?.Properties.Pages?.Text;
                    pageCount = pages != null ? int.Parse(pages) : 0;
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }


            return pageCount;
        }
    }
}
