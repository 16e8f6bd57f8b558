/*
 * Copies one debtor procedure into a new procedure inside a single database transaction, remapping
 * every copied row's references from old to new IDs and copying the matching file folders from the
 * source procedure's storage directory into a new one. RunMigration drives the whole run: it
 * resolves both directories, checks free space, opens the transaction, then calls the private
 * Copy* and Remap* steps in an order where each step receives the "old ID → new ID" dictionaries
 * that earlier steps returned. The shared connection, transaction, ArchiveStorage instance and
 * directory paths live in fields set by RunMigration and read by the steps, so the steps only work
 * when called from it. On any failure the transaction is rolled back, the new folder is deleted
 * and an ApplicationException is thrown. After a successful commit the source folder is moved into
 * an archive subfolder beside it.
 */
using GARTARO.EFRSB.DB.DAO;
using GARTARO.EFRSB.DB.Datasets;
using App.Resources;
using DataAccess2;
using log4net;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using System.IO;
using System.Security;

namespace Contacts
{
    public class ProcedureCopier
    {
        /// <summary>
        /// Shared logger; used only by CorrectFolderPath and DoDeleteDir, which log failures
        /// instead of letting them stop the copy.
        /// </summary>
        private static ILog Log = LogManager.GetLogger(typeof(ProcedureCopier));

        /// <summary>
        /// Основное подключение
        /// </summary>
        private IDbConnection _connMain;

        /// <summary>
        /// Транзакция копирования
        /// </summary>
        private IDbTransaction _tr;

        /// <summary>
        /// Для перемещения папок с файлами
        /// </summary>
        private ArchiveStorage _moveFolder;

        /// <summary>
        /// Обработчики строкового вывода
        /// </summary>
        private Action<string> _writeOutputLine;

        /// <summary>
        /// Set in the constructor from ArchiveKindExtensions.ToGuid; RunMigration passes it to
        /// LoadProcessLinks to read the links that CopyProcessLinks treats as the source set.
        /// </summary>
        private readonly Guid _systemTomIdProto = Guid.Empty;

        /// <summary>
        /// Set in the constructor from ArchiveKindExtensions.ToGuid; used as the process ID for
        /// every step and process link inserted by the copy, as the key for the existing-links
        /// lookup, and as the code that names the new procedure's folder in
        /// DetermineFileStoragePath.
        /// </summary>
        private readonly Guid _systemEdIdProto = Guid.Empty;

        /// <summary>
        /// Путь к папке процедуры-источника
        /// </summary>
        private string _proceduresDir = string.Empty;

        /// <summary>
        /// Путь к папке новой процедуры
        /// </summary>
        private string _newProceduresDir = string.Empty;

        /// <summary>
        /// Путь к папке хранения файлов
        /// </summary>
        private string _fileStoragePath = string.Empty;

        /// <summary>
        /// Относительный путь к папке процедуры
        /// </summary>
        private string _procedureFolder = string.Empty;

        /// <summary>
        /// Основной конструктор
        /// </summary>
        /// <param name="cn"></param>
        public ProcedureCopier(IDbConnection cn)
        {
            _connMain = cn;

            // The two readonly GUIDs are assigned here, overriding their Guid.Empty initializers;
            // every later use reads these values.
            _systemTomIdProto = ArchiveKindExtensions.ToGuid(ProcessStatus.Cancelled);
            _systemEdIdProto = ArchiveKindExtensions.ToGuid(ProcessStatus.Failed);
        }

        /// <summary>
        /// Подписка на строковый вывод
        /// </summary>
        public void AddStatusHandler(Action<string> handler)
        {
            // Delegate combination works when no handler is attached yet, so any number of
            // handlers can subscribe; each one receives the messages CorrectFolderPath reports.
            _writeOutputLine += handler;
        }

        /// <summary>
        /// Отписка от строкового вывода
        /// </summary>
        public void RemoveStatusHandler(Action<string> handler)
        {
            // Removes one registration of the handler; removing a handler that was never added
            // leaves the delegate unchanged.
            _writeOutputLine -= handler;
        }

        /// <summary>
        /// Непосредственно копирование процедуры
        /// </summary>
        /// <param name="manProcID">ID копируемой процедуры</param>
        /// <param name="procedure">Данные новой процедуры</param>
        /// <param name="skipManagerLink">Не добавлять связь должника с управляющим</param>
        /// <param name="userId">ID пользователя</param>
        public void RunMigration(Guid manProcID, RecordData procedure, bool skipManagerLink, Guid userId)
        {
            // Must be created before DetermineFileStoragePath, HasEnoughSpace and CopyAttachments,
            // which all work through _moveFolder.
            _moveFolder = new ArchiveStorage(_connMain);

            // Fills _fileStoragePath, _procedureFolder, _proceduresDir and _newProceduresDir;
            // every later file operation builds its paths from these fields.
            DetermineFileStoragePath(manProcID);

            // The destination folder is created before the transaction starts, so the later
            // CopyFilesAndDir and CopyDirectory calls can write beneath it.
            if (!Directory.Exists(_newProceduresDir))
            {
                Directory.CreateDirectory(_newProceduresDir);
            }

            // The space check runs against the source folder; an exception thrown here happens
            // outside the try block, so the rollback and folder cleanup below do not run for it.
            if (!HasEnoughSpace(_proceduresDir))
            {
                throw new ApplicationException(StringTable.NotEnoughSpaceError());
            }

            try
            {
                // All database steps below share this one transaction through _tr, so either the
                // whole copy is committed or none of it is.
                _tr = _connMain.BeginTransaction(IsolationLevel.ReadCommitted);

                // Each following call depends on dictionaries from earlier ones: steps feed
                // documents and process links, linked records feed transactions, transactions,
                // links and teams feed schedules, schedules feed slots, rules, recipients,
                // addresses and mail, and assemblies feed appointments and demands. Reordering
                // these calls would leave references pointing at IDs not yet mapped.
                Guid newManProcID = this.CopyMainRecord(manProcID, procedure, skipManagerLink, userId);
                Dictionary<Guid, Guid> dictSteps = this.CopyProcessSteps(manProcID, newManProcID);
                this.CopyProcessDocuments(manProcID, newManProcID, dictSteps);
                // Two link sets are loaded: the one keyed by _systemTomIdProto is copied, and the
                // one keyed by _systemEdIdProto lists links already present, so CopyProcessLinks
                // adds only those still missing.
                IEnumerable<ActionLink> sourceLinks = this.LoadProcessLinks(_systemTomIdProto);
                IEnumerable<ActionLink> existingLinks = this.LoadProcessLinks(_systemEdIdProto);
                this.CopyProcessLinks(sourceLinks, existingLinks, dictSteps);
                // Dropping the references lets the dictionaries be collected while the long copy
                // continues; none of them is read again.
                dictSteps = null;
                sourceLinks = null;
                existingLinks = null;

                // Attachment rows and the attachments folder are copied before the ID-mapped
                // steps; file errors raised here reach the IOException handler below.
                this.CopyAttachments(manProcID, newManProcID, _moveFolder);

                Dictionary<Guid, Guid> dictLinked = this.CopyGuidLinks(manProcID, newManProcID, userId);
                // The returned dictionary holds the copied transaction objects keyed by their old
                // ID; later steps read their new Id and RemapAccountTransactions rewrites their
                // remaining references.
                Dictionary<Guid, RecordLinks> dictTransactions = this.CopyAccountTransactions(manProcID, userId, dictLinked);
                this.CopyProcessLinkStore(manProcID, newManProcID, userId);
                Dictionary<Guid, Guid> dictReferences = this.CopyReferences(manProcID, newManProcID, userId);
                Dictionary<Guid, Guid> dictTeams = this.CopyProcedureTeams(manProcID, newManProcID);
                Dictionary<Guid, Guid> dictLinks = this.CopyLinks(manProcID, newManProcID);
                // Schedules are copied after links, transactions and teams because each schedule
                // row is rewritten to point at the new IDs from those three dictionaries.
                Dictionary<Guid, Guid> dictSchedules = this.CopySchedules(manProcID, newManProcID, userId, dictLinks, dictTransactions, dictTeams);
                dictTeams = null;

                this.CopySlots(manProcID, dictSchedules, dictTransactions);
                this.CopyRules(manProcID, dictSchedules);

                // Process entries are copied here because CopyRecipients needs their mapping to
                // re-parent recipients.
                Dictionary<Guid, Guid> dictEntries = this.CopyProcessEntries(manProcID, newManProcID);
                Dictionary<Guid, Guid> dictRecipients = this.CopyRecipients(manProcID, newManProcID, userId, dictEntries, dictSchedules);
                Dictionary<Guid, Guid> dictAddresses = this.CopyAddresses(manProcID, newManProcID, dictSchedules, userId);
                // Runs after recipients and addresses so the member IDs in the procedure's group
                // JSON can be switched to the new recipient and address IDs.
                this.UpdateNameJson(manProcID, newManProcID, dictRecipients, dictAddresses);
                this.RemapReferenceLinks(dictAddresses, dictRecipients, dictSchedules, manProcID);
                // Transactions were inserted before references, schedules, recipients and
                // addresses existed in the new procedure, so their pointers to those records are
                // fixed only now.
                this.RemapAccountTransactions(dictTransactions, dictReferences, dictSchedules, dictRecipients, dictAddresses);
                dictRecipients = null;
                dictAddresses = null;
                dictReferences = null;

                // Transaction folders are named by transaction ID, so they are copied with the
                // same old-to-new mapping used for the rows.
                this.CopyTransactionFolders(dictTransactions);
                this.CopyMailAndRecords(manProcID, newManProcID, userId, dictSchedules, dictTransactions);
                dictTransactions = null;

                this.CopyMailOthers(manProcID, newManProcID, userId);
                Dictionary<Guid, Guid> dictAssemblies = this.CopyAssemblies(manProcID, newManProcID);
                this.CopyAppointments(manProcID, newManProcID, userId, dictAssemblies);

                // The documents folder is copied whole, with no renaming, because it is not
                // organised by record IDs.
                _moveFolder.CopyDirectory(Path.Combine(_proceduresDir, StringTable.DocumentsFolder()),
                    Path.Combine(_newProceduresDir, StringTable.DocumentsFolder()));

                // Demands are remapped to new assembly or schedule IDs, so this call comes after
                // both dictionaries are complete.
                CopyDemands(manProcID, newManProcID, dictAssemblies, dictSchedules, _connMain, _tr);
                AuditRunner.ProcessRecords(manProcID, newManProcID, _connMain, _tr);

                DocumentStore docStore = new DocumentStore(_connMain);
                // Sets a flag on the source procedure's document (not the new one) inside the same
                // transaction, so it is committed or rolled back together with the copy.
                docStore.SetDocumentFlag(manProcID, true, _tr);

                // Commit
                _tr.Commit();
                // Clearing the field means a later run starts without a reference to the committed
                // transaction.
                _tr = null;
            }
            catch (IOException vInOut)
            {
                // The null-conditional call covers a failure before BeginTransaction returned,
                // when there is no transaction to roll back.
                _tr?.Rollback();
                DoDeleteDir(_newProceduresDir);
                // I/O failures are caught first so that file-copy problems get their own message;
                // both handlers delete the partially filled destination folder and keep the
                // original exception as the inner exception.
                throw new ApplicationException(StringTable.CopyFilesError(), vInOut);
            }
            catch (Exception ex)
            {
                _tr?.Rollback();
                DoDeleteDir(_newProceduresDir);
                throw new ApplicationException(StringTable.CopyProcedureError(), ex);
            }

            // Runs only after a successful commit and outside the try, so a failure to move the
            // source folder can no longer undo the database copy.
            CorrectFolderPath();
        }

        /// <summary>
        /// Определяет папки хранения файлов процедуры
        /// </summary>
        /// <param name="manProcID">ID копируемой процедуры</param>
        private void DetermineFileStoragePath(Guid manProcID)
        {
            // Any failure while reading the procedure or building paths is wrapped in one
            // ApplicationException carrying the storage-path message.
            try
            {
                // Read through _tr, which is not yet opened when RunMigration calls this method,
                // so the lookup uses the connection's current state.
                DebtorProcedure procedure = this.LoadDebtorProcedure(manProcID);

                _fileStoragePath = _moveFolder.ResolveStoredPath(procedure.ManagerId, null);
                _procedureFolder = _moveFolder.BuildPathFromCodes(procedure.DeptorId, procedure.ProcedureId, null);
                // The source path takes the procedure's closed flag into account, while the new
                // path on the next lines is always built as not closed.
                _proceduresDir = _moveFolder.CombinePath(_fileStoragePath, _procedureFolder, procedure.IsClosed);
                // The destination folder is named from the debtor code and _systemEdIdProto rather
                // than from the new procedure's ID, which does not exist yet at this point.
                string newFolder = _moveFolder.BuildPathFromCodes(procedure.DeptorId, _systemEdIdProto, null);
                _newProceduresDir = _moveFolder.CombinePath(_fileStoragePath, newFolder, false);
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.StoragePathError(), ex);
            }
        }

        /// <summary>
        /// Проверяет, хватает ли места для копирования файлов процедуры
        /// </summary>
        /// <param name="procedureDir">Папка процедуры</param>
        /// <returns></returns>
        private bool HasEnoughSpace(string procedureDir)
        {
            // For network paths the size and free-space checks are skipped and the method reports
            // enough space without measuring anything.
            if (!_moveFolder.IsNetworkPath(procedureDir))
            {
                long size = 0L;
                try
                {
                    // A failure while summing the folder size aborts the copy with a dedicated
                    // message instead of returning false.
                    size = _moveFolder.GetDirectorySize(procedureDir);
                }
                catch (Exception ex)
                {
                    throw new ApplicationException(StringTable.DirectorySizeError(), ex);
                }
                // Compares the measured source size with the free space available for that path,
                // so the copy needs at least as much free room as the source folder occupies.
                return _moveFolder.HasFreeSpace(procedureDir, size);
            }
            return true;
        }

        /// <summary>
        /// Создает запись новой процедуры
        /// </summary>
        /// <param name="manProcID">ID копируемой процедуры</param>
        /// <param name="procedure">Данные новой процедуры</param>
        /// <param name="skipManagerLink">Не добавлять связь должника с управляющим</param>
        /// <param name="userId">ID пользователя</param>
        /// <returns>ID новой процедуры</returns>
        private Guid CopyMainRecord(Guid manProcID, RecordData procedure, bool skipManagerLink, Guid userId)
        {
            // Inserts the new procedure row, writes its ID back into the caller's RecordData
            // through SessionId, then reloads the row so that DeptorId, ManagerId and ProcedureId
            // come from the stored record.
            DocumentStore docStore = new DocumentStore(_connMain);
            Guid newManProcId = docStore.InsertDocument(procedure, _tr);
            procedure.SessionId = newManProcId;
            DebtorProcedure newProcedure = docStore.FindDocument(newManProcId, _tr);

            // The debtor–manager link is added only when the caller allows it and only if it does
            // not already exist, so running the copy twice does not duplicate the link.
            if (!skipManagerLink)
            {
                MembershipStore membershipStore = new MembershipStore(_connMain);
                if (!membershipStore.HasLink(newProcedure.DeptorId, newProcedure.ManagerId, _tr))
                {
                    membershipStore.AddLink(newProcedure.DeptorId, newProcedure.ManagerId, _tr);
                }
            }

            ProcessDocumentRepository docRepo = new ProcessDocumentRepository(_connMain);
            // Called with the new procedure's ProcedureId and its new ID, in the same transaction
            // as the insert.
            docRepo.SoftDeleteDocument(newProcedure.ProcedureId, newManProcId, _tr);

            // Receives the RecordData whose SessionId now holds the new procedure's ID.
            AppointmentScheduler.CreateAppointments(procedure, userId, _tr);

            LinkDeleter linkDeleter = new LinkDeleter(_connMain);
            // Clears links recorded for the new procedure ID before the copy steps add their own.
            linkDeleter.DeleteLinks(newManProcId, _tr);

            return newManProcId;
        }

        /// <summary>
        /// Перемещение папки процедуры-источника в архивную папку после копирования
        /// </summary>
        private void CorrectFolderPath()
        {
            // Declared outside the try so the catch block can log and report the target path; it
            // stays empty if the failure happens before it is assigned.
            string procFolderDonor = string.Empty;
            try
            {
                DirectoryInfo tempDirInfo = new DirectoryInfo(_proceduresDir);
                // Nothing is moved when the source folder has no parent or already sits inside an
                // archive folder, so repeated runs do not nest archive folders.
                if (tempDirInfo.Parent == null || tempDirInfo.Parent.Name == StringTable.ArchiveFolder())
                {
                    return;
                }

                string dirYearPath = Path.Combine(tempDirInfo.Parent.FullName, StringTable.ArchiveFolder());
                // Example: a source folder "…\Y\P" is moved to "…\Y\<archive folder>\P", where the
                // archive folder name comes from StringTable.ArchiveFolder().
                procFolderDonor = Path.Combine(dirYearPath, tempDirInfo.Name);

                // An existing target folder that holds no files in any subfolder is removed first
                // so the move can take its name; a target that still has files is left as is, and
                // Directory.Move then fails with an IOException because the destination exists.
                if (Directory.Exists(procFolderDonor))
                {
                    string[] files = Directory.GetFiles(procFolderDonor, StringTable.AllFilesMask(), SearchOption.AllDirectories);

                    if (!files.Any())
                    {
                        Directory.Delete(procFolderDonor, true);
                    }
                }
                if (!Directory.Exists(dirYearPath))
                {
                    Directory.CreateDirectory(dirYearPath);
                }

                // Directory.Move renames within the same volume; moving across volumes throws an
                // IOException, handled below like a busy folder.
                Directory.Move(_proceduresDir, procFolderDonor);
            }
            catch (Exception ex)
            {
                Log.ErrorFormat(StringTable.MoveFolderLogFormat(), _proceduresDir, procFolderDonor, ex);
                // I/O and security errors are logged and reported to the status handlers instead
                // of thrown, because the database copy is already committed; every other exception
                // type is rethrown to the caller.
                if (ex is IOException)
                {
                    _writeOutputLine?.Invoke(StringTable.MoveFolderBusyMessage());
                }
                else if (ex is SecurityException)
                {
                    _writeOutputLine?.Invoke(string.Format(StringTable.MoveFolderAccessFormat(), procFolderDonor));
                }
                else throw;
            }
        }

        /// <summary>
        /// Копирование команд процедуры
        /// </summary>
        /// <param name="manProcID"></param>
        /// <param name="newManProcID"></param>
        /// <returns>Словарь "старый ID - новый ID"</returns>
        private Dictionary<Guid, Guid> CopyProcedureTeams(Guid manProcID, Guid newManProcID)
        {
            // Each source team is inserted under the new procedure and recorded as old ID → new
            // ID; CopySchedules uses this map for each schedule's team.
            IEnumerable<Guid> teamIds = ManagerProcedureTeamRepository.GetTeamIds(manProcID, _connMain, _tr);
            Dictionary<Guid, Guid> result = new Dictionary<Guid, Guid>();
            foreach (Guid teamId in teamIds)
            {
                Guid newTeamId = ManagerProcedureTeamRepository.InsertProcedureTeam(teamId, newManProcID, _connMain, _tr);
                result.Add(teamId, newTeamId);
            }
            return result;
        }

        /// <summary>
        /// Копирование шагов процедуры
        /// </summary>
        /// <param name="manProcID"></param>
        /// <param name="newManProcID"></param>
        /// <returns>Словарь "старый ID - новый ID"</returns>
        private Dictionary<Guid, Guid> CopyProcessSteps(Guid manProcID, Guid newManProcID)
        {
            // Each step is inserted under the new procedure with _systemEdIdProto as its process
            // ID; the returned map lets documents and process links attach to the new steps.
            Dictionary<Guid, Guid> result = new Dictionary<Guid, Guid>();
            ProcessStepRepository stepRepo = new ProcessStepRepository(_connMain);
            foreach (Guid stepId in stepRepo.GetStepIds(manProcID, _tr))
            {
                Guid newStepId = stepRepo.InsertStep(stepId, newManProcID, _systemEdIdProto, _tr);
                result.Add(stepId, newStepId);
            }
            return result;
        }

        /// <summary>
        /// Копирование документов шагов процедуры
        /// </summary>
        /// <param name="manProcID"></param>
        /// <param name="newManProcID"></param>
        /// <param name="dictSteps">Словарь шагов "старый ID - новый ID"</param>
        private void CopyProcessDocuments(Guid manProcID, Guid newManProcID, Dictionary<Guid, Guid> dictSteps)
        {
            ProcessDocumentRepository docRepo = new ProcessDocumentRepository(_connMain);
            // Only document IDs that also appear as keys of the step map are copied, and each is
            // inserted under the new step mapped from that same key; IDs absent from the map are
            // skipped.
            foreach (Guid docId in docRepo.GetDocumentIds(manProcID, _tr))
            {
                if (dictSteps.ContainsKey(docId))
                {
                    Guid newStepId = dictSteps[docId];
                    docRepo.InsertDocument(docId, newStepId, newManProcID, _tr);
                }
            }
        }

        /// <summary>
        /// Загрузка связей процессов
        /// </summary>
        /// <param name="processId"></param>
        /// <returns></returns>
        private IEnumerable<ActionLink> LoadProcessLinks(Guid processId)
        {
            ProcessLinkRepository linkRepo = new ProcessLinkRepository(_connMain);
            return linkRepo.GetProcessLinks(processId, _tr);
        }

        /// <summary>
        /// Добавление недостающих связей процессов
        /// </summary>
        /// <param name="sourceLinks">Связи, которые копируются</param>
        /// <param name="existingLinks">Уже имеющиеся связи</param>
        /// <param name="dictSteps">Словарь шагов "старый ID - новый ID"</param>
        private void CopyProcessLinks(IEnumerable<ActionLink> sourceLinks, IEnumerable<ActionLink> existingLinks, Dictionary<Guid, Guid> dictSteps)
        {
            // Existing links are keyed by ActionId; GroupBy with First keeps one link per
            // ActionId, so duplicates do not make ToDictionary throw.
            Dictionary<Guid, ActionLink> existing = existingLinks
                .GroupBy(link => link.ActionId)
                .Select(group => group.First())
                .ToDictionary(link => link.ActionId, link => link);
            ProcessLinkRepository linkRepo = new ProcessLinkRepository(_connMain);
            foreach (ActionLink link in sourceLinks)
            {
                // A source link is added only when no existing link has its ActionId and its
                // ActionId has a copied step; the new link points at the new step and keeps the
                // source link's ProcedureId.
                if (!existing.ContainsKey(link.ActionId) && dictSteps.ContainsKey(link.ActionId))
                {
                    bool isInherited = true;
                    linkRepo.InsertProcessLink(_systemEdIdProto, dictSteps[link.ActionId], link.ProcedureId, isInherited, _tr);
                }
            }
        }

        /// <summary>
        /// Копирование записей процесса, у которых есть предыдущая запись
        /// </summary>
        /// <param name="manProcID"></param>
        /// <param name="newManProcID"></param>
        /// <returns>Словарь "старый ID - новый ID"</returns>
        private Dictionary<Guid, Guid> CopyProcessEntries(Guid manProcID, Guid newManProcID)
        {
            Dictionary<Guid, Guid> result = new Dictionary<Guid, Guid>();
            ProcessEntryStore entryStore = new ProcessEntryStore(_connMain);
            // Only entries with a PreviousMembershipId are copied, so the returned map has no keys
            // for first entries, and recipients parented to those keep their old parent ID.
            foreach (ClaimGroupMembership entry in entryStore.LoadProcessRecords(manProcID, _tr))
            {
                if (entry.PreviousMembershipId.HasValue)
                {
                    Guid newEntryId = entryStore.InsertProcessEntry(entry.MembershipId, newManProcID, _tr);
                    result.Add(entry.MembershipId, newEntryId);
                }
            }
            return result;
        }

        /// <summary>
        /// Копирование получателей и их папок
        /// </summary>
        /// <param name="manProcID"></param>
        /// <param name="newManProcID"></param>
        /// <param name="userId"></param>
        /// <param name="dictEntries">Словарь записей процесса "старый ID - новый ID"</param>
        /// <param name="dictSchedules">Словарь расписаний "старый ID - новый ID"</param>
        /// <returns>Словарь "старый ID - новый ID"</returns>
        private Dictionary<Guid, Guid> CopyRecipients(Guid manProcID, Guid newManProcID, Guid? userId, Dictionary<Guid, Guid> dictEntries,
            Dictionary<Guid, Guid> dictSchedules)
        {
            Dictionary<Guid, Guid> result = new Dictionary<Guid, Guid>();
            RecipientStore recipientStore = new RecipientStore(_connMain);
            foreach (ClaimManagerLink link in recipientStore.LoadRecipients(manProcID, _tr))
            {
                // The parent is switched to the copied entry when one exists; otherwise the
                // original parent ID is kept unchanged.
                Guid parentId = link.ParentLinkId;
                if (dictEntries.ContainsKey(parentId))
                {
                    parentId = dictEntries[parentId];
                }

                Guid? closingId = null;
                // The closing schedule is carried over only when it was copied; an unmapped or
                // missing one becomes null rather than keeping the old ID.
                if (link.ClosingLinkId.HasValue && dictSchedules.ContainsKey(link.ClosingLinkId.Value))
                {
                    closingId = dictSchedules[link.ClosingLinkId.Value];
                }

                Guid newLinkId = recipientStore.InsertRecipient(link.LinkId, newManProcID, parentId, closingId, userId, _tr);
                result.Add(link.LinkId, newLinkId);
            }
            // Recipient folders named by old recipient IDs are copied under their new IDs;
            // CopyReferences later copies from the same folder with its own map.
            this.CopyFilesAndDir(Path.Combine(_proceduresDir, StringTable.LocalText432()),
                Path.Combine(_newProceduresDir, StringTable.LocalText432()), result);
            return result;
        }

        /// <summary>
        /// Копирование адресов и их папок
        /// </summary>
        /// <param name="manProcID"></param>
        /// <param name="newManProcID"></param>
        /// <param name="dictSchedules">Словарь расписаний "старый ID - новый ID"</param>
        /// <param name="userId"></param>
        /// <returns>Словарь "старый ID - новый ID"</returns>
        private Dictionary<Guid, Guid> CopyAddresses(Guid manProcID, Guid newManProcID, Dictionary<Guid, Guid> dictSchedules, Guid? userId)
        {
            Dictionary<Guid, Guid> result = new Dictionary<Guid, Guid>();
            RecipientStore recipientStore = new RecipientStore(_connMain);
            foreach (ItemClaim item in recipientStore.LoadAddresses(manProcID, _tr))
            {
                Guid? claimId = null;
                // The claim is mapped to the copied schedule, or set to null when the address has
                // none or its schedule was not copied.
                if (item.ClaimId.HasValue && dictSchedules.ContainsKey(item.ClaimId.Value))
                {
                    claimId = dictSchedules[item.ClaimId.Value];
                }

                // The original JSON text is stored as is unless it has the data key, that object
                // has the claim key, and a mapped claim exists; only then is the claim value
                // replaced with the new schedule ID and the JSON reserialised.
                JObject json = JsonConvert.DeserializeObject<JObject>(item.Json);
                string jsonText = item.Json.ToString();
                if (json.ContainsKey(StringTable.DataKey()) && claimId.HasValue)
                {
                    // The cast assumes the data value is a JSON object; any other shape throws,
                    // and the exception rolls back the whole copy.
                    JObject data = (JObject)json.GetValue(StringTable.DataKey());
                    if (data.ContainsKey(StringTable.ClaimKey()))
                    {
                        data[StringTable.ClaimKey()] = claimId.Value.ToString();
                        jsonText = JsonConvert.SerializeObject(json);
                    }
                }

                Guid newItemId = recipientStore.InsertAddress(item.ItemId, newManProcID, jsonText, claimId, userId, _tr);
                result.Add(item.ItemId, newItemId);
            }
            this.CopyFilesAndDir(Path.Combine(_proceduresDir, StringTable.AddressesFolder()),
                Path.Combine(_newProceduresDir, StringTable.AddressesFolder()), result);
            return result;
        }

        /// <summary>
        /// Копирование связей процедуры с перестановкой ссылок между ними
        /// </summary>
        /// <param name="manProcID"></param>
        /// <param name="newManProcID"></param>
        /// <returns>Словарь "старый ID - новый ID"</returns>
        private Dictionary<Guid, Guid> CopyLinks(Guid manProcID, Guid newManProcID)
        {
            // Two passes are needed because links reference one another: the first inserts every
            // link and builds the complete old-to-new map, the second rewrites the cross
            // references once all new IDs are known.
            LinkRepository linkRepo = new LinkRepository(_connMain);
            IEnumerable<ClaimAssignment> links = linkRepo.GetLinks(manProcID, _tr);
            Dictionary<Guid, Guid> result = new Dictionary<Guid, Guid>();
            foreach (ClaimAssignment link in links)
            {
                Guid newLinkId = linkRepo.InsertLink(link.AssignmentId, newManProcID, _tr);
                result.Add(link.AssignmentId, newLinkId);
            }
            foreach (ClaimAssignment link in links)
            {
                // Every link copied in the first pass is updated in the second, so this check only
                // guards lookups into the map.
                if (result.ContainsKey(link.AssignmentId))
                {
                    // ClaimId defaults to the link's own new ID; it is replaced only when the link
                    // points at a different link that was also copied. Example: link A with
                    // ClaimId B, where B maps to B2, gets claim B2, while a link whose ClaimId is
                    // itself keeps its own new ID.
                    Guid claimId = result[link.AssignmentId];
                    if (link.ClaimId != link.AssignmentId && result.ContainsKey(link.ClaimId))
                    {
                        claimId = result[link.ClaimId];
                    }

                    Guid? previousId = null;
                    // Previous and reassigned links become null when their target was not copied,
                    // so no new row points into the source procedure.
                    if (link.PreviousAssignmentId.HasValue && result.ContainsKey(link.PreviousAssignmentId.Value))
                    {
                        previousId = result[link.PreviousAssignmentId.Value];
                    }

                    Guid? reassignedToId = null;
                    if (link.ReassignedToId.HasValue && result.ContainsKey(link.ReassignedToId.Value))
                    {
                        reassignedToId = result[link.ReassignedToId.Value];
                    }

                    linkRepo.UpdateLink(claimId, previousId, reassignedToId, result[link.AssignmentId], _tr);
                }
            }
            return result;
        }

        /// <summary>
        /// Копирование расписаний с перестановкой ссылок между ними
        /// </summary>
        /// <param name="manProcID"></param>
        /// <param name="newManProcID"></param>
        /// <param name="userId"></param>
        /// <param name="dictLinks">Словарь связей "старый ID - новый ID"</param>
        /// <param name="dictTransactions">Скопированные транзакции по старому ID</param>
        /// <param name="dictTeams">Словарь команд "старый ID - новый ID"</param>
        /// <returns>Словарь "старый ID - новый ID"</returns>
        private Dictionary<Guid, Guid> CopySchedules(Guid manProcID, Guid newManProcID, Guid? userId, Dictionary<Guid, Guid> dictLinks,
            Dictionary<Guid, RecordLinks> dictTransactions, Dictionary<Guid, Guid> dictTeams)
        {
            // Same two-pass scheme as CopyLinks: the first pass inserts schedules whose registry
            // link was copied and collects groups, the second rewrites root, previous, next,
            // reference and group IDs among the copies.
            ScheduleRepository scheduleRepo = new ScheduleRepository(_connMain);
            IEnumerable<ClaimRouting> routings = scheduleRepo.GetSchedules(manProcID, _tr);
            Dictionary<Guid, Guid> result = new Dictionary<Guid, Guid>();
            Dictionary<Guid, Guid> dictGroups = new Dictionary<Guid, Guid>();

            foreach (ClaimRouting routing in routings)
            {
                // A schedule is copied only if its registry link was copied; schedules outside
                // that map are absent from the result, so later steps that need them drop or null
                // their references.
                if (dictLinks.ContainsKey(routing.RegistryId) && dictLinks.ContainsKey(routing.RegistryId))
                {
                    Guid registryId = dictLinks[routing.RegistryId];

                    Guid? transactionId = null;
                    // Transaction and team references are carried to the new IDs when mapped and
                    // set to null otherwise.
                    if (routing.TransactionId.HasValue && dictTransactions.ContainsKey(routing.TransactionId.Value))
                    {
                        transactionId = dictTransactions[routing.TransactionId.Value].Id;
                    }

                    Guid? teamId = null;
                    if (routing.ManProcTeamId.HasValue && dictTeams.ContainsKey(routing.ManProcTeamId.Value))
                    {
                        teamId = dictTeams[routing.ManProcTeamId.Value];
                    }

                    Guid newClaimId = scheduleRepo.InsertSchedule(routing.ClaimId, registryId, newManProcID, userId, transactionId, teamId, _tr);
                    result.Add(routing.ClaimId, newClaimId);

                    // Each distinct old group ID gets one fresh GUID here, so schedules that
                    // shared a group still share one afterwards.
                    if (routing.ClaimGroupId.HasValue && !dictGroups.ContainsKey(routing.ClaimGroupId.Value))
                    {
                        dictGroups.Add(routing.ClaimGroupId.Value, Guid.NewGuid());
                    }
                }
            }

            foreach (ClaimRouting routing in routings)
            {
                if (dictLinks.ContainsKey(routing.RegistryId) && result.ContainsKey(routing.ClaimId))
                {
                    Guid rootId = result[routing.ClaimId];
                    // Root defaults to the schedule's own new ID and is replaced only when the
                    // schedule has a different root that was also copied.
                    if (routing.RootId != routing.ClaimId && result.ContainsKey(routing.RootId))
                    {
                        rootId = result[routing.RootId];
                    }

                    Guid? previousId = null;
                    if (routing.PreviousId.HasValue && result.ContainsKey(routing.PreviousId.Value))
                    {
                        previousId = result[routing.PreviousId.Value];
                    }

                    Guid? nextId = null;
                    if (routing.NextId.HasValue && result.ContainsKey(routing.NextId.Value))
                    {
                        nextId = result[routing.NextId.Value];
                    }

                    Guid? claimRefId = null;
                    if (routing.ClaimRefId.HasValue && result.ContainsKey(routing.ClaimRefId.Value))
                    {
                        claimRefId = result[routing.ClaimRefId.Value];
                    }

                    Guid? groupId = null;
                    if (routing.ClaimGroupId.HasValue && dictGroups.ContainsKey(routing.ClaimGroupId.Value))
                    {
                        groupId = dictGroups[routing.ClaimGroupId.Value];
                    }

                    Guid? previousGroupId = null;
                    // A previous group is mapped only if some copied schedule had that group as
                    // its own ClaimGroupId; otherwise it becomes null.
                    if (routing.PreviousGroupId.HasValue && dictGroups.ContainsKey(routing.PreviousGroupId.Value))
                    {
                        previousGroupId = dictGroups[routing.PreviousGroupId.Value];
                    }

                    scheduleRepo.UpdateSchedule(rootId, previousId, nextId, claimRefId, groupId, previousGroupId, result[routing.ClaimId], _tr);
                }
            }
            return result;
        }

        /// <summary>
        /// Копирование истории расписаний с перестановкой ссылок между записями
        /// </summary>
        /// <param name="manProcID"></param>
        /// <param name="dictSchedules">Словарь расписаний "старый ID - новый ID"</param>
        /// <param name="dictTransactions">Скопированные транзакции по старому ID</param>
        /// <returns>Словарь "старый ID - новый ID"</returns>
        private Dictionary<Guid, Guid> CopySlots(Guid manProcID, Dictionary<Guid, Guid> dictSchedules, Dictionary<Guid, RecordLinks> dictTransactions)
        {
            // Copies history entries only for copied schedules, then rewrites root, previous and
            // next links in a second pass; the outcome is mapped through the copied transactions
            // or set to null.
            SlotRepository slotRepo = new SlotRepository(_connMain);
            IEnumerable<ClaimHistoryEntry> entries = slotRepo.GetSlots(manProcID, _tr);
            Dictionary<Guid, Guid> result = new Dictionary<Guid, Guid>();

            foreach (ClaimHistoryEntry entry in entries)
            {
                if (dictSchedules.ContainsKey(entry.ClaimId))
                {
                    Guid? outcomeId = null;
                    if (entry.OutcomeId.HasValue && dictTransactions.ContainsKey(entry.OutcomeId.Value))
                    {
                        outcomeId = dictTransactions[entry.OutcomeId.Value].Id;
                    }

                    Guid newHistoryId = slotRepo.InsertSlot(entry.HistoryId, dictSchedules[entry.ClaimId], outcomeId, _tr);
                    result.Add(entry.HistoryId, newHistoryId);
                }
            }

            foreach (ClaimHistoryEntry entry in entries)
            {
                if (dictSchedules.ContainsKey(entry.ClaimId) && result.ContainsKey(entry.HistoryId))
                {
                    Guid rootId = result[entry.HistoryId];
                    // Root defaults to the entry's own new ID unless it points at another entry
                    // that was also copied.
                    if (entry.HistoryId != entry.RootId && result.ContainsKey(entry.RootId))
                    {
                        rootId = result[entry.RootId];
                    }

                    Guid? previousId = null;
                    if (entry.PreviousId.HasValue && result.ContainsKey(entry.PreviousId.Value))
                    {
                        previousId = result[entry.PreviousId.Value];
                    }

                    Guid? nextId = null;
                    if (entry.NextId.HasValue && result.ContainsKey(entry.NextId.Value))
                    {
                        nextId = result[entry.NextId.Value];
                    }

                    slotRepo.UpdateSlot(rootId, previousId, nextId, result[entry.HistoryId], _tr);
                }
            }
            return result;
        }

        /// <summary>
        /// Копирование правил с перестановкой ссылок между ними
        /// </summary>
        /// <param name="manProcID"></param>
        /// <param name="dictSchedules">Словарь расписаний "старый ID - новый ID"</param>
        private void CopyRules(Guid manProcID, Dictionary<Guid, Guid> dictSchedules)
        {
            // Rules are copied only when their parent schedule was copied; the local map is used
            // only for the second pass, which relinks root, previous and next rules among the
            // copies.
            RuleRepository ruleRepo = new RuleRepository(_connMain);
            IEnumerable<ClaimProcessLink> links = ruleRepo.GetRules(manProcID, _tr);
            Dictionary<Guid, Guid> result = new Dictionary<Guid, Guid>();

            foreach (ClaimProcessLink link in links)
            {
                if (dictSchedules.ContainsKey(link.ParentProcessId))
                {
                    Guid newProcessId = ruleRepo.InsertRule(link.ProcessId, dictSchedules[link.ParentProcessId], _tr);
                    result.Add(link.ProcessId, newProcessId);
                }
            }

            foreach (ClaimProcessLink link in links)
            {
                if (dictSchedules.ContainsKey(link.ParentProcessId) && result.ContainsKey(link.ProcessId))
                {
                    Guid rootId = result[link.ProcessId];
                    // Root defaults to the rule's own new ID unless it has a different root that
                    // was also copied.
                    if (link.ProcessId != link.RootProcessId && result.ContainsKey(link.RootProcessId))
                    {
                        rootId = result[link.RootProcessId];
                    }

                    Guid? previousId = null;
                    if (link.PreviousLinkId.HasValue && result.ContainsKey(link.PreviousLinkId.Value))
                    {
                        previousId = result[link.PreviousLinkId.Value];
                    }

                    Guid? nextId = null;
                    if (link.NextLinkId.HasValue && result.ContainsKey(link.NextLinkId.Value))
                    {
                        nextId = result[link.NextLinkId.Value];
                    }

                    ruleRepo.UpdateRule(rootId, previousId, nextId, result[link.ProcessId], _tr);
                }
            }
        }

        /// <summary>
        /// Копирование связей процессов процедуры
        /// </summary>
        /// <param name="manProcID"></param>
        /// <param name="newManProcID"></param>
        /// <param name="userId"></param>
        private void CopyProcessLinkStore(Guid manProcID, Guid newManProcID, Guid? userId)
        {
            ProcessLinkStore linkStore = new ProcessLinkStore(_connMain);
            // Each link row is inserted under the new procedure with the given user; no map is
            // returned, because no later step needs these IDs.
            foreach (Guid linkId in linkStore.LoadLinkIds(manProcID, _tr))
            {
                linkStore.InsertLink(linkId, newManProcID, userId, _tr);
            }
        }

        /// <summary>
        /// Копирование ссылок процедуры и их папок
        /// </summary>
        /// <param name="manProcID"></param>
        /// <param name="newManProcID"></param>
        /// <param name="userId"></param>
        /// <returns>Словарь "старый ID - новый ID"</returns>
        private Dictionary<Guid, Guid> CopyReferences(Guid manProcID, Guid newManProcID, Guid? userId)
        {
            Dictionary<Guid, Guid> result = new Dictionary<Guid, Guid>();
            ReferenceRepository referenceRepo = new ReferenceRepository(_connMain);
            foreach (Guid referenceId in referenceRepo.GetReferenceIds(manProcID, _tr))
            {
                // The returned map is used by RemapAccountTransactions for both the target and
                // reference IDs of transactions.
                Guid newReferenceId = referenceRepo.InsertReference(referenceId, newManProcID, userId, _tr);
                result.Add(referenceId, newReferenceId);
            }
            this.CopyFilesAndDir(Path.Combine(_proceduresDir, StringTable.LocalText432()),
                Path.Combine(_newProceduresDir, StringTable.LocalText432()), result);
            return result;
        }

        /// <summary>
        /// Копирование сборок процедуры с заменой идентификаторов внутри их JSON
        /// </summary>
        /// <param name="manProcID"></param>
        /// <param name="newManProcID"></param>
        /// <returns>Словарь "старый ID - новый ID"</returns>
        private Dictionary<Guid, Guid> CopyAssemblies(Guid manProcID, Guid newManProcID)
        {
            // Each assembly keeps its data as JSON in Title; the copy assigns a new assembly ID,
            // writes it into the JSON, gives every item in the two sections a new ID, and records
            // which copy replaces the procedure's active assembly.
            IEnumerable<RecordReference> assemblies = AssemblyRepository.GetAssemblies(manProcID, _connMain, _tr);
            Dictionary<Guid, Guid> dictItems = new Dictionary<Guid, Guid>();
            Guid activeAssemblyId = AssemblyRepository.GetAssemblyId(manProcID, _connMain, _tr);
            Guid newActiveAssemblyId = Guid.Empty;
            Dictionary<Guid, Guid> result = new Dictionary<Guid, Guid>();

            foreach (RecordReference assembly in assemblies)
            {
                Guid oldAssemblyId = assembly.Id;
                try
                {
                    JObject json = JsonConvert.DeserializeObject<JObject>(assembly.Title);
                    // Assemblies whose JSON is missing or has no ID key are skipped and do not
                    // appear in the result, so appointments and demands that point at them are
                    // dropped later.
                    if (json == null || !json.ContainsKey(StringTable.IdKey()))
                    {
                        continue;
                    }

                    // The assembly object is updated in place; its new Id is what the result map
                    // records below.
                    assembly.ManagerProcedureId = newManProcID;
                    Guid newAssemblyId = Guid.NewGuid();
                    assembly.Id = newAssemblyId;
                    json[StringTable.IdKey()] = newAssemblyId;

                    if (json.ContainsKey(StringTable.PrimarySectionKey()))
                    {
                        // The casts assume the section is an object holding an items array; a
                        // different shape throws and is caught below, which skips only this
                        // assembly.
                        JArray items = (JArray)((JObject)json[StringTable.PrimarySectionKey()])[StringTable.ItemsKey()];
                        if (items.Any())
                        {
                            foreach (JObject item in items)
                            {
                                Guid oldItemId;
                                // An item ID is rewritten only the first time it is seen across
                                // all assemblies; later occurrences of the same old ID keep their
                                // old value in the JSON, while dictItems still records one new ID
                                // per old ID.
                                if (item.ContainsKey(StringTable.ItemIdKey()) && item[StringTable.ItemIdKey()] != null
                                    && Guid.TryParse(item[StringTable.ItemIdKey()].ToString(), out oldItemId) && !dictItems.ContainsKey(oldItemId))
                                {
                                    Guid newItemId = Guid.NewGuid();
                                    item[StringTable.ItemIdKey()] = newItemId;
                                    dictItems.Add(oldItemId, newItemId);
                                }
                            }
                        }
                    }

                    if (json.ContainsKey(StringTable.SecondarySectionKey()))
                    {
                        JArray items = (JArray)((JObject)json[StringTable.SecondarySectionKey()])[StringTable.ItemsKey()];
                        if (items.Any())
                        {
                            foreach (JObject item in items)
                            {
                                Guid oldItemId;
                                if (item.ContainsKey(StringTable.ItemIdKey()) && item[StringTable.ItemIdKey()] != null
                                    && Guid.TryParse(item[StringTable.ItemIdKey()].ToString(), out oldItemId) && !dictItems.ContainsKey(oldItemId))
                                {
                                    Guid newItemId = Guid.NewGuid();
                                    item[StringTable.ItemIdKey()] = newItemId;
                                    dictItems.Add(oldItemId, newItemId);
                                }
                            }
                        }
                    }

                    assembly.Title = JsonConvert.SerializeObject(json);

                    // Example: if the procedure's active assembly is A and A is copied as A2, A2
                    // is remembered and assigned to the new procedure after the loop; an empty
                    // active ID matches nothing.
                    if (activeAssemblyId != default(Guid) && activeAssemblyId == oldAssemblyId)
                    {
                        newActiveAssemblyId = newAssemblyId;
                    }
                }
                catch
                {
                    continue;
                }

                AssemblyRepository.InsertAssembly(oldAssemblyId, assembly, _connMain, _tr);
                result.Add(oldAssemblyId, assembly.Id);
            }

            // Each remapped item ID is passed as old/new pair with the new procedure ID, after all
            // assemblies are inserted.
            foreach (KeyValuePair<Guid, Guid> item in dictItems)
            {
                AssemblyRepository.UpdateAssemblyLink(item.Key, item.Value, newManProcID, _connMain, _tr);
            }

            if (newActiveAssemblyId != default(Guid))
            {
                AssemblyRepository.AssignAssemblyToProcedure(newActiveAssemblyId, newManProcID, _connMain, _tr);
            }

            return result;
        }

        /// <summary>
        /// Копирование связанных записей процедуры
        /// </summary>
        /// <param name="manProcID"></param>
        /// <param name="newManProcID"></param>
        /// <param name="userId"></param>
        /// <returns>Словарь "старый ID - новый ID"</returns>
        private Dictionary<Guid, Guid> CopyGuidLinks(Guid manProcID, Guid newManProcID, Guid? userId)
        {
            Dictionary<Guid, Guid> result = new Dictionary<Guid, Guid>();
            GuidLinkRepository linkRepo = new GuidLinkRepository(_connMain);
            // The returned map must contain every LinkedId used by the procedure's transactions,
            // because CopyAccountTransactions looks them up with the indexer.
            foreach (Guid linkedId in linkRepo.GetLinkedIds(manProcID, _tr))
            {
                Guid newLinkedId = linkRepo.InsertLink(linkedId, newManProcID, userId, _tr);
                result.Add(linkedId, newLinkedId);
            }
            return result;
        }

        /// <summary>
        /// Копирование транзакций процедуры
        /// </summary>
        /// <param name="manProcID"></param>
        /// <param name="userId"></param>
        /// <param name="dictLinked">Словарь связанных записей "старый ID - новый ID"</param>
        /// <returns>Скопированные транзакции по старому ID</returns>
        private Dictionary<Guid, RecordLinks> CopyAccountTransactions(Guid manProcID, Guid? userId, Dictionary<Guid, Guid> dictLinked)
        {
            IEnumerable<RecordLinks> transactions = AccountTransactionRepository.LoadByManProc(manProcID, _connMain, _tr);
            Dictionary<Guid, RecordLinks> result = new Dictionary<Guid, RecordLinks>();
            Dictionary<Guid, Guid> dictGroups = new Dictionary<Guid, Guid>();

            foreach (RecordLinks transaction in transactions)
            {
                // Each transaction object is given a new ID and stored in the result under its old
                // ID, so callers can reach the new ID and the updated object through one lookup.
                Guid oldId = transaction.Id;
                transaction.Id = Guid.NewGuid();
                // The indexer throws KeyNotFoundException when the linked record was not copied,
                // which aborts and rolls back the whole copy.
                transaction.LinkedId = dictLinked[transaction.LinkedId];

                // Empty or missing groups stay as they are; each distinct old group gets one new
                // GUID. Example: two transactions in group G both end up in the same new group N,
                // and a third in group H gets a different new group.
                if (transaction.GroupId.HasValue && transaction.GroupId.Value != Guid.Empty)
                {
                    Guid oldGroupId = transaction.GroupId.Value;
                    if (dictGroups.ContainsKey(oldGroupId))
                    {
                        transaction.GroupId = dictGroups[oldGroupId];
                    }
                    else
                    {
                        transaction.GroupId = Guid.NewGuid();
                        dictGroups.Add(oldGroupId, transaction.GroupId.Value);
                    }
                }

                // A user reference that is set is replaced by the user running the copy; an unset
                // one stays null.
                if (transaction.UserId.HasValue)
                {
                    transaction.UserId = userId;
                }

                result.Add(oldId, transaction);
                // Inserted keyed by the old ID; the fields pointing at schedules, recipients,
                // addresses and references still hold old IDs and are fixed later by
                // RemapAccountTransactions.
                AccountTransactionRepository.InsertAccountTransaction(oldId, transaction, _connMain, _tr);
            }
            return result;
        }

        /// <summary>
        /// Перестановка ссылок скопированных транзакций на новые записи
        /// </summary>
        /// <param name="dictTransactions">Скопированные транзакции по старому ID</param>
        /// <param name="dictReferences">Словарь ссылок "старый ID - новый ID"</param>
        /// <param name="dictSchedules">Словарь расписаний "старый ID - новый ID"</param>
        /// <param name="dictRecipients">Словарь получателей "старый ID - новый ID"</param>
        /// <param name="dictAddresses">Словарь адресов "старый ID - новый ID"</param>
        private void RemapAccountTransactions(Dictionary<Guid, RecordLinks> dictTransactions, Dictionary<Guid, Guid> dictReferences,
            Dictionary<Guid, Guid> dictSchedules, Dictionary<Guid, Guid> dictRecipients, Dictionary<Guid, Guid> dictAddresses)
        {
            // Updates the same objects stored by CopyAccountTransactions; each set reference is
            // switched to its new ID or set to null when no copy exists, so no transaction keeps
            // an ID from the source procedure.
            foreach (RecordLinks transaction in dictTransactions.Values)
            {
                if (transaction.ScheduleId.HasValue)
                {
                    if (dictSchedules.ContainsKey(transaction.ScheduleId.Value))
                    {
                        transaction.ScheduleId = dictSchedules[transaction.ScheduleId.Value];
                    }
                    else
                    {
                        transaction.ScheduleId = null;
                    }
                }

                if (transaction.SourceId.HasValue)
                {
                    // The source may be either a recipient or an address; recipients are checked
                    // first. Example: if S maps to S2 among recipients, the source becomes S2 even
                    // when S also appears among addresses.
                    if (dictRecipients.ContainsKey(transaction.SourceId.Value))
                    {
                        transaction.SourceId = dictRecipients[transaction.SourceId.Value];
                    }
                    else if (dictAddresses.ContainsKey(transaction.SourceId.Value))
                    {
                        transaction.SourceId = dictAddresses[transaction.SourceId.Value];
                    }
                    else
                    {
                        transaction.SourceId = null;
                    }
                }

                if (transaction.TargetId.HasValue)
                {
                    if (dictReferences.ContainsKey(transaction.TargetId.Value))
                    {
                        transaction.TargetId = dictReferences[transaction.TargetId.Value];
                    }
                    else
                    {
                        transaction.TargetId = null;
                    }
                }

                if (transaction.ReferenceId.HasValue)
                {
                    if (dictReferences.ContainsKey(transaction.ReferenceId.Value))
                    {
                        transaction.ReferenceId = dictReferences[transaction.ReferenceId.Value];
                    }
                    else
                    {
                        transaction.ReferenceId = null;
                    }
                }

                AccountTransactionRepository.UpdateAccountTransaction(transaction, _connMain, _tr);
            }
        }

        /// <summary>
        /// Копирование профилей, входящей почты и записей процедуры вместе с их папками
        /// </summary>
        /// <param name="manProcID"></param>
        /// <param name="newManProcID"></param>
        /// <param name="userId"></param>
        /// <param name="dictSchedules">Словарь расписаний "старый ID - новый ID"</param>
        /// <param name="dictTransactions">Скопированные транзакции по старому ID</param>
        private void CopyMailAndRecords(Guid manProcID, Guid newManProcID, Guid? userId, Dictionary<Guid, Guid> dictSchedules,
            Dictionary<Guid, RecordLinks> dictTransactions)
        {
            // Profiles go first because records refer to them through FallbackId; mail-ins and
            // records come next, and their references to each other are fixed only after both maps
            // exist.
            IEnumerable<RecordOwnership> profiles = ProfileRepository.SelectProfiles(manProcID, _connMain, _tr);
            Dictionary<Guid, Guid> dictProfiles = new Dictionary<Guid, Guid>();
            string mailDir = Path.Combine(_proceduresDir, StringTable.MailFolder());
            string newMailDir = Path.Combine(_newProceduresDir, StringTable.MailFolder());

            foreach (RecordOwnership profile in profiles)
            {
                Guid oldId = profile.Id;
                profile.Id = Guid.NewGuid();
                profile.ManagerProcedureId = newManProcID;
                // A delegate group that is set is replaced by the copying user; the owner group is
                // mapped to the copied transaction or cleared.
                if (profile.DelegateGroupId.HasValue)
                {
                    profile.DelegateGroupId = userId;
                }

                if (profile.OwnerGroupId.HasValue && dictTransactions.ContainsKey(profile.OwnerGroupId.Value))
                {
                    profile.OwnerGroupId = dictTransactions[profile.OwnerGroupId.Value].Id;
                }
                else
                {
                    profile.OwnerGroupId = null;
                }

                dictProfiles.Add(oldId, profile.Id);
                // Called with the old ID and the profile object that now carries its new ID and
                // new procedure ID.
                ProfileRepository.UpdateProfile(oldId, profile, _connMain, _tr);
            }

            IEnumerable<RecordStatus> mailIns = MailInRepository.LoadMailIns(manProcID, _connMain, _tr);
            Dictionary<Guid, Guid> dictMailIns = new Dictionary<Guid, Guid>();
            foreach (RecordStatus mailIn in mailIns)
            {
                Guid oldId = mailIn.Id;
                mailIn.Id = Guid.NewGuid();
                mailIn.ManagerProcedureId = newManProcID;
                // A set reference is replaced by the copying user; an unset one stays null.
                if (mailIn.ReferenceId.HasValue)
                {
                    mailIn.ReferenceId = userId;
                }

                dictMailIns.Add(oldId, mailIn.Id);

                // The target is mapped to the copied schedule or cleared when that schedule was
                // not copied.
                if (mailIn.TargetId.HasValue && dictSchedules.ContainsKey(mailIn.TargetId.Value))
                {
                    mailIn.TargetId = dictSchedules[mailIn.TargetId.Value];
                }
                else
                {
                    mailIn.TargetId = null;
                }

                MailInRepository.InsertMailIn(oldId, mailIn, _connMain, _tr);
            }
            // Mail-in folders, named by mail-in ID, are copied under the mail folder with their
            // new names.
            this.CopyFilesAndDir(Path.Combine(mailDir, StringTable.MailInFolder()), Path.Combine(newMailDir, StringTable.MailInFolder()), dictMailIns);

            IEnumerable<RecordSchedule> records = RecordRepository.SelectRecords(manProcID, _connMain, _tr);
            Dictionary<Guid, Guid> dictRecords = new Dictionary<Guid, Guid>();
            foreach (RecordSchedule record in records)
            {
                Guid oldId = record.Id;
                record.Id = Guid.NewGuid();
                record.ManagerProcedureId = newManProcID;

                if (record.TransactionId.HasValue && dictTransactions.ContainsKey(record.TransactionId.Value))
                {
                    record.TransactionId = dictTransactions[record.TransactionId.Value].Id;
                }
                else
                {
                    record.TransactionId = null;
                }

                // A set NextId is replaced by the copying user, like the user fields in the other
                // mail types.
                if (record.NextId.HasValue)
                {
                    record.NextId = userId;
                }

                if (record.FallbackId.HasValue && dictProfiles.ContainsKey(record.FallbackId.Value))
                {
                    record.FallbackId = dictProfiles[record.FallbackId.Value];
                }
                else
                {
                    record.FallbackId = null;
                }

                dictRecords.Add(oldId, record.Id);
                RecordRepository.UpdateRecord(oldId, record, _connMain, _tr);
            }
            // Record folders are copied with the record map before parent references are fixed,
            // since folder names depend only on each record's own ID.
            this.CopyFilesAndDir(Path.Combine(mailDir, StringTable.RecordsFolder()), Path.Combine(newMailDir, StringTable.RecordsFolder()), dictRecords);

            // Mail-ins and records point at each other, so each side is remapped only after both
            // maps are complete.
            this.RemapMailInParents(mailIns, dictRecords);
            this.RemapRecordParents(records, dictMailIns);
        }

        /// <summary>
        /// Перестановка ссылок входящей почты на скопированные записи
        /// </summary>
        /// <param name="mailIns"></param>
        /// <param name="dictRecords">Словарь записей "старый ID - новый ID"</param>
        private void RemapMailInParents(IEnumerable<RecordStatus> mailIns, Dictionary<Guid, Guid> dictRecords)
        {
            // Works on the mail-in objects updated in CopyMailAndRecords, so each one already
            // carries its new ID; a parent record that was not copied becomes null.
            foreach (RecordStatus mailIn in mailIns.Where(item => item.ParentRecordId.HasValue))
            {
                if (dictRecords.ContainsKey(mailIn.ParentRecordId.Value))
                {
                    mailIn.ParentRecordId = dictRecords[mailIn.ParentRecordId.Value];
                }
                else
                {
                    mailIn.ParentRecordId = null;
                }
                MailInRepository.UpdateMailIn(mailIn, _connMain, _tr);
            }
        }

        /// <summary>
        /// Перестановка ссылок записей на скопированную входящую почту
        /// </summary>
        /// <param name="records"></param>
        /// <param name="dictMailIns">Словарь входящей почты "старый ID - новый ID"</param>
        private void RemapRecordParents(IEnumerable<RecordSchedule> records, Dictionary<Guid, Guid> dictMailIns)
        {
            // Only records with a parent mail-in are processed; the parent is switched to the
            // copied mail-in or cleared before the record is passed to
            // RecordRepository.DeleteRecord.
            foreach (RecordSchedule record in records.Where(item => item.ParentLinkId.HasValue))
            {
                if (dictMailIns.ContainsKey(record.ParentLinkId.Value))
                {
                    record.ParentLinkId = dictMailIns[record.ParentLinkId.Value];
                }
                else
                {
                    record.ParentLinkId = null;
                }
                RecordRepository.DeleteRecord(record, _connMain, _tr);
            }
        }

        /// <summary>
        /// Копирование прочей почты процедуры и её папок
        /// </summary>
        /// <param name="manProcID"></param>
        /// <param name="newManProcID"></param>
        /// <param name="userId"></param>
        private void CopyMailOthers(Guid manProcID, Guid newManProcID, Guid? userId)
        {
            // Every mail gets a new ID and is inserted under the new procedure; revisions 3, 4 and
            // 5 also get their own map so their folders can be renamed, while mails of other
            // revisions are inserted without a folder copy.
            IEnumerable<RecordAudit> mails = MailOtherRepository.LoadMailOthers(manProcID, _connMain, _tr);
            Dictionary<Guid, Guid> dictKindFive = new Dictionary<Guid, Guid>();
            Dictionary<Guid, Guid> dictKindFour = new Dictionary<Guid, Guid>();
            Dictionary<Guid, Guid> dictKindThree = new Dictionary<Guid, Guid>();

            foreach (RecordAudit mail in mails)
            {
                Guid oldId = mail.Id;
                mail.Id = Guid.NewGuid();
                switch (mail.Revision)
                {
                    case 3:
                        dictKindThree.Add(oldId, mail.Id);
                        break;
                    case 4:
                        dictKindFour.Add(oldId, mail.Id);
                        break;
                    case 5:
                        dictKindFive.Add(oldId, mail.Id);
                        break;
                }

                mail.ManagerProcedureId = newManProcID;
                // A set approver is replaced by the copying user; an unset one stays null.
                if (mail.ApprovedById.HasValue)
                {
                    mail.ApprovedById = userId;
                }
                MailOtherRepository.InsertMailOther(oldId, mail, _connMain, _tr);
            }

            string mailDir = Path.Combine(_proceduresDir, StringTable.MailFolder());
            string newMailDir = Path.Combine(_newProceduresDir, StringTable.MailFolder());
            this.CopyFilesAndDir(Path.Combine(mailDir, StringTable.KindThreeFolder()), Path.Combine(newMailDir, StringTable.KindThreeFolder()), dictKindThree);
            this.CopyFilesAndDir(Path.Combine(mailDir, StringTable.KindFourFolder()), Path.Combine(newMailDir, StringTable.KindFourFolder()), dictKindFour);
            this.CopyFilesAndDir(Path.Combine(mailDir, StringTable.KindFiveFolder()), Path.Combine(newMailDir, StringTable.KindFiveFolder()), dictKindFive);
        }

        /// <summary>
        /// Копирование ссылок на события процедуры
        /// </summary>
        /// <param name="manProcID"></param>
        /// <param name="newManProcID"></param>
        /// <param name="userId"></param>
        /// <param name="dictAssemblies">Словарь сборок "старый ID - новый ID"</param>
        private void CopyAppointments(Guid manProcID, Guid newManProcID, Guid? userId, Dictionary<Guid, Guid> dictAssemblies)
        {
            AppointmentRepository appointmentRepo = new AppointmentRepository(_connMain);
            List<AppointmentReference> references = appointmentRepo.GetAppointments(manProcID, _tr);
            // References of kind 17 or 18 point at assemblies and have their RefId remapped;
            // references of kind 1 are never copied.
            int[] assemblyKinds = new int[] { 17, 18 };
            int skippedKind = 1;

            foreach (AppointmentReference reference in references)
            {
                if (reference.Kind != skippedKind)
                {
                    if (assemblyKinds.Contains(reference.Kind))
                    {
                        // An assembly reference whose assembly was not copied is skipped rather
                        // than inserted with the old ID.
                        if (!dictAssemblies.ContainsKey(reference.RefId))
                        {
                            continue;
                        }
                        reference.RefId = dictAssemblies[reference.RefId];
                    }
                    // Receives the copying user and the reference object, whose RefId may already
                    // hold the new assembly ID.
                    appointmentRepo.InsertAppointmentRecord(newManProcID, userId, reference, _tr);
                }
            }
        }

        /// <summary>
        /// Перестановка ссылок элементов на скопированные адреса, получателей и расписания
        /// </summary>
        /// <param name="dictAddresses">Словарь адресов "старый ID - новый ID"</param>
        /// <param name="dictRecipients">Словарь получателей "старый ID - новый ID"</param>
        /// <param name="dictSchedules">Словарь расписаний "старый ID - новый ID"</param>
        /// <param name="manProcID"></param>
        private void RemapReferenceLinks(Dictionary<Guid, Guid> dictAddresses, Dictionary<Guid, Guid> dictRecipients,
            Dictionary<Guid, Guid> dictSchedules, Guid manProcID)
        {
            ReferenceStore referenceStore = new ReferenceStore(_connMain);
            foreach (ClaimItemLink link in referenceStore.LoadLinks(manProcID, _tr))
            {
                // A link is rewritten only when its claim was copied and its item is a copied
                // address or recipient, with addresses checked first; other links are left
                // unchanged and not saved.
                if (dictAddresses.ContainsKey(link.ItemId) && dictSchedules.ContainsKey(link.ClaimId))
                {
                    link.ItemId = dictAddresses[link.ItemId];
                    link.ClaimId = dictSchedules[link.ClaimId];
                    referenceStore.SaveLink(link, _tr);
                }
                else if (dictRecipients.ContainsKey(link.ItemId) && dictSchedules.ContainsKey(link.ClaimId))
                {
                    link.ItemId = dictRecipients[link.ItemId];
                    link.ClaimId = dictSchedules[link.ClaimId];
                    referenceStore.SaveLink(link, _tr);
                }
            }
        }

        /// <summary>
        /// Загрузка данных процедуры
        /// </summary>
        /// <param name="manProcID"></param>
        /// <returns></returns>
        private DebtorProcedure LoadDebtorProcedure(Guid manProcID)
        {
            DocumentStore docStore = new DocumentStore(_connMain);
            return docStore.FindDocument(manProcID, _tr);
        }

        /// <summary>
        /// Копирование папок, названных по ID записей, с заменой имени папки на новый ID записи
        /// </summary>
        /// <param name="pathDonor">Исходная папка</param>
        /// <param name="newPath">Папка назначения</param>
        /// <param name="dictResM">Словарь "старый ID - новый ID"</param>
        private void CopyFilesAndDir(string pathDonor, string newPath, Dictionary<Guid, Guid> dictResM)
        {
            // Nothing happens when the source folder is missing or the map is empty, so the
            // destination subfolder is only created when there is something that may be copied.
            if (!Directory.Exists(pathDonor))
            {
                return;
            }

            if (dictResM == null || !dictResM.Any())
            {
                return;
            }

            if (!Directory.Exists(newPath))
            {
                Directory.CreateDirectory(newPath);
            }

            DirectoryInfo dirInfo = new DirectoryInfo(pathDonor);

            // All subfolders at any depth are scanned; only those whose name parses as a GUID
            // found in the map are copied, under a folder named by the new ID.
            foreach (DirectoryInfo donorDir in dirInfo.GetDirectories(StringTable.AllFilesMask(), SearchOption.AllDirectories))
            {
                Guid guidDonorDir = Guid.Empty;
                if (Guid.TryParse(donorDir.Name, out guidDonorDir) && dictResM.ContainsKey(guidDonorDir))
                {
                    // Example: with pathDonor "D\M", newPath "N\M" and a folder "D\M\x\A" where A
                    // maps to B, the prefix swap gives "N\M\x\A" and the name swap below gives
                    // "N\M\x\B". Both swaps use string Replace, so every occurrence of the matched
                    // text in the path is changed.
                    string newPathNew = donorDir.FullName.Replace(pathDonor, newPath);

                    string oldResMeetEntry = donorDir.Name;
                    Guid replaceGuidResMeetEntry = dictResM[guidDonorDir];

                    // имя папки заменяется на новый ID записи
                    string newName = newPathNew.Replace(oldResMeetEntry, replaceGuidResMeetEntry.ToString());

                    if (!Directory.Exists(newName))
                    {
                        Directory.CreateDirectory(newName);
                    }

                    // Files at every depth under the matched folder are copied with their relative
                    // paths kept; File.Copy without overwrite throws an IOException when a target
                    // file already exists, which ends in RunMigration's I/O handler.
                    foreach (string path in Directory.GetFiles(donorDir.FullName, StringTable.AllFilesMask(), SearchOption.AllDirectories))
                    {
                        string pathAbsArb = path.Replace(donorDir.FullName, newName);
                        Directory.CreateDirectory(Path.GetDirectoryName(pathAbsArb));
                        File.Copy(path, pathAbsArb);
                    }
                }
            }
        }

        /// <summary>
        /// Копирование папок транзакций
        /// </summary>
        /// <param name="dictTransactions">Скопированные транзакции по старому ID</param>
        private void CopyTransactionFolders(Dictionary<Guid, RecordLinks> dictTransactions)
        {
            // The three transaction folders sit under one common subfolder and are all renamed
            // with the same old-to-new transaction map.
            string firstFolder = Path.Combine(StringTable.LocalText442(), StringTable.TransactionFolderA());
            string secondFolder = Path.Combine(StringTable.LocalText442(), StringTable.TransactionFolderB());
            string thirdFolder = Path.Combine(StringTable.LocalText442(), StringTable.TransactionFolderC());
            // Reduces the copied transaction objects to their new IDs, the form CopyFilesAndDir
            // expects.
            Dictionary<Guid, Guid> dictIds = dictTransactions.ToDictionary(pair => pair.Key, pair => pair.Value.Id);
            this.CopyFilesAndDir(Path.Combine(_proceduresDir, firstFolder), Path.Combine(_newProceduresDir, firstFolder), dictIds);
            this.CopyFilesAndDir(Path.Combine(_proceduresDir, secondFolder), Path.Combine(_newProceduresDir, secondFolder), dictIds);
            this.CopyFilesAndDir(Path.Combine(_proceduresDir, thirdFolder), Path.Combine(_newProceduresDir, thirdFolder), dictIds);
        }

        /// <summary>
        /// Удаление папки новой процедуры при ошибке копирования
        /// </summary>
        /// <param name="proceduresDir"></param>
        private void DoDeleteDir(string proceduresDir)
        {
            // Called only while handling a failed copy, so a deletion error is logged and
            // swallowed to let the original error propagate.
            if (Directory.Exists(proceduresDir))
            {
                try
                {
                    Directory.Delete(proceduresDir, true);
                }
                catch (Exception ex)
                {
                    Log.ErrorFormat(StringTable.DeleteFolderLogFormat(), proceduresDir, ex);
                }
            }
        }

        /// <summary>
        /// Копирование вложений процедуры с заменой путей к файлам
        /// </summary>
        /// <param name="manProcID"></param>
        /// <param name="newManProcID"></param>
        /// <param name="moveFolder"></param>
        private void CopyAttachments(Guid manProcID, Guid newManProcID, ArchiveStorage moveFolder)
        {
            RecordRepository2 attachmentRepo = new RecordRepository2(_connMain);
            // The stored file paths are rewritten by replacing the source procedure's titled
            // folder with the new procedure's one under the same root path. Example: "R\old\f.pdf"
            // becomes "R\new\f.pdf".
            string rootPath = moveFolder.ResolveFilePath(manProcID, _tr);
            string oldFolder = moveFolder.BuildTitledPath(manProcID, _tr);
            string newFolder = moveFolder.BuildTitledPath(newManProcID, _tr);
            oldFolder = Path.Combine(rootPath, oldFolder);
            newFolder = Path.Combine(rootPath, newFolder);

            foreach (AttachmentFile file in attachmentRepo.GetAllRecords(manProcID, _tr))
            {
                // Replace changes every occurrence of the old folder text in the path; a path that
                // does not contain it is inserted unchanged.
                file.FilePath = file.FilePath.Replace(oldFolder, newFolder);
                attachmentRepo.InsertRecord(file, newManProcID, _tr);
            }

            // The attachments folder is copied whole after the rows, without renaming, so the
            // rewritten paths point into the copied folder.
            _moveFolder.CopyDirectory(Path.Combine(_proceduresDir, StringTable.AttachmentsFolder()),
                Path.Combine(_newProceduresDir, StringTable.AttachmentsFolder()));
        }

        /// <summary>
        /// Копирование JSON с группами процедуры с заменой идентификаторов участников
        /// </summary>
        /// <param name="manProcID"></param>
        /// <param name="newManProcID"></param>
        /// <param name="dictRecipients">Словарь получателей "старый ID - новый ID"</param>
        /// <param name="dictAddresses">Словарь адресов "старый ID - новый ID"</param>
        private void UpdateNameJson(Guid manProcID, Guid newManProcID, Dictionary<Guid, Guid> dictRecipients, Dictionary<Guid, Guid> dictAddresses)
        {
            NameRepository nameRepo = new NameRepository(_connMain);
            string json = nameRepo.GetNameById(manProcID, _tr);
            // A missing or empty JSON means the new procedure gets no saved group JSON at all.
            if (string.IsNullOrEmpty(json))
            {
                return;
            }

            // The JSON is expected to be an array of group objects, each with optional subgroup
            // arrays of members; other shapes throw and roll back the copy.
            JArray groups = JsonConvert.DeserializeObject<JArray>(json);
            foreach (JObject group in groups)
            {
                if (group.ContainsKey(StringTable.GroupsKey()))
                {
                    foreach (JObject subGroup in (JArray)group[StringTable.GroupsKey()])
                    {
                        if (subGroup.ContainsKey(StringTable.MembersKey()))
                        {
                            foreach (JObject member in (JArray)subGroup[StringTable.MembersKey()])
                            {
                                if (member.ContainsKey(StringTable.ItemIdKey()))
                                {
                                    // new Guid throws on a member ID that is not a GUID, aborting
                                    // the copy; valid IDs are replaced from the recipient map and
                                    // then from the address map, so an ID present in both ends up
                                    // with the address copy.
                                    Guid memberId = new Guid(member[StringTable.ItemIdKey()].ToString());
                                    if (dictRecipients.ContainsKey(memberId))
                                    {
                                        member[StringTable.ItemIdKey()] = dictRecipients[memberId].ToString();
                                    }
                                    if (dictAddresses.ContainsKey(memberId))
                                    {
                                        member[StringTable.ItemIdKey()] = dictAddresses[memberId].ToString();
                                    }
                                }
                            }
                        }
                    }
                }

                if (group.ContainsKey(StringTable.UidKey()))
                {
                    // Each group that has this key gets a fresh GUID, so the new procedure's
                    // groups do not share identifiers with the source.
                    group[StringTable.UidKey()] = Guid.NewGuid().ToString();
                }
            }

            // Saved under the new procedure; the source procedure's JSON is left unchanged.
            json = JsonConvert.SerializeObject(groups);
            nameRepo.SaveName(json, newManProcID, _tr);
        }

        /// <summary>
        /// Копирование требований ЕФРСБ процедуры
        /// </summary>
        /// <param name="manProcID">ID копируемой процедуры</param>
        /// <param name="newManProcID">ID новой процедуры</param>
        /// <param name="dictAssemblies">Словарь сборок "старый ID - новый ID"</param>
        /// <param name="dictSchedules">Словарь расписаний "старый ID - новый ID"</param>
        /// <param name="connection"></param>
        /// <param name="transaction"></param>
        public static void CopyDemands(Guid manProcID, Guid newManProcID, Dictionary<Guid, Guid> dictAssemblies, Dictionary<Guid, Guid> dictSchedules,
            IDbConnection connection, IDbTransaction transaction)
        {
            // Public and static so it can run with any connection and transaction; RunMigration
            // passes its own, keeping the demands in the same commit.
            EfrsbDemandDAO demandDAO = new EfrsbDemandDAO(connection);
            EfrsbDemandDS sourceDS = demandDAO.DoSelectByManProcId(manProcID, null, transaction);
            if (!sourceDS.EfrsbDemand.Any())
            {
                return;
            }

            EfrsbDemandDS targetDS = new EfrsbDemandDS();
            foreach (EfrsbDemandDS.EfrsbDemandRow sourceRow in sourceDS.EfrsbDemand)
            {
                EfrsbDemandDS.EfrsbDemandRow newRow = targetDS.EfrsbDemand.NewEfrsbDemandRow();
                // Copying ItemArray duplicates every column, then the ID and the procedure ID are
                // overwritten so the row belongs to the new procedure.
                newRow.ItemArray = sourceRow.ItemArray;
                newRow.id = Guid.NewGuid();
                newRow.manager_procedure_id = newManProcID;
                // A null item_id is kept as is; otherwise the item is mapped as an assembly first
                // and then as a schedule, and a row whose item is in neither map is dropped.
                // Example: an item found only among schedules takes the new schedule ID.
                if (!newRow.Isitem_idNull())
                {
                    if (dictAssemblies.ContainsKey(newRow.item_id))
                    {
                        newRow.item_id = dictAssemblies[newRow.item_id];
                    }
                    else
                    {
                        if (!dictSchedules.ContainsKey(newRow.item_id))
                        {
                            continue;
                        }
                        newRow.item_id = dictSchedules[newRow.item_id];
                    }
                }
                targetDS.EfrsbDemand.AddEfrsbDemandRow(newRow);
            }

            // The insert is issued only when at least one row survived the mapping.
            if (targetDS.EfrsbDemand.Any())
            {
                demandDAO.DoInsertCommand(targetDS, transaction);
            }
        }
    }
}
