/*
 * Pairs a file on disk with a FileStatus flag and offers delete and print actions. The actions
 * never throw: failures are logged and reported as false. MarkToRemove only changes the flag, and
 * deleting the file is a separate call to TryDeleteFile. Printing opens a printer dialog. Images
 * are drawn through a PrintDocument page handler, and other files go to the shell's PrintTo verb
 * for the chosen printer.
 */
#region

using System;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using log4net;

#endregion

namespace GARTARO.Data.CS.AttachedFile
{
    public class AttachedFileInfo
    {
        private static readonly ILog _logger = LogManager.GetLogger(typeof(AttachedFileInfo));

        public static string[] ImageFileExtensions = new[] { ".bmp", ".jpg", ".jpeg", ".png" };

        private FileInfo _info;

        private FileStatus _status;

        public string Name => Info.Name;

        public FileInfo Info
        {
            get => _info;
            private set => _info = value;
        }

        /// <summary>
        /// The extension is lowercased before the match, so ".JPG" counts as an image. A file with
        /// no extension gives an empty string and does not count.
        /// </summary>
        public bool IsImage => ImageFileExtensions.Contains(Info.Extension.ToLower());

        public FileStatus Status
        {
            get => _status;
            set => _status = value;
        }

        public AttachedFileInfo(FileInfo fileInfo)
        {
            Info = fileInfo;
            Status = FileStatus.NotChange;
        }

        public AttachedFileInfo(FileInfo fileInfo, FileStatus fileStatus)
        {
            Info = fileInfo;
            Status = fileStatus;
        }

        /// <summary>
        /// The file stays on disk until TryDeleteFile is called.
        /// </summary>
        public void MarkToRemove()
        {
            Status = FileStatus.Delete;
        }

        /// <summary>
        /// A file that is already gone counts as success. False comes only when Delete throws,
        /// after the error is logged.
        /// </summary>
        public bool TryDeleteFile()
        {
            try
            {
                if (Info.Exists)
                {
                    Info.Delete();
                }

                return true;
            }
            catch (Exception ex)
            {
                _logger.Error("Ошибка при попытке удалить файл:", ex);
                return false;
            }
        }

        /// <summary>
        /// Returns false when the file is missing or something throws. Cancelling the dialog still
        /// returns true, though nothing is printed.
        /// </summary>
        public bool TryPrintFile()
        {
            try
            {
                if (!Info.Exists)
                {
                    return false;
                }

                using (var printDialog = new PrintDialog())
                {
                    if (printDialog.ShowDialog() == DialogResult.OK)
                    {
                        if (IsImage)
                        {
                            printDialog.Document = new PrintDocument { PrinterSettings = printDialog.PrinterSettings };
                            printDialog.Document.PrintPage += PrintImagePage;
                            printDialog.Document.Print();
                            printDialog.Document.PrintPage -= PrintImagePage;
                        }
                        else
                        {
                            // The associated application does the printing, with the printer name
                            // passed in quotes. True means the process was started, not that
                            // printing has finished.
                            Process.Start(new ProcessStartInfo(Info.FullName)
                            {
                                Arguments = $"\"\"{printDialog.PrinterSettings.PrinterName}\"\"",
                                CreateNoWindow = true,
                                WindowStyle = ProcessWindowStyle.Hidden,
                                UseShellExecute = true,
                                Verb = "PrintTo"
                            });
                        }
                    }
                }

                return true;
            }
            catch (Exception ex)
            {
                _logger.Error("Ошибка при попытке напечатать файл:", ex);
                return false;
            }
        }

        /// <summary>
        /// Never sets HasMorePages, so an image always prints as a single page.
        /// </summary>
        private void PrintImagePage(object sender, PrintPageEventArgs e)
        {
            // The image is reloaded from disk for each page and disposed after drawing. It is
            // drawn at its own size from the top-left origin, with no scaling to fit the page.
            using (var image = Image.FromFile(Info.FullName))
            {
                e.Graphics.DrawImage(image, new Point(0, 0));
            }
        }
    }
}
