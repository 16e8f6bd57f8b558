/*
 * Converts one RI-type manager procedure into a new UD-type procedure. Inside one ReadCommitted
 * transaction it inserts the UD procedure row, copies each dependent table from the RI procedure,
 * and copies the matching attachment folders on disk. Most copy steps return a dictionary from old
 * row id to new row id, and later steps use these dictionaries to rewrite foreign keys, so the
 * order of calls in MoveProcedure carries the dependencies between tables. Every helper shares the
 * connection, the transaction field and the folder paths resolved at the start. On success the RI
 * procedure is marked closed, the transaction committed and the RI folder moved into an archive
 * subfolder; on failure the transaction is rolled back and the UD folder deleted.
 */
using System.IO;
using log4net;
using System.Data;
using System.Linq;
using System.Collections.Generic;
using GARTARO.EFRSB.DB.DAO;
using Newtonsoft.Json.Linq;
using Newtonsoft.Json;
using GARTARO.EFRSB.DB.Datasets;
using GARTARO.MoveProcedure.Common;
using GARTARO.MoveProcedure.RItoUD.DAO;
using GARTARO.MoveProcedure.Models;
using System;
using GARTARO.MoveProcedure.RItoUD.Models;
using GARTARO.MoveProcedure.AllProcedureTypes.BO;
using GARTARO.MoveProcedure.FileStorage.BO;

namespace GARTARO.MoveProcedure.RItoUD.BO
{
    /// <summary>
    /// Keeps per-move state in fields (_fsBO, _tr, folder paths) that MoveProcedure sets on each
    /// call; the private helpers read these fields instead of taking them as parameters, so they
    /// only work while MoveProcedure is running.
    /// </summary>
    public class MoveRItoUD
    {
        /// <summary>
        /// Connection that every DAO in this class is built on; every write goes through it
        /// together with _tr.
        /// </summary>
        private IDbConnection _conn;
        /// <summary>
        /// Transaction opened in MoveProcedure and passed to every DAO call. It is set back to null
        /// right after commit, and the catch blocks roll back only when it is not null.
        /// </summary>
        private IDbTransaction _tr;
        private FileStorageBO _fsBO;
        /// <summary>
        /// Procedure-type ids, not procedure instance ids, taken from the ManagerProcedureType enum
        /// in the constructor. They select action documents, tag copied custom actions and build
        /// the UD debtor folder name.
        /// </summary>
        private readonly Guid procedureIdRI = Guid.Empty;
        private readonly Guid procedureIdUD = Guid.Empty;
        /// <summary>
        /// Source folder of the RI procedure; filled by SetProcedureFoldersPath and read by every
        /// file-copy step and by the archive move.
        /// </summary>
        private string _riFolder = string.Empty;
        /// <summary>
        /// Target folder of the new UD procedure; created by MoveProcedure before the transaction
        /// and deleted by TryDeleteFolder if the move fails.
        /// </summary>
        private string _udFolder = string.Empty;
        /// <summary>
        /// Manager folder shared by the RI and UD procedure folders; both procedure folders are
        /// resolved under it.
        /// </summary>
        private string _managerFolder = string.Empty;
        /// <summary>
        /// RI debtor folder name, filled by SetProcedureFoldersPath from the debtor id and the RI
        /// procedure type.
        /// </summary>
        private string _riDebtor = string.Empty;
        /// <summary>
        /// Raised only from MoveRIFolderToArchive, after the commit, with a user-facing message
        /// when the RI folder could not be archived; handlers get the message text and no exception
        /// is thrown for these cases.
        /// </summary>
        public event Action<string> RIFolderMoveFail;
		private static ILog _log = LogManager.GetLogger(typeof(MoveRItoUD));

        /// <summary>
        /// Only stores the connection and resolves the two type ids; no database or disk access
        /// happens until MoveProcedure.
        /// </summary>
        public MoveRItoUD(IDbConnection conn)
        {
            _conn = conn;
            procedureIdRI = ManagerProcedureType.RI.GetGuid();
            procedureIdUD = ManagerProcedureType.UD.GetGuid();
        }

        /// <summary>
        /// mpRow describes the new UD procedure row, and its ManprocId is overwritten with the
        /// inserted id. isEnterprise controls whether a manager-debtor link is ensured.
        /// authorUserId becomes the author of copied rows that already had an author.
        /// </summary>
        public void MoveProcedure(Guid riManprocId, ManagerProcedureRow mpRow, bool isEnterprise, Guid authorUserId)
        {
            // FileStorageBO is created here because SetProcedureFoldersPath, HasDiskspace and the
            // copy steps all need it.
            _fsBO = new FileStorageBO(_conn);
            // Paths are resolved before the transaction is opened; on a first call _tr is still
            // null, so the lookup runs outside any transaction.
            SetProcedureFoldersPath(riManprocId);
            // The UD folder must exist before the copy steps write into it; if a later step throws
            // inside the try block, the catch blocks delete it again.
            if (!Directory.Exists(_udFolder))
            {
                Directory.CreateDirectory(_udFolder);
            }
            // The space check runs before any database work, so a full disk stops the move without
            // touching the database.
            if (!HasDiskspace(_riFolder))
            {
                throw new ApplicationException("Недостаточно места на диске для копирования файлов из папки процедуры РИ.");
            }
            try
            {
                // Everything from here to Commit forms one unit: any exception rolls back every
                // inserted and updated row.
                _tr = _conn.BeginTransaction(IsolationLevel.ReadCommitted);
                // Must run first, because every later step writes rows under udManprocId.
                var udManprocId = CreateProcedureUD(riManprocId, mpRow, isEnterprise, authorUserId);
                // Custom actions are copied before their statuses and documents, since both of
                // those steps look up new action ids in newActionByOld.
                var newActionByOld = MoveCustomActionList(riManprocId, udManprocId); // Перемещаем пользовательские мероприятия
                MoveCustomActionStatuses(riManprocId, udManprocId, newActionByOld); // Перемещаем пользовательские мероприятия
                // Both lists are queried by procedure-type id, not by procedure instance, so they
                // cover the documents of every procedure of that type.
                var riActionDocuments = GetListActionDocumentsByProcedureId(procedureIdRI); // Документы по мероприятиям процедуры РИ
                var udActionDocuments = GetListActionDocumentsByProcedureId(procedureIdUD); // Документы по мероприятиям процедуры УД
                MoveActionDocuments(riActionDocuments, udActionDocuments, newActionByOld); // Перемещаем документы мероприятий, которые привязаны к и пользовательским и стандартным мероприятиям

                // The maps are released as soon as no later step reads them; this changes only how
                // long they stay reachable, not the result.
                newActionByOld = null;
                riActionDocuments = null;
                udActionDocuments = null;

                CopyCourtDocuments(riManprocId, udManprocId, _fsBO); // Перемещаем определения суда и делаем привязку к документам
                // Accounts are copied before transactions because MoveAccountTransaction looks up
                // every transaction's account in accountIdByOldId and throws on a missing one.
                var accountIdByOldId = MoveAccounts(riManprocId, udManprocId, authorUserId); // Перемещаем расчетные счета

                // Transactions are copied before claims, items and debts exist, so their links to
                // those rows are rewritten later by UpdateAccountTransactionLinked; claims and
                // mail, in turn, need the new transaction ids from this map.
                var accountTransactionInfoByOldId = MoveAccountTransaction(riManprocId, authorUserId, accountIdByOldId); // Перемещаем денежные операции                
                MoveDeptorsProperty(riManprocId, udManprocId, authorUserId); // Перемещаем имущество должника
                var newDebtorsDebtByOld = MoveDeptorsDebt(riManprocId, udManprocId, authorUserId); // Перемещаем долги третьих лиц
                // Team members and registry rows are copied before claims because
                // MoveCreditorClaims remaps both references and skips claims whose registry row is
                // missing.
                var newManprocTeamByOld = MoveManagerProcedureTeam(riManprocId, udManprocId); // Перемещаем состав управляющих
                var newRegistryIdByOld = MoveCreditorRegistry(riManprocId, udManprocId); // Перемещаем реестр кредиторов                
                var newClaimIdByOld = MoveCreditorClaims(riManprocId, udManprocId, authorUserId, newRegistryIdByOld, accountTransactionInfoByOldId, newManprocTeamByOld); // Перемещаем требования кредиторов
                newManprocTeamByOld = null;
                // History and pawns hang off claims, so they run after newClaimIdByOld is
                // complete; only rows whose claim was copied are carried over.
                MoveCreditorClaimHistory(riManprocId, newClaimIdByOld, accountTransactionInfoByOldId); // Перемещаем историю изменений состояний требований кредиторов
                MoveCreditorClaimPawn(riManprocId, newClaimIdByOld); // Перемещаем удержания с кредиторов и привязки требований кредиторов
                // Groups come before items so MoveKMItemList can point each copied item at its new
                // group.
                var newKmGroupByOld = MoveKMItemGroups(riManprocId, udManprocId); // Перемещаем группы мероприятий конкурсной массы
                var newKmItemByOld = MoveKMItemList(riManprocId, udManprocId, authorUserId, newKmGroupByOld, newClaimIdByOld); // Перемещаем мероприятия конкурсной массы с привязкой к группам
                var newIGItemByOld = MoveIGItemList(riManprocId, udManprocId, newClaimIdByOld, authorUserId); // Перемещаем имущество гражданина

                // Bidding JSON refers to both KM and IG item ids, so it is rewritten only after
                // both item maps exist.
                CopyBiddings(riManprocId, udManprocId, newKmItemByOld, newIGItemByOld);

                // Item-claim links and transaction links need the claim, KM item, IG item and debt
                // maps, so they run after every one of those copies.
                MoveItemListCreditorClaim(newIGItemByOld, newKmItemByOld, newClaimIdByOld, riManprocId); // Перемещаем привязки имущества и требований кредиторов
                UpdateAccountTransactionLinked(accountTransactionInfoByOldId, newDebtorsDebtByOld, newClaimIdByOld, newKmItemByOld, newIGItemByOld); // Обновляем привязку с требованиями кредиторов, мероприятиями КМ и имуществом ГР

                newKmItemByOld = null;
                newIGItemByOld = null;
                newDebtorsDebtByOld = null;

                // Transaction files are copied into folders named by the new transaction ids, so
                // this waits until those ids are known.
                CopyAccountTransactionFiles(accountTransactionInfoByOldId); // Копируем файлы денежных операций
                CopyMail(riManprocId, udManprocId, authorUserId, newClaimIdByOld, accountTransactionInfoByOldId); // Копируем корреспонденции
                accountTransactionInfoByOldId = null;
                CopyMailOthers(riManprocId, udManprocId, authorUserId); // Копируем прочую корреспонденцию
                // Meetings are copied before appointments and EFRSB demands because both of those
                // steps remap references to meeting ids.
                var newMeetingsByOld = CopyMeetingOfCreditors(riManprocId, udManprocId); // Копируем собрания кредиторов
                CopyAppointments(riManprocId, udManprocId, authorUserId, newMeetingsByOld); // Копируем запланированные мероприятия
                // This folder is copied as a whole, with no renaming of id-named subfolders.
                _fsBO.CopyFolderFiles(Path.Combine(_riFolder, "Приложенные файлы"), Path.Combine(_udFolder, "Приложенные файлы")); // Копируем приложенные файлы
                CopyEfrsbDemand(riManprocId, udManprocId, newMeetingsByOld, newClaimIdByOld, _conn, _tr); // Копируем заявления в ЕФРСБ
                ACAPStatementBO.CopyToAnotherProcedure(riManprocId, udManprocId, _conn, _tr);

                var dao = new ManagerProcedureDAO(_conn);
                // The RI procedure is marked closed inside the same transaction, so it is archived
                // only if every copy step commits with it.
                dao.SetClosed(riManprocId, true, _tr); // Переводит процедуру в архив

                // After a successful commit _tr is cleared, so no rollback can be attempted on a
                // committed transaction.
                _tr.Commit();
                _tr = null;
            }
            catch (IOException ioe)
            {
				_tr?.Rollback();
				TryDeleteFolder(_udFolder);
                throw new ApplicationException("Произошла ошибка при копировании файлов во время перевода процедуры РИ в УД.", ioe);
            }
            catch (System.Exception ex)
            {
				_tr?.Rollback();
				TryDeleteFolder(_udFolder);
                throw new ApplicationException("Произошла ошибка при переводе процедуры РИ в УД.", ex);
			}
            // Runs after the commit and outside the try block, so a failure while moving folders
            // can no longer undo the database changes; IO and permission errors are reported
            // through RIFolderMoveFail instead of being thrown.
            MoveRIFolderToArchive();
        }

        // Метод заполнения вспомогательных переменных
        private void SetProcedureFoldersPath(Guid riManprocId)
        {
            try
            {
                ManagerProcedureIds riIds = GetManagerProcedureIds(riManprocId);
                _managerFolder = _fsBO.GetManagerFolderByManagerId(riIds.ManagerId, null);
                _riDebtor = _fsBO.GetDebtorFolder(riIds.DebtorId, riIds.ProcedureId, null);
                _riFolder = _fsBO.GetProcedureFolder(_managerFolder, _riDebtor, riIds.IsClosed);
                // The UD debtor folder comes from the same debtor id as the RI one and differs
                // only in the procedure-type id passed in.
                string udDebtor = _fsBO.GetDebtorFolder(riIds.DebtorId, procedureIdUD, null);
                _udFolder = _fsBO.GetProcedureFolder(_managerFolder, udDebtor, false);
            }
            catch (System.Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при получении пути до папки процедуры РИ и УД.", ex);
            }
        }

        // Проверка на свободное место на диске
        private bool HasDiskspace(string folderPath)
        {
            if (!_fsBO.IsNetworkPath(_riFolder))
            {
                var neededBytes = 0L;
                try
                {
                    neededBytes = _fsBO.CalcDirectoryBytesSize(_riFolder);
                }
                catch (System.Exception ex)
                {
                    throw new ApplicationException("Произошла ошибка при подсчёте количества места на диске, которое требуется для копирования папки.", ex);
                }
                return _fsBO.HasAvailableSpace(_riFolder, neededBytes);
            }
            return true;
        }

        // Создание процедуры УД
        private Guid CreateProcedureUD(Guid riManprocId, ManagerProcedureRow mpRow, bool isEnterprise, Guid userId)
        {
            var managerProcedureDao = new ManagerProcedureDAO(_conn);

            Guid udManprocId = managerProcedureDao.InsertManagerProcedure(mpRow, _tr);
            mpRow.ManprocId = udManprocId;

            ManagerProcedureIds ids = managerProcedureDao.GetManagerProcedureIds(udManprocId, _tr);

            // For non-enterprise procedures a manager-debtor link is inserted only when none
            // exists, so moving again for the same pair adds no duplicate row.
            if (!isEnterprise)
            {
                ManagerDeptorDAO manDeptDao = new ManagerDeptorDAO(_conn);
                if (!manDeptDao.IsExist(ids.DebtorId, ids.ManagerId, _tr))
                {
                    manDeptDao.InsertRow(ids.DebtorId, ids.ManagerId, _tr);
                }
            }

            var actionStatusDao = new ActionStatusDAO(_conn);
            // Creates status rows for the standard action list of the UD procedure type;
            // MoveCustomActionStatuses later adds statuses for copied custom actions only.
            actionStatusDao.InsertByActionListAndProcedureId(ids.ProcedureId, udManprocId, _tr);

            // The appointments of type Action created here are the reason CopyAppointments skips
            // that type when copying RI appointments.
            AppointmentBO.InsertAppointmentsByActions(mpRow, userId, _tr);

            var dataExchangeDAO = new DataExchangeDAO(_conn);
            dataExchangeDAO.InsertRow(udManprocId, _tr);

            return udManprocId;
        }

        /// <summary>
        /// Moves the RI folder into an "Архив" folder next to it, for example X\Proc becomes
        /// X\Архив\Proc. Nothing moves when the folder has no parent or already sits inside
        /// "Архив". Because it runs after the commit, its errors are logged and, for IO and
        /// permission errors, turned into RIFolderMoveFail messages.
        /// </summary>
        private void MoveRIFolderToArchive()
        {
            string riFolderName = string.Empty;
            try
            {
                var di = new DirectoryInfo(_riFolder);
                if (di.Parent != null && di.Parent.Name != "Архив")
                {
                    string archiveFolder = Path.Combine(di.Parent.FullName, "Архив");
                    riFolderName = Path.Combine(archiveFolder, di.Name);

                    // Directory.Move throws when the target already exists, so a leftover archive
                    // copy with no files in any subfolder is deleted first. A leftover that still
                    // holds files makes the move throw an IOException, which is reported through
                    // the event.
                    if (Directory.Exists(riFolderName) && !Directory.GetFiles(riFolderName, "*", SearchOption.AllDirectories).Any())
                    {
                        Directory.Delete(riFolderName, true);
                    }
                    if (!Directory.Exists(archiveFolder))
                    {
                        Directory.CreateDirectory(archiveFolder);
                    }
                    Directory.Move(_riFolder, riFolderName);
                }
            }
            catch (Exception ex)
            {
                // Logged with both paths before any dispatch; riFolderName is still empty if the
                // error happened before it was computed.
                _log.ErrorFormat("Произошла ошибка при переносе папки процедуры РИ в архив. Путь до папки РИ '{0}'. Путь до папки РИ в архиве '{1}'. Ошибка: {2}.", _riFolder, riFolderName, ex);
                // IOException gives a general message and SecurityException or
                // UnauthorizedAccessException gives a permissions message; any other exception is
                // rethrown to the caller of MoveProcedure even though the database changes are
                // already committed.
                if (ex is IOException)
                {
                    RIFolderMoveFail?.Invoke("При переносе документов произошла ошибка." + System.Environment.NewLine + "Файлы с документами не будут перенесены в архив.");
                }
                else if (ex is System.Security.SecurityException || ex is UnauthorizedAccessException)
                {
                    RIFolderMoveFail?.Invoke($"Не удается переместить в архив '{Path.Combine(riFolderName)}'."+ System.Environment.NewLine + "Нехватает прав у пользователя, обратитесь к системному администратору.");
                }
                else throw;
            }
        }

        /// <summary>
        /// Copies each team member row of the RI procedure into the UD procedure and returns old id
        /// to new id; MoveCreditorClaims uses this map to remap each claim's team member, or clears
        /// that link when the member was not copied.
        /// </summary>
        private Dictionary<Guid, Guid> MoveManagerProcedureTeam(Guid oldManprocId, Guid newManprocId)
        {
            var managerProcTeamIds = ManagerProcedureTeamDAO.GetManProcTeamByManprocId(oldManprocId, _conn, _tr);
            var newManprocTeamByOld = new Dictionary<Guid, Guid>();
            foreach (var managerProcTeamId in managerProcTeamIds)
            {
                var newManprocTeamId =
                    ManagerProcedureTeamDAO.CopyManagerProcedureTeamInAnotherProcedure(managerProcTeamId,
                        newManprocId, _conn, _tr);
                newManprocTeamByOld.Add(managerProcTeamId, newManprocTeamId);
            }
            return newManprocTeamByOld;
        }

        /// <summary>
        /// Copies the custom actions the DAO reports for the RI procedure, tagging each copy with
        /// the UD procedure-type id. The returned old-to-new action map drives the status and
        /// document copies.
        /// </summary>
        private Dictionary<Guid, Guid> MoveCustomActionList(Guid oldManprocId, Guid newManprocId)
        {
            var actionIdByOldActionId = new Dictionary<Guid, Guid>();
            var actionListDao = new ActionListDAO(_conn);
            var actions = actionListDao.GetCopyingActions(oldManprocId, _tr);
            foreach (var actionId in actions)
            {
                var newActionId = actionListDao.CopyCustomActionsTo(actionId, newManprocId, procedureIdUD, _tr);
                actionIdByOldActionId.Add(actionId, newActionId);
            }
            return actionIdByOldActionId;
        }

        /// <summary>
        /// Copies status rows only for actions present in newActionIdByOld; statuses of standard
        /// actions are skipped, since CreateProcedureUD already created those for the UD procedure.
        /// </summary>
        private void MoveCustomActionStatuses(Guid oldManprocId, Guid newManprocId, Dictionary<Guid, Guid> newActionIdByOld)
        {
            var actionStatusDao = new ActionStatusDAO(_conn);
            var actions = actionStatusDao.GetCopyingActions(oldManprocId, _tr);
            foreach (var actionStatusIds in actions)
            {
                if (newActionIdByOld.ContainsKey(actionStatusIds))
                {
                    var newActionId = newActionIdByOld[actionStatusIds];
                    actionStatusDao.CopyCustomActionsTo(actionStatusIds, newActionId, newManprocId, _tr);
                }
            }
        }

        /// <summary>
        /// Filters by procedure-type id, not by a procedure instance.
        /// </summary>
        private IEnumerable<ActionDocumentIds> GetListActionDocumentsByProcedureId(Guid procedureId)
        {
            var actionDocumentDao = new ActionDocumentDAO(_conn);
            return actionDocumentDao.GetCustomActionDocumentsByProcedureId(procedureId, _tr);
        }

        /// <summary>
        /// Links existing documents to the copied custom actions. GroupBy followed by First keeps
        /// one UD document per action id, because ToDictionary would throw on duplicate keys. An RI
        /// document is linked only when its action was copied and no UD document is listed under
        /// that same action id. Example: an RI document on action A, copied as A2, with no UD entry
        /// for A, yields a new row (UD type, A2, same DocumentId).
        /// </summary>
        private void MoveActionDocuments(
            IEnumerable<ActionDocumentIds> riActionDocuments,
            IEnumerable<ActionDocumentIds> udActionDocuments,
            Dictionary<Guid, Guid> newActionIdByOld)
        {
            Dictionary<Guid, ActionDocumentIds> udActionDocumentsByActionId =
                udActionDocuments.GroupBy(d => d.ActionId).Select(dg => dg.First()).ToDictionary(d => d.ActionId, d => d);
            var actionDocumentDao = new ActionDocumentDAO(_conn);
            foreach (var riActionDocument in riActionDocuments)
            {
                if (!udActionDocumentsByActionId.ContainsKey(riActionDocument.ActionId) &&
                    newActionIdByOld.ContainsKey(riActionDocument.ActionId))
                {
                    // The new link reuses the existing DocumentId, so no document is duplicated,
                    // and it is inserted with the deleted flag set to true.
                    var isDeleted = true;
                    actionDocumentDao.InsertActionDocument(
                        procedureIdUD,
                        newActionIdByOld[riActionDocument.ActionId],
                        riActionDocument.DocumentId,
                        isDeleted,
                        _tr);
                }
            }
        }

        /// <summary>
        /// Copies only groups whose ManprocId has a value; groups without one are not copied, and
        /// KM items that reference them keep their original group id in MoveKMItemList.
        /// </summary>
        private Dictionary<Guid, Guid> MoveKMItemGroups(Guid oldManprocId, Guid newManprocId)
        {
            var groupIdByOldGroupId = new Dictionary<Guid, Guid>();
            var itemGroupDao = new ItemGroupDAO(_conn);
            var itemGroupIdsCollection = itemGroupDao.GetKMGroups(oldManprocId, _tr);
            foreach (var itemGroupIds in itemGroupIdsCollection)
            {
                if (itemGroupIds.ManprocId.HasValue)
                {
                    var newGroupId = itemGroupDao.InsertItemGroup(itemGroupIds.GroupId, newManprocId, _tr);
                    groupIdByOldGroupId.Add(itemGroupIds.GroupId, newGroupId);
                }
            }
            return groupIdByOldGroupId;
        }

        /// <summary>
        /// Copies each KM item with its group remapped when the group was copied and kept as-is
        /// otherwise. Its claim is remapped when the claim was copied and set to null otherwise.
        /// Files under "Фотографии" are then copied into folders named by the new item ids.
        /// </summary>
        private Dictionary<Guid, Guid> MoveKMItemList(
            Guid oldManprocId,
            Guid newManprocId,
            Guid? authorUserId,
            Dictionary<Guid, Guid> newGroupByOld,
            Dictionary<Guid, Guid> newClaimByOld)
        {
            var newKmItemByOld = new Dictionary<Guid, Guid>();
            var itemListDao = new ItemListDAO(_conn);
            var itemListIds = itemListDao.GetKMItemListForCopy(oldManprocId, _tr);
            foreach (var itemListId in itemListIds)
            {
                var groupId = itemListId.GroupId;
                if (newGroupByOld.ContainsKey(groupId))
                {
                    groupId = newGroupByOld[groupId];
                }
                // A claim that was not copied, or no claim at all, leaves the copied item without
                // a claim link.
                Guid? claimId = null;
                if(itemListId.ClaimId.HasValue)
                {
                    if (newClaimByOld.ContainsKey(itemListId.ClaimId.Value))
                    {
                        claimId = newClaimByOld[itemListId.ClaimId.Value];
                    }
                }
                var newItemId = itemListDao.CopyKMItem(itemListId.ItemId, newManprocId, groupId, claimId, authorUserId, _tr);
                newKmItemByOld.Add(itemListId.ItemId, newItemId);
            }
            // MoveDeptorsDebt copies from the same "Фотографии" folder; each call copies only the
            // subfolders whose names are ids in its own map.
            CopyAttachmentFiles(
                Path.Combine(_riFolder, "Фотографии"),
                Path.Combine(_udFolder, "Фотографии"),
                newKmItemByOld);
            return newKmItemByOld;
        }

        /// <summary>
        /// Copies each IG item with its claim remapped, or cleared when the claim was not copied.
        /// The item's JSON is copied with an updated mortgagee.claimId when possible. Attachment
        /// folders under "Имущество гражданина" are then copied under the new item ids.
        /// </summary>
        private Dictionary<Guid, Guid> MoveIGItemList(
            Guid oldManprocId,
            Guid newManprocId,
            Dictionary<Guid, Guid> newClaimByOld,
            Guid? authorUserId)
        {
            var newIgItemByOld = new Dictionary<Guid, Guid>();
            var itemListDAO = new ItemListDAO(_conn);
            var personalItems = itemListDAO.GetIGItemListForCopy(oldManprocId, _tr);
            foreach (var itemList in personalItems)
            {
                Guid? claimId = null;
                if (itemList.ClaimId.HasValue)
                {
                    if (newClaimByOld.ContainsKey(itemList.ClaimId.Value))
                    {
                        claimId = newClaimByOld[itemList.ClaimId.Value];
                    }
                }

                // The JSON is parsed for every item; text that fails to parse throws, which rolls
                // back the whole move.
                var jsonObj = JsonConvert.DeserializeObject<JObject>(itemList.Json);
                string json = itemList.Json.ToString();

                // The JSON is rewritten only when a new claim id exists and the mortgagee object
                // already has a claimId key; otherwise the original text is passed through
                // unchanged. Example: mortgagee.claimId C becomes C2 when the claim map holds C to
                // C2.
                if (jsonObj.ContainsKey("mortgagee") && claimId.HasValue)
                {
                    var mortgageeObj = (JObject)jsonObj.GetValue("mortgagee");
                    if (mortgageeObj.ContainsKey("claimId"))
                    {
                        mortgageeObj["claimId"] = claimId.Value.ToString();
                        json = JsonConvert.SerializeObject(jsonObj);
                    }
                }
                var newItemId = itemListDAO.CopyIGItem(itemList.ItemId, newManprocId, json, claimId, authorUserId, _tr);
                newIgItemByOld.Add(itemList.ItemId, newItemId);
            }
            CopyAttachmentFiles(
                Path.Combine(_riFolder, "Имущество гражданина"),
                Path.Combine(_udFolder, "Имущество гражданина"),
                newIgItemByOld);
            return newIgItemByOld;
        }

        /// <summary>
        /// Works in two passes. The first pass copies each registry row and records its new id. The
        /// second pass rewrites root, prev and next links, because a link can point to a row that
        /// appears later in the list. Example: old chain A then B, copied as A2 and B2; pass two
        /// sets A2.next to B2 and B2.prev to A2. A prev or next link whose target is not in the map
        /// becomes null.
        /// </summary>
        private Dictionary<Guid, Guid> MoveCreditorRegistry(Guid oldManprocId, Guid nemManprocId)
        {
            var registryDao = new CreditorRegistryDAO(_conn);
            var registryIds = registryDao.GetCreditorRegistryForCopy(oldManprocId, _tr);
            var registryIdByOldId = new Dictionary<Guid, Guid>();
            foreach (var registryId in registryIds)
            {
                var newRegistryId = registryDao.CopyCreditorRegistry(registryId.RegistryId, nemManprocId, _tr);
                registryIdByOldId.Add(registryId.RegistryId, newRegistryId);
            }
            foreach (var registryId in registryIds)
            {
                if (registryIdByOldId.ContainsKey(registryId.RegistryId))
                {
                    var rootId = registryIdByOldId[registryId.RegistryId];
                    if (registryId.RootId != registryId.RegistryId)
                    {
                        registryIdByOldId.TryGetValue(registryId.RootId, out rootId);
                    }
                    Guid? prev = null;
                    if (registryId.PrevId.HasValue)
                    {
                        if (registryIdByOldId.ContainsKey(registryId.PrevId.Value))
                        {
                            prev = registryIdByOldId[registryId.PrevId.Value];
                        }
                    }
                    Guid? next = null;
                    if (registryId.NextId.HasValue)
                    {
                        if (registryIdByOldId.ContainsKey(registryId.NextId.Value))
                        {
                            next = registryIdByOldId[registryId.NextId.Value];
                        }
                    }
                    registryDao.UpdateRegistryIds(rootId, prev, next, registryIdByOldId[registryId.RegistryId], _tr);
                }
            }
            return registryIdByOldId;
        }

        /// <summary>
        /// Works in two passes like MoveCreditorRegistry. Claims whose registry row was not copied
        /// are skipped entirely: they get no new id, and any link that points to them becomes null.
        /// Claim groups are not rows: each distinct old group id gets one fresh GUID, which is
        /// written into the copied claims through UpdateClaimIds.
        /// </summary>
        private Dictionary<Guid, Guid> MoveCreditorClaims(
            Guid oldManprocId,
            Guid newManprocId,
            Guid? authorUserId,
            Dictionary<Guid, Guid> newRegistryIdByOld,
            Dictionary<Guid, AccountTransactionInfo> newActTransactionByOld,
            Dictionary<Guid, Guid> newManprocTeamByOld)
        {
            var claimDao = new CreditorClaimDAO(_conn);
            var claimIds = claimDao.GetClaimByManprocId(oldManprocId, _tr);
            var newClaimIdByOld = new Dictionary<Guid, Guid>();
            var newClaimGroupByOld = new Dictionary<Guid, Guid>();
            foreach (var claimId in claimIds)
            {
                if (newRegistryIdByOld.ContainsKey(claimId.RegistryId))
                {
                    if (newRegistryIdByOld.ContainsKey(claimId.RegistryId))
                    {
                        var newRegistryId = newRegistryIdByOld[claimId.RegistryId];
                        // The transaction and team member references are remapped through their
                        // maps; a reference whose target was not copied is stored as null.
                        Guid? newActTransactionId = null;
                        if (claimId.TransactionId.HasValue)
                        {
                            if (newActTransactionByOld.ContainsKey(claimId.TransactionId.Value))
                            {
                                newActTransactionId = newActTransactionByOld[claimId.TransactionId.Value].Id;
                            }
                        }
                        Guid? newManprocTeamId = null;
                        if (claimId.ManProcTeamId.HasValue)
                        {
                            if (newManprocTeamByOld.ContainsKey(claimId.ManProcTeamId.Value))
                            {
                                newManprocTeamId = newManprocTeamByOld[claimId.ManProcTeamId.Value];
                            }
                        }
                        var newClaimId = claimDao.CopyClaim(
                            claimId.ClaimId,
                            newRegistryId,
                            newManprocId,
                            authorUserId,
                            newActTransactionId,
                            newManprocTeamId,
                            _tr);
                        newClaimIdByOld.Add(claimId.ClaimId, newClaimId);

                        // Claims that share an old group id share the same new one. Example: C1
                        // and C2 in group G both get G2, generated when the first of them is seen.
                        if (claimId.ClaimGroupId.HasValue)
                        {
                            if (!newClaimGroupByOld.ContainsKey(claimId.ClaimGroupId.Value))
                            {
                                newClaimGroupByOld.Add(claimId.ClaimGroupId.Value, Guid.NewGuid());
                            }
                        }
                    }
                }
            }
            // The second pass runs only for claims copied in the first pass, so every claim id
            // link can be resolved against the complete map.
            foreach (var claimId in claimIds)
            {
                if (newRegistryIdByOld.ContainsKey(claimId.RegistryId) && newClaimIdByOld.ContainsKey(claimId.ClaimId))
                {
                    var rootId = newClaimIdByOld[claimId.ClaimId];
                    if (claimId.RootId != claimId.ClaimId && newClaimIdByOld.ContainsKey(claimId.RootId))
                    {
                        rootId = newClaimIdByOld[claimId.RootId];
                    }
                    Guid? prev = null;
                    if (claimId.PrevId.HasValue)
                    {
                        if (newClaimIdByOld.ContainsKey(claimId.PrevId.Value))
                        {
                            prev = newClaimIdByOld[claimId.PrevId.Value];
                        }
                    }
                    Guid? next = null;
                    if (claimId.NextId.HasValue)
                    {
                        if (newClaimIdByOld.ContainsKey(claimId.NextId.Value))
                        {
                            next = newClaimIdByOld[claimId.NextId.Value];
                        }
                    }
                    // ClaimRefId points to another claim; like prev and next, it is remapped when
                    // that claim was copied and set to null otherwise.
                    Guid? claimRef = null;
                    if (claimId.ClaimRefId.HasValue)
                    {
                        if (newClaimIdByOld.ContainsKey(claimId.ClaimRefId.Value))
                        {
                            claimRef = newClaimIdByOld[claimId.ClaimRefId.Value];
                        }
                    }

                    Guid? claimGroupId = null;
                    if (claimId.ClaimGroupId.HasValue)
                    {
                        if (newClaimGroupByOld.ContainsKey(claimId.ClaimGroupId.Value))
                        {
                            claimGroupId = newClaimGroupByOld[claimId.ClaimGroupId.Value];
                        }
                    }
                    // The previous group id is resolved through the same group map, so it only
                    // survives when some copied claim belonged to that group.
                    Guid? prevGroupId = null;
                    if (claimId.PrevGroupId.HasValue)
                    {
                        if (newClaimGroupByOld.ContainsKey(claimId.PrevGroupId.Value))
                        {
                            prevGroupId = newClaimGroupByOld[claimId.PrevGroupId.Value];
                        }
                    }

                    claimDao.UpdateClaimIds(rootId, prev, next, claimRef, claimGroupId, prevGroupId, newClaimIdByOld[claimId.ClaimId], _tr);
                }
            }
            return newClaimIdByOld;
        }

        /// <summary>
        /// Copies the state history of copied claims in two passes: rows are copied first, then
        /// root, prev and next links are rewritten against the complete history map. History of
        /// claims that were not copied is dropped. The returned map is not used by MoveProcedure.
        /// </summary>
        private Dictionary<Guid, Guid> MoveCreditorClaimHistory(
            Guid oldManprocId,
            Dictionary<Guid, Guid> newClaimIdByOld,
            Dictionary<Guid, AccountTransactionInfo> newActTransactionByOld)
        {
            var histDao = new CreditorClaimHistoryDAO(_conn);
            var claimHistIds = histDao.GetClaimHistoryForCopy(oldManprocId, _tr);
            var newHistIdByOld = new Dictionary<Guid, Guid>();
            foreach (var claimHistId in claimHistIds)
            {
                if (newClaimIdByOld.ContainsKey(claimHistId.ClaimId))
                {
                    Guid? newTransactionId = null;
                    // OutcomeId refers to an account transaction and is mapped to the new
                    // transaction id, or stored as null when that transaction is not in the map.
                    if (claimHistId.OutcomeId.HasValue)
                    {
                        if (newActTransactionByOld.ContainsKey(claimHistId.OutcomeId.Value))
                        {
                            newTransactionId = newActTransactionByOld[claimHistId.OutcomeId.Value].Id;
                        }
                    }
                    var newHistId = histDao.CopyClaimHistory(claimHistId.HistId, newClaimIdByOld[claimHistId.ClaimId], newTransactionId, _tr);
                    newHistIdByOld.Add(claimHistId.HistId, newHistId);
                }
            }
            // Links are resolved only after every history row has a new id; a root that was not
            // copied leaves the row as its own root.
            foreach (var claimHistId in claimHistIds)
            {
                if (newClaimIdByOld.ContainsKey(claimHistId.ClaimId) && newHistIdByOld.ContainsKey(claimHistId.HistId))
                {
                    var rootId = newHistIdByOld[claimHistId.HistId];
                    if (claimHistId.HistId != claimHistId.RootId && newHistIdByOld.ContainsKey(claimHistId.RootId))
                    {
                        rootId = newHistIdByOld[claimHistId.RootId];
                    }
                    Guid? prev = null;
                    if (claimHistId.PrevId.HasValue)
                    {
                        if (newHistIdByOld.ContainsKey(claimHistId.PrevId.Value))
                        {
                            prev = newHistIdByOld[claimHistId.PrevId.Value];
                        }
                    }
                    Guid? next = null;
                    if (claimHistId.NextId.HasValue)
                    {
                        if (newHistIdByOld.ContainsKey(claimHistId.NextId.Value))
                        {
                            next = newHistIdByOld[claimHistId.NextId.Value];
                        }
                    }
                    histDao.UpdateClaimHistoryIds(rootId, prev, next, newHistIdByOld[claimHistId.HistId], _tr);
                }
            }
            return newHistIdByOld;
        }

        /// <summary>
        /// Copies pawn rows of copied claims, then rewrites root, prev and next links in a second
        /// pass, in the same way as the claim history. Pawns of claims that were not copied are
        /// dropped.
        /// </summary>
        private void MoveCreditorClaimPawn(Guid oldManprocId, Dictionary<Guid, Guid> newClaimIdByOld)
        {
            var pawnDao = new CreditorClaimPawnDAO(_conn);
            var claimPawnIds = pawnDao.GetClaimPawnsForCopy(oldManprocId, _tr);
            var newPawnIdByOld = new Dictionary<Guid, Guid>();
            foreach (var claimPawnId in claimPawnIds)
            {
                if (newClaimIdByOld.ContainsKey(claimPawnId.ClaimId))
                {
                    var newPawnId = pawnDao.CopyClaimPawn(claimPawnId.PawnId, newClaimIdByOld[claimPawnId.ClaimId], _tr);
                    newPawnIdByOld.Add(claimPawnId.PawnId, newPawnId);
                }
            }
            foreach (var claimPawnId in claimPawnIds)
            {
                if (newClaimIdByOld.ContainsKey(claimPawnId.ClaimId) && newPawnIdByOld.ContainsKey(claimPawnId.PawnId))
                {
                    var rootId = newPawnIdByOld[claimPawnId.PawnId];
                    if (claimPawnId.PawnId != claimPawnId.RootId && newPawnIdByOld.ContainsKey(claimPawnId.RootId))
                    {
                        rootId = newPawnIdByOld[claimPawnId.RootId];
                    }
                    Guid? prev = null;
                    if (claimPawnId.PrevId.HasValue)
                    {
                        if (newPawnIdByOld.ContainsKey(claimPawnId.PrevId.Value))
                        {
                            prev = newPawnIdByOld[claimPawnId.PrevId.Value];
                        }
                    }
                    Guid? next = null;
                    if (claimPawnId.NextId.HasValue)
                    {
                        if (newPawnIdByOld.ContainsKey(claimPawnId.NextId.Value))
                        {
                            next = newPawnIdByOld[claimPawnId.NextId.Value];
                        }
                    }
                    pawnDao.UpdateClaimPawnIds(rootId, prev, next, newPawnIdByOld[claimPawnId.PawnId], _tr);
                }
            }
        }

        /// <summary>
        /// Copies debtor property rows to the UD procedure. No map is returned because no later
        /// step refers to property ids.
        /// </summary>
        private void MoveDeptorsProperty(Guid oldManprocId, Guid newManprocId, Guid? authorUserId)
        {
            var property = new DeptorsPropertyDAO(_conn);
            var deptorsPropertyIds = property.GetCopyingDeptorsProperty(oldManprocId, _tr);
            foreach (var deptorsPropertyId in deptorsPropertyIds)
            {
                property.CopyDeptorsPropertyTo(deptorsPropertyId, newManprocId, authorUserId, _tr);
            }
        }

        /// <summary>
        /// Copies third-party debts and returns old id to new id; UpdateAccountTransactionLinked
        /// uses this map for DebtorDebtId and SaleDebtorDebtId. Attachment folders under
        /// "Фотографии" named by debt ids are copied too.
        /// </summary>
        private Dictionary<Guid, Guid> MoveDeptorsDebt(Guid oldManprocId, Guid newManprocId, Guid? authorUserId)
        {
            var newDebtsByOld = new Dictionary<Guid, Guid>();
            var deptorsDebt = new DeptorsDebtDAO(_conn);
            var deptorsDebtIds = deptorsDebt.GetCopyingDeptorsDebt(oldManprocId, _tr);
            foreach (var deptorsDebtId in deptorsDebtIds)
            {
                var newDebtId = deptorsDebt.CopyDeptorsDebtTo(deptorsDebtId, newManprocId, authorUserId, _tr);
                newDebtsByOld.Add(deptorsDebtId, newDebtId);
            }
            CopyAttachmentFiles(
                Path.Combine(_riFolder, "Фотографии"),
                Path.Combine(_udFolder, "Фотографии"),
                newDebtsByOld);
            return newDebtsByOld;
        }

        /// <summary>
        /// Copies creditor meetings by rewriting each meeting's JSON: it gets a new meeting id and
        /// representative ids that are consistent across meetings. The representatives are then
        /// copied once each. The meeting reference stored on the procedure row is moved to the new
        /// meeting when that meeting was copied.
        /// </summary>
        private Dictionary<Guid, Guid> CopyMeetingOfCreditors(Guid oldManprocId, Guid newManprocId)
        {
            var meetingCollection = MeetingDAO.GetCreditorMeetingsByManProcId(oldManprocId, _conn, _tr);
            var newMeetingIdByOldMeetingId = new Dictionary<Guid, Guid>();
            // This id is the meeting the RI procedure row points to; it is compared with each
            // copied meeting below.
            var manProcOriginalMeetingId = MeetingDAO.GetMeetingIdFromManagerProcedure(oldManprocId, _conn, _tr);
            var manProcNewMeetingId = Guid.Empty;
            var newRepresentativesByOld = new Dictionary<Guid, Guid>();
            foreach (var meeting in meetingCollection)
            {
                var originalMeetingId = meeting.Id;
                try
                {
                    var jsonData = JsonConvert.DeserializeObject<JObject>(meeting.JsonData);
                    // Meetings with empty JSON or no "idСобрания" key are skipped: they get no
                    // copy and no map entry, so CopyAppointments drops appointments that refer to
                    // them and CopyEfrsbDemand skips demands that refer to them.
                    if (jsonData == null || !jsonData.ContainsKey("idСобрания"))
                        continue;
                    meeting.ManProcId = newManprocId;
                    var newMeetingId = Guid.NewGuid();
                    // The new id goes into both the row and its JSON so the two stay equal.
                    meeting.Id = newMeetingId;
                    jsonData["idСобрания"] = newMeetingId;

                    if (jsonData.ContainsKey("участники"))
                    {
                        // Each representative gets one new id across all meetings. A
                        // representative already mapped earlier reuses that new id in
                        // this meeting's JSON.
                        var representatives =
                            ((JObject)jsonData["участники"])["представители"] as JArray;
                        if (representatives.Any())
                            foreach (JObject representative in representatives)
                                if (representative.ContainsKey("id")
                                    && representative["id"] != null
                                    && Guid.TryParse(representative["id"].ToString(), out Guid representativeId)
                                )
                                {
                                    if (!newRepresentativesByOld.ContainsKey(representativeId))
                                        newRepresentativesByOld.Add(representativeId, Guid.NewGuid());
                                    representative["id"] = newRepresentativesByOld[representativeId];
                                }
                    }

                    // Representatives under "уведомления" go through the same map as those under
                    // "участники", so one representative appearing in both sections, or in several
                    // meetings, gets a single new id.
                    if (jsonData.ContainsKey("уведомления"))
                    {
                        var representatives =
                            ((JObject)jsonData["уведомления"])["представители"] as JArray;
                        if (representatives.Any())
                            foreach (JObject representative in representatives)
                                if (representative.ContainsKey("id")
                                    && representative["id"] != null
                                    && Guid.TryParse(representative["id"].ToString(), out Guid representativeId)
                                )
                                {
                                    if (!newRepresentativesByOld.ContainsKey(representativeId))
                                        newRepresentativesByOld.Add(representativeId, Guid.NewGuid());
                                    representative["id"] = newRepresentativesByOld[representativeId];
                                }
                    }

                    meeting.JsonData = JsonConvert.SerializeObject(jsonData);
                    // default(Guid) stands for "no meeting set on the procedure", so an RI
                    // procedure without one never updates the UD procedure's meeting reference.
                    if (manProcOriginalMeetingId != default(Guid) && manProcOriginalMeetingId == originalMeetingId)
                        manProcNewMeetingId = newMeetingId;
                }
                catch
                {
                    continue;
                }

                MeetingDAO.CopyMeetingInAnotherProcedure(originalMeetingId, meeting, _conn, _tr);
                newMeetingIdByOldMeetingId.Add(originalMeetingId, meeting.Id);
            }
            // Each representative is copied once, after every meeting, with the new id already
            // written into the meetings' JSON.
            foreach (var representativeVS in newRepresentativesByOld)
            {
                MeetingDAO.CopyMeetingRepresentativeInAnotherProcedure(representativeVS.Key, representativeVS.Value, newManprocId, _conn, _tr);
            }
            if (manProcNewMeetingId != default(Guid))
                MeetingDAO.UpdateMeetingIdInManagerProcedure(manProcNewMeetingId, newManprocId, _conn, _tr);
            return newMeetingIdByOldMeetingId;
        }

        /// <summary>
        /// Copies the RI procedure's accounts and returns old id to new id; MoveAccountTransaction
        /// requires an entry for every account its transactions use.
        /// </summary>
        private Dictionary<Guid, Guid> MoveAccounts(Guid oldManprocId, Guid newManprocId, Guid? authorUserId)
        {
            var newAccountIdByOld = new Dictionary<Guid, Guid>();
            var account = new AccountDAO(_conn);
            var accountIds = account.GetCopyingAccounts(oldManprocId, _tr);
            foreach (var accountId in accountIds)
            {
                var newAccountId = account.CopyAccountsTo(accountId, newManprocId, authorUserId, _tr);
                newAccountIdByOld.Add(accountId, newAccountId);
            }
            return newAccountIdByOld;
        }

        /// <summary>
        /// Changes each loaded AccountTransactionInfo in place: new Id, remapped AccountId and
        /// MergeId, and the author replaced. It inserts the copy and returns the modified objects
        /// keyed by old id. Later steps read .Id from this map, and UpdateAccountTransactionLinked
        /// updates the same objects again.
        /// </summary>
        private Dictionary<Guid, AccountTransactionInfo> MoveAccountTransaction(
            Guid oldManProcId,
            Guid? authorUserId,
            Dictionary<Guid, Guid> newAccountIdByOld)
        {
            var accountTransactionInfoCollection =
                AccountTransactionDAO.GetAccountTransactionListByManprocId(oldManProcId, _conn, _tr);
            var newATInfoByOldId = new Dictionary<Guid, AccountTransactionInfo>();
            var newMergeIdByOld = new Dictionary<Guid, Guid>();
            foreach (var accountTransactionInfo in accountTransactionInfoCollection)
            {
                var oldId = accountTransactionInfo.Id;
                accountTransactionInfo.Id = Guid.NewGuid();
                // A transaction whose account was not copied makes this indexer throw
                // KeyNotFoundException, which rolls back the whole move.
                accountTransactionInfo.AccountId = newAccountIdByOld[accountTransactionInfo.AccountId];
                // Transactions that share an old merge id share one new merge id. Example: T1 and
                // T2 both with merge M; T1 creates M2 and records M to M2, and T2 then reuses M2.
                // A null or empty merge id is left unchanged.
                if (accountTransactionInfo.MergeId.HasValue)
                {
                    if (accountTransactionInfo.MergeId.Value != Guid.Empty)
                    {
                        var oldMergeId = accountTransactionInfo.MergeId.Value;
                        if (newMergeIdByOld.ContainsKey(oldMergeId))
                        {
                            accountTransactionInfo.MergeId = newMergeIdByOld[oldMergeId];
                        }
                        else
                        {
                            accountTransactionInfo.MergeId = Guid.NewGuid();
                            newMergeIdByOld.Add(oldMergeId, accountTransactionInfo.MergeId.Value);
                        }
                    }
                }
                // Only a transaction that had an author gets authorUserId; one without an author
                // stays without one.
                if (accountTransactionInfo.AuthorId.HasValue)
                {
                    accountTransactionInfo.AuthorId = authorUserId;
                }
                newATInfoByOldId.Add(oldId, accountTransactionInfo);
                AccountTransactionDAO.CopyAccountTransactionInAnotherProcedure(oldId, accountTransactionInfo, _conn, _tr);
            }
            return newATInfoByOldId;
        }

        /// <summary>
        /// Second step for transactions: each link to a claim, sale item or debtor debt is replaced
        /// by the new id, or cleared when the target was not copied. A sale item is looked up among
        /// KM items first, then IG items. UpdateLinked then runs for every transaction, even one
        /// with no links.
        /// </summary>
        private void UpdateAccountTransactionLinked(
            Dictionary<Guid, AccountTransactionInfo> newAccountTransactionInfoByOldId,
            Dictionary<Guid, Guid> newDebtorsDebtByOld,
            Dictionary<Guid, Guid> newClaimByOld,
            Dictionary<Guid, Guid> newKMItemIdByOld,
            Dictionary<Guid, Guid> newIGByOld)
        {
            foreach (var accountTransactionInfo in newAccountTransactionInfoByOldId.Values)
            {
                if (accountTransactionInfo.ClaimId.HasValue)
                {
                    if (newClaimByOld.ContainsKey(accountTransactionInfo.ClaimId.Value))
                    {
                        accountTransactionInfo.ClaimId = newClaimByOld[accountTransactionInfo.ClaimId.Value];
                    }
                    else
                    {
                        accountTransactionInfo.ClaimId = null;
                    }
                }

                if (accountTransactionInfo.SaleItemId.HasValue)
                {
                    if (newKMItemIdByOld.ContainsKey(accountTransactionInfo.SaleItemId.Value))
                    {
                        accountTransactionInfo.SaleItemId = newKMItemIdByOld[accountTransactionInfo.SaleItemId.Value];
                    }
                    else
                    {
                        if (newIGByOld.ContainsKey(accountTransactionInfo.SaleItemId.Value))
                        {
                            accountTransactionInfo.SaleItemId = newIGByOld[accountTransactionInfo.SaleItemId.Value];
                        }
                        else
                        {
                            accountTransactionInfo.SaleItemId = null;
                        }
                    }
                }

                if (accountTransactionInfo.SaleDebtorDebtId.HasValue)
                {
                    if (newDebtorsDebtByOld.ContainsKey(accountTransactionInfo.SaleDebtorDebtId.Value))
                    {
                        accountTransactionInfo.SaleDebtorDebtId =
                            newDebtorsDebtByOld[accountTransactionInfo.SaleDebtorDebtId.Value];
                    }
                    else
                    {
                        accountTransactionInfo.SaleDebtorDebtId = null;
                    }
                }

                if (accountTransactionInfo.DebtorDebtId.HasValue)
                {
                    if (newDebtorsDebtByOld.ContainsKey(accountTransactionInfo.DebtorDebtId.Value))
                    {
                        accountTransactionInfo.DebtorDebtId = newDebtorsDebtByOld[accountTransactionInfo.DebtorDebtId.Value];
                    }
                    else
                    {
                        accountTransactionInfo.DebtorDebtId = null;
                    }
                }

                AccountTransactionDAO.UpdateLinked(accountTransactionInfo, _conn, _tr);
            }
        }

        /// <summary>
        /// Copies mail in three stages: mail registries, then incoming mail, then outgoing mail,
        /// which needs the registry map. Attachment folders are then copied under the new incoming
        /// and outgoing ids. Reply links are resolved last, because a reply can point from an
        /// incoming letter to an outgoing one or the other way round.
        /// </summary>
        private void CopyMail(
            Guid riManprocId,
            Guid udManprocId,
            Guid? authorUserId,
            Dictionary<Guid, Guid> newClaimIdsByOld,
            Dictionary<Guid, AccountTransactionInfo> newActTransactionsByOld)
        {
            var mailRegistries = MailRegistryDAO.GetMailRegistryByManProcId(riManprocId, _conn, _tr);
            var newMailByOld = new Dictionary<Guid, Guid>();
            foreach (var mailRegistry in mailRegistries)
            {
                var originalMailId = mailRegistry.Id;
                mailRegistry.Id = Guid.NewGuid();
                mailRegistry.ManProcId = udManprocId;
                // Authors are replaced only where one was set, the same rule as for account
                // transactions.
                if (mailRegistry.AuthorId.HasValue)
                    mailRegistry.AuthorId = authorUserId;
                // A transaction link survives only when that transaction was copied; otherwise it
                // is cleared.
                if (mailRegistry.TransactionId.HasValue && newActTransactionsByOld.ContainsKey(mailRegistry.TransactionId.Value))
                {
                    mailRegistry.TransactionId = newActTransactionsByOld[mailRegistry.TransactionId.Value].Id;
                }
                else
                {
                    mailRegistry.TransactionId = null;
                }
                newMailByOld.Add(originalMailId, mailRegistry.Id);
                MailRegistryDAO.CopyMailRegistryInAnotherProcedure(originalMailId, mailRegistry, _conn, _tr);
            }

            var incomingMailCollection = MailInDAO.GetIncomingMailsByManProcId(riManprocId, _conn, _tr);
            var newIncomingMailByOld = new Dictionary<Guid, Guid>();
            foreach (var mailInInfo in incomingMailCollection)
            {
                var originalMailId = mailInInfo.Id;
                mailInInfo.Id = Guid.NewGuid();
                mailInInfo.ManProcId = udManprocId;
                if (mailInInfo.AuthorId.HasValue)
                    mailInInfo.AuthorId = authorUserId;
                // The map entry is recorded before the copy so that reply links and attachment
                // folders can be resolved by the new id.
                newIncomingMailByOld.Add(originalMailId, mailInInfo.Id);
                if (mailInInfo.ClaimId.HasValue && newClaimIdsByOld.ContainsKey(mailInInfo.ClaimId.Value))
                    mailInInfo.ClaimId = newClaimIdsByOld[mailInInfo.ClaimId.Value];
                else mailInInfo.ClaimId = null;
                MailInDAO.CopyIncomingMailInAnotherProcedure(originalMailId, mailInInfo, _conn, _tr);
            }

            IEnumerable<MailOutInfo> outcomingMailCollection = MailOutDAO.GetOutcomingMailsByManProcId(riManprocId, _conn, _tr);
            var newOutcomingMailByOld = new Dictionary<Guid, Guid>();
            foreach (var mailOutInfo in outcomingMailCollection)
            {
                var originalMailId = mailOutInfo.Id;
                mailOutInfo.Id = Guid.NewGuid();
                mailOutInfo.ManProcId = udManprocId;

                if (mailOutInfo.TransactionId.HasValue && newActTransactionsByOld.ContainsKey(mailOutInfo.TransactionId.Value))
                {
                    mailOutInfo.TransactionId = newActTransactionsByOld[mailOutInfo.TransactionId.Value].Id;
                }
                else
                {
                    mailOutInfo.TransactionId = null;
                }
                if (mailOutInfo.AuthorId.HasValue)
                    mailOutInfo.AuthorId = authorUserId;
                // An outgoing letter keeps its registry link only when the registry was copied in
                // the first stage.
                if (mailOutInfo.MailRegistryId.HasValue && newMailByOld.ContainsKey(mailOutInfo.MailRegistryId.Value))
                    mailOutInfo.MailRegistryId = newMailByOld[mailOutInfo.MailRegistryId.Value];
                else mailOutInfo.MailRegistryId = null;
                newOutcomingMailByOld.Add(originalMailId, mailOutInfo.Id);
                MailOutDAO.CopyMailOutInAnotherProcedure(originalMailId, mailOutInfo, _conn, _tr);
            }

            var mailRiFolder = Path.Combine(_riFolder, "Корреспонденция");
            var mailUdFolder = Path.Combine(_udFolder, "Корреспонденция");

            // Входящие
            CopyAttachmentFiles(
                Path.Combine(mailRiFolder, "Входящие"),
                Path.Combine(mailUdFolder, "Входящие"),
                newIncomingMailByOld);

            // Исходящие
            CopyAttachmentFiles(
                Path.Combine(mailRiFolder, "Исходящие"),
                Path.Combine(mailUdFolder, "Исходящие"),
                newOutcomingMailByOld);

            // Each reply reference is set to the new id of its target, or cleared when the target
            // was not copied.
            UpdateReplyIdInMailIn(incomingMailCollection, newOutcomingMailByOld);
            UpdateReplyIdInMailOut(outcomingMailCollection, newIncomingMailByOld);
        }

        /// <summary>
        /// Only letters that have a reply reference are updated; each one is mapped through the
        /// outgoing map or cleared, then written back.
        /// </summary>
        private void UpdateReplyIdInMailIn(IEnumerable<MailInInfo> mailInList, Dictionary<Guid, Guid> newMailOutIdByOld)
        {
            foreach (var mail in mailInList.Where(x => x.ReplyId.HasValue))
            {
                if (newMailOutIdByOld.ContainsKey(mail.ReplyId.Value))
                {
                    mail.ReplyId = newMailOutIdByOld[mail.ReplyId.Value];
                }
                else
                {
                    mail.ReplyId = null;
                }
                MailInDAO.UpdateReplyId(mail, _conn, _tr);
            }
        }

        /// <summary>
        /// Mirrors UpdateReplyIdInMailIn, mapping outgoing replies through the incoming mail map.
        /// </summary>
        private void UpdateReplyIdInMailOut(IEnumerable<MailOutInfo> mailOutList, Dictionary<Guid, Guid> newMailInIdByOld)
        {
            foreach (var mail in mailOutList.Where(x => x.ReplyId.HasValue))
            {
                if (newMailInIdByOld.ContainsKey(mail.ReplyId.Value))
                {
                    mail.ReplyId = newMailInIdByOld[mail.ReplyId.Value];
                }
                else
                {
                    mail.ReplyId = null;
                }
                MailOutDAO.UpdateReplyId(mail, _conn, _tr);
            }
        }

        /// <summary>
        /// Copies other correspondence and sorts the new ids by document type into three maps, one
        /// per attachment folder ("Договоры", "Приказы", "Прочие"), so each folder copy renames
        /// only its own rows' subfolders.
        /// </summary>
        private void CopyMailOthers(Guid oldManProcId, Guid newManProcId, Guid? authorUserId)
        {
            var mailOthers = MailOtherDAO.GetMailOthersByManProcId(oldManProcId, _conn, _tr);
            var attachOtherByOld = new Dictionary<Guid, Guid>();
            var attachDealByOld = new Dictionary<Guid, Guid>();
            var attachOrderByOld = new Dictionary<Guid, Guid>();

            foreach (var mailOther in mailOthers)
            {
                var originalMailId = mailOther.Id;
                mailOther.Id = Guid.NewGuid();
                // A document type outside these three cases still gets its row copied with a new
                // id, but its attachment files are not copied.
                switch (mailOther.DocumentType)
                {
                    case (int)AttachmentType.Contract:
                        attachDealByOld.Add(originalMailId, mailOther.Id);
                        break;
                    case (int)AttachmentType.Order:
                        attachOrderByOld.Add(originalMailId, mailOther.Id);
                        break;
                    case (int)AttachmentType.Other:
                        attachOtherByOld.Add(originalMailId, mailOther.Id);
                        break;
                }
                
                mailOther.ManProcId = newManProcId;
                if (mailOther.AuthorId.HasValue)
                    mailOther.AuthorId = authorUserId;
                MailOtherDAO.CopyMailOtherInAnotherProcedure(originalMailId, mailOther, _conn, _tr);
            }

            var mailRiFolder = Path.Combine(_riFolder, "Корреспонденция");
            var mailUdFolder = Path.Combine(_udFolder, "Корреспонденция");
            CopyAttachmentFiles(
                Path.Combine(mailRiFolder, "Договоры"),
                Path.Combine(mailUdFolder, "Договоры"),
                attachDealByOld);

            CopyAttachmentFiles(
                Path.Combine(mailRiFolder, "Приказы"),
                Path.Combine(mailUdFolder, "Приказы"),
                attachOrderByOld);

            CopyAttachmentFiles(
                Path.Combine(mailRiFolder, "Прочие"),
                Path.Combine(mailUdFolder, "Прочие"),
                attachOtherByOld);
        }

        /// <summary>
        /// Copies the RI appointments to the UD procedure, except those of type Action, which
        /// CreateProcedureUD already created. Appointments whose type is in meetingAppointments
        /// have RefId remapped to the new meeting.
        /// </summary>
        private void CopyAppointments(Guid oldManprocId, Guid newManprocId, Guid? authorUserId, Dictionary<Guid, Guid> newMeetingsByOld)
        {
            var appointmentDao = new AppointmentDAO(_conn);
            var appointments = appointmentDao.GetAppointmentsByManprocId(oldManprocId, _tr);
            var meetingAppointments = new int[] { (int)AppointmentType.Assembly, (int)AppointmentType.Assembly };
            var exceptedAppointment = (int)AppointmentType.Action; // Они создаются в методе выше, поэтому их не копируем
            foreach (var appointment in appointments)
            {
                if (appointment.Type != exceptedAppointment)
                {
                    if (meetingAppointments.Contains(appointment.Type))
                    {
                        // An appointment that refers to a meeting which was not copied is not
                        // copied either.
                        if (!newMeetingsByOld.ContainsKey(appointment.RefId))
                        {
                            continue;
                        }
                        appointment.RefId = newMeetingsByOld[appointment.RefId];
                    }

                    appointmentDao.CopyAppointmentTo(newManprocId, authorUserId, appointment, _tr);
                }
            }
        }

        /// <summary>
        /// Copies each item-claim link only when both ends were copied; the IG map is checked
        /// first, then the KM map, and a link whose item or claim is missing is dropped.
        /// </summary>
        private void MoveItemListCreditorClaim(
            Dictionary<Guid, Guid> newIgByOld,
            Dictionary<Guid, Guid> newKmByOld,
            Dictionary<Guid, Guid> newClaimByOld,
            Guid riManprocId)
        {
            var ilccDao = new ItemListCreditorClaimDAO(_conn);
            var itemListCreditorClaimIds = ilccDao.GetItemListCreditorClaims(riManprocId, _tr);
            foreach (var itemListCreditorClaimId in itemListCreditorClaimIds)
            {
                if (newIgByOld.ContainsKey(itemListCreditorClaimId.ItemId) && newClaimByOld.ContainsKey(itemListCreditorClaimId.ClaimId))
                {
                    itemListCreditorClaimId.ItemId = newIgByOld[itemListCreditorClaimId.ItemId];
                    itemListCreditorClaimId.ClaimId = newClaimByOld[itemListCreditorClaimId.ClaimId];
                    ilccDao.AddItemListCreditorClaim(itemListCreditorClaimId, _tr);
                }
                else if (newKmByOld.ContainsKey(itemListCreditorClaimId.ItemId) && newClaimByOld.ContainsKey(itemListCreditorClaimId.ClaimId))
                {
                    itemListCreditorClaimId.ItemId = newKmByOld[itemListCreditorClaimId.ItemId];
                    itemListCreditorClaimId.ClaimId = newClaimByOld[itemListCreditorClaimId.ClaimId];
                    ilccDao.AddItemListCreditorClaim(itemListCreditorClaimId, _tr);
                }
            }
        }

        private ManagerProcedureIds GetManagerProcedureIds(Guid manprocId)
        {
            var manProcDao = new ManagerProcedureDAO(_conn);
            return manProcDao.GetManagerProcedureIds(manprocId, _tr);
        }

        /// <summary>
        /// Copies attachment subfolders named by row GUIDs, found at any depth under srcDir, into
        /// destDir under the new row ids. It does nothing when srcDir is missing or the map is null
        /// or empty. File.Copy is called without overwrite, so an existing target file throws an
        /// IOException, which MoveProcedure turns into a rollback with the file-copy message.
        /// </summary>
        private void CopyAttachmentFiles(string srcDir, string destDir, Dictionary<Guid, Guid> newRowByOld)
        {
            if (!Directory.Exists(srcDir))
            {
                return;
            }

            if (newRowByOld == null || !newRowByOld.Any())
            {
                return;
            }
            if (!Directory.Exists(destDir))
            {
                Directory.CreateDirectory(destDir);
            }
            var di = new DirectoryInfo(srcDir);            
            foreach (var dir in di.GetDirectories("*", SearchOption.AllDirectories))
            {
                var rowId = Guid.Empty;
                // Subfolders whose name is not a GUID, or whose GUID is not in the map, are
                // skipped.
                if (Guid.TryParse(dir.Name, out rowId) && newRowByOld.ContainsKey(rowId))
                {                    
                    // Example: src R\Фотографии, dir R\Фотографии\{old}, dest U\Фотографии gives
                    // U\Фотографии\{new}, where {new} is newRowByOld[old].
                    var newDestDir = dir.FullName.Replace(srcDir, destDir).Replace(dir.Name, newRowByOld[rowId].ToString());
                    if (!Directory.Exists(newDestDir))
                    {
                        Directory.CreateDirectory(newDestDir);
                    }
                    var filesToCopy = Directory.GetFiles(dir.FullName, "*", SearchOption.AllDirectories);
                    foreach (var fileToCopy in filesToCopy)
                    {
                        // Each file keeps its path relative to the matched folder, with that
                        // folder's prefix swapped for newDestDir.
                        var newFileToCopy = fileToCopy.Replace(dir.FullName, newDestDir);
                        File.Copy(fileToCopy, newFileToCopy);
                    }
                }
            }
        }

        /// <summary>
        /// Copies the attachment folders of account transactions from the three "Денежные операции"
        /// subfolders. The info map is reduced to old id to new id; the same map is used for all
        /// three folders, and each copy renames only the subfolders whose names are in it.
        /// </summary>
        private void CopyAccountTransactionFiles(Dictionary<Guid, AccountTransactionInfo> newRowByOld)
        {
            var expenseFolder = Path.Combine("Денежные операции", "Расходы");
            var profitFolder = Path.Combine("Денежные операции", "Доходы");
            var transferFolder = Path.Combine("Денежные операции", "Переносы");

            var oldIdByAtId = newRowByOld.ToDictionary(t => t.Key, t => t.Value.Id);

            CopyAttachmentFiles(
                Path.Combine(_riFolder, expenseFolder),
                Path.Combine(_udFolder, expenseFolder),
                oldIdByAtId);

            CopyAttachmentFiles(
                Path.Combine(_riFolder, profitFolder),
                Path.Combine(_udFolder, profitFolder),
                oldIdByAtId);

            CopyAttachmentFiles(
                Path.Combine(_riFolder, transferFolder),
                Path.Combine(_udFolder, transferFolder),
                oldIdByAtId);
        }

        /// <summary>
        /// Deletes the folder with its contents; a failure is only logged, so the exception
        /// rethrown by MoveProcedure stays the original one.
        /// </summary>
        private void TryDeleteFolder(string deletingFolder)
        {
            if (Directory.Exists(deletingFolder))
            {
                try
                {
                    Directory.Delete(deletingFolder, true);
                }
                catch (System.Exception ex)
                {
                    _log.ErrorFormat("Произошла ошибка при удалении папки '{0}', при переводе процедуры РИ в УД.\r\n{1}", deletingFolder, ex);
                }
            }
        }

        /// <summary>
        /// Copies court document rows with their stored file paths moved from the RI debtor folder
        /// to the UD one, then copies the "Определения суда" folder. Example: manager folder M, old
        /// debtor folder D1, new D2: M\D1\...\file becomes M\D2\...\file. Paths are built with the
        /// fsBO argument, while the folder copy uses _fsBO; MoveProcedure passes the same object
        /// for both.
        /// </summary>
        private void CopyCourtDocuments(Guid riManprocId, Guid udManprocId, FileStorageBO fsBO)
        {
            var courtDocumentDAO = new CourtDocumentsDAO(_conn);
            var mangerFolder = fsBO.GetManagerFolderByManprocId(riManprocId, _tr);
            var debtorFolderOld = fsBO.GetDebtorFolderByManprocId(riManprocId, _tr);
            var debtorFolderNew = fsBO.GetDebtorFolderByManprocId(udManprocId, _tr);
            debtorFolderOld = Path.Combine(mangerFolder, debtorFolderOld);
            debtorFolderNew = Path.Combine(mangerFolder, debtorFolderNew);

            foreach (var document in courtDocumentDAO.GetCourtDocumentPathList(riManprocId, _tr))
            {
                document.FilePath = document.FilePath.Replace(debtorFolderOld, debtorFolderNew);
                courtDocumentDAO.CopyCourtDocument(document, udManprocId, _tr);
            }

            _fsBO.CopyFolderFiles(Path.Combine(_riFolder, "Определения суда"), Path.Combine(_udFolder, "Определения суда"));
        }

        /// <summary>
        /// Reads the RI bidding JSON array, replaces each lot's item id with its new KM or IG id,
        /// gives each bidding a fresh "bidding_id", and stores the result under the UD procedure.
        /// Null or empty bidding data writes nothing.
        /// </summary>
        private void CopyBiddings(Guid riManprocId, Guid udManprocId, Dictionary<Guid, Guid> newKMByOld, Dictionary<Guid, Guid> newIGByOld)
        {
            var biddingDAO = new BiddingDAO(_conn);
            string biddingData = biddingDAO.GetBiddingData(riManprocId, _tr);

            if (string.IsNullOrEmpty(biddingData))
            {
                return;
            }
            var biddingDataJson = JsonConvert.DeserializeObject<JArray>(biddingData);
            foreach(JObject biddingItem in biddingDataJson)
            {
                if (biddingItem.ContainsKey("Лоты"))
                {
                    foreach(JObject lot in (JArray)biddingItem["Лоты"])
                    {
                        if (lot.ContainsKey("Объект_конкурсной_массы"))
                        {
                            foreach(JObject itemList in (JArray)lot["Объект_конкурсной_массы"])
                            {
                                if (itemList.ContainsKey("id"))
                                {
                                    // An "id" value that is not a GUID throws FormatException,
                                    // which rolls back the whole move; ids found in neither map
                                    // are left unchanged.
                                    Guid itemListId = new Guid(itemList["id"].ToString());
                                    if (newKMByOld.ContainsKey(itemListId))
                                    {
                                        itemList["id"] = newKMByOld[itemListId].ToString();
                                    }
                                    if (newIGByOld.ContainsKey(itemListId))
                                    {
                                        itemList["id"] = newIGByOld[itemListId].ToString();
                                    }
                                }
                            }
                        }
                    }
                }
                // Each bidding entry gets a fresh id, so the UD copy does not share bidding ids
                // with the RI data.
                if (biddingItem.ContainsKey("bidding_id"))
                {
                    biddingItem["bidding_id"] = Guid.NewGuid().ToString();
                }
            }
            biddingData = JsonConvert.SerializeObject(biddingDataJson);
            biddingDAO.UpdateBiddingData(biddingData, udManprocId, _tr);
        }

        /// <summary>
        /// Copies EFRSB demand rows to the new procedure with new row ids. It takes the connection
        /// and transaction as arguments and is static, so it uses no instance state; MoveProcedure
        /// passes this class's _conn and _tr.
        /// </summary>
        public static void CopyEfrsbDemand(
            Guid oldManProcId,
            Guid newManProcId,
            Dictionary<Guid, Guid> newMeetingsByOld,
            Dictionary<Guid, Guid> newClaimByOld,
            IDbConnection conn,
            IDbTransaction tr)
        {
            var dao = new EfrsbDemandDAO(conn);
            EfrsbDemandDS ds = dao.DoSelectByManProcId(oldManProcId, null, tr);
            if (!ds.EfrsbDemand.Any())
            {
                return;
            }

            var newDs = new EfrsbDemandDS();
            foreach (EfrsbDemandDS.EfrsbDemandRow row in ds.EfrsbDemand)
            {
                EfrsbDemandDS.EfrsbDemandRow newRow = newDs.EfrsbDemand.NewEfrsbDemandRow();
                // ItemArray copies every column value first; id and manager_procedure_id are then
                // overwritten for the copy.
                newRow.ItemArray = row.ItemArray;
                newRow.id = Guid.NewGuid();
                newRow.manager_procedure_id = newManProcId;
                // A demand with no item_id is copied as-is. Otherwise item_id must be a copied
                // meeting, checked first, or a copied claim. A demand whose item matches neither
                // is skipped.
                if (!newRow.Isitem_idNull())
                {
                    if (newMeetingsByOld.ContainsKey(newRow.item_id))
                    {
                        newRow.item_id = newMeetingsByOld[newRow.item_id];
                    }
                    else if (newClaimByOld.ContainsKey(newRow.item_id))
                    {
                        newRow.item_id = newClaimByOld[newRow.item_id];
                    }
                    else
                    {
                        continue;
                    }
                }
                newDs.EfrsbDemand.AddEfrsbDemandRow(newRow);
            }

            // The insert runs only when at least one row survived the item_id filter.
            if (newDs.EfrsbDemand.Any())
            {
                dao.DoInsertCommand(newDs, tr);
            }
        }
    }
}
