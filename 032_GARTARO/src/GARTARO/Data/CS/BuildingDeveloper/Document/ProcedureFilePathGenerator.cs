/*
 * Supplies the directory and file name where a generated procedure document is stored. The
 * constructor first takes the procedure's folder from file storage as the storage directory. When
 * saveInFM is set, it then opens a save dialog. A confirmed choice replaces the file name, clears
 * the folder name and makes the chosen directory the storage directory.
 */
using GARTARO.Data.CS.Documents.HtmlToDocument.Base;
using GARTARO.Data.CS.FileStorage.BO;
using OBVEVO.Data;
using System;
using System.IO;
using System.Windows.Forms;

namespace GARTARO.Data.CS.BuildingDeveloper.Document
{
    /// <summary>
    /// FilePathGenerator for documents for debtor or building developer
    /// </summary>
    public class ProcedureFilePathGenerator : BaseDocumentPathGenerator
    {
        string storageDirectoryPath = string.Empty;

        public ProcedureFilePathGenerator(string fileName, string folderName, Guid manProcId, string destExt, bool saveInFM = true)
            : base(folderName, fileName)
        {
            // Set before the dialog so that the procedure folder remains the storage directory if
            // the user cancels.
            this.storageDirectoryPath = GetPath(manProcId);

            if (saveInFM)
            {
                SaveFile(GetFileStoragePath(destExt), destExt);
            }
        }
        public override string GetStorageDirectoryPath()
        {
            return storageDirectoryPath;
        }

        private string GetPath(Guid procId)
        {
            var fileStorage = new FileStorageBO(DB.g_Connection);
            return fileStorage.GetProcedureFolder(procId);
        }

        private void SaveFile(string filePath, string destinationExtension)
        {
            SaveFileDialog sdlg = new SaveFileDialog();
            sdlg.FileName = Path.GetFileName(filePath);
            sdlg.DefaultExt = destinationExtension;
            sdlg.Filter = "Документ " + destinationExtension + " |*" + destinationExtension;
            sdlg.InitialDirectory = Path.GetDirectoryName(filePath);

            if (sdlg.ShowDialog() == DialogResult.OK)
            {
                // An existing file at the chosen path is deleted before the fields are updated. If
                // deletion fails, Retry loops to try again, and Cancel reopens the dialog starting
                // from the chosen name.
                while (File.Exists(sdlg.FileName))
                {
                    try
                    {
                        File.Delete(sdlg.FileName);
                    }
                    catch (Exception ex)
                    {
                        if (MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.RetryCancel, MessageBoxIcon.Question) == DialogResult.Cancel)
                        {
                            SaveFile(sdlg.FileName, destinationExtension);
                            // Returning stops this call from overwriting the fields that the
                            // reopened dialog has already set or left unchanged.
                            return;
                        }

                        continue;
                    }
                    break;
                }
                // Only a confirmed dialog reaches this point. The extension is dropped from
                // FileName and FolderName is cleared, while the chosen directory goes to
                // storageDirectoryPath.
                this.FileName = Path.GetFileNameWithoutExtension(sdlg.FileName);
                this.FolderName = "";
                storageDirectoryPath = Path.GetDirectoryName(sdlg.FileName);
            }
        }
    }
}
