/*
 * Opens a Word document through Word automation and either removes its protection or protects it
 * as read-only, then saves it. Word is always quit and its COM object released afterwards, even
 * when opening, changing or saving fails.
 */
using System;
using System.Runtime.InteropServices;
using Word = Microsoft.Office.Interop.Word;

namespace OBVEVO.Reports.CS.UtilsReportAU
{
    public class ReportAUHelper
    {
        public static void ChangeDocumentAttributes(string path, bool madeEditable)
        {
            Word.Application app = new Word.Application();

            Word.Document document = null;

            try
            {
                document = app.Documents.Open(path);

                if (madeEditable)
                {
                    document.Unprotect();
                }
                else
                {
                    // wdAllowOnlyReading protects the document so it can only be read, with no
                    // password given.
                    document.Protect(Word.WdProtectionType.wdAllowOnlyReading);
                }
                document.Save();
            }
            catch (Exception exception)
            {
                throw exception;
            }
            finally
            {
                ((Word._Application)app).Quit();
                // Releasing the COM wrapper drops this process's reference to the Word application
                // after Quit.
                if (Marshal.IsComObject(app)) Marshal.ReleaseComObject(app);
            }
        }
    }
}
