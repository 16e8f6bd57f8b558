/*
 * Builds per-client and per-node storage paths and deletes directories. Each path starts from
 * AppConfig's ActiveFolder and the folder DocumentPaths.GetDocumentFolder gives for the client. It
 * then adds a name from LocalizedPaths, chosen by a report section, cache folder kind, procedure
 * stage or flag. Unknown sections and folder kinds produce an empty string, which DeleteDirectory
 * rejects with false.
 */
using System;
using System.IO;
using System.Windows.Forms;

namespace Persistence
{
    using log4net;
    using App.Data4;
    using App.Resources;
    using AppointmentSync;
    using AmaCore;
    using DataAccess;

    public static class StorageHelper
    {
        #region Fields and Constants

        private static readonly ILog log = LogManager.GetLogger(typeof (StorageHelper));

        #endregion

        #region Other Methods

        /// <summary>
        /// Recursively deletes the directory and returns true when it no longer exists, even if it
        /// never did. Failures are logged, and they are also shown to the user with the path only
        /// when an owner window is passed.
        /// </summary>
        public static bool DeleteDirectory(string path, IWin32Window owner = null)
        {
            try
            {
                // Null and empty paths are refused here because the DirectoryInfo constructor
                // throws for them.
                if (string.IsNullOrEmpty(path)) { return false; }
                var directory = new DirectoryInfo(path);
                if (directory.Exists)
                    directory.Delete(true);
                return true;
            }
            catch (Exception ex)
            {
                log.ErrorFormat(StringTable.CXJ(), ex);
                if (owner != null)
                    MessageDisplay.ShowInformation(owner, string.Format(StringTable.CXj(), path));
                return false;
            }
        }

        #region Generate file directory path

        /// <summary>
        /// NodeID is appended in its default hyphenated form, so each node gets its own folder
        /// below the named one.
        /// </summary>
        public static string GetItemPath(Guid ClientID, Guid NodeID, string folderName) =>
            Path.Combine(AppConfig.k().ActiveFolder(), DocumentPaths.GetDocumentFolder(ClientID, null), folderName, NodeID.ToString());

        /// <summary>
        /// For example, Index2 passes GetBaseIndexFile, which is itself the base folder plus a
        /// table entry. The result is ActiveFolder, then the document folder, base folder, entry
        /// and NodeID.
        /// </summary>
        public static string GetItemPathByLocation(Guid ClientID, Guid NodeID, RecordHelper.ReportSection location)
        {
            switch (location)
            {
                case RecordHelper.ReportSection.Base:
                    return GetItemPath(ClientID, NodeID, LocalizedPaths.GetBaseLogFile());
                case RecordHelper.ReportSection.Index2:
                    return GetItemPath(ClientID, NodeID, LocalizedPaths.GetBaseIndexFile());
                case RecordHelper.ReportSection.Cache:
                    return GetItemPath(ClientID, NodeID, LocalizedPaths.GetBaseCacheFile());
                default:
                    return string.Empty;
            }
        }

        /// <summary>
        /// Works like GetItemPathByLocation but uses the data pieces. For example, DataTemp gives
        /// ActiveFolder, then the document folder, data folder, temp entry and NodeID.
        /// </summary>
        public static string GetItemPathByFolderKind(Guid ClientID, Guid NodeID, RecordHelper.CacheFolderKind folderKind)
        {
            switch (folderKind)
            {
                case RecordHelper.CacheFolderKind.DataIndex:
                    return GetItemPath(ClientID, NodeID, LocalizedPaths.GetDataIndexFile());
                case RecordHelper.CacheFolderKind.DataLog:
                    return GetItemPath(ClientID, NodeID, LocalizedPaths.GetDataLogFile());
                case RecordHelper.CacheFolderKind.DataTemp:
                    return GetItemPath(ClientID, NodeID, LocalizedPaths.GetDataTempFile());
                case RecordHelper.CacheFolderKind.DataCache:
                    return GetItemPath(ClientID, NodeID, LocalizedPaths.GetDataCacheFile());
                case RecordHelper.CacheFolderKind.DataTempIndex:
                    return GetItemPath(ClientID, NodeID, LocalizedPaths.GetDataTempIndexFile());
                default:
                    return string.Empty;
            }
        }

        public static string GetNamedPath(Guid ClientID, string name) =>
            Path.Combine(AppConfig.k().ActiveFolder(), DocumentPaths.GetDocumentFolder(ClientID, null), name);

        /// <summary>
        /// Stage2, Stage3 and Stage4 map to the description, warning and error names. Every other
        /// value falls through to the caption name.
        /// </summary>
        public static string GetPathByMessageKind(Guid ClientID, ProcedureStage stage)
        {
            switch (stage)
            {
                case ProcedureStage.Stage2:
                    return GetNamedPath(ClientID, LocalizedPaths.GetDescriptionText());
                case ProcedureStage.Stage3:
                    return GetNamedPath(ClientID, LocalizedPaths.GetWarningText());
                case ProcedureStage.Stage4:
                    return GetNamedPath(ClientID, LocalizedPaths.GetErrorText());
                default:
                    return GetNamedPath(ClientID, LocalizedPaths.GetCaptionText());
            }
        }

        /// <summary>
        /// True selects the prefix name and false selects the label name. Either is placed directly
        /// under the client's document folder with no node level.
        /// </summary>
        public static string GetVariantPath(Guid ClientID, bool alternate = false)
        {
            var ra = alternate ? LocalizedPaths.GetPrefixText() : LocalizedPaths.GetLabelText();
            return Path.Combine(AppConfig.k().ActiveFolder(), DocumentPaths.GetDocumentFolder(ClientID, null), ra);
        }

        #endregion

        #endregion
    }
}
