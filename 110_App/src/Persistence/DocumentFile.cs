/*
 * Wraps one file on disk with a SyncAction tag and lets callers delete or print it. Both
 * constructors store the FileInfo and a kind (NotChanged unless one is given), which GetKind,
 * SetKind and ResetKind later read or replace. To print, the user first picks a printer. Files
 * whose lowercase extension is in the shared supportedExtensions array are loaded as images and
 * drawn by PrintPage; any other file is handed to the shell along with the printer name. Failures
 * are logged and returned as false instead of being thrown.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Drawing.Printing;
using System.Diagnostics;
using System.Drawing;

namespace Persistence
{
    using log4net;
    using App.Resources;
    
    public class DocumentFile
    {
        #region Constructors

        public DocumentFile(FileInfo file)
        {
            this.SetFile(file);
            this.SetKind(SyncAction.NotChanged);
        }

        public DocumentFile(FileInfo file, SyncAction kind)
        {
            this.SetFile(file);
            this.SetKind(kind);
        }

        #endregion

        #region Methods

        /// <summary>
        /// Returns true when the file is gone afterwards, even if it never existed.
        /// </summary>
        public bool DeleteFile()
        {
            try
            {
                if (file.Exists)
                    file.Delete();
                return true;
            }
            catch (Exception ex)
            {
                log.ErrorFormat(StringTable.CXk(), ex);
                return false;
            }
        }

        public bool ShowPrintDialog()
        {
            try
            {
                // Returns false without showing a dialog, while a dialog the user cancels still
                // returns true, so callers can tell the two apart.
                if (!file.Exists)
                    return false;

                using (var dialog = new PrintDialog())
                {
                    if (dialog.ShowDialog() == DialogResult.OK)
                    {
                        if (IsSupportedExtension())
                        {
                            dialog.Document = new PrintDocument { PrinterSettings = dialog.PrinterSettings };
                            dialog.Document.PrintPage += PrintPage;
                            // Print runs synchronously and raises PrintPage while it runs, so the
                            // handler is attached only around this call.
                            dialog.Document.Print();
                            dialog.Document.PrintPage -= PrintPage;
                        }
                        else
                        {
                            // For any other extension, the shell's registered handler for the file
                            // is started with the given verb and an argument string built from the
                            // chosen printer name, and its window is asked to stay hidden.
                            Process.Start(new ProcessStartInfo(file.FullName)
                            {
                                Arguments = string.Format(StringTable.CXL(), dialog.PrinterSettings.PrinterName),
                                CreateNoWindow = true,
                                WindowStyle = ProcessWindowStyle.Hidden,
                                UseShellExecute = true,
                                Verb = StringTable.CXl()
                            });
                        }
                    }
                }

                return true;
            }
            catch (Exception ex)
            {
                log.ErrorFormat(StringTable.CXM(), ex);
                return false;
            }
        }

        #endregion

        #region Properties

        public string GetFileName()
        {
            return this.GetFile().Name;
        }

        public FileInfo GetFile()
        {
            return file;
        }

        private void SetFile(FileInfo value)
        {
            this.file = value;
        }

        public SyncAction GetKind()
        {
            return type;
        }

        #region Declaration

        private static readonly ILog log = LogManager.GetLogger(typeof(DocumentFile));

        /// <summary>
        /// The array is static and public, so every instance shares it. It is compared with the
        /// lowercased extension, which includes the leading dot, so only entries in that form can
        /// match.
        /// </summary>
        public static string[] supportedExtensions = new string[] { StringTable.aaI(), StringTable.aai(), StringTable.aaJ(), StringTable.RQ() };

        private FileInfo file;
        private SyncAction type;

        #endregion

        public void SetKind(SyncAction value)
        {
            this.type = value;
        }

        #endregion

        #region Other Methods

        public bool IsSupportedExtension()
        {
            if (supportedExtensions.Contains(GetFile().Extension.ToLower()))
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Draws the whole image unscaled at the page origin. HasMorePages keeps its default of
        /// false, so each print job is one page. Disposing the image releases the file that
        /// Image.FromFile holds open.
        /// </summary>
        private void PrintPage(object sender, PrintPageEventArgs e)
        {
            using (var image = Image.FromFile(GetFile().FullName))
            {
                e.Graphics.DrawImage(image, new Point(0, 0));
            }
        }

        /// <summary>
        /// Sets the kind to SyncAction.Delete rather than to the NotChanged default that the first
        /// constructor uses.
        /// </summary>
        public void ResetKind()
        {
            this.SetKind(SyncAction.Delete);
        }

        #endregion
    }
}
