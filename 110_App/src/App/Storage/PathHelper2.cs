/*
 * Static helpers for checking file names, building export paths and exporting a document file.
 * ExportDocument checks that the source exists, picks a subfolder from the document type, asks the
 * user for a target through PromptSavePath, copies the file over any existing one and opens the
 * copy with the shell. Each of its return statements yields true; problems are reported to the
 * user as warnings. IsImageKind and IsFolderKind classify a document type by the long value that
 * CommonHelpers.GuidToLong derives from its Guid.
 */
using System;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;

using AmaCore;
using App.Resources;
using CreditorRegistry;
using DataAccess;
using DataSync;

namespace App.Storage
{
    [ComVisible(true)]
    public static class PathHelper2
    {
        public static char[] TrimChars
        {
            // A new array is built on each read, so a caller that changes the returned array
            // cannot affect later checks.
            get { return new char[] { ' ', '.' }; }
        }

        public static bool IsValidFileName(string fileName)
        {
            char[] invalidChars = new char[] { '\\', '/', ':', '*', '?', '"', '<', '>', '|' };
            // A name is rejected if it has any listed character or ends with a space or a dot; the
            // non-short-circuit | evaluates both tests. For "report." the last trim char is at 6
            // and Length-1 is 6, so it fails; for "" both sides are -1, so an empty name is also
            // rejected.
            if (fileName.IndexOfAny(invalidChars) >= 0 | fileName.LastIndexOfAny(TrimChars) == checked(fileName.Length - 1))
                return false;

            return true;
        }

        public static string CombinePath(Guid fileId, string accountName, Guid accountId)
        {
            // The account's special folder is combined onto the path found for the file id.
            return Path.Combine(DocumentPaths.GetFullFilePathById(fileId, null), DocumentPaths.GetSpecialAccountFolder(accountName, accountId, null));
        }

        public static bool IsImageKind(Guid documentTypeId)
        {
            // The document type is matched by its numeric code against a fixed set of codes that
            // count as images.
            switch (CommonHelpers.GuidToLong(documentTypeId))
            {
                case 50:
                case 54:
                case 76:
                case 107:
                case 108:
                case 109:
                case 186:
                case 187:
                case 207:
                case 208:
                case 221:
                case 429:
                case 430:
                case 433:
                case 434:
                case 435:
                case 436:
                case 444:
                case 461:
                    return true;
                default:
                    return false;
            }
        }

        public static bool IsFolderKind(Guid documentTypeId)
        {
            long code = CommonHelpers.GuidToLong(documentTypeId);
            return code == 37 || code == 166;
        }

        public static bool ExportDocument(Guid managerId, Guid debtorId, Guid procedureId, Guid documentTypeId, string sourcePath, string fileName, string extension = "doc")
        {
            // A missing source file is only warned about; no dialog is shown and nothing is
            // copied.
            if (!File.Exists(sourcePath))
            {
                MessageDisplay.ShowWarning(null, StringTable.FileNotFoundPrefix() + sourcePath + StringTable.FileNotFoundSuffix());
                return true;
            }

            // Stays null until PromptSavePath fills it through the ref parameter.
            string targetPath = null;
            ProcedureService.FindBookingId(managerId, debtorId, procedureId, null);

            string subfolder = string.Empty;
            var documentType = RecordLoader.FindRowByGuid(documentTypeId);
            // The subfolder checks run in sequence and later matches overwrite earlier ones, so
            // image kind wins over legacy, legacy over reserved and reserved over system.
            if (documentType != null && RecordQueries.SystemGuids.Contains(documentType.Id))
                subfolder = StringTable.SystemFolderName();
            if (documentType != null && RecordQueries.ReservedGuids.Contains(documentType.Id))
                subfolder = StringTable.ReservedFolderName();
            // Because && binds tighter than ||, IsFolderKind alone selects the legacy folder even
            // when no document type row was found.
            if (documentType != null && (RecordQueries.LegacyGuids.Contains(documentType.Id) || RecordQueries.ExcludedGuids.Contains(documentType.Id)) || IsFolderKind(documentTypeId))
                subfolder = StringTable.LegacyFolderName();
            if (IsImageKind(documentTypeId))
                subfolder = StringTable.ImageFolderName();

            // If the user cancels the dialog, the method still returns true and no copy is made.
            if (!PromptSavePath(managerId, debtorId, procedureId, documentTypeId, fileName, ref targetPath, subfolder, extension))
                return true;

            try
            {
                // The third argument allows overwriting, so an existing file at the chosen path is
                // replaced.
                File.Copy(sourcePath, targetPath, true);
            }
            catch (PathTooLongException)
            {
                MessageDisplay.ShowWarning(null, StringTable.PathTooLongMessage());
                return true;
            }
            catch (Exception)
            {
                MessageDisplay.ShowWarning(null, StringTable.CopyFailedMessage());
                return true;
            }

            OpenFile(targetPath);
            return true;
        }

        /// <summary>
        /// Opening errors are caught and shown as a warning, so a failed open does not change
        /// ExportDocument's result.
        /// </summary>
        private static void OpenFile(string path)
        {
            try
            {
                ShellHelper.OpenWithShell(path);
            }
            catch (Exception ex)
            {
                MessageDisplay.ShowWarning(null, StringTable.OpenFileErrorPrefix() + ex.Message);
            }
        }

        /// <summary>
        /// Returns true and sets targetPath only when the user confirms the dialog; the target
        /// folder, plus the subfolder if one is given, is created before the dialog opens.
        /// </summary>
        public static bool PromptSavePath(Guid managerId, Guid debtorId, Guid procedureId, Guid documentId, string fileName, ref string targetPath, string subfolder, string extension = "doc")
        {
            SaveFileDialog dialog = new SaveFileDialog();
            dialog.DefaultExt = extension;
            dialog.Filter = string.Format(StringTable.SaveDialogFilter(), extension);

            string folder = DocumentPaths.GetDocumentPath(managerId, procedureId, debtorId, null);
            if (!string.IsNullOrEmpty(subfolder))
                folder = Path.Combine(folder, subfolder);
            if (!Directory.Exists(folder))
                Directory.CreateDirectory(folder);
            dialog.InitialDirectory = folder;

            // With no name given, the first page's name is used; if there are no pages, an empty
            // name is used.
            if (string.IsNullOrEmpty(fileName))
            {
                // With no name given, the name is taken from the first page returned for the
                // document id.
                DocumentDataSet pages = PageGateway.LoadPagesById(documentId);
                if (pages.DocumentTable.Count > 0)
                    fileName = pages.DocumentTable[0].Name;
            }

            // Trims the name and appends the extension, e.g. " Act " with "doc" gives "Act.doc"; a
            // null name with no pages gives ".doc".
            fileName = string.Format("{0}.{1}", (fileName ?? string.Empty).Trim(), extension);
            dialog.FileName = Path.ChangeExtension(fileName, extension);

            if (dialog.ShowDialog() == DialogResult.OK)
            {
                targetPath = dialog.FileName;
                // A name typed without an extension gets one appended, e.g. "Act" becomes
                // "Act.doc".
                if (string.IsNullOrEmpty(Path.GetExtension(targetPath)))
                    targetPath = string.Format("{0}.{1}", targetPath.Trim(), extension);
                return true;
            }

            return false;
        }
    }
}
