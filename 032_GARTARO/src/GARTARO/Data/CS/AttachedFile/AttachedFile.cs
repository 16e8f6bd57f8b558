/*
 * Keeps the attached files of one item folder in a list whose entries carry a pending status, so
 * that additions and removals made in the UI can later be committed or rolled back. AttachedFile
 * loads the folder's top-level files and copies newly picked files into the folder at once with
 * status Create. It defers the disk deletion of files that were already there, and ApplyChanges or
 * CancelChanges then settles both kinds of pending change against the disk. AttachedFileHelper
 * builds storage paths by joining the configured root, a per-procedure folder, a section subpath
 * from AttachedFilePath and, for item-level paths, the item's Guid, and it can delete such a
 * folder. Most file operations log their failures and report them through return values or alerts
 * instead of throwing.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using log4net;
using System.IO;
using OBVEVO.Common;

namespace GARTARO.Data.CS.AttachedFile
{
    /// <summary>
    /// Statuses used here: Create marks files copied in since the last apply or cancel, Delete
    /// marks files that ApplyChanges will remove from disk, and NotChange marks settled files.
    /// </summary>
    public class AttachedFile
    {
        private static readonly ILog _log = LogManager.GetLogger(typeof(AttachedFile));
        private List<AttachedFileInfo> _FileList;

        /// <summary>
        /// The list is created lazily so the constructor can add to it before anything assigns it;
        /// assigning null makes the next read start a fresh empty list.
        /// </summary>
        public List<AttachedFileInfo> FileList
        {
            get
            {
                if (this._FileList == null)
                {
                    this._FileList = new List<AttachedFileInfo>();
                }
                return this._FileList;
            }
            set
            {
                this._FileList = value;
            }
        }

        /// <summary>
        /// Entries waiting for deletion are hidden, so a removed file leaves the view before
        /// ApplyChanges runs; the result is a new list, and adding to it does not change FileList.
        /// </summary>
        public List<AttachedFileInfo> ViewFileName
        {
            get 
            {
                return FileList.Where(s => s.Status != FileStatus.Delete).ToList(); 
            }
        }

        /// <summary>
        /// True as soon as any entry is not NotChange, i.e. is Create or Delete; an empty list
        /// gives false.
        /// </summary>
        public bool HaveChanges
        {
            get
            {
                return !(FileList.Count(s => s.Status != FileStatus.NotChange) == 0);
            }
        }
        
        private DirectoryInfo _ItemFolder;
        public DirectoryInfo ItemFolder
        {
            get
            {
                // A new DirectoryInfo is built from the stored full path on every read because
                // DirectoryInfo caches Exists; this lets checks such as the one before Create see
                // folders created or deleted since the last read. The fresh object is also written
                // back to the field.
                return this._ItemFolder = new DirectoryInfo(this._ItemFolder.FullName);
            }
        }

        /// <summary>
        /// Only files directly inside the folder are listed, not subfolders. A missing folder gives
        /// an empty list but is still stored, and it is created later on demand by AddAttachedFile
        /// or OpenAttachedFileFolder.
        /// </summary>
        public AttachedFile(DirectoryInfo folder, bool isTempFolder)
        {
            if (folder.Exists)
            {
                foreach (FileInfo file in folder.GetFiles())
                {
                    FileList.Add(new AttachedFileInfo(file));
                }
            }

            this._ItemFolder = folder;
        }

        public AttachedFile(string folderPath, bool isTempFolder = false) : this(new DirectoryInfo(folderPath), isTempFolder)
        {
        }

        /// <summary>
        /// Commits pending changes: entries marked Delete are removed from disk and from the list,
        /// and Create entries become NotChange. Returns the names of files whose deletion failed;
        /// those entries keep their Delete status, so a later call tries them again.
        /// </summary>
        public List<string> ApplyChanges()
        {
            var undeletedFiles = new List<string>();

            try
            {
                // The matching entries are copied to an array first because entries are removed
                // from FileList inside the loop, which would otherwise break the enumeration.
                foreach (AttachedFileInfo file in FileList.Where(s => s.Status == FileStatus.Delete).ToArray())
                {
                    if (file.TryDeleteFile())
                    {
                        FileList.Remove(file);
                    }
                    else
                    {
                        undeletedFiles.Add(file.Name);
                    }
                }

                // Runs only after the deletion loop, so an exception there leaves the Create
                // entries unsettled as well.
                FileList.Where(s => s.Status == FileStatus.Create).ToList().ForEach(s => s.Status = FileStatus.NotChange);

                return undeletedFiles;
            }
            catch (Exception ex)
            {
                // On any exception the names gathered so far are returned and the remaining
                // changes stay pending.
                _log.ErrorFormat("Ошибка при попытке применить изменения файлов:", ex);
                return undeletedFiles;
            }
        }

        /// <summary>
        /// Deletes files added since the last apply. Files marked Delete lose that mark and are
        /// kept.
        /// </summary>
        public List<string> CancelChanges()
        {
            var undeletedFiles = new List<string>();
            try
            {
                // Same array snapshot as in ApplyChanges, for the same reason.
                foreach (AttachedFileInfo file in FileList.Where(s => s.Status == FileStatus.Create).ToArray())
                {
                    if (file.TryDeleteFile())
                    {
                        FileList.Remove(file);
                    }
                    else
                    {
                        // A file that cannot be deleted stays listed with status Create, so
                        // HaveChanges remains true.
                        undeletedFiles.Add(file.Name);
                    }
                }
                FileList.Where(s => s.Status == FileStatus.Delete).ToList().ForEach(s => s.Status = FileStatus.NotChange);
                return undeletedFiles;
            }
            catch (Exception ex)
            {
                _log.ErrorFormat("Ошибка при попытке отменить изменения файлов:", ex);
                return undeletedFiles;
            }
        }

        /// <summary>
        /// Lets the user pick one or more files and copies each into ItemFolder, recording it as
        /// Create so that CancelChanges can delete it again.
        /// </summary>
        public List<string> AddAttachedFile()
        {
            var result = new List<string>();
            try
            {
                using (var dlg = new System.Windows.Forms.OpenFileDialog())
                {
                    dlg.Multiselect = true;

                    if (dlg.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                    {
                        // The folder is created only after the user confirms, so a cancelled
                        // dialog leaves no empty folder behind.
                        if (!ItemFolder.Exists)
                        {
                            ItemFolder.Create();
                        }

                        foreach (string s in dlg.FileNames)
                        {
                            var fileSource = new FileInfo(s);
                            // The check runs against FileList and not ViewFileName, so a name
                            // still marked for deletion also counts as taken; the comparison is
                            // case-sensitive.
                            if (this.FileList.FindIndex(f => f.Name == fileSource.Name) == -1)
                            {
                                // ItemFolder is rebuilt from FullName, so formatting it yields the
                                // full folder path; e.g. folder "D:\Docs\X" and file "a.pdf" give
                                // "D:\Docs\X\a.pdf".
                                var destFileName = String.Format("{0}\\{1}", this.ItemFolder, fileSource.Name);
                                // CopyTo does not overwrite, so a file of that name that sits on
                                // disk but not in FileList throws. The outer catch then logs it,
                                // skips the remaining selections and returns an empty list.
                                fileSource.CopyTo(destFileName);

                                this.FileList.Add(new AttachedFileInfo(new FileInfo(destFileName), FileStatus.Create));
                            }
                            else
                            {
                                Alert.Info(null, String.Format("Файл с именем \"{0}\" уже существует!", fileSource.Name));
                            }
                        }
                    }

                    // Returns the short names of every selected file, including those refused as
                    // duplicates.
                    return result = dlg.SafeFileNames.ToList();                    
                }
            }
            catch (Exception ex)
            {
                _log.ErrorFormat("Ошибка при попытке добавить приложенный файл:", ex);
                return result;
            }
        }

        /// <summary>
        /// A Create file is deleted from disk at once and dropped from the list; if that fails, an
        /// alert is shown and the entry stays. Any other file is only handed to MarkToRemove, which
        /// leaves the disk untouched here.
        /// </summary>
        public void RemoveAttachedFile(AttachedFileInfo attachedFile)
        {
            if (attachedFile.Status == FileStatus.Create)
            {
                if (attachedFile.TryDeleteFile())
                {
                    FileList.Remove(attachedFile);
                }
                else
                {
                    Alert.Info(null, String.Format("Не удалось удалить файл с именем \"{0}\". Возможно файл открыт или используется в другом приложении.", attachedFile.Info.Name));
                }
            }
            else
            {
                attachedFile.MarkToRemove();
            }
        }

        public void RemoveAttachedFileByFileName(string fileName)
        {
            // Takes the first entry with exactly this name, whatever its status; an unknown name
            // does nothing.
            AttachedFileInfo saveFileInfo = this.FileList.FirstOrDefault(s => s.Name == fileName);
            if (saveFileInfo != null)
            {
                this.RemoveAttachedFile(saveFileInfo);
            }
        }

        public void OpenAttachedFileFolder()
        {
            // The folder is created first so the shell has an existing path to open; Process.Start
            // with a directory path opens it in the system file browser.
            if (!ItemFolder.Exists)
            {
                ItemFolder.Create();
            }

            System.Diagnostics.Process.Start(ItemFolder.FullName);
        }

        /// <summary>
        /// Moves the files into a sibling folder named after itemId, e.g. from ...\Доходы\{old id}
        /// to ...\Доходы\{itemId}. When itemId already names the current folder there is nothing to
        /// move, so it returns.
        /// </summary>
        public void CopyFilesToNewItem(Guid itemId)
        {
            var newFolder = new DirectoryInfo(Path.Combine(ItemFolder.Parent.FullName, itemId.ToString()));

            if (newFolder.FullName == ItemFolder.FullName)
            {
                return;
            }

            CopyFilesTo(newFolder);
        }

        /// <summary>
        /// Works as a move: the content is copied recursively, then the source folder is deleted,
        /// even when it was empty. The delete comes after the copy, so any copy failure jumps to
        /// the catch and leaves the source in place, possibly with a partial copy in newDir.
        /// ItemFolder and the FileList entries still point at the old location afterwards.
        /// </summary>
        public void CopyFilesTo(DirectoryInfo newDir)
        {
            try
            {
                if (ItemFolder.Exists)
                {
                    if (ItemFolder.GetFileSystemInfos().Length > 0)
                    {
                        if (!newDir.Exists)
                        {
                            newDir.Create();
                        }

                        CopyDirectory(ItemFolder, newDir);
                    }
                    ItemFolder.Delete(true);
                }
            }
            catch (Exception ex)
            {
                _log.ErrorFormat("Ошибка при попытке копирования файлов в новую папку:", ex);
            }
        }

        /// <summary>
        /// Rebuilds the tree depth-first, files before subfolders. Copies never overwrite, so an
        /// existing target file throws and aborts the rest.
        /// </summary>
        private static void CopyDirectory(DirectoryInfo source, DirectoryInfo target)
        {
            if (!target.Exists)
            {
                target.Create();
            }

            foreach (FileInfo file in source.GetFiles())
            {
                file.CopyTo(Path.Combine(target.FullName, file.Name));
            }

            foreach (DirectoryInfo dir in source.GetDirectories())
            {
                CopyDirectory(dir, new DirectoryInfo(Path.Combine(target.FullName, dir.Name)));
            }
        }
    }

    public static class AttachedFileHelper
    {
        private static readonly ILog _log = LogManager.GetLogger(typeof(AttachedFileHelper));

        /// <summary>
        /// Returns true when the folder was deleted or was already absent, and false for a null or
        /// empty path or a failed delete. The failure is always logged, and the alert is shown only
        /// when an owner window is given.
        /// </summary>
        public static bool TryDeleteFolder(string dirPath, System.Windows.Forms.IWin32Window owner = null)
        {
            try
            {
                if (String.IsNullOrEmpty(dirPath))
                {
                    return false;
                }

                var folder = new DirectoryInfo(dirPath);

                if (folder.Exists)
                {
                    folder.Delete(true);
                }

                return true;
            }
            catch (Exception ex)
            {
                _log.ErrorFormat("Ошибка при попытке удалить папку:", ex);
                if (owner != null)
                {
                     Alert.Info(owner, string.Format("Не удалось удалить папку с файлами\"{0}\". Возможно открыты файлы или используется в другом приложении.", dirPath));
                }
                return false;
            }
        }

        /// <summary>
        /// Builds root\procedure folder\middlePath\itemId, with the procedure folder taken from
        /// OBVEVO's FileStorageBO; e.g. middlePath Income gives root\procedure\Денежные
        /// операции\Доходы\{itemId}.
        /// </summary>
        public static string GetCurrentFilesPath(Guid manprocId, Guid itemId, string middlePath)
        {
            return Path.Combine(OBVEVO.Common.Settings.Instance.AConnectedFMRoot, OBVEVO.Data.BO.FileStorageBO.GetFolderByManProcId(manprocId), middlePath, itemId.ToString());
        }

        public static string GetCurrentFilesPath(Guid manprocId, Guid itemId, OBVEVO.Data.DBCommon.AccountingTypeEnum accountingType)
        {
            switch (accountingType)
            {
                case OBVEVO.Data.DBCommon.AccountingTypeEnum.Income:
                    return GetCurrentFilesPath(manprocId, itemId, AttachedFilePath.Income);
                case OBVEVO.Data.DBCommon.AccountingTypeEnum.Outcome:
                    return GetCurrentFilesPath(manprocId, itemId, AttachedFilePath.Outcome);
                case OBVEVO.Data.DBCommon.AccountingTypeEnum.Transfer:
                    return GetCurrentFilesPath(manprocId, itemId, AttachedFilePath.Transfer);
            }

            // Reached by enum values without a case; callers get an empty string instead of a
            // path.
            return string.Empty;
        }

        public static string GetCurrentFilesPath(Guid manprocId, Guid itemId, OBVEVO.Data.DBCommon.MailTypeEnum type)
        {
            switch (type)
            {
                case OBVEVO.Data.DBCommon.MailTypeEnum.MailIn:
                    return GetCurrentFilesPath(manprocId, itemId, AttachedFilePath.MailIn);
                case OBVEVO.Data.DBCommon.MailTypeEnum.MailOut:
                    return GetCurrentFilesPath(manprocId, itemId, AttachedFilePath.MailOut);
                case OBVEVO.Data.DBCommon.MailTypeEnum.MailOrder:
                    return GetCurrentFilesPath(manprocId, itemId, AttachedFilePath.Order);
                case OBVEVO.Data.DBCommon.MailTypeEnum.MailAgreement:
                    return GetCurrentFilesPath(manprocId, itemId, AttachedFilePath.Treaty);
                case OBVEVO.Data.DBCommon.MailTypeEnum.MailOther:
                    return GetCurrentFilesPath(manprocId, itemId, AttachedFilePath.Other);
            }

            return string.Empty;
        }

        public static string GetCurrentFilesPath(Guid manprocId, string middlePath)
        {
            return Path.Combine(OBVEVO.Common.Settings.Instance.AConnectedFMRoot, OBVEVO.Data.BO.FileStorageBO.GetFolderByManProcId(manprocId), middlePath);
        }

        public static string GetCurrentFilesPath(Guid manprocId, OBVEVO.Data.BO.AssemblyType type)
        {
            switch (type)
            {
                case OBVEVO.Data.BO.AssemblyType.Committee:
                    return GetCurrentFilesPath(manprocId, AttachedFilePath.CommitteeMeeting);
                case OBVEVO.Data.BO.AssemblyType.Workers:
                    return GetCurrentFilesPath(manprocId, AttachedFilePath.WorkerMeeting);
                case OBVEVO.Data.BO.AssemblyType.Builders:
                    return GetCurrentFilesPath(manprocId, AttachedFilePath.DeveloperMeeting);
            }

            // Any assembly type not listed above falls back to the creditor meeting section.
            return GetCurrentFilesPath(manprocId, AttachedFilePath.CreditorMeeting);
        }

        /// <summary>
        /// isApproved chooses between the approved and the working reports section; this path has
        /// no item subfolder.
        /// </summary>
        public static string GetCurrentFilesPath(Guid manprocId, bool isApproved = false)
        {
            var middlePath = isApproved ? AttachedFilePath.ApprovedReport : AttachedFilePath.Report;
            return Path.Combine(OBVEVO.Common.Settings.Instance.AConnectedFMRoot, OBVEVO.Data.BO.FileStorageBO.GetFolderByManProcId(manprocId), middlePath);
        }
    }

    /// <summary>
    /// Section folder names under a procedure folder. Nested sections are joined with Path.Combine,
    /// so Income becomes "Денежные операции", the platform separator, then "Доходы".
    /// </summary>
    public class AttachedFilePath
    {
        public static string Photo
        {
            get { return string.Format("Фотографии"); }
        }

        public static string PersonalItem
        {
            get { return string.Format("Имущество гражданина"); }
        }

        public static string AccountTransactions
        {
            get { return string.Format("Денежные операции"); }
        }

        public static string Income
        {
            get { return Path.Combine(AccountTransactions, "Доходы"); }
        }

        public static string Outcome
        {
            get { return Path.Combine(AccountTransactions, "Расходы"); }
        }

        public static string Transfer
        {
            get { return Path.Combine(AccountTransactions, "Переносы"); }
        }

        public static string Сorrespondence
        {
            get { return string.Format("Корреспонденция"); }
        }

        public static string MailIn
        {
            get { return Path.Combine(Сorrespondence, "Входящие"); }
        }

        public static string MailOut
        {
            get { return Path.Combine(Сorrespondence, "Исходящие"); }
        }

        public static string Treaty
        {
            get { return Path.Combine(Сorrespondence, "Договоры"); }
        }

        public static string Order
        {
            get { return Path.Combine(Сorrespondence, "Приказы"); }
        }

        public static string Other
        {
            get { return Path.Combine(Сorrespondence, "Прочие"); }
        }

        public static string CreditorMeeting
        {
            get { return string.Format("Собрания кредиторов"); }
        }

        public static string CommitteeMeeting
        {
            get { return string.Format("Комитет кредиторов"); }
        }

        public static string DeveloperMeeting
        {
            get { return string.Format("Собрание дольщиков"); }
        }

        public static string WorkerMeeting
        {
            get { return string.Format("Собрание работников"); }
        }

        public static string Report
        {
            get { return string.Format("Отчеты"); }
        }

        public static string ApprovedReport
        {
            get { return string.Format("Утвержденные отчеты"); }
        }
    }
}
