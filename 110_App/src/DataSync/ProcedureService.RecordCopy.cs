/*
 * Copies one procedure's child records to another inside a caller-supplied database transaction.
 * Each copied row gets a fresh Guid, its file folder on disk is copied, and old-to-new id maps are
 * kept so references between the copies can be rewired afterwards. CopyRecordTree sets the order:
 * incoming mail, registry items, outgoing mail (relinked to the copied items), two remap passes,
 * then other documents. Shared helpers resolve per-kind subfolders under a procedure's document
 * root and copy files between them, and further members copy column values between typed rows,
 * look up a procedure's contact and build a revised procedure row. PublishRevision changes a
 * procedure's type by moving its folder and rewriting dependent data in one transaction, moving
 * the folder back if that transaction fails.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using GARTARO.Domain;
using App.Browser;
using App.Data;
using App.Data2;
using App.Data4;
using App.Resources;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;

namespace DataSync {
    public partial class ProcedureService {

        /// <summary>
        /// The order of steps matters: CopyItems must fill registryMap before CopyLinkedRows reads
        /// it, and both remap passes run only after incoming and outgoing mail are both copied,
        /// because each pass rewrites references in one set using the other set's map. Every
        /// database step shares one transaction, but folder copies are made on disk at once,
        /// outside it.
        /// </summary>
        private static void CopyRecordTree(Guid sourceId, Guid targetId, RegistryAdapter adapter, IDbTransaction transaction, CreditorRegistryDataSet registry = null) {
            Dictionary<Guid, Guid> incomingMap = new Dictionary<Guid, Guid>();
            CopyEntries(sourceId, targetId, adapter, transaction, ref incomingMap, registry);
            Dictionary<Guid, Guid> registryMap = new Dictionary<Guid, Guid>();
            CopyItems(sourceId, targetId, adapter, transaction, ref registryMap);
            Dictionary<Guid, Guid> outgoingMap = new Dictionary<Guid, Guid>();
            CopyLinkedRows(sourceId, targetId, adapter, transaction, registryMap, ref outgoingMap);
            // Outgoing rows in the target whose ContactId holds an old incoming-mail id get the
            // new one: if incoming A was copied as A2, a ContactId of A becomes A2.
            RemapItemIds(targetId, transaction, incomingMap);
            // The mirror pass: incoming rows in the target whose ReplyMailId holds an old
            // outgoing-mail id are pointed at the copied outgoing row.
            RemapEntryIds(targetId, transaction, outgoingMap);
            CopyTranslations(sourceId, targetId, adapter, transaction);
        }

        /// <summary>
        /// Loads the source procedure's incoming mail and, for each row, runs the adapter's mail-in
        /// command with a new id, the target procedure id, an optional registry branch id and the
        /// old id. It then copies the row's file folder. Every old-to-new pair is recorded in idMap
        /// so RemapItemIds can rewire references later.
        /// </summary>
        private static void CopyEntries(Guid sourceId, Guid targetId, RegistryAdapter adapter, IDbTransaction transaction, ref Dictionary<Guid, Guid> idMap, CreditorRegistryDataSet registry = null) {
            RussianPostTableAdapter tableAdapter = new RussianPostTableAdapter(ref DbConnectionManager.Connection);
            IncomingMailDataSet mail = new IncomingMailDataSet();
            tableAdapter.DataAdapter.SelectCommand = tableAdapter.byIdCommand;
            tableAdapter.DataAdapter.SelectCommand.Transaction = transaction;
            DbAdapterHelper.AddValueParameter(tableAdapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(sourceId));
            tableAdapter.DataAdapter.Fill(mail);
            // Both IncomingMail folder paths are resolved once, before the loop. Each call also
            // ensures the procedure's secondary folders exist.
            string text = GetSubfolderPath(sourceId, RecordHelper.FolderKind.IncomingMail, transaction);
            string text2 = GetSubfolderPath(targetId, RecordHelper.FolderKind.IncomingMail, transaction);
            foreach (IncomingMailDataSet.IncomingMailRow row in mail.IncomingMailTable) {
                Guid oldId = row.Id;
                Guid newGuid = Guid.NewGuid();
                Guid guid = Guid.Empty;
                // A branch id is passed only when the row has a non-empty registry entry id, a
                // registry dataset was supplied and one of its rows has that Identifier. In every
                // other case guid stays Empty and DBNull is sent at the parameter below.
                if (!row.IsRegistryEntryIdNull() && row.RegistryEntryId != Guid.Empty && registry != null) {
                    CreditorRegistryDataSet.CreditorRegistryRow registryRow = registry.RegistryTable.FirstOrDefault((CreditorRegistryDataSet.CreditorRegistryRow x) => x.Identifier == row.RegistryEntryId);
                    if (registryRow != null) {
                        guid = registryRow.BranchId;
                    }
                }
                // Dictionary.Add throws on a duplicate key, so the same Id appearing twice in the
                // filled table aborts the copy.
                idMap.Add(oldId, newGuid);
                adapter.MoveMailInCommand().Transaction = transaction;
                // The same command is reused for every row, so its parameters are cleared before
                // they are re-added. Otherwise the previous row's values would stay on it.
                adapter.MoveMailInCommand().Parameters.Clear();
                DbAdapterHelper.AddValueParameter(adapter.MoveMailInCommand(), StringTable.NewIdParameterName(), newGuid);
                DbAdapterHelper.AddValueParameter(adapter.MoveMailInCommand(), StringTable.NewManProcIdParameterName(), targetId);
                DbAdapterHelper.AddValueParameter(adapter.MoveMailInCommand(), StringTable.RegistryIdParameterName(), (guid == Guid.Empty) ? DBNull.Value : (object)guid);
                DbAdapterHelper.AddValueParameter(adapter.MoveMailInCommand(), StringTable.OldIdParameterName(), oldId);
                adapter.MoveMailInCommand().ExecuteNonQuery();
                // Files under sourceFolder/oldId are copied to targetFolder/newId, but only when
                // the source folder exists and holds at least one file.
                CopyNonEmptyFolder(oldId, newGuid, text, text2);
            }
        }

        /// <summary>
        /// Copies each of the source procedure's registry rows through the adapter's mail-registry
        /// command, giving each a new id. The old-to-new pairs go into idMap, which CopyLinkedRows
        /// uses to relink outgoing mail. No files are copied for these rows.
        /// </summary>
        private static void CopyItems(Guid sourceId, Guid targetId, RegistryAdapter adapter, IDbTransaction transaction, ref Dictionary<Guid, Guid> idMap) {
            MailRegistryTableAdapter tableAdapter = new MailRegistryTableAdapter(ref DbConnectionManager.Connection);
            ChangeSet changes = new ChangeSet();
            tableAdapter.DataAdapter.SelectCommand = tableAdapter.get_UpdateCommand();
            tableAdapter.DataAdapter.SelectCommand.Transaction = transaction;
            DbAdapterHelper.AddValueParameter(tableAdapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(sourceId));
            tableAdapter.DataAdapter.Fill(changes);
            foreach (ChangeSet.ChangeRow row in changes.ChangeTable) {
                Guid oldId = row.Id;
                Guid newGuid = Guid.NewGuid();
                idMap.Add(oldId, newGuid);
                adapter.MoveMailRegistryCommand().Transaction = transaction;
                adapter.MoveMailRegistryCommand().Parameters.Clear();
                DbAdapterHelper.AddValueParameter(adapter.MoveMailRegistryCommand(), StringTable.NewMailRegistryIdParameterName(), newGuid);
                DbAdapterHelper.AddValueParameter(adapter.MoveMailRegistryCommand(), StringTable.NewManProcIdParameterName(), targetId);
                DbAdapterHelper.AddValueParameter(adapter.MoveMailRegistryCommand(), StringTable.OldMailRegistryIdParameterName(), oldId);
                adapter.MoveMailRegistryCommand().ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Copies the source procedure's outgoing mail like CopyEntries. When a row's ProfileId
        /// names a registry item copied by CopyItems, the new mail row is also linked to that
        /// item's new id through SetNewMailRegistryId. Rows with a null ProfileId, or one not in
        /// registryMap, get no such link.
        /// </summary>
        private static void CopyLinkedRows(Guid sourceId, Guid targetId, RegistryAdapter adapter, IDbTransaction transaction, Dictionary<Guid, Guid> registryMap, ref Dictionary<Guid, Guid> idMap) {
            MailRegistryAdapter tableAdapter = new MailRegistryAdapter(ref DbConnectionManager.Connection);
            MailOutDataSet mail = new MailOutDataSet();
            tableAdapter.DataAdapter.SelectCommand = tableAdapter.get_SelectCommand();
            tableAdapter.DataAdapter.SelectCommand.Transaction = transaction;
            DbAdapterHelper.AddValueParameter(tableAdapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(sourceId));
            // Deleted outgoing mail is excluded, so it is neither copied nor entered in idMap.
            DbAdapterHelper.AddValueParameter(tableAdapter.DataAdapter.SelectCommand, StringTable.IncludeDeletedParameterName(), false);
            tableAdapter.DataAdapter.Fill(mail);
            string text = GetSubfolderPath(sourceId, RecordHelper.FolderKind.OutgoingMail, transaction);
            string text2 = GetSubfolderPath(targetId, RecordHelper.FolderKind.OutgoingMail, transaction);
            foreach (MailOutDataSet.MailOutRow row in mail.MailOutTable) {
                Guid oldId = row.Id;
                Guid newGuid = Guid.NewGuid();
                idMap.Add(oldId, newGuid);
                adapter.MoveMailOutCommand().Transaction = transaction;
                adapter.MoveMailOutCommand().Parameters.Clear();
                DbAdapterHelper.AddValueParameter(adapter.MoveMailOutCommand(), StringTable.NewIdParameterName(), newGuid);
                DbAdapterHelper.AddValueParameter(adapter.MoveMailOutCommand(), StringTable.NewManProcIdParameterName(), targetId);
                DbAdapterHelper.AddValueParameter(adapter.MoveMailOutCommand(), StringTable.OldIdParameterName(), oldId);
                adapter.MoveMailOutCommand().ExecuteNonQuery();
                // For example, if registry item P was copied as P2 and the row's ProfileId is P,
                // the command stores P2 as the registry id for the new mail row in the target
                // procedure.
                if (!row.IsProfileIdNull() && registryMap.ContainsKey(row.ProfileId)) {
                    Guid registryId;
                    registryMap.TryGetValue(row.ProfileId, out registryId);
                    adapter.SetNewMailRegistryId().Transaction = transaction;
                    adapter.SetNewMailRegistryId().Parameters.Clear();
                    DbAdapterHelper.AddValueParameter(adapter.SetNewMailRegistryId(), StringTable.MailRegistryIdParameterName(), registryId);
                    DbAdapterHelper.AddValueParameter(adapter.SetNewMailRegistryId(), StringTable.MailIdParameterName(), newGuid);
                    DbAdapterHelper.AddValueParameter(adapter.SetNewMailRegistryId(), StringTable.LocalText649(), targetId);
                    adapter.SetNewMailRegistryId().ExecuteNonQuery();
                }
                CopyNonEmptyFolder(oldId, newGuid, text, text2);
            }
        }

        /// <summary>
        /// Reads the target procedure's outgoing mail, which already includes the copies, and
        /// replaces every ContactId found among the old incoming-mail ids with its new id. It saves
        /// only when at least one row changed. It returns without any database work when the map is
        /// empty, and after one select when the target has no outgoing rows.
        /// </summary>
        private static void RemapItemIds(Guid procedureId, IDbTransaction transaction, Dictionary<Guid, Guid> idMap) {
            if (idMap.Count <= 0) {
                return;
            }
            MailRegistryAdapter tableAdapter = new MailRegistryAdapter(ref DbConnectionManager.Connection);
            MailOutDataSet mail = new MailOutDataSet();
            tableAdapter.DataAdapter.SelectCommand = tableAdapter.get_SelectCommand();
            tableAdapter.DataAdapter.SelectCommand.Transaction = transaction;
            DbAdapterHelper.AddValueParameter(tableAdapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(procedureId));
            DbAdapterHelper.AddValueParameter(tableAdapter.DataAdapter.SelectCommand, StringTable.IncludeDeletedParameterName(), false);
            tableAdapter.DataAdapter.Fill(mail);
            if (mail.MailOutTable.RowCount <= 0) {
                return;
            }
            // Only rows with a non-null ProfileId are considered; the others keep their ContactId
            // unchanged.
            List<MailOutDataSet.MailOutRow> list = mail.MailOutTable.Where((MailOutDataSet.MailOutRow row) => !row.IsProfileIdNull()).ToList<MailOutDataSet.MailOutRow>();
            if (list.Count > 0) {
                foreach (MailOutDataSet.MailOutRow row in list)
                {
                    Guid key = row.ContactId;
                    if (idMap.ContainsKey(key))
                    {
                        row.ContactId = idMap[row.ContactId];
                    }
                }
                // GetChanges returns null when no row is modified, hence the null check before the
                // row count.
                DataSet changes = mail.GetChanges(DataRowState.Modified);
                if (changes != null && changes.Tables[0].Rows.Count > 0) {
                    // The whole dataset is passed to the save, not only the modified subset taken
                    // above.
                    RecordRepository3.UpdateRecords(mail, transaction, null);
                }
            }
        }

        /// <summary>
        /// Mirror of RemapItemIds for incoming mail. Among the target's incoming rows that have a
        /// registry entry id, it replaces any ReplyMailId found among the old outgoing-mail ids
        /// with the new id, and saves only when something changed.
        /// </summary>
        private static void RemapEntryIds(Guid procedureId, IDbTransaction transaction, Dictionary<Guid, Guid> idMap) {
            if (idMap.Count <= 0) {
                return;
            }
            RussianPostTableAdapter tableAdapter = new RussianPostTableAdapter(ref DbConnectionManager.Connection);
            IncomingMailDataSet mail = new IncomingMailDataSet();
            tableAdapter.DataAdapter.SelectCommand = tableAdapter.byIdCommand;
            tableAdapter.DataAdapter.SelectCommand.Transaction = transaction;
            DbAdapterHelper.AddValueParameter(tableAdapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(procedureId));
            tableAdapter.DataAdapter.Fill(mail);
            if (mail.IncomingMailTable.Count <= 0) {
                return;
            }
            List<IncomingMailDataSet.IncomingMailRow> list = mail.IncomingMailTable.Where((IncomingMailDataSet.IncomingMailRow row) => !row.IsRegistryEntryIdNull()).ToList<IncomingMailDataSet.IncomingMailRow>();
            if (list.Count > 0) {
                foreach (IncomingMailDataSet.IncomingMailRow row in list)
                {
                    Guid key = row.ReplyMailId;
                    if (idMap.ContainsKey(key))
                    {
                        row.ReplyMailId = idMap[row.ReplyMailId];
                    }
                }
                DataSet changes = mail.GetChanges(DataRowState.Modified);
                if (changes != null && changes.Tables[0].Rows.Count > 0) {
                    DocumentRepository.SaveModifiedDocuments(mail, transaction);
                }
            }
        }

        /// <summary>
        /// Copies the source procedure's document rows through the adapter's other-mail command
        /// with new ids. Unlike the mail copies, these new ids are not recorded in any map. The
        /// folder copied for each row depends on its Kind: 3 uses the Requests pair, 4 the
        /// Responses pair, 5 the Other pair, and any other kind copies no files.
        /// </summary>
        private static void CopyTranslations(Guid sourceId, Guid targetId, RegistryAdapter adapter, IDbTransaction transaction) {
            DocumentTableAdapter tableAdapter = new DocumentTableAdapter(ref DbConnectionManager.Connection);
            DocumentDataSet documents = new DocumentDataSet();
            tableAdapter.DataAdapter.SelectCommand = tableAdapter.SelectByManProcIdCommand();
            tableAdapter.DataAdapter.SelectCommand.Transaction = transaction;
            DbAdapterHelper.AddValueParameter(tableAdapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(sourceId));
            tableAdapter.DataAdapter.Fill(documents);
            // All six folder paths are resolved before the loop, so the secondary folders of both
            // procedures are ensured even when there are no documents.
            string text = GetSubfolderPath(sourceId, RecordHelper.FolderKind.Other, transaction);
            string text2 = GetSubfolderPath(targetId, RecordHelper.FolderKind.Other, transaction);
            string text3 = GetSubfolderPath(sourceId, RecordHelper.FolderKind.Requests, transaction);
            string text4 = GetSubfolderPath(targetId, RecordHelper.FolderKind.Requests, transaction);
            string text5 = GetSubfolderPath(sourceId, RecordHelper.FolderKind.Responses, transaction);
            string text6 = GetSubfolderPath(targetId, RecordHelper.FolderKind.Responses, transaction);
            foreach (DocumentDataSet.DocumentRow row in documents.DocumentTable) {
                Guid oldId = row.Id;
                Guid newGuid = Guid.NewGuid();
                adapter.MoveMailOtherCommand().Transaction = transaction;
                adapter.MoveMailOtherCommand().Parameters.Clear();
                DbAdapterHelper.AddValueParameter(adapter.MoveMailOtherCommand(), StringTable.NewIdParameterName(), newGuid);
                DbAdapterHelper.AddValueParameter(adapter.MoveMailOtherCommand(), StringTable.NewManProcIdParameterName(), targetId);
                DbAdapterHelper.AddValueParameter(adapter.MoveMailOtherCommand(), StringTable.OldIdParameterName(), oldId);
                adapter.MoveMailOtherCommand().ExecuteNonQuery();
                short num = (short)row.Kind;
                if (num == 3) {
                    CopyNonEmptyFolder(oldId, newGuid, text3, text4);
                } else {
                    if (num == 4) {
                        CopyNonEmptyFolder(oldId, newGuid, text5, text6);
                    } else {
                        if (num == 5) {
                            CopyNonEmptyFolder(oldId, newGuid, text, text2);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Loads task rows for the source procedure and skips those whose IsDeleted() is true. Each
        /// remaining row is cloned into a separate dataset with a new Id and the target
        /// ProcedureId, and the clones are written with the insert command in the given
        /// transaction.
        /// </summary>
        private static void CloneMatchingRows(Guid sourceId, Guid targetId, RegistryAdapter adapter, IDbTransaction transaction) {
            TaskDataAdapter tableAdapter = new TaskDataAdapter(ref DbConnectionManager.Connection);
            TaskDataSet tasks = new TaskDataSet();
            tableAdapter.get_UpdateCommand().Transaction = transaction;
            DbAdapterHelper.AddValueParameter(tableAdapter.get_UpdateCommand(), StringTable.LocalText649(), sourceId);
            tableAdapter.DataAdapter.SelectCommand = tableAdapter.get_UpdateCommand();
            tableAdapter.DataAdapter.Fill(tasks);
            IEnumerable<TaskDataSet.TaskRow> enumerable = from row in tasks.TaskTable
                where !row.IsDeleted()
                select row;
            TaskDataSet copies = new TaskDataSet();
            foreach (TaskDataSet.TaskRow row in enumerable)
            {
                TaskDataSet.TaskRow copy = copies.TaskTable.NewTaskRow();
                // Copying ItemArray brings over every column value; only Id and ProcedureId are
                // then changed.
                copy.ItemArray = row.ItemArray;
                copy.Id = Guid.NewGuid();
                copy.ProcedureId = targetId;
                // Rows added to a fresh dataset are in the Added state, so the Update below issues
                // only inserts.
                copies.TaskTable.AddTaskRow(copy);
            }
            tableAdapter.DataAdapter.SelectCommand = null;
            tableAdapter.DataAdapter.InsertCommand = ((AdapterBase)tableAdapter).get_InsertCommand();
            tableAdapter.DataAdapter.InsertCommand.Transaction = transaction;
            // Update sends an insert for each Added row through the command set just above, which
            // carries the transaction.
            tableAdapter.DataAdapter.Update(copies);
        }

        /// <summary>
        /// Copies every top-level file from sourceFolder/sourceId into targetFolder/targetId
        /// through ImageFile.SaveCopy. A missing or empty source folder returns without creating
        /// the target folder. Any failure is logged with the original exception and replaced by a
        /// new Exception carrying a fixed message.
        /// </summary>
        private static void CopyFileSet(Guid sourceId, Guid targetId, string sourceFolder, string targetFolder) {
            try {
                DirectoryInfo directoryInfo = new DirectoryInfo(Path.Combine(sourceFolder, sourceId.ToString()));
                if (!directoryInfo.Exists) {
                    return;
                }
                FileInfo[] files = directoryInfo.GetFiles();
                if (files.Count<FileInfo>() == 0) {
                    return;
                }
                string path = Path.Combine(targetFolder, targetId.ToString());
                if (!Directory.Exists(path)) {
                    Directory.CreateDirectory(path);
                }
                FileInfo[] array = files;
                for (int i = 0; i < array.Length; i++) {
                    FileInfo fileInfo = array[i];
                    ImageFile imageFile = new ImageFile(fileInfo.FullName);
                    imageFile.SaveCopy(path);
                }
            }
            catch (Exception ex) {
                Log.ErrorFormat(StringTable.CopyFilesErrorFormat(), ex);
                throw new Exception(StringTable.CopyFilesErrorMessage());
            }
        }

        /// <summary>
        /// Searches folder for a subdirectory whose name matches id's string form and also passes
        /// filter.MatchesDirectoryName, and returns its full path. If none is found, it creates the
        /// subdirectory and returns folder combined with the id when create is true, or returns
        /// string.Empty when it is false. GetDirectories throws if folder itself does not exist.
        /// </summary>
        private static string FindOrCreateArchiveFolder(Guid id, bool create, string folder) {
            DirectoryNameFilter filter = new DirectoryNameFilter();
            filter.DirectoryId = id;
            DirectoryInfo directoryInfo = new DirectoryInfo(folder);
            DirectoryInfo x = directoryInfo.GetDirectories(filter.DirectoryId.ToString()).FirstOrDefault<DirectoryInfo>(filter.MatchesDirectoryName);
            string result;
            if (x == null) {
                if (create) {
                    directoryInfo.CreateSubdirectory(filter.DirectoryId.ToString());
                    result = Path.Combine(folder, filter.DirectoryId.ToString());
                }
                else {
                    result = string.Empty;
                }
            }
            else {
                result = x.FullName;
            }
            return result;
        }

        /// <summary>
        /// Copies the top-level files of sourceFolder/sourceId into targetFolder/targetId, creating
        /// the target only when there is something to copy. For example, .../Incoming/oldId/a.pdf
        /// becomes .../Incoming/newId/a.pdf. Subdirectories are not copied. CopyTo does not
        /// overwrite, so a file of the same name already in the target throws IOException.
        /// </summary>
        private static void CopyNonEmptyFolder(Guid sourceId, Guid targetId, string sourceFolder, string targetFolder) {
            DirectoryInfo directoryInfo = new DirectoryInfo(Path.Combine(sourceFolder, sourceId.ToString()));
            if (directoryInfo.Exists && directoryInfo.GetFiles().Count<FileInfo>() > 0) {
                DirectoryInfo directoryInfo2 = new DirectoryInfo(Path.Combine(targetFolder, targetId.ToString()));
                // Create does nothing when the directory already exists.
                directoryInfo2.Create();
                FileInfo[] files = directoryInfo.GetFiles();
                for (int i = 0; i < files.Length; i++) {
                    FileInfo fileInfo = files[i];
                    fileInfo.CopyTo(Path.Combine(targetFolder, targetId.ToString(), fileInfo.Name));
                }
            }
        }

        /// <summary>
        /// Same lookup-or-create logic as FindOrCreateArchiveFolder, using FolderNameFilter and its
        /// MatchesFolderName check.
        /// </summary>
        private static string FindOrCreateFolder(Guid id, bool create, string folder) {
            FolderNameFilter filter = new FolderNameFilter();
            filter.FolderId = id;
            DirectoryInfo directoryInfo = new DirectoryInfo(folder);
            DirectoryInfo x = directoryInfo.GetDirectories(filter.FolderId.ToString()).FirstOrDefault<DirectoryInfo>(filter.MatchesFolderName);
            string result;
            if (x == null) {
                if (create) {
                    directoryInfo.CreateSubdirectory(filter.FolderId.ToString());
                    result = Path.Combine(folder, filter.FolderId.ToString());
                }
                else {
                    result = string.Empty;
                }
            }
            else {
                result = x.FullName;
            }
            return result;
        }

        /// <summary>
        /// Gets the procedure's document root from DocumentPaths.EnsureSecondaryFolders and appends
        /// the folder name for the requested kind: IncomingMail gives Path.Combine(root,
        /// IncomingMailFolder()), and Other, OutgoingMail, Requests and Responses work the same
        /// way. Any other kind returns string.Empty, after the folders have already been ensured.
        /// </summary>
        public static string GetSubfolderPath(Guid procedureId, RecordHelper.FolderKind kind, IDbTransaction transaction) {
            string rootFolder = DocumentPaths.EnsureSecondaryFolders(procedureId, transaction);
            RecordHelper.FolderKind folderKind = kind;
            string result;
            if (folderKind == RecordHelper.FolderKind.IncomingMail) {
                result = Path.Combine(rootFolder, StringTable.IncomingMailFolder());
            }
            else {
                if (folderKind == RecordHelper.FolderKind.OutgoingMail) {
                    result = Path.Combine(rootFolder, StringTable.OutgoingMailFolder());
                }
                else {
                    if (folderKind == RecordHelper.FolderKind.Requests) {
                        result = Path.Combine(rootFolder, StringTable.RequestsFolder());
                    }
                    else {
                        if (folderKind == RecordHelper.FolderKind.Responses) {
                            result = Path.Combine(rootFolder, StringTable.ResponsesFolder());
                        }
                        else {
                            if (folderKind != RecordHelper.FolderKind.Other) {
                                result = string.Empty;
                            }
                            else {
                                result = Path.Combine(rootFolder, StringTable.OtherFolder());
                            }
                        }
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Returns only the files directly in folder; DirectoryInfo.GetFiles throws when the folder
        /// does not exist.
        /// </summary>
        private static FileInfo[] GetFilesIn(string folder) {
            DirectoryInfo directoryInfo = new DirectoryInfo(folder);
            return directoryInfo.GetFiles();
        }

        /// <summary>
        /// Loads the source procedure's meeting rows and runs the adapter's assembly command for
        /// each one with a new id and the target procedure id. The old-to-new pairs are collected
        /// and handed to ApplyMappings.
        /// </summary>
        private static void CopyTemplates(Guid sourceId, Guid targetId, RegistryAdapter adapter, IDbTransaction transaction) {
            AssemblyDataAdapter tableAdapter = new AssemblyDataAdapter(ref DbConnectionManager.Connection);
            CreditorMeetingDataSet meetings = new CreditorMeetingDataSet();
            tableAdapter.DataAdapter.SelectCommand = tableAdapter.get_SelectCommand();
            tableAdapter.DataAdapter.SelectCommand.Transaction = transaction;
            DbAdapterHelper.AddValueParameter(tableAdapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(sourceId));
            tableAdapter.DataAdapter.Fill(meetings);
            Dictionary<Guid, Guid> dictionary = new Dictionary<Guid, Guid>();
            foreach (CreditorMeetingDataSet.CreditorMeetingRow row in meetings.CreditorMeetingTable) {
                Guid oldId = row.Id;
                Guid newGuid = Guid.NewGuid();
                dictionary.Add(oldId, newGuid);
                adapter.MoveAssemblyCommand().Transaction = transaction;
                adapter.MoveAssemblyCommand().Parameters.Clear();
                DbAdapterHelper.AddValueParameter(adapter.MoveAssemblyCommand(), StringTable.NewAssemblyIdParameterName(), newGuid);
                DbAdapterHelper.AddValueParameter(adapter.MoveAssemblyCommand(), StringTable.NewManProcIdParameterName(), targetId);
                DbAdapterHelper.AddValueParameter(adapter.MoveAssemblyCommand(), StringTable.OldAssemblyIdParameterName(), oldId);
                adapter.MoveAssemblyCommand().ExecuteNonQuery();
            }
            ApplyMappings(sourceId, targetId, adapter, transaction, dictionary);
        }

        private static void ApplyMappings(Guid sourceId, Guid targetId, RegistryAdapter adapter, IDbTransaction transaction, Dictionary<Guid, Guid> idMap) {
        }

        /// <summary>
        /// Fills target from source as a copy with a new Id, tied to recordId, with GroupId
        /// pointing back at the source row. A non-zero typeCode or subtypeCode overrides the copied
        /// Value6 or Value7, and a non-empty ownerId overrides Value2 when the source has one.
        /// </summary>
        private static void CopyItemFields(CreditorRegistryDataSet.CreditorRow source, CreditorRegistryDataSet.CreditorRow target, Guid recordId, Guid ownerId = default(Guid), byte typeCode = 0, byte subtypeCode = 0, IDbTransaction transaction = null) {
            // After this line target holds every source value; the steps below change only the Id,
            // Value15, the numbering columns, the type codes, the owner, the record and the group.
            target.ItemArray = source.ItemArray;
            target.Id = Guid.NewGuid();
            target.SetValue15Null();
            target.Value1 = source.Value1;
            // flag is true when the requested codes equal the source's own. For example, typeCode
            // 2 and subtypeCode 1 against a source with Value6 = 2 and Value7 = 1 keeps the
            // source's Value4 and Value3.
            bool flag = typeCode == source.Value6 && subtypeCode == source.Value7;
            if (flag || typeCode == 0 || transaction == null) {
                if (!source.IsValue4Null()) {
                    target.Value4 = source.Value4;
                }
                if (!source.IsValue3Null()) {
                    target.Value3 = source.Value3;
                }
            }
            else {
                if (!source.IsValue4Null()) {
                    target.Value4 = DataSetLoader2.GetNextNumber(source.RecordId, typeCode, subtypeCode, ownerId, transaction);
                }
                if (!source.IsValue3Null()) {
                    // With an owner, the count is taken per owner through GetCountE; without one,
                    // GetCountB is used.
                    if (ownerId != Guid.Empty) {
                        target.Value3 = DataSetLoader2.GetCountE(source.RecordId, ownerId, transaction);
                    }
                    else {
                        target.Value3 = DataSetLoader2.GetCountB(source.RecordId, transaction);
                    }
                }
            }
            if (!source.IsValue5Null()) {
                target.Value5 = source.Value5;
            }
            target.Value6 = source.Value6;
            if (typeCode != 0) {
                target.Value6 = typeCode;
            }
            // A subtypeCode of 0 keeps the source's Value7 when it is present; any other value
            // replaces it.
            if (subtypeCode == 0) {
                if (!source.IsValue7Null()) {
                    target.Value7 = source.Value7;
                }
            }
            else {
                target.Value7 = subtypeCode;
            }
            if (!source.IsValue8Null()) {
                target.Value8 = source.Value8;
            }
            if (!source.IsColumn15Null()) {
                target.Signature = source.Signature;
            }
            target.IsPreferred = source.IsPreferred;
            if (!source.IsValue9Null()) {
                target.Value9 = source.Value9;
            }
            if (!source.IsValue10Null()) {
                target.Value10 = source.Value10;
            }
            if (!source.IsValue11Null()) {
                target.Title = source.Title;
            }
            if (!source.IsValue12Null()) {
                target.Reference = source.Reference;
            }
            if (!source.IsValue13Null()) {
                target.Remarks = source.Remarks;
            }
            if (!source.IsValue14Null()) {
                target.Region = source.Region;
            }
            // Value2 is replaced only when the source has a value and an owner is given, so a null
            // Value2 stays null.
            if (!source.IsValue2Null() && ownerId != Guid.Empty) {
                target.Value2 = ownerId;
            }
            target.RecordId = recordId;
            target.GroupId = source.Id;
        }

        /// <summary>
        /// Runs AmountQueries.CopyItemFields first, then copies each listed column whose paired
        /// null check on the source is false. IsVerified2 is copied only when copyVerified is true.
        /// The copy is tied to creditorId, and OwnerId2 points back at the source's Identifier.
        /// </summary>
        private static void CopyPlanFields(CreditorRegistryDataSet.CreditorRegistryRow source, CreditorRegistryDataSet.CreditorRegistryRow target, Guid creditorId, bool copyVerified = false) {
            AmountQueries.CopyItemFields(source, target);
            if (!source.IsCategoryNull()) {
                target.Amount = source.Amount;
            }
            if (!source.IsGroupNull()) {
                target.ReferenceId3 = source.ReferenceId3;
            }
            if (!source.IsStatusNull()) {
                target.Fee2 = source.Fee2;
            }
            if (!source.IsOwnerNull()) {
                target.Count = source.Count;
            }
            if (!source.IsColumn43Null()) {
                target.SourceId = source.SourceId;
            }
            if (!source.IsColumn41Null()) {
                target.Rank = source.Rank;
            }
            if (!source.IsField04Null()) {
                target.ReferenceId2 = source.ReferenceId2;
            }
            if (!source.IsField09Null() && copyVerified) {
                target.IsVerified2 = source.IsVerified2;
            }
            target.CreditorId = creditorId;
            target.OwnerId2 = source.Identifier;
        }

        /// <summary>
        /// Copies each column whose source null check is false. Columns whose check reports null
        /// keep whatever value target already had. AltId is set to the given id and TypeId to the
        /// source's RegistryId.
        /// </summary>
        private static void CopyOrderFields(CreditorRegistryDataSet.CreditorRow2 source, CreditorRegistryDataSet.CreditorRow2 target, Guid altId) {
            if (!source.IsColCNull()) {
                target.CreatedDate = source.CreatedDate;
            }
            if (!source.IsColcNull()) {
                target.ModifiedDate = source.ModifiedDate;
            }
            if (!source.IsColbNull()) {
                target.Name = source.Name;
            }
            if (!source.IsColdNull()) {
                target.Amount = source.Amount;
            }
            if (!source.IsColDNull()) {
                target.Code = source.Code;
            }
            if (!source.IsColBNull()) {
                target.Number = source.Number;
            }
            if (!source.IsColJNull()) {
                target.Total = source.Total;
            }
            if (!source.IsColfNull()) {
                target.Balance = source.Balance;
            }
            if (!source.IsColkNull()) {
                target.Remark = source.Remark;
            }
            target.AltId = altId;
            target.TypeId = source.RegistryId;
        }

        /// <summary>
        /// Copies each column whose source null check is false and leaves the others as they are on
        /// target. RefKey is set to the given key and AccountId to the source's Key.
        /// </summary>
        private static void CopyLineFields(CreditorRegistryDataSet.CreditorAccountRow source, CreditorRegistryDataSet.CreditorAccountRow target, Guid refKey) {
            if (!source.IsColumn2Null()) {
                target.Date = source.Date;
            }
            if (!source.IsCodeNull()) {
                target.Code = source.Code;
            }
            if (!source.IsColumn4Null()) {
                target.Balance = source.Balance;
            }
            if (!source.IsColumn3Null()) {
                target.Description = source.Description;
            }
            if (!source.IsNumberNull()) {
                target.Number = source.Number;
            }
            target.RefKey = refKey;
            target.AccountId = source.Key;
        }

        /// <summary>
        /// Uses the supplied procedure dataset, or loads one by the three keys when none is given.
        /// It then looks up contacts by the first procedure row's IdentifierValue2 and returns the
        /// first contact's Name, or string.Empty when there is no procedure row or no contact.
        /// </summary>
        public static string GetAttachmentPath(Guid firstKey, Guid secondKey, Guid thirdKey, ManagerProcedureDataSet procedure = null) {
            if (procedure == null) {
                procedure = LoadBooking(firstKey, secondKey, thirdKey);
            }
            string text = string.Empty;
            if (procedure.ManagerProcedureTable.Count > 0)
            {
                BankContactCollection contacts = AddressRepository.LoadByKey(procedure.ManagerProcedureTable[0].IdentifierValue2, null, null);
                if (contacts.ContactTable.Count > 0) {
                    text = contacts.ContactTable[0].Name;
                }
            }
            return text;
        }

        /// <summary>
        /// Returns the first contact found by the procedure's IdentifierValue2, but only when the
        /// procedure row exists and its Column05 is not null. The result is null when any of these
        /// is missing.
        /// </summary>
        public static BankContactCollection.ContactRow GetPrimaryRecord(Guid procedureId) {
            BankContactCollection.ContactRow result;
            try {
                ManagerProcedureDataSet procedure = LoadByIdentifier(procedureId);
                if (procedure.ManagerProcedureTable.Count > 0 && !procedure.ManagerProcedureTable[0].IsColumn05Null()) {
                    BankContactCollection contacts = AddressRepository.LoadByKey(procedure.ManagerProcedureTable[0].IdentifierValue2, null, null);
                    if (contacts.ContactTable.Count > 0) {
                        result = contacts.ContactTable[0];
                    }
                    else {
                        result = null;
                    }
                }
                else {
                    result = null;
                }
            }
            catch (Exception) {
                result = null;
            }
            return result;
        }

        /// <summary>
        /// Builds a new row in the first loaded row's table, starting from all of that row's
        /// values. It gets a fresh IdentifierValue4 and the given type, and its result text,
        /// Column02, close date and finish date are cleared. NewRow leaves the row detached, so the
        /// caller must add it to a table to save it. Indexing [0] throws when the three keys load
        /// no row.
        /// </summary>
        public static ManagerProcedureDataSet.ManagerProcedureRow CreateRevisedRow(Guid firstKey, Guid secondKey, Guid thirdKey, Guid procedureTypeId) {
            ManagerProcedureDataSet.ManagerProcedureRow source = LoadBooking(firstKey, secondKey, thirdKey).ManagerProcedureTable[0];
            ManagerProcedureDataSet.ManagerProcedureRow row = (ManagerProcedureDataSet.ManagerProcedureRow)source.Table.NewRow();
            row.ItemArray = source.ItemArray;
            row.IdentifierValue4 = Guid.NewGuid();
            row.ProcedureTypeId = procedureTypeId;
            row.RegistrationDate = source.RegistrationDate;
            row.ResultText = string.Empty;
            row.TextValue18 = StringTable.NewProcedureText();
            row.ManagerId = source.ManagerId;
            row.SetColumn02ToNull();
            row.SetCloseDateNull();
            row.SetFinishDateNull();
            // Only the Primary ownership type sets AmountValue1; for every other type the copied
            // value stays.
            bool flag = procedureTypeId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Primary);
            if (flag) {
                row.AmountValue1 = 30000d;
            }
            Log.InfoFormat(StringTable.ProcedureCopiedLogFormat(), source.CaseNumber, source.DebtorName);
            return row;
        }

        /// <summary>
        /// Resets the in-memory procedure's closing fields, then does all database work in one
        /// ReadCommitted transaction. Inside it, the old and new special-account folders are found
        /// under the project root and the old folder is moved if it exists. The procedure is then
        /// saved, its process actions and appointments are rebuilt for the new type, and its active
        /// flag, finish details and claims are cleared before default settings and a record are
        /// inserted. On any failure the transaction is rolled back, the folder is moved back and
        /// the error is rethrown wrapped.
        /// </summary>
        public static void PublishRevision(ManagerProcedureDataSet procedure, User user, Action<string, string> onFolderRestoreFailed) {
            if (procedure.ManagerProcedureTable.Count == 0) {
                throw new ArgumentException(StringTable.InvalidProcedureMessage());
            }
            ManagerProcedureDataSet.ManagerProcedureRow procedureRow = procedure.ManagerProcedureTable[0];
            // Only a case whose in-memory type has been set to a type other than Temporary is
            // accepted. The previous type is read
            // from the stored row inside the transaction to resolve the old folder path.
            if (procedureRow.ProcedureTypeId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Temporary)) {
                throw new ArgumentException(StringTable.InvalidProcedureMessage());
            }
            // These resets happen on the caller's dataset before the transaction starts, and they
            // stay in place when the method throws.
            procedureRow.SetColumn49ToNull();
            procedureRow.SetFinishDateNull();
            procedureRow.SetCloseDateNull();
            procedureRow.CourtDecision = string.Empty;
            procedureRow.CourtName = string.Empty;
            procedureRow.Remarks = string.Empty;
            procedureRow.Stage = 0;
            // flag records whether the folder was actually moved, so the catch block reverses the
            // move only in that case.
            bool flag = false;
            string text = string.Empty;
            string text2 = string.Empty;
            IDbTransaction dbTransaction = null;
            try
            {
                dbTransaction = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                // The stored row supplies the previous type, while the in-memory row already
                // carries the new one. A missing stored row throws inside the try and ends up
                // wrapped in DataAccessException.
                ManagerProcedureDataSet stored = LoadByIdentifierInTransaction(procedureRow.IdentifierValue4, dbTransaction);
                Guid projectId = procedureRow.ProjectId;
                Guid ownerId = procedureRow.OwnerId;
                Guid guid = procedureRow.ProcedureTypeId;
                Guid previousTypeId = stored.ManagerProcedureTable[0].ProcedureTypeId;
                text = DocumentPaths.GetSpecialAccountPath(ownerId, previousTypeId, dbTransaction);
                text2 = DocumentPaths.GetSpecialAccountPath(ownerId, guid, dbTransaction);
                string rootFolder = DocumentPaths.GetFullFilePathById(projectId, dbTransaction);
                text = Path.Combine(rootFolder, text);
                text2 = Path.Combine(rootFolder, text2);
                // When the old folder does not exist, nothing is moved and flag stays false.
                if (Directory.Exists(text)) {
                    if (Directory.Exists(text2)) {
                        // Thrown before any move, so the catch block rolls back and rethrows
                        // wrapped, without trying to restore a folder.
                        throw new InvalidOperationException(string.Format(StringTable.TargetFolderExistsFormat(), text2));
                    }
                    // The folder is moved before any database write, so every later failure
                    // reaches the catch block with flag set.
                    Directory.Move(text, text2);
                    flag = true;
                }
                RegistryAdapter registryAdapter = new RegistryAdapter(ref DbConnectionManager.Connection);
                IDbCommand idbCommand = registryAdapter.UpdateWithProcedureByManprocId();
                idbCommand.Transaction = dbTransaction;
                registryAdapter.DataAdapter.UpdateCommand = idbCommand;
                // DataAdapter.Update writes only rows with pending changes, here the reset fields
                // and the new type.
                registryAdapter.DataAdapter.Update(procedure);
                // Existing actions are deleted before the new type's actions are inserted, so the
                // procedure keeps only actions for its current process.
                ActionRepository.DeleteProcessActions(procedureRow.IdentifierValue4, dbTransaction);
                ProcessDataSet processes = ProcessRepository.GetByIdInTransaction(procedureRow.ProcedureTypeId, dbTransaction);
                ActionRepository.InsertProcessActions(dbTransaction, processes, procedureRow.IdentifierValue4);
                // Appointments are rebuilt the same way: the old ones are deleted, then new ones
                // are created from the new process for the given user.
                AppointmentService.ExecuteDeleteForId(procedureRow.IdentifierValue4, dbTransaction);
                AppointmentService.CreateAppointmentsForActionSet(procedureRow, processes, user, dbTransaction);
                AmountQueries.SetActiveFlag(procedureRow.IdentifierValue4, false, dbTransaction);
                ManagerProcedureFinishRepository.DeleteFinishDetailsInTx(procedureRow.IdentifierValue4, dbTransaction);
                ReferenceDataSet claims = ClaimRepository.LoadClaims(procedureRow.IdentifierValue4, dbTransaction);
                if (claims.ReferenceTable.Any<ReferenceDataSet.ReferenceRow>())
                {
                    foreach (ReferenceDataSet.ReferenceRow current in claims.ReferenceTable)
                    {
                        // Delete only marks each loaded row as Deleted, so the foreach is not
                        // disturbed; DeleteClaims then receives the marked rows.
                        current.Delete();
                    }
                    ClaimRepository.DeleteClaims(claims, dbTransaction);
                }
                if (procedureRow != null) {
                    InsertDefaultSettings(procedureRow.IdentifierValue4, dbTransaction);
                    InsertRecord(procedureRow, dbTransaction);
                }
                dbTransaction.Commit();
            }
            catch (Exception ex) {
                if (dbTransaction != null) {
                    // The rollback comes first, so the database is back in its old state before
                    // the folder is moved back.
                    dbTransaction.Rollback();
                }
                if (flag) {
                    try {
                        Directory.Move(text2, text);
                    }
                    catch (Exception ex2) {
                        string arg = string.Format(StringTable.FolderRestoreFailedFormat(), text2, text);
                        Log.Error(arg, ex2);
                        if (onFolderRestoreFailed != null) {
                            // Called only when moving the folder back fails. It receives the
                            // original path first and the folder's current location second, so the
                            // caller can report or repair it.
                            onFolderRestoreFailed(text, text2);
                        }
                    }
                }
                // The original exception is kept as the inner exception of the
                // DataAccessException.
                throw new DataAccessException(StringTable.ProcedureConversionFailedMessage(), ex);
            }
        }
    }
}
