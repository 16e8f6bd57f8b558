/*
 * Post-processes a generated PDF. One step stamps a watermark image onto every page and keeps the
 * original file path. Another step writes an encrypted copy into a fixed subfolder of the public
 * Documents directory, deletes its input and returns the new path, and the last step opens a file
 * through the shell. The watermark step's result can be passed straight to the encryption step,
 * whose result can then be opened.
 */
using iTextSharp.text;
using iTextSharp.text.pdf;
using System;
using System.Diagnostics;
using System.IO;

namespace OBVEVO.Reports.CS.ReportLib.PDFGenerator
{
    internal class PDFUtils
    {
        public static String GetWattermarkedPdfPath(String purePdfPath, String watermarkLocation)
        {
            // The stamped output goes to a sibling file first, so "report.pdf" is written as
            // "report_wm.pdf"; that file replaces the original at the end.
            string tempPdfPath = purePdfPath.Replace(".pdf", "_wm.pdf");
            {
                PdfReader reader = new PdfReader(purePdfPath);
                PdfStamper stamper = new PdfStamper(reader, new FileStream(tempPdfPath, FileMode.Create));
                var watermarkimage = iTextSharp.text.Image.GetInstance(watermarkLocation);
                // Placed at the page origin, the bottom-left corner in PDF coordinates, at the
                // image's own size.
                watermarkimage.SetAbsolutePosition(0, 0);

                // Page numbers in the reader start at 1. The image goes into each page's
                // under-content, so it sits beneath the existing page content.
                for (int i = 1; i <= reader.NumberOfPages; i++)
                {
                    PdfContentByte content = stamper.GetUnderContent(i);
                    content.AddImage(watermarkimage);
                    content.BeginText();
                    content.EndText();
                }
                // Form fields are flattened into static page content before the stamper is closed.
                stamper.FormFlattening = true;
                stamper.Close();
                reader.Close();
                // The original is deleted and the stamped file moved into its place only after the
                // stamper and reader are closed, so the returned path equals the input path.
                System.IO.File.Delete(purePdfPath);
                System.IO.File.Move(tempPdfPath, purePdfPath);
                return purePdfPath;
            }
        }

        public static String EncryptPdfAndGetPath(String pdfWithWaterMarksPath)
        {
            // Only the file name is kept; the directory of the input does not affect where the
            // output goes.
            string pdfName = Path.GetFileName(pdfWithWaterMarksPath);
            // The output always goes to a "LORDATEC" folder under the public Documents folder, whatever
            // folder the input came from.
            string targetDir = Path.Combine(Path.Combine(Environment.GetEnvironmentVariable("Public"),"Documents"), "LORDATEC");
            if (!Directory.Exists(targetDir))
            {
                Directory.CreateDirectory(targetDir);
            }

            string newProtectedTempPdfName= Path.Combine(targetDir, pdfName);
            using (Stream input = new FileStream(pdfWithWaterMarksPath, FileMode.Open, FileAccess.Read, FileShare.Read))
            {
                using (FileStream fs = new FileStream(newProtectedTempPdfName, FileMode.Create, FileAccess.Write, FileShare.None))
                {
                    // Encrypts with strong 128-bit keys and no user password, so the file opens
                    // without one; only the screen-reader permission is granted.
                    PdfEncryptor.Encrypt(new PdfReader(input), fs, true, null, "secret", PdfWriter.ALLOW_SCREENREADERS);
                    fs.Close();
                }
                input.Close();
            }

            // A "_t.pdf" ending is trimmed, so "report_t.pdf" becomes "report.pdf"; a name without
            // that ending keeps the same path.
            string newProtectedPdfName = newProtectedTempPdfName.Replace("_t.pdf", ".pdf");
            File.Delete(pdfWithWaterMarksPath);
            File.Move( newProtectedTempPdfName, newProtectedPdfName);

            return newProtectedPdfName;

        }

        /// <summary>
        /// Hands the path to Process.Start, which opens the file with the application the system
        /// associates with it.
        /// </summary>
        public static void OpenPdfFile(string protectedPdfPath)
        {
            Process.Start(protectedPdfPath);
        }
    }
}
