/*
 * Shows a single-file open dialog filtered to supported scan extensions and returns the chosen
 * path, or an empty string on cancel. OFDFileOkHandler routes the dialog's FileOk event to
 * OpenFileDialog_FileOk. For an unsupported extension that handler asks through Alert; declining
 * keeps the dialog open, and accepting sets a flag that stays set for the life of the instance.
 */
using GARTARO.FileStore.Core.Interfaces;
using System;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace GARTARO.FileStore.Core.Controllers
{
    internal class SelectDocumentController
    {
        /// <summary>
        /// Entries must be lower case with a leading dot, because IsSupportedExtension lowers the
        /// file's extension before the lookup.
        /// </summary>
        public string[] SupportedExtensions { get; set; } = new string[] { ".pdf", ".jpg", ".jpeg", ".tiff" };
        public IDocScanControllerAlert Alert { get; set; } = new DocScanControllerAlert();

        /// <summary>
        /// Never cleared, so once the user accepts one unsupported file, later calls on this
        /// instance accept any extension.
        /// </summary>
        bool _userConfirmedUnsupported = false;

        public string SelectDocument(IWin32Window owner = null)
        {
            string retVal = string.Empty;

            using (OpenFileDialog ofd = new OpenFileDialog())
            {
                ofd.RestoreDirectory = true;
                string supportedExt = FormatExtListToOFD(SupportedExtensions);
                ofd.Filter = "Файлы|" + supportedExt + "|Все файлы|*.*";
                ofd.Multiselect = false;
                ofd.CheckFileExists = true;
                ofd.CheckPathExists = true;
                ofd.AutoUpgradeEnabled = true;

                OFDFileOkHandler okHandler = new OFDFileOkHandler(owner, OpenFileDialog_FileOk);
                ofd.FileOk += okHandler.File_OK;

                // Cancel on the first showing leaves retVal empty. An OK normally exits at once,
                // since FileOk has either approved the file or kept the dialog open.
                while (ofd.ShowDialog(owner) == DialogResult.OK)
                {
                    retVal = ofd.FileName;

                    if (IsSupportedExtension(retVal) || _userConfirmedUnsupported)
                        break;
                }

                // Detaches the handler before the dialog is disposed.
                ofd.FileOk -= okHandler.File_OK;
            }

            return retVal;
        }

        protected virtual bool IsSupportedExtension(string fileName)
        {
            string ext = System.IO.Path.GetExtension(fileName).ToLower();
            return SupportedExtensions.Contains(ext);
        }

        protected string FormatExtListToOFD(string[] extensions)
        {
            // For { ".pdf", ".jpg" } this gives "*.pdf;*.jpg".
            return string.Join(";", extensions.Select(ext => $"*{ext}"));
        }

        protected virtual void OpenFileDialog_FileOk(IWin32Window owner, OpenFileDialog ofd, CancelEventArgs e)
        {
            string fileName = ofd.FileName;

            if (IsSupportedExtension(fileName))
                return;

            string suppExtText = string.Join(", ", SupportedExtensions).ToUpper();

            string text = "Для корректной работы и отображения мы рекомендуем использовать файлы с расширением " + suppExtText + ".\r\n\r\nПродолжить добавление выбранного файла?";

            if (Alert.YesNo(owner, text))
                _userConfirmedUnsupported = true;
            else
                e.Cancel = true;
        }
    }
}
