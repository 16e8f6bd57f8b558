/*
 * Caches, for one manager procedure id, the datasets and rows a report preview reads. Each one is
 * loaded from the database on first access through a fresh connection from DbConnectionUtils and
 * kept for later reads. Most properties use double-checked locking on lockObj: a cached value is
 * returned without locking, otherwise the load runs inside the lock after a second check. The
 * procedure row is the root of a chain, since the manager, debtor, bank card, account, family and
 * type lookups read ids from ManagerProcedureRow or DebtorRow, and touching them may load those
 * rows first. Setters let a caller preload data so that no query runs, and the lookup helpers
 * filter the cached tables in memory.
 */
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Data.BO.Mail;
using GARTARO.ReportPreviewPersonal.Report;
using GARTARO.ReportPreviewPersonal.Report.Helpers;
using System;
using System.Linq;
using System.Data;
using System.Collections.Generic;
using OBVEVO.Domain.PersonalProperty;
using Interop.Datamart;
using GARTARO.Debtor.Main.DebtorFamily.Data;
using OBVEVO.Domain.DebtorFamily;
using static OBVEVO.Data.DBCommon;
using GARTARO.DBHelpers;

namespace GARTARO.ReportPreviewPersonal.Models
{
    public class ManagerReportPreviewDataBuffer
    {
        /// <summary>
        /// Id of the procedure that every query in this buffer is scoped to; it is fixed at
        /// construction.
        /// </summary>
        private readonly Guid _spManProcId;
        public Guid ManProcId => _spManProcId;

        /// <summary>
        /// Every lazy loader in the class locks this single object, so loads for one buffer run one
        /// at a time. C# lock is reentrant on the same thread, which lets a loader read another
        /// lazy property while holding it.
        /// </summary>
        public object lockObj = new object();

        public ManagerReportPreviewDataBuffer(Guid manProcId)
        {
            _spManProcId = manProcId;
        }

        private ManagerProcedureDS _spManProcDS;
        /// <summary>
        /// Optional preset dataset: ManagerProcedureRow searches it before querying and replaces it
        /// when it has to load.
        /// </summary>
        public ManagerProcedureDS ManProcDS
        {
            get { return _spManProcDS; }
            set { _spManProcDS = value; }
        }

        private ManagerProcedureDS.ManagerProcedureRow _spManagerProcedureRow;
        /// <summary>
        /// Looks for the row in a preset ManProcDS by manproc_id first, so preloaded data avoids a
        /// query. On a miss it loads the procedure by id, replaces ManProcDS with the result and
        /// keeps the first row. If the database returns no row, the field stays null and each later
        /// read queries again.
        /// </summary>
        public ManagerProcedureDS.ManagerProcedureRow ManagerProcedureRow
        {
            get
            {
                if (null != _spManagerProcedureRow)
                    return _spManagerProcedureRow;

                lock (lockObj)
                {
                    _spManagerProcedureRow = ManProcDS?.ManagerProcedure.FirstOrDefault(row => row.manproc_id == ManProcId);
                    if (null != _spManagerProcedureRow)
                        return _spManagerProcedureRow;

                    using (var cSqlConn = DbConnectionUtils.GetAndOpenConnectionByConfig())
                    {
                        _spManProcDS = ManagerProcedureBO.GetByManProcId(ManProcId, cSqlConn);
                        _spManagerProcedureRow = ManProcDS.ManagerProcedure.FirstOrDefault();
                    }

                    return _spManagerProcedureRow;
                }
            }
        }

        private ManagerDS _spManagerDS;
        /// <summary>
        /// Optional preset: ManagerRow searches it by manager id and overwrites it when it loads.
        /// </summary>
        public ManagerDS ManagerDS
        {
            get { return _spManagerDS; }
            set { _spManagerDS = value; }
        }

        private ManagerDS.ManagerRow _spManagerRow;
        /// <summary>
        /// Reads manager_id from ManagerProcedureRow inside the lock; the nested lock taken there
        /// does not block, because the same thread already holds it. A preset ManagerDS is searched
        /// by that id first; otherwise ManagerBO loads it and the first row is kept.
        /// </summary>
        public ManagerDS.ManagerRow ManagerRow
        {
            get
            {
                if (null != _spManagerRow)
                    return _spManagerRow;

                lock (lockObj)
                {
                    var managerId = ManagerProcedureRow.manager_id;
                    _spManagerRow = ManagerDS?.Manager.FirstOrDefault(row => row.manager_id == managerId);
                    if (null != _spManagerRow)
                        return _spManagerRow;

                    using (var cSqlConn = DbConnectionUtils.GetAndOpenConnectionByConfig())
                    {
                        _spManagerDS = ManagerBO.GetById(managerId, cSqlConn);
                        _spManagerRow = ManagerDS.Manager.FirstOrDefault();
                    }

                    return _spManagerRow;
                }
            }
        }

        private DeptorDS _spDebtorDS;
        /// <summary>
        /// Optional preset: DebtorRow searches it by debtor id and overwrites it when it loads.
        /// </summary>
        public DeptorDS DebtorDS
        {
            get { return _spDebtorDS; }
            set { _spDebtorDS = value; }
        }

        private DeptorDS.DeptorRow _spDebtorRow;
        /// <summary>
        /// Follows the same path as ManagerRow but is keyed by the procedure's deptor_id, so a
        /// first read on a cold buffer may load the procedure row as well.
        /// </summary>
        public DeptorDS.DeptorRow DebtorRow
        {
            get
            {
                if (null != _spDebtorRow)
                    return _spDebtorRow;

                lock (lockObj)
                {
                    var debtorId = ManagerProcedureRow.deptor_id;
                    _spDebtorRow = DebtorDS?.Deptor.FirstOrDefault(row => row.deptor_id == debtorId);
                    if (null != _spDebtorRow)
                        return _spDebtorRow;

                    using (var cSqlConn = DbConnectionUtils.GetAndOpenConnectionByConfig())
                    {
                        _spDebtorDS = DeptorBO.GetById(debtorId, cSqlConn);
                        _spDebtorRow = DebtorDS.Deptor.FirstOrDefault();
                    }

                    return _spDebtorRow;
                }
            }
        }

        private DebtorBankCardDS _spDebtorBankCardDS;
        /// <summary>
        /// Reads the debtor id through DebtorRow, so a cold buffer can run up to three queries
        /// here: procedure, debtor, then cards. The setter replaces the cache, and assigning null
        /// makes the next read query again.
        /// </summary>
        public DebtorBankCardDS DebtorBankCardDS
        {
            get
            {
                if (null != _spDebtorBankCardDS)
                    return _spDebtorBankCardDS;

                lock (lockObj)
                {
                    if (null != _spDebtorBankCardDS)
                        return _spDebtorBankCardDS;

                    using (var cSqlConn = DbConnectionUtils.GetAndOpenConnectionByConfig())
                    {
                        _spDebtorBankCardDS = DebtorBankCardBO.GetByDebtorId(DebtorRow.deptor_id, cSqlConn);
                    }

                    return _spDebtorBankCardDS;
                }
            }
            set => _spDebtorBankCardDS = value;
        }

        private DeptorAccountDS _spDebtorAccountDS;
        /// <summary>
        /// Keyed by the debtor id like DebtorBankCardDS. The second null check inside the lock
        /// stops two threads that both missed the cache from loading twice.
        /// </summary>
        public DeptorAccountDS DebtorAccountDS
        {
            get
            {
                if (null != _spDebtorAccountDS)
                    return _spDebtorAccountDS;

                lock (lockObj)
                {
                    if (null != _spDebtorAccountDS)
                        return _spDebtorAccountDS;

                    using (var cSqlConn = DbConnectionUtils.GetAndOpenConnectionByConfig())
                    {
                        _spDebtorAccountDS = DeptorAccountBO.GetByDeptorId(DebtorRow.deptor_id, cSqlConn);
                    }

                    return _spDebtorAccountDS;
                }
            }
            set => _spDebtorAccountDS = value;
        }

        private AccountDS _spAccountDS;

        /// <summary>
        /// Loaded by procedure id rather than by debtor, so it needs no procedure row;
        /// GetAccountByGroup reads from it.
        /// </summary>
        public AccountDS AccountDS
        {
            get
            {
                if (null != _spAccountDS)
                    return _spAccountDS;

                lock (lockObj)
                {
                    if (null != _spAccountDS)
                        return _spAccountDS;

                    using (var conn = DbConnectionUtils.GetAndOpenConnectionByConfig())
                    {
                        _spAccountDS = AccountBO.GetAll(ManProcId, null, conn);
                    }

                    return _spAccountDS;
                }
            }

            set => _spAccountDS = value;
        }

        private InternalDS _spInternalDS;

        /// <summary>
        /// Transaction data for the procedure. The three transaction filters near the end of the
        /// class all read its AccountingAll table.
        /// </summary>
        public InternalDS InternalDS
        {
            get
            {
                if (null != _spInternalDS)
                    return _spInternalDS;

                lock (lockObj)
                {
                    if (null != _spInternalDS)
                        return _spInternalDS;

                    using (var conn = DbConnectionUtils.GetAndOpenConnectionByConfig())
                    {
                        _spInternalDS = AccountTransactionBO.GetAll(ManProcId, Guid.Empty, true, conn);
                    }

                    return _spInternalDS;
                }
            }

            set => _spInternalDS = value;
        }

        private IList<PersonalPropertyItem> _spPersonalPropertyItems;

        /// <summary>
        /// Loaded through PersonalPropertyController for the procedure id.
        /// GetPersonalPropertyItemsByGroupId filters this cached list, so items added to it in
        /// memory show up there.
        /// </summary>
        public IList<PersonalPropertyItem> PersonalPropertyItems
        {
            get
            {
                if (_spPersonalPropertyItems == null)
                {
                    lock (lockObj)
                    {
                        if (_spPersonalPropertyItems != null)
                            return _spPersonalPropertyItems;

                        using (var conn = DbConnectionUtils.GetAndOpenConnectionByConfig())
                        {
                            _spPersonalPropertyItems = new GARTARO.PersonalProperty.Core.PersonalPropertyController(conn, new Guid())
                                .GetPersonalPropertyList(ManProcId);
                        }
                    }
                }

                return _spPersonalPropertyItems;
            }

            set => _spPersonalPropertyItems = value;
        }

        /// <summary>
        /// Nullable, so that a value not yet computed differs from every enum value, the enum's
        /// default included.
        /// </summary>
        private ManagerProcedureType? _spManagerProcedureType;

        /// <summary>
        /// Derived from procedure_id of ManagerProcedureRow by DBCommon.GetProcedureType, with no
        /// connection opened here. The procedure row must load, because its field is read directly.
        /// Once computed or set, the value stays the same until the setter is called again.
        /// </summary>
        public ManagerProcedureType ManagerProcedureType
        {
            get
            {
                if (_spManagerProcedureType == null)
                {
                    lock (lockObj)
                    {
                        if (_spManagerProcedureType != null)
                            return _spManagerProcedureType.Value;

                        _spManagerProcedureType = DBCommon.GetProcedureType(ManagerProcedureRow.procedure_id);
                    }
                }

                return _spManagerProcedureType.Value;
            }

            set => _spManagerProcedureType = value;
        }

        /// <summary>
        /// True for exactly three procedure types and false for any other. It reads
        /// ManagerProcedureType up to three times, but only the first read can trigger the lookup.
        /// </summary>
        public bool IsPhysical => ManagerProcedureType == ManagerProcedureType.PropertyRealization ||
            ManagerProcedureType == ManagerProcedureType.DebtRestructuring ||
            ManagerProcedureType == ManagerProcedureType.DeceasedDebtor;

        /// <summary>
        /// Each of these three flags matches a single type, and IsPhysical is true exactly when one
        /// of them is.
        /// </summary>
        public bool IsUD => ManagerProcedureType == ManagerProcedureType.DeceasedDebtor;
        public bool IsRD => ManagerProcedureType == ManagerProcedureType.DebtRestructuring;
        public bool IsRI => ManagerProcedureType == ManagerProcedureType.PropertyRealization;

        /// <summary>
        /// Not cached: every read calls the helper again with the current IsPhysical value.
        /// </summary>
        public bool IsThousand => GenerationParametersReportHelper.IsThousand(IsPhysical);

        /// <summary>
        /// Prefers proc_start_resolute and falls back to procedure_start only when that column is
        /// DBNull; a row with both columns set yields proc_start_resolute. GetMeasureFromMailOut
        /// uses this value as its lower bound.
        /// </summary>
        public DateTime ProcedureStart => ManagerProcedureRow.Isproc_start_resoluteNull() ? 
            ManagerProcedureRow.procedure_start : ManagerProcedureRow.proc_start_resolute;

        private ItemListDS _spItemListDS;

        /// <summary>
        /// Items for the procedure. GetCashAssetsByAccountId filters its ItemList table in memory.
        /// </summary>
        public ItemListDS ItemListDS
        {
            get
            {
                if (null != _spItemListDS)
                    return _spItemListDS;

                lock (lockObj)
                {
                    if (null != _spItemListDS)
                        return _spItemListDS;

                    using (var conn = DbConnectionUtils.GetAndOpenConnectionByConfig())
                    {
                        _spItemListDS = ItemListBO.GetByFilter(ManProcId, string.Empty, null, conn);
                    }

                    return _spItemListDS;
                }
            }

            set => _spItemListDS = value;
        }

        /// <summary>
        /// Keeps a group row when it is bound to no procedure (manproc_id is DBNull) or to this
        /// one; a group bound to another procedure is dropped.
        /// </summary>
        private bool IsAfterManProcId(ItemGroupDS.ItemGroupRow row) => row.Ismanproc_idNull() || row.manproc_id ==
                                                                            ManProcId;
        /// <summary>
        /// Both group helpers return lazy queries over ItemGroupDS, so each enumeration is
        /// evaluated again and sees rows merged later. The two results never overlap, and together
        /// they cover the whole table.
        /// </summary>
        public IEnumerable<ItemGroupDS.ItemGroupRow> GetNotPersonalItemGroups() => ItemGroupDS.ItemGroup
                                .Where(row => !row.is_personal_property_group);
        public IEnumerable<ItemGroupDS.ItemGroupRow> GetPersonalItemGroups() => ItemGroupDS.ItemGroup
                            .Where(row => row.is_personal_property_group);

        private ItemGroupDS _spItemGroupDS;

        public ItemGroupDS ItemGroupDS
        {
            get
            {
                if (null != _spItemGroupDS)
                    return _spItemGroupDS;

                lock (lockObj)
                {
                    if (null != _spItemGroupDS)
                        return _spItemGroupDS;

                    using (var conn = DbConnectionUtils.GetAndOpenConnectionByConfig())
                    {
                        // A new typed dataset receives only the filtered copy, so groups of other
                        // procedures never enter the cache.
                        _spItemGroupDS = new ItemGroupDS();
                        // All groups are loaded and then filtered in memory. When no row passes
                        // the filter, nothing is merged and the table stays empty.
                        var groupRows = ItemGroupBO.GetAllList(conn).ItemGroup.Where(IsAfterManProcId).ToList();
                        // CopyToDataTable throws InvalidOperationException on a sequence with no
                        // rows, which is why the merge depends on a non-zero count.
                        if (groupRows.Count > 0)
                            _spItemGroupDS.ItemGroup.Merge(groupRows.CopyToDataTable());
                    }

                    return _spItemGroupDS;
                }
            }

            set => _spItemGroupDS = value;
        }

        private ContactDS _spContactDS;

        /// <summary>
        /// Starts empty and is never loaded in bulk; ContactDsGetById fills it one contact at a
        /// time.
        /// </summary>
        public ContactDS ContactDS
        {
            get
            {
                if (null != _spContactDS)
                    return _spContactDS;

                lock (lockObj)
                {
                    if (null != _spContactDS)
                        return _spContactDS;

                    _spContactDS = new ContactDS();
                }

                return _spContactDS;
            }

            set => _spContactDS = value;
        }

        /// <summary>
        /// Searches the cached table, then repeats the search inside the lock in case another
        /// thread merged the contact meanwhile. On a miss it loads the contact by id, merges the
        /// result into ContactDS and searches once more. It returns null only when the load brought
        /// no matching row, and such an id is queried again on every call.
        /// </summary>
        public ContactDS.ContactRow ContactDsGetById(Guid contactId)
        {
            var currContact = ContactDS.Contact.FirstOrDefault(row => row.contact_id == contactId);
            if (null != currContact)
                return currContact;

            lock (lockObj)
            {
                currContact = ContactDS.Contact.FirstOrDefault(row => row.contact_id == contactId);
                if (null != currContact)
                    return currContact;

                using (var cSqlConn = DbConnectionUtils.GetAndOpenConnectionByConfig())
                {
                    var res = ContactBO.GetById(contactId, null, cSqlConn);
                    ContactDS.Merge(res);
                }

                return ContactDS.Contact.FirstOrDefault(row => row.contact_id == contactId);
            }
        }

        private ManagerProcedureTeamDS _spManagerProcedureTeamDS;

        /// <summary>
        /// Team records for the procedure, loaded once by procedure id.
        /// </summary>
        public ManagerProcedureTeamDS ManagerProcedureTeamDS
        {
            get
            {
                if (null != _spManagerProcedureTeamDS)
                    return _spManagerProcedureTeamDS;

                lock (lockObj)
                {
                    if (null != _spManagerProcedureTeamDS)
                        return _spManagerProcedureTeamDS;

                    using (var cSqlConn = DbConnectionUtils.GetAndOpenConnectionByConfig())
                    {
                        _spManagerProcedureTeamDS = ManagerProcedureTeamBO.GetAll(ManProcId, cSqlConn);
                    }

                    return _spManagerProcedureTeamDS;
                }
            }

            set => _spManagerProcedureTeamDS = value;
        }

        private DeptorsDebtDS _spDebtorsDebtDS;

        /// <summary>
        /// Debts for the procedure, loaded once by procedure id.
        /// </summary>
        public DeptorsDebtDS DebtorsDebtDS
        {
            get
            {
                if (null != _spDebtorsDebtDS)
                    return _spDebtorsDebtDS;

                lock (lockObj)
                {
                    if (null != _spDebtorsDebtDS)
                        return _spDebtorsDebtDS;

                    using (var cSqlConn = DbConnectionUtils.GetAndOpenConnectionByConfig())
                    {
                        _spDebtorsDebtDS = DeptorDebtsBO.GetByManProcId(ManProcId, null, cSqlConn);
                    }

                    return _spDebtorsDebtDS;
                }
            }

            set => _spDebtorsDebtDS = value;
        }

        private CreditorRegistryDS _spCreditorRegistryDS;

        /// <summary>
        /// Built in three steps over one connection: the claim query creates the dataset, the
        /// registry query receives that same dataset, and the claim history is merged in last. The
        /// claim call has to run first, because it creates the dataset that the next two steps add
        /// to. GetRegistryIds, GetSumPaid and the claim lookup read the tables assembled here.
        /// </summary>
        public CreditorRegistryDS CreditorRegistryDS
        {
            get
            {
                if (null != _spCreditorRegistryDS)
                    return _spCreditorRegistryDS;

                lock (lockObj)
                {
                    if (null != _spCreditorRegistryDS)
                        return _spCreditorRegistryDS;

                    using (var cSqlConn = DbConnectionUtils.GetAndOpenConnectionByConfig())
                    {
                        _spCreditorRegistryDS = CreditorClaimBO.GetAllByManProcId(ManProcId, false, cSqlConn);
                        CreditorRegistryBO.GetAllByManProcId(ManProcId, _spCreditorRegistryDS, cSqlConn);
                        var hisotiryDS = CreditorClaimHistoryBO.GetAllByManProcId(ManProcId, cSqlConn);
                        _spCreditorRegistryDS.Merge(hisotiryDS);
                    }

                    return _spCreditorRegistryDS;
                }
            }

            set => _spCreditorRegistryDS = value;
        }


        private MailOutDS _spMailOutDS;

        /// <summary>
        /// Outgoing mail for the procedure; GetMailOutIncludeOtherData and GetMeasureFromMailOut
        /// filter it in memory.
        /// </summary>
        public MailOutDS MailOutDS
        {
            get
            {
                if (null != _spMailOutDS)
                    return _spMailOutDS;

                lock (lockObj)
                {
                    if (null != _spMailOutDS)
                        return _spMailOutDS;

                    using (var cSqlConn = DbConnectionUtils.GetAndOpenConnectionByConfig())
                    {
                        _spMailOutDS = MailOutBO.GetByManProcId(ManProcId, cSqlConn);
                    }

                    return _spMailOutDS;
                }
            }

            set => _spMailOutDS = value;
        }

        private MailDS _spMailDS;

        /// <summary>
        /// Incoming mail, loaded through MailInBO; GetMailInIncludeOtherData reads its MailIn
        /// table.
        /// </summary>
        public MailDS MailDS
        {
            get
            {
                if (null != _spMailDS)
                    return _spMailDS;

                lock (lockObj)
                {
                    if (null != _spMailDS)
                        return _spMailDS;

                    using (var cSqlConn = DbConnectionUtils.GetAndOpenConnectionByConfig())
                    {
                        _spMailDS = MailInBO.GetByManProcId(ManProcId, cSqlConn);
                    }

                    return _spMailDS;
                }
            }

            set => _spMailDS = value;
        }

        private ActionStatusDS _spActionStatusDS;

        /// <summary>
        /// Statuses for the whole procedure, loaded once. ActionStatusDsGetById adds single rows to
        /// this same dataset on a miss.
        /// </summary>
        public ActionStatusDS ActionStatusDS
        {
            get
            {
                if (null != _spActionStatusDS)
                    return _spActionStatusDS;

                lock (lockObj)
                {
                    if (null != _spActionStatusDS)
                        return _spActionStatusDS;

                    using (var cSqlConn = DbConnectionUtils.GetAndOpenConnectionByConfig())
                    {
                        _spActionStatusDS = ActionStatusBO.GetByProcedure(ManProcId, cSqlConn);
                    }

                    return _spActionStatusDS;
                }
            }

            set => _spActionStatusDS = value;
        }

        /// <summary>
        /// Uses the same two-stage lookup as ContactDsGetById. On a miss it loads one action by
        /// procedure and action id and merges it into the cached dataset, so later calls find it
        /// without a query.
        /// </summary>
        public ActionStatusDS.ActionStatusRow ActionStatusDsGetById(Guid actionId)
        {
            var currAction = ActionStatusDS.ActionStatus.FirstOrDefault(row => row.action_id == actionId);
            if (null != currAction)
                return currAction;

            lock (lockObj)
            {
                currAction = ActionStatusDS.ActionStatus.FirstOrDefault(row => row.action_id == actionId);
                if (null != currAction)
                    return currAction;

                using (var cSqlConn = DbConnectionUtils.GetAndOpenConnectionByConfig())
                {
                    var tmp = ActionStatusBO.GetByID(ManProcId, actionId, cSqlConn);
                    ActionStatusDS.Merge(tmp);
                }

                return ActionStatusDS.ActionStatus.FirstOrDefault(row => row.action_id == actionId);
            }
        }

        private OBVEVO.Domain.FA.Результаты _spFaResults;

        /// <summary>
        /// Read from the FA storage for the procedure id and kept as loaded.
        /// </summary>
        public OBVEVO.Domain.FA.Результаты FaResults
        {
            get
            {
                if (null != _spFaResults)
                    return _spFaResults;

                lock (lockObj)
                {
                    if (null != _spFaResults)
                        return _spFaResults;

                    using (var cSqlConn = DbConnectionUtils.GetAndOpenConnectionByConfig())
                    {
                        _spFaResults = GARTARO.Data.CS.FA.BO.Storage.ReadForManProcId(cSqlConn, ManProcId);
                    }

                    return _spFaResults;
                }
            }

            set => _spFaResults = value;
        }

        private WorkerDS _spWorkerDS;

        /// <summary>
        /// Takes deptor_id straight from ManagerProcedureRow, so, unlike the debtor-keyed loaders,
        /// it does not load DebtorRow.
        /// </summary>
        public WorkerDS WorkerDS
        {
            get
            {
                if (null != _spWorkerDS)
                    return _spWorkerDS;

                lock (lockObj)
                {
                    if (null != _spWorkerDS)
                        return _spWorkerDS;

                    using (var cSqlConn = DbConnectionUtils.GetAndOpenConnectionByConfig())
                    {
                        _spWorkerDS = WorkerBO.GetByDeptorId(ManagerProcedureRow.deptor_id, cSqlConn);
                    }

                    return _spWorkerDS;
                }
            }

            set => _spWorkerDS = value;
        }

        private AssemblyDS.AssemblyRow _spFirstAssemblyRow;

        public AssemblyDS.AssemblyRow FirstAssemblyRow
        {
            get
            {
                if (null != _spFirstAssemblyRow)
                    return _spFirstAssemblyRow;

                lock (lockObj)
                {
                    if (null != _spFirstAssemblyRow)
                        return _spFirstAssemblyRow;

                    using (var cSqlConn = DbConnectionUtils.GetAndOpenConnectionByConfig())
                    {
                        // Only the first creditors' assembly that is done or incomplete is kept. If
                        // there is none, the field stays null and every read queries again.
                        var data = AssemblyBO.GetFirstDoneOrIncompleteAssembly(ManProcId, AssemblyType.Creditors, cSqlConn);
                        _spFirstAssemblyRow = data.Assembly.FirstOrDefault();
                    }

                    return _spFirstAssemblyRow;
                }
            }

            set => _spFirstAssemblyRow = value;
        }

        private AssemblyDS _spAssemblyDS;

        /// <summary>
        /// All assemblies of the procedure, searched by GetAssembly and GetAssembliesByType. It is
        /// loaded apart from FirstAssemblyRow, so reading one does not fill the other.
        /// </summary>
        public AssemblyDS AssemblyDS
        {
            get
            {
                if (null != _spAssemblyDS)
                    return _spAssemblyDS;

                lock (lockObj)
                {
                    if (null != _spAssemblyDS)
                        return _spAssemblyDS;

                    using (var cSqlConn = DbConnectionUtils.GetAndOpenConnectionByConfig())
                    {
                        _spAssemblyDS = AssemblyBO.GetAssembliesByManProcID(ManProcId, cSqlConn);
                    }

                    return _spAssemblyDS;
                }
            }

            set => _spAssemblyDS = value;
        }

        private List<DebtorFamilyModel> _spDebtorFamilies;

        /// <summary>
        /// Unlike the other loaders, it takes the lock on every read, even when the list is cached.
        /// Spouses come first and dependents are appended after them, both for the debtor id read
        /// through DebtorRow; a list passed to the setter replaces that order.
        /// </summary>
        public List<DebtorFamilyModel> DebtorFamilies
        {
            get
            {
                lock (lockObj)
                {
                    if (_spDebtorFamilies == null)
                    {
                        using (var cSqlConn = DbConnectionUtils.GetAndOpenConnectionByConfig())
                        {
                            var familyDao = new DebtorFamilyDAO(cSqlConn);
                            _spDebtorFamilies = familyDao.GetSpousesByDebtorId(DebtorRow.deptor_id, null).ToList();
                            _spDebtorFamilies.AddRange(familyDao.GetDependentsByDebtorId(DebtorRow.deptor_id, null));
                        }
                    }

                    return _spDebtorFamilies;
                }
            }

            set => _spDebtorFamilies = value;
        }

        /// <summary>
        /// Returns a list snapshot of items whose bank is set and equals accountId. Rows with a
        /// DBNull bank are skipped first, so the typed bank getter is never read on a null value.
        /// </summary>
        public IList<ItemListDS.ItemListRow> GetCashAssetsByAccountId(Guid accountId) => ItemListDS.ItemList
                .Where(row => !row.IsbankNull() && row.bank == accountId).ToList();

        /// <summary>
        /// Filters the cached personal property list by GroupId into a new list; an unknown group
        /// gives an empty list.
        /// </summary>
        public IList<PersonalPropertyItem> GetPersonalPropertyItemsByGroupId(Guid groupId) => PersonalPropertyItems
                .Where(row => row.GroupId == groupId).ToList();


        /// <summary>
        /// Compares account_group with the enum's integer value and returns the first match, or
        /// null when no account has that group.
        /// </summary>
        public AccountDS.AccountRow GetAccountByGroup(Domain.AccountingGroupsEnum group)
        {
            return AccountDS.Account.FirstOrDefault(row => row.account_group == (int)group);
        }

        /// <summary>
        /// Keeps rows of the given account where either transaction_type is 1 and
        /// income_is_confirmed is set, or transaction_type is 3, amount is above zero and
        /// outcome_is_confirmed is set. A confirmed type 3 row of amount -200 is excluded, while a
        /// type 1 row needs no amount check.
        /// </summary>
        public IEnumerable<InternalDS.AccountingAllRow> GetIncomesTransferIsConfirmed(Guid accountId)
        {
            return InternalDS.AccountingAll.Where(row => row.account_id == accountId
                && ((row.transaction_type == 1 && row.income_is_confirmed)
                   || (row.transaction_type == 3 && row.amount > 0 && row.outcome_is_confirmed)));
        }

        /// <summary>
        /// Returns every row of type 2 or 3 across all accounts, with no confirmation or sign
        /// filter.
        /// </summary>
        public IEnumerable<InternalDS.AccountingAllRow> GetOutcomeAndTransfer()
        {
            return InternalDS.AccountingAll.Where(row => row.transaction_type == 2
                                                            || row.transaction_type == 3);
        }

        /// <summary>
        /// Keeps type 2 rows whose category, lower-cased, contains the fixed substring, so the
        /// match ignores case. The result is lazy and reads InternalDS again on each enumeration.
        /// </summary>
        public IEnumerable<InternalDS.AccountingAllRow> GetOutcomeForManProcIdLivingWage() => InternalDS.AccountingAll
            .Where(row => row.transaction_type == 2
                                && row.category.ToLower().Contains("прожит"));

        /// <summary>
        /// Returns null when no cached assembly has that id.
        /// </summary>
        public AssemblyDS.AssemblyRow GetAssembly(Guid assemblyId) => AssemblyDS.Assembly
            .FirstOrDefault(row => row.assembly_id == assemblyId);

        /// <summary>
        /// Matches the stored type column against the enum's integer value.
        /// </summary>
        public IEnumerable<AssemblyDS.AssemblyRow> GetAssembliesByType(AssemblyType assemblyType) => AssemblyDS.Assembly
            .Where(row => row.type == (int)assemblyType);

        /// <summary>
        /// Keeps only incoming letters flagged include_report_other_data.
        /// </summary>
        public IEnumerable<MailDS.MailInRow> GetMailInIncludeOtherData() => MailDS.MailIn
            .Where(row => row.include_report_other_data);

        public IEnumerable<MailOutDS.MailOutRow> GetMailOutIncludeOtherData() => MailOutDS.MailOut
            .Where(row => row.include_report_other_data);

        /// <summary>
        /// Keeps mail flagged include_report that is either unsent (send_date is DBNull) or sent
        /// between ProcedureStart and endDate, both ends inclusive. A letter sent on endDate itself
        /// is kept, one sent a day before ProcedureStart is not, and an unsent one is kept whatever
        /// endDate is.
        /// </summary>
        public IEnumerable<MailOutDS.MailOutRow> GetMeasureFromMailOut(DateTime endDate) => MailOutDS.MailOut
            .Where(row => row.include_report
                                && (row.Issend_dateNull() || (row.send_date >= ProcedureStart
                                                                && row.send_date <= endDate)));

        /// <summary>
        /// Matches every combination of the given queues and parts: with queues {1, 2} and parts
        /// {3}, rows with (1, 3) and (2, 3) pass. Distinct collapses registry ids that appear on
        /// several matching rows.
        /// </summary>
        public IEnumerable<Guid> GetRegistryIds(byte[] queues, byte[] parts) => CreditorRegistryDS.CreditorRegistry
                .Where(row => queues.Contains(row.queue) && parts.Contains(row.part))
                .Select(row => row.registry_id)
                .Distinct();

        /// <summary>
        /// Single-pair form of the array overload, where the one queue and the one part must both
        /// match.
        /// </summary>
        public IEnumerable<Guid> GetRegistryIds(byte queue, byte part) => CreditorRegistryDS.CreditorRegistry
                .Where(row => row.queue == queue && row.part == part)
                .Select(row => row.registry_id)
                .Distinct();

        /// <summary>
        /// Adds up sum_paid over the history rows of the claim whose hist_id equals root_id; with
        /// no such row, Sum returns 0.
        /// </summary>
        public decimal GetSumPaid(Guid claimId) => CreditorRegistryDS.CreditorClaimHistory
            .Where(row => row.claim_id == claimId && row.hist_id == row.root_id)
            .Sum(row => row.sum_paid);

        /// <summary>
        /// Searches the cached claims, then repeats the search under the lock. On a miss it loads
        /// the claim into a separate new dataset that is not merged into CreditorRegistryDS. The
        /// returned row belongs to that dataset, the same id queries again on later calls, and null
        /// comes back when nothing is found.
        /// </summary>
        public CreditorRegistryDS.CreditorClaimRow CreditroRegistryDsGetClaimById(Guid claimId)
        {
            var claim = CreditorRegistryDS.CreditorClaim.FirstOrDefault(row => row.claim_id == claimId);
            if (null != claim)
                return claim;

            lock (lockObj)
            {
                claim = CreditorRegistryDS.CreditorClaim.FirstOrDefault(row => row.claim_id == claimId);
                if (null != claim)
                    return claim;

                var res = new CreditorRegistryDS();

                using (var cSqlConn = DbConnectionUtils.GetAndOpenConnectionByConfig())
                {
                    CreditorClaimBO.GetById(claimId, res, null, cSqlConn);
                }

                return res.CreditorClaim.FirstOrDefault(row => row.claim_id == claimId);
            }
        }
    }
}
