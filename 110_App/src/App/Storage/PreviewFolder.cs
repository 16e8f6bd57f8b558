/*
 * Manages preview folders on disk for a procedure's document area. The constructor finds the
 * procedure's preview folder and then either moves to a temporary preview folder, which it tries
 * to empty when the item id is empty, or to a per-item subfolder; it then lists the file names
 * that pass its filters. The static methods copy per-item and per-debtor preview subfolders from
 * one debtor to another by matching them in list order, and return the drive's free space minus
 * the bytes held in a debtor's item preview folders.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;

using log4net;

using AmaCore;
using App.Resources;
using CreditorRegistry;
using DataAccess;
using DataSync;

namespace App.Storage
{
    [ComVisible(true)]
    public class PreviewFolder
    {
        private ILog log;
        /// <summary>
        /// The folder whose files are listed; after construction it is the temporary folder or the
        /// per-item subfolder, not the procedure's preview folder.
        /// </summary>
        private string folderPath;
        /// <summary>
        /// Set only for an empty item id, where it keeps the procedure's preview folder while
        /// folderPath points at the temporary folder.
        /// </summary>
        private string sourceFolder;
        private ArrayList fileNames;
        protected const string PreviewPrefix = "preview-";
        public const string RecycleFolderLabel = "Folder in recycle";

        public string FolderPath
        {
            get { return folderPath; }
        }

        protected static string EnsurePreviewFolder(Guid managerId, Guid procedureId, Guid debtorId)
        {
            // The preview folder is the document path plus a localized subfolder name, created if
            // missing, so callers receive a folder that exists.
            string path = Path.Combine(DocumentPaths.GetDocumentPath(managerId, procedureId, debtorId, null), StringTable.LocalText432());
            if (!Directory.Exists(path))
                Directory.CreateDirectory(path);
            return path;
        }

        public PreviewFolder(Guid itemId, Guid procedureRecordId)
        {
            log = LogManager.GetLogger(typeof(PreviewFolder));
            fileNames = new ArrayList();

            try
            {
                // Only the first procedure row is used; if the result has no rows the row indexer
                // throws, and that exception is not caught here.
                ManagerProcedureDataSet.ManagerProcedureRow procedure = ProcedureService.LoadByIdentifier(procedureRecordId).ManagerProcedure[0];
                folderPath = EnsurePreviewFolder(procedure.ManagerId, procedure.ProcedureId, procedure.DebtorId);
            }
            catch (DataAccessException ex)
            {
                log.Error(ex);
                // Data access errors are logged and rethrown, so no instance is created.
                throw;
            }

            if (itemId == Guid.Empty)
            {
                sourceFolder = folderPath;
                if (!Directory.Exists(sourceFolder))
                    Directory.CreateDirectory(sourceFolder);

                folderPath = AppConfig.Instance().TempFolder();
                folderPath = Path.Combine(folderPath, StringTable.TempPreviewFolderName());
                if (!Directory.Exists(folderPath))
                {
                    Directory.CreateDirectory(folderPath);
                }
                else
                {
                    // An existing temporary folder is deleted recursively and recreated empty; if
                    // the delete fails with an access or IO error it is logged and the folder is
                    // left as it was, so its old files are then listed.
                    DirectoryInfo directory = new DirectoryInfo(folderPath);
                    bool deleted = true;
                    try
                    {
                        if (directory.Exists)
                            directory.Delete(true);
                    }
                    catch (UnauthorizedAccessException ex)
                    {
                        deleted = false;
                        log.Error(StringTable.ClearFolderErrorMessage(), ex);
                    }
                    catch (IOException ex)
                    {
                        deleted = false;
                        log.Error(StringTable.ClearFolderErrorMessage(), ex);
                    }

                    if (deleted)
                        Directory.CreateDirectory(folderPath);
                }
            }
            else
            {
                // Each item gets a subfolder named by its Guid string, the same naming
                // CopyPreviews and GetPreviewSize use.
                folderPath = Path.Combine(folderPath, itemId.ToString());
                if (!Directory.Exists(folderPath))
                    Directory.CreateDirectory(folderPath);
            }

            LoadFileNames();
        }

        private void LoadFileNames()
        {
            DirectoryInfo directory = new DirectoryInfo(folderPath);
            FileInfo[] files = directory.GetFiles();
            for (int index = 0; index < files.Length; index++)
            {
                FileInfo file = files[index];
                // Files with the excluded extension are skipped; names longer than the prefix are
                // kept only if their first eight characters differ from it, and shorter or equal
                // names are kept without that test.
                if (Path.GetExtension(file.Name) != StringTable.LocalText449())
                {
                    if (file.Name.Length > StringTable.PreviewFilePrefix().Length)
                    {
                        if (file.Name.Substring(0, 8) != StringTable.PreviewFilePrefix())
                            fileNames.Add(file.Name);
                    }
                    else
                    {
                        fileNames.Add(file.Name);
                    }
                }
            }
        }

        public int FileCount()
        {
            return fileNames.Count;
        }

        public string GetFileNameAt(int index)
        {
            // An index out of range gives an empty string instead of an exception.
            if (index < 0 || index >= fileNames.Count)
                return "";

            return Convert.ToString(fileNames[index]);
        }

        public string GetFolderPathOrEmpty()
        {
            if (folderPath != null)
                return folderPath;

            return string.Empty;
        }

        /// <summary>
        /// Copies previews between two debtors of the same procedure. Source item ids are collected
        /// category by category and source debtor ids in row order; target items and debtors are
        /// then walked in the same order and paired with the source entry at the same position. Any
        /// exception, including a target list longer than the source list, is shown as a message
        /// and stops the remaining copies.
        /// </summary>
        public static void CopyPreviews(Guid managerId, Guid sourceDebtorId, Guid targetDebtorId, Guid procedureId)
        {
            string sourceFolder = EnsurePreviewFolder(managerId, procedureId, sourceDebtorId);
            string targetFolder = EnsurePreviewFolder(managerId, procedureId, targetDebtorId);

            try
            {
                Guid sourceBookingId = ProcedureService.FindBookingId(managerId, sourceDebtorId, procedureId, null);
                var sourceCategories = BalanceRepository.LoadById(sourceBookingId, null).AssetCategory;
                List<Guid> sourceItemIds = new List<Guid>();
                foreach (ItemGroup.AssetCategoryRow category in sourceCategories.Rows)
                {
                    var items = RecordRepository2.LoadMatching(sourceBookingId, category.Id).ItemList;
                    foreach (DebtAccount.ItemListRow item in items.Rows)
                        sourceItemIds.Add(item.Id);
                }

                List<Guid> sourceDebtorIds = new List<Guid>();
                DebtorsDataSet sourceDebtors = OrderDataAccess.FetchByIdOnConnection(sourceBookingId, null, null);
                foreach (DebtorsDataSet.DebtorsRow debtor in sourceDebtors.Debtors)
                    sourceDebtorIds.Add(debtor.RecordId);

                Guid targetBookingId = ProcedureService.FindBookingId(managerId, targetDebtorId, procedureId, null);
                var targetCategories = BalanceRepository.LoadById(targetBookingId, null).AssetCategory;
                int index = 0;
                foreach (ItemGroup.AssetCategoryRow category in targetCategories.Rows)
                {
                    var items = RecordRepository2.LoadMatching(targetBookingId, category.Id).ItemList;
                    foreach (DebtAccount.ItemListRow item in items.Rows)
                    {
                        // Pairing is by position alone, so the nth target item receives the folder
                        // of the nth source item.
                        string source = Path.Combine(sourceFolder, sourceItemIds[index].ToString());
                        string target = Path.Combine(targetFolder, item.Id.ToString());
                        CopyDirectory(source, target);
                        index++;
                    }
                }

                // The counter is reset because debtor folders are paired through their own list.
                index = 0;
                DebtorsDataSet targetDebtors = OrderDataAccess.FetchByIdOnConnection(targetBookingId, null, null);
                foreach (DebtorsDataSet.DebtorsRow debtor in targetDebtors.Debtors)
                {
                    string source = Path.Combine(sourceFolder, sourceDebtorIds[index].ToString());
                    string target = Path.Combine(targetFolder, debtor.RecordId.ToString());
                    CopyDirectory(source, target);
                    index++;
                }
            }
            catch (Exception ex)
            {
                MessageDisplay.ShowExceptionMessage(ex, null);
            }
        }

        /// <summary>
        /// Copies only the top-level files of source into target; subfolders are not copied, and a
        /// missing source does nothing.
        /// </summary>
        public static void CopyDirectory(string source, string target)
        {
            if (!Directory.Exists(source))
                return;

            if (!Directory.Exists(target))
            {
                Directory.CreateDirectory(target);
            }
            else
            {
                // The existing target folder is deleted with its contents and recreated empty.
                Directory.Delete(target, true);
                Directory.CreateDirectory(target);
            }

            DirectoryInfo directory = new DirectoryInfo(source);
            FileInfo[] files = directory.GetFiles();
            try
            {
                for (int index = 0; index < files.Length; index++)
                {
                    FileInfo file = files[index];
                    // No overwrite is requested, which works here because the target was just
                    // created empty.
                    File.Copy(Path.Combine(source, file.Name), Path.Combine(target, file.Name));
                }
            }
            catch (Exception ex)
            {
                MessageDisplay.ShowExceptionDialog(StringTable.CopyFolderErrorMessage(), ex, null);
                // On a copy failure the error is shown and the target folder is removed.
                Directory.Delete(target);
            }
        }

        /// <summary>
        /// Despite the name, the result is free space on the active folder's drive minus the bytes
        /// in this debtor's item preview folders, e.g. 1,000,000 free and 300,000 used gives
        /// 700,000. Any error, including an overflow from the checked sum, is shown and -1 is
        /// returned.
        /// </summary>
        public static long GetPreviewSize(Guid managerId, Guid debtorId, Guid procedureId)
        {
            long freeSpace = GetFileSize(AppConfig.Instance().ActiveFolder());
            string previewFolder = EnsurePreviewFolder(managerId, procedureId, debtorId);
            long usedSpace = 0;

            try
            {
                Guid bookingId = ProcedureService.FindBookingId(managerId, debtorId, procedureId, null);
                var categories = BalanceRepository.LoadById(bookingId, null).AssetCategory;
                foreach (ItemGroup.AssetCategoryRow category in categories.Rows)
                {
                    var items = RecordRepository2.LoadMatching(bookingId, category.Id).ItemList;
                    foreach (DebtAccount.ItemListRow item in items.Rows)
                    {
                        // Only item folders that exist are counted, and only their top-level
                        // files.
                        string itemFolder = Path.Combine(previewFolder, item.Id.ToString());
                        if (Directory.Exists(itemFolder))
                        {
                            DirectoryInfo directory = new DirectoryInfo(itemFolder);
                            foreach (FileInfo file in directory.GetFiles())
                                usedSpace = checked(usedSpace + file.Length);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                MessageDisplay.ShowExceptionMessage(ex, null);
                return -1;
            }

            return freeSpace - usedSpace;
        }

        public static long GetFileSize(string path)
        {
            long freeBytes = 0, totalBytes = 0, totalFreeBytes = 0;
            // The drive suffix is appended to the path before the call, and the value returned is
            // the free bytes available to the caller, not a file size.
            NativeMethods.GetDiskFreeSpaceEx(path + StringTable.DriveRootSuffix(), ref freeBytes, ref totalBytes, ref totalFreeBytes);
            return freeBytes;
        }
    }
}
