/*
 * Export dialog that starts from the trade's stored document directory and can ask the user where
 * to save. The constructor passes the sheet and template names to the base, looks up the
 * directory, and opens a save dialog at once when treatedAsMessageSend is true. A confirmed choice
 * replaces savedDirectory; a cancelled one keeps the stored path.
 */
using System;
using System.IO;
using System.Windows.Forms;
using App.Data4;
using App.Reports;
using App.Resources;
using Persistence;

namespace App.DebtDialogs
{
    public class ExportFileDialog : FileDialogBase
    {
        private String savedDirectory = String.Empty;

        public override String GetSavedDirectory()
        {
            return savedDirectory;
        }

        public ExportFileDialog(String templateName, string sheetNameInTemplate, Guid tradeId, string dictionaryName, bool treatedAsMessageSend = true)
            : base(sheetNameInTemplate, templateName)
        {
            this.savedDirectory = this.GetDocumentPath(tradeId);

            if (treatedAsMessageSend)
                ShowSaveDialog(ResolveFormula(dictionaryName), dictionaryName);
        }

        private String GetDocumentPath(Guid documentType)
        {
            DocumentStorage requestData = new DocumentStorage(DbConnectionManager.Connection);
            return requestData.GetDirectoryPath(documentType, null);
        }

        private void ShowSaveDialog(string fileName, string fileExt)
        {
            var fillSaveDialog = new SaveFileDialog();
            fillSaveDialog.FileName = Path.GetFileName(fileName);
            fillSaveDialog.DefaultExt = fileExt;
            fillSaveDialog.Filter = StringTable.ExA() + fileExt + StringTable.Exa() + fileExt;
            fillSaveDialog.InitialDirectory = Path.GetDirectoryName(fileName);

            if (fillSaveDialog.ShowDialog() == DialogResult.OK)
            {
                //Если файл занят - удалим его
                while (File.Exists(fillSaveDialog.FileName))
                {
                    try
                    {
                        File.Delete(fillSaveDialog.FileName);
                    }
                    catch (Exception excDel)
                    {
                        if (MessageBox.Show(excDel.Message, Application.ProductName,
                                            MessageBoxButtons.RetryCancel,
                                            MessageBoxIcon.Question) == DialogResult.Cancel)
                        {
                            this.ShowSaveDialog(fillSaveDialog.FileName, fileExt);
                            return;
                        }
                    }
                }

                // Runs only once no file exists at the chosen path.
                base.b(Path.GetFileNameWithoutExtension(fillSaveDialog.FileName));
                base.B(StringTable.ao());

                savedDirectory = Path.GetDirectoryName(fillSaveDialog.FileName);
            }
        }
    }
}
