/*
 * Builds the creditor-claims registry section of a manager report. For a procedure it walks a
 * fixed list of queue and part templates, fills each one with claimed and paid sums as of the
 * report date, and turns the result into report records. Collect calls GetClaims, which calls
 * GetQueues. GetQueues clones each template picked by _getQueue and passes it to _fillQueueClaims,
 * which gathers claims through _getCreditorClaimsByQueue and _fillByQueuesingle from the registry
 * facade and business objects. The procedure's account transactions are loaded once per GetQueues
 * call and handed down the chain to decide which payment history rows count. Exclusion dates and
 * payments are judged at the report date, while a second claim list read at DateTime.MaxValue
 * gives each root claim's latest exclusion state.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Common;

namespace GARTARO.Data.CS.ManagerProcedure.Report.DataCollect
{
    /// <summary>
    /// All members are static, and the two template arrays are only read, never written.
    /// </summary>
    public class CreditorClaimsData
    {
        private const byte RESERVE_BANKRUPT = 1;
        /// <summary>
        /// Queue templates for ordinary debtors, in output order: queue number, part (second
        /// argument) and printed label. The third queue is number 3 with parts 1 to 4; number 4 is
        /// the reference row for claims kept beyond the registry, and number 50 is the reference
        /// row for claims ranking before the liquidation quota.
        /// </summary>
        private static readonly OBVEVO.Data.QueueItem[] _queuesBankrupt = new OBVEVO.Data.QueueItem[] {
                new OBVEVO.Data.QueueItem(1, 0, 0, "Первая очередь всего, в том числе:"),
                new OBVEVO.Data.QueueItem(2, 0, 0, "Вторая очередь всего, в том числе:"),
                new OBVEVO.Data.QueueItem(3, 0, 0, "Третья очередь всего, в том числе:"),
                new OBVEVO.Data.QueueItem(3, 1, 0, "Третья очередь (часть 1): требования кредиторов по обязательствам, обеспеченным залогом имущества должника, всего, в том числе:"),
                new OBVEVO.Data.QueueItem(3, 2, 0, "Третья очередь (часть 2): требования кредиторов (за исключением требований первой и второй очереди, а также требований, указанных в частях 1, 3, 4 третьей очереди), всего, в том числе:"),
                new OBVEVO.Data.QueueItem(3, 3, 0, "Третья очередь (часть 3): требования кредиторов по процентам, начисленным на сумму требований кредиторов в ходе процедур банкротства, всего, в том числе:"),
                new OBVEVO.Data.QueueItem(3, 4, 0, "Третья очередь (часть 4): требования кредиторов по возмещению убытков в форме упущенной выгоды, взысканию неустоек (штрафов, пеней) и применению иных финансовых санкций, в том числе за неисполнение или ненадлежащее исполнение обязанности по уплате обязательных платежей, всего, в том числе:"),
                new OBVEVO.Data.QueueItem(4, 0, 0, "Справочно: требования, учитываемые за реестром:"),
                new OBVEVO.Data.QueueItem(50, 0, 0, "Справочно: требования очередности предшествующей распределению ликвидационной квоты")
        };
        /// <summary>
        /// Templates for debtors that DeptorBO.IsBuilder reports as builders. Here the third queue
        /// is numbered 10 and the fourth queue reuses number 3 with parts 1 to 4, so any check for
        /// number 3 acts on the fourth-queue rows in this list. The rows numbered 4 and 50 match
        /// the ordinary list.
        /// </summary>
        private static readonly OBVEVO.Data.QueueItem[] _queuesBuilder = new OBVEVO.Data.QueueItem[] {
                new OBVEVO.Data.QueueItem(1, 0, 0, "Первая очередь всего, в том числе:"),
                new OBVEVO.Data.QueueItem(2, 0, 0, "Вторая очередь всего, в том числе:"),
                new OBVEVO.Data.QueueItem(10, 0, 0, "Третья очередь всего, в том числе:"),
                new OBVEVO.Data.QueueItem(10, 1, 0, "Третья очередь (часть 1): требования кредиторов по обязательствам, обеспеченным залогом имущества должника, всего, в том числе:"),
                new OBVEVO.Data.QueueItem(10, 2, 0, "Третья очередь (часть 2): требования кредиторов (за исключением требований первой, второй, четвертой очереди, а также требований, указанных в частях 1, 3, 4 третьей очереди), всего, в том числе:"),
                new OBVEVO.Data.QueueItem(10, 3, 0, "Третья очередь (часть 3): требования кредиторов по процентам, начисленным на сумму требований кредиторов в ходе процедур банкротства, всего, в том числе:"),
                new OBVEVO.Data.QueueItem(10, 4, 0, "Третья очередь (часть 4): требования кредиторов по возмещению убытков в форме упущенной выгоды, взысканию неустоек (штрафов, пеней) и применению иных финансовых санкций, в том числе за неисполнение или ненадлежащее исполнение обязанности по уплате обязательных платежей, всего, в том числе:"),
                new OBVEVO.Data.QueueItem(3, 0, 0, "Четвертая очередь всего, в том числе:"),
                new OBVEVO.Data.QueueItem(3, 1, 0, "Четвертая очередь (часть 1): требования кредиторов по обязательствам, обеспеченным залогом имущества должника, всего, в том числе:"),
                new OBVEVO.Data.QueueItem(3, 2, 0, "Четвертая очередь (часть 2): требования кредиторов (за исключением требований первой, второй, третьей очереди, а также требований, указанных в частях 1, 3, 4 четвертой очереди), всего, в том числе:"),
                new OBVEVO.Data.QueueItem(3, 3, 0, "Четвертая очередь (часть 3): требования кредиторов по процентам, начисленным на сумму требований кредиторов в ходе процедур банкротства, всего, в том числе:"),
                new OBVEVO.Data.QueueItem(3, 4, 0, "Четвертая очередь (часть 4): требования кредиторов по возмещению убытков в форме упущенной выгоды, взысканию неустоек (штрафов, пеней) и применению иных финансовых санкций, в том числе за неисполнение или ненадлежащее исполнение обязанности по уплате обязательных платежей, всего, в том числе:"),
                new OBVEVO.Data.QueueItem(4, 0, 0, "Справочно: требования, учитываемые за реестром:"),
                new OBVEVO.Data.QueueItem(50, 0, 0, "Справочно: требования очередности предшествующей распределению ликвидационной квоты")
        };
        /// <summary>
        /// Picks the template list by debtor type. The returned array is shared by all calls, so
        /// callers write only to clones of its items, as GetQueues does.
        /// </summary>
        private static OBVEVO.Data.QueueItem[] _getQueue(Guid deptor_id)
        {
            var isBuilder = OBVEVO.Data.BO.DeptorBO.IsBuilder(deptor_id);
            if (isBuilder)
                return _queuesBuilder;
            else
                return _queuesBankrupt;
        }

        /// <summary>
        /// Entry point for the report section. isThousand chooses whether amounts print in
        /// thousands, and dateReport is the date at which every sum and exclusion is judged.
        /// </summary>
        public static СведенияОРеестреТребованийКредиторов Collect(OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow manProcRow, bool isThousand, DateTime dateReport)
        {
            return new СведенияОРеестреТребованийКредиторов()
            {
                Список_требований_кредиторов = GetClaims(manProcRow, isThousand, dateReport),
            };
        }

        /// <summary>
        /// Returns filled queue rows in template order, with a subtotal row and possibly a total
        /// row inserted. Which rows appear depends on flags read from Settings.Instance, so the
        /// same procedure can give different rows under different settings.
        /// </summary>
        public static List<OBVEVO.Data.QueueItem> GetQueues(
            OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow manProcRow, DateTime bydate)
        {
            // Running totals of header rows (part 0) only, so a part is never counted on top of
            // its header. Paid amounts (Cancel) go into total_pawn.
            double total_sum = 0.0;
            double total_pawn = 0.0;
            var result = new List<OBVEVO.Data.QueueItem>();
            var args = new OBVEVO.Data.RegistryTotalsArgs(
                manProcRow.manager_id,
                manProcRow.procedure_id,
                manProcRow.deptor_id);

            // The advanced flags decide which queues list individual creditors under them, both
            // here and in _fillQueueClaims.
            args.InitAdvancedQueue(
                OBVEVO.Common.Settings.Instance.AdvancedQueue1,
                OBVEVO.Common.Settings.Instance.AdvancedQueue2,
                OBVEVO.Common.Settings.Instance.AdvancedQueue3,
                OBVEVO.Common.Settings.Instance.AdvancedQueue4);
            // RegistryOff controls both whether the off-registry rows are shown and whether the
            // final total row is added.
            args.RegistryOff = OBVEVO.Common.Settings.Instance.ARegistryOff;

            // Loaded once and passed to every fill call. _fillByQueuesingle matches history rows
            // to these records by outcome id.
            var claimsTransaction = TransactionRecord.LoadTransactions(OBVEVO.Data.DB.g_Connection, manProcRow.manproc_id);

            var queues = _getQueue(manProcRow.deptor_id);
            foreach (var queueItem in queues)
            {
                // Sums are written into the Clone() result rather than the shared static template.
                var temp = queueItem.Clone();

                // Rows for queue Four, its parts FourFirst to FourFour, and
                // CreditorPrioritySchedule appear only when RegistryOff is set. Otherwise continue
                // skips them before they are filled, so they add nothing to the totals.
                if (queueItem.Number == (char)OBVEVO.Common.Settings.Queue.Four
                    || (queueItem.Number >= (char)OBVEVO.Common.Settings.Queue.FourFirst && queueItem.Number <= (char)OBVEVO.Common.Settings.Queue.FourFour)
                    || queueItem.Number == (char)OBVEVO.Common.Settings.Queue.CreditorPrioritySchedule)
                {
                    if (!args.RegistryOff)
                    {
                        continue;
                    }
                }

                // When the third queue (number Three, or Ten for builders) has its advanced flag
                // off, only its header row is added. Its part rows are still filled below but not
                // shown, and part rows never reach the totals anyway.
                if (
                     (
                        queueItem.Number == (char)OBVEVO.Common.Settings.Queue.Three && args.AdvancedQueue3 == false
                     )
                     ||
                     (
                        queueItem.Number == (char)OBVEVO.Common.Settings.Queue.Ten && args.AdvancedQueue10 == false
                     )
                   )
                {
                    if (queueItem.Include <= 0)
                    {
                        result.Add(temp);
                    }
                }
                else
                {
                    result.Add(temp);
                }

                // Filling after the Add still shows in the result, because the list holds the same
                // object as temp.
                _fillQueueClaims(temp, args, bydate, claimsTransaction);

                if (queueItem.Include == 0)
                {
                    // Header sums are added here. Example: headers of 1000, 500 and 2000 give
                    // total_sum 3500.
                    total_sum += temp.Sum;
                    total_pawn += temp.Cancel;
                }

                // Right after part 4 of the row numbered Three, a subtotal of all header rows met
                // so far is inserted. With the headers above it reads "Итого:" 3500.
                if (queueItem.Number == (char)OBVEVO.Common.Settings.Queue.Three && queueItem.Include == 4)
                {
                    result.Add(OBVEVO.Data.QueueItem.CreateTotalItem("Итого:", total_sum, total_pawn));
                }
            }

            if (args.RegistryOff)
            {
                // The grand total also covers header rows that come after the subtotal, such as
                // the off-registry row.
                result.Add(OBVEVO.Data.QueueItem.CreateTotalItem("Всего:", total_sum, total_pawn));
            }
            return result;
        }

        /// <summary>
        /// Sets Sum, Cancel and percent of one row from its claims. For each claim with Partly
        /// status the paid amount counts toward Sum in place of the full claim. Example: claim 100
        /// paid 40 (Partly) plus claim 200 paid 50 (other status) give Sum 240 and Cancel 90.
        /// </summary>
        private static void _fillQueueClaims(
            OBVEVO.Data.QueueItem queueItem,
            OBVEVO.Data.RegistryTotalsArgs args,
            DateTime bydate, IEnumerable<TransactionRecord> claimsTransaction)
        {
            if (queueItem.Include == 0)
            {
                // Header rows of the third queue and of CreditorPrioritySchedule take all claims
                // of the queue (part 0). They return early without attaching individual claims.
                if (queueItem.Number == (char)OBVEVO.Common.Settings.Queue.Three
                    || queueItem.Number == (char)OBVEVO.Common.Settings.Queue.Ten
                    || queueItem.Number == (char)OBVEVO.Common.Settings.Queue.CreditorPrioritySchedule)
                {
                    var claims = _getCreditorClaimsByQueue(args, bydate, queueItem.Number, queueItem.Include, claimsTransaction);
                    double sum = 0.0, cancel = 0.0;
                    foreach (var item in claims)
                    {
                        if (item.Status == OBVEVO.Data.BaseRegistryTotalItem.StatusType.Partly)
                        {
                            sum += item.Cancel;
                        }
                        else
                        {
                            sum += item.Sum;
                        }
                        cancel += item.Cancel;
                    }
                    queueItem.Sum = sum;
                    queueItem.Cancel = cancel;
                    queueItem.CalculatePercent();
                    return;
                }
            }
            // Queue Four rows merge the claims of sub-queue numbers FourFirst to FourFour, each
            // read with this row's part.
            if (queueItem.Number == (char)OBVEVO.Common.Settings.Queue.Four)
            {
                var regcliams = _getCreditorClaimsByQueue(args, bydate, (byte)OBVEVO.Common.Settings.Queue.FourFirst, queueItem.Include, claimsTransaction);
                regcliams.AddRange(_getCreditorClaimsByQueue(args, bydate, (byte)OBVEVO.Common.Settings.Queue.FourSecond, queueItem.Include, claimsTransaction));
                regcliams.AddRange(_getCreditorClaimsByQueue(args, bydate, (byte)OBVEVO.Common.Settings.Queue.FourThird, queueItem.Include, claimsTransaction));
                regcliams.AddRange(_getCreditorClaimsByQueue(args, bydate, (byte)OBVEVO.Common.Settings.Queue.FourFour, queueItem.Include, claimsTransaction));

                double sum = 0.0, cancel = 0.0;
                foreach (var item in regcliams)
                {
                    if (item.Status == OBVEVO.Data.BaseRegistryTotalItem.StatusType.Partly)
                    {
                        sum += item.Cancel;
                    }
                    else
                    {
                        sum += item.Sum;
                    }
                    cancel += item.Cancel;
                }
                queueItem.Sum = sum;
                queueItem.Cancel = cancel;
                queueItem.CalculatePercent();
            }
            else
            {
                var claims = _getCreditorClaimsByQueue(args, bydate, queueItem.Number, queueItem.Include, claimsTransaction);

                // Individual claims are attached, and so printed under the row, only for queue One
                // or Two with its advanced flag on, or for part rows of Ten or Three with theirs
                // on.
                if ((queueItem.Number == (byte)OBVEVO.Common.Settings.Queue.One && args.AdvancedQueue1) ||
                    (queueItem.Number == (byte)OBVEVO.Common.Settings.Queue.Two && args.AdvancedQueue2) ||
                    (queueItem.Number == (char)OBVEVO.Common.Settings.Queue.Ten && args.AdvancedQueue10 && queueItem.Include > 0) ||
                    (queueItem.Number == (byte)OBVEVO.Common.Settings.Queue.Three && args.AdvancedQueue3 && queueItem.Include > 0)
                    )
                {
                    queueItem.Claims.AddRange(claims);
                }

                double sum = 0.0, cancel = 0.0;
                foreach (var item in claims)
                {
                    if (item.Status == OBVEVO.Data.BaseRegistryTotalItem.StatusType.Partly)
                    {
                        sum += item.Cancel;
                    }
                    else
                    {
                        sum += item.Sum;
                    }
                    cancel += item.Cancel;
                }
                queueItem.Sum = sum;
                queueItem.Cancel = cancel;
                queueItem.CalculatePercent();
            }
        }

        /// <summary>
        /// Builds one ClaimItem per ungrouped claim and one per claim group, for claims of the
        /// given queue and part that are still in the registry at bydate.
        /// </summary>
        private static List<OBVEVO.Data.ClaimItem> _getCreditorClaimsByQueue(
            OBVEVO.Data.RegistryTotalsArgs args, DateTime bydate, byte queue,
            byte part, IEnumerable<TransactionRecord> claimsTransaction)
        {
            var result = new List<OBVEVO.Data.ClaimItem>();

            var creditorClaim = new List<OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow>();
            var creditorClaimCurrent = new List<OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow>();
            var creditorRegistry = new List<OBVEVO.Data.CreditorRegistryDS.CreditorRegistryRow>();
            var creditorClaimHistory = new List<OBVEVO.Data.CreditorRegistryDS.CreditorClaimHistoryRow>();

            // For part 3 of queues 3, 10, FourThird and FourFour, the root claim list from
            // _fillByQueuesingle is replaced by CreditorClaimBO.GetListByQueue with the converted
            // part. The current-claim, registry and history lists from the fill are kept.
            if (part == 3 && (queue == 3 || queue == 10 || queue == (char)OBVEVO.Common.Settings.Queue.FourThird || queue == (char)OBVEVO.Common.Settings.Queue.FourFour))
            {
                _fillByQueuesingle(args, queue, part, bydate, claimsTransaction,
                    ref creditorClaim,
                    ref creditorClaimCurrent,
                    ref creditorRegistry,
                    ref creditorClaimHistory
                    );

                var claimDS = new OBVEVO.Data.CreditorRegistryDS();
                OBVEVO.Data.BO.CreditorClaimBO.GetListByQueue(
                    args.ManProcId,
                    queue,
                    (int)OBVEVO.Data.BO.CreditorClaimBO.ConvertClaimPart(queue, part),
                    bydate, claimDS);
                // This list is taken as returned and is not narrowed by GetRootClaims.
                creditorClaim = claimDS.CreditorClaim.ToList();
            }
            else
            {
                _fillByQueuesingle(args, queue, part, bydate, claimsTransaction,
                    ref creditorClaim,
                    ref creditorClaimCurrent,
                    ref creditorRegistry,
                    ref creditorClaimHistory
                    );
            }

            // Group ids already turned into a ClaimItem, so each group yields one row however many
            // of its claims appear.
            var processedClaimGroups = new List<System.Guid>();
            foreach (var item in creditorClaim)
            {
                // A claim counts if it has no exclusion date or is excluded only after bydate. A
                // claim excluded exactly on bydate is left out.
                if (item.Isexclude_dateNull() || item.exclude_date > bydate)
                {
                    var root_id = item.root_id;
                    // For a non-root claim, the root's latest state (read at DateTime.MaxValue) is
                    // also checked. The claim is skipped if that root was excluded on or before
                    // bydate, and kept if the root is not found.
                    if (item.claim_id != item.root_id)
                    {
                        var claim_curent = creditorClaimCurrent.FirstOrDefault(g => g.claim_id == root_id);
                        if (claim_curent != null)
                        {
                            if (!claim_curent.Isexclude_dateNull() && claim_curent.exclude_date <= bydate)
                            {
                                continue;
                            }
                        }
                    }

                    // For part 3 of these queues, and for CreditorPrioritySchedule, claims without
                    // claim_ref_id are dropped. The history list is reloaded for this claim alone,
                    // and the reloaded list stays in place for later iterations.
                    if (part == 3 && (queue == 3 || queue == 10 || queue == (char)OBVEVO.Common.Settings.Queue.FourThird || queue == (char)OBVEVO.Common.Settings.Queue.FourFour || queue == (char)OBVEVO.Common.Settings.Queue.CreditorPrioritySchedule))
                    {
                        if (item.Isclaim_ref_idNull())
                        {
                            continue;
                        }
                        var ds = new OBVEVO.Data.CreditorRegistryDS();
                        OBVEVO.Data.BO.CreditorClaimHistoryBO.GetListByClaimID(item.claim_id, bydate, ds);
                        creditorClaimHistory = ds.CreditorClaimHistory.ToList();
                    }
                    string strName = string.Empty;
                    // Если требование является частью группы, определяем список требований КДГ
                    if (!item.Isclaim_group_idNull())
                    {
                        var currentClaimGroupID = item.claim_group_id;
                        // FindIndex returns -1 only the first time a group id is met, so later
                        // members of the group are skipped.
                        if (processedClaimGroups.FindIndex(g => g == currentClaimGroupID) == -1)
                        {
                            processedClaimGroups.Add(currentClaimGroupID);

                            // Имя кредитора из оснований 
                            foreach (var creditorClaimItem in creditorClaim.FindAll(claim => !claim.Isclaim_group_idNull() && claim.claim_group_id.Equals(item.claim_group_id)))
                            {
                                // The _name values of all group members are joined with ", ". For
                                // example, names A and B give "A, B".
                                if (!strName.Equals(string.Empty))
                                    strName += ", ";
                                strName += creditorClaimItem._name;
                            }

                            // If every member name is empty, the name of the registry row whose
                            // root_id equals the claim's registry_id is used.
                            var registry1 = creditorRegistry.FirstOrDefault(g => g.root_id == item.registry_id);
                            if (registry1 != null && strName.Equals(string.Empty))
                                strName = registry1.name.Length > 0 ? registry1.name : registry1.name;

                            // Group rows are built without an INN, unlike ungrouped rows.
                            var claimItem = new OBVEVO.Data.ClaimItem(strName);

                            var creditorClaimHistoryDS = new OBVEVO.Data.CreditorRegistryDS();
                            // Group payments are read up to the report date. The status and
                            // claimed sum come from the first claim of the group only.
                            OBVEVO.Data.BO.CreditorClaimHistoryBO.GetListHistoryForGroupClaimsByGroupId(currentClaimGroupID, bydate, creditorClaimHistoryDS);
                            var claimsByGroup = creditorClaimHistoryDS.CreditorClaimHistory.ToList();
                            // Paid sum adds sum_paid over every history row returned for the group
                            // as of bydate, whichever member claim it belongs to.
                            var paidSum = claimsByGroup.Sum(g => g.sum_paid);

                            foreach (var creditorClaimHistoryItem1 in claimsByGroup)
                            {
                                claimItem.Date_pawn.Add(creditorClaimHistoryItem1.date_paid);
                            }
                            if (!item.IsstatusNull())
                            {
                                claimItem.Status = ((OBVEVO.Data.BaseRegistryTotalItem.StatusType)item.status);
                            }
                            // Decimal sums are cast to double before SetSums.
                            claimItem.SetSums((double)item.claim_sum, (double)paidSum);

                            result.Add(claimItem);
                        }
                    }
                    else
                    {
                        // Starts from the claim's own _name. A registry row matched by root_id
                        // overrides it with its name, or with its _name when name is empty.
                        strName += item._name;
                        var registry1 = creditorRegistry.FirstOrDefault(g => g.root_id == item.registry_id);
                        if (registry1 != null)
                            strName = registry1.name.Length > 0 ? registry1.name : registry1._name;

                        string strINN = string.Empty;
                        // The INN comes from the registry row matched by registry_id, not root_id.
                        // It stays empty when that row is missing or its _inn is null.
                        var registry2 = creditorRegistry.FirstOrDefault(g => g.registry_id == item.registry_id);
                        if (registry2 != null && !registry2.Is_innNull())
                            strINN = registry2._inn;

                        var claimItem = new OBVEVO.Data.ClaimItem(strName, strINN);
                        // Only history rows of the claim's root that are their own root (hist_id
                        // equals root_id) and have sum_paid are counted. Their dates become the
                        // payment dates.
                        var ClaimHistoryItems = creditorClaimHistory.Where(g => g.claim_id == root_id && !g.Issum_paidNull() && g.hist_id == g.root_id).ToList();
                        var paidSum = ClaimHistoryItems.Sum(g => g.sum_paid);

                        foreach (var creditorClaimHistoryItem1 in ClaimHistoryItems)
                        {
                            claimItem.Date_pawn.Add(creditorClaimHistoryItem1.date_paid);
                        }
                        if (!item.IsstatusNull())
                        {
                            claimItem.Status = ((OBVEVO.Data.BaseRegistryTotalItem.StatusType)item.status);
                        }
                        claimItem.SetSums((double)item.claim_sum, (double)paidSum);

                        result.Add(claimItem);
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Appends to the four lists for one queue (column) and part. It adds root claims as at
        /// bydate, all claims at DateTime.MaxValue, root creditors, and payment history filtered
        /// against the loaded transactions. Both callers pass fresh empty lists.
        /// </summary>
        private static void _fillByQueuesingle(OBVEVO.Data.RegistryTotalsArgs args,
            byte column,
            byte part_num,
            DateTime bydate,
            IEnumerable<TransactionRecord> claimsTransaction,
            ref List<OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow> part_claim,
            ref List<OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow> fullclaim,
            ref List<OBVEVO.Data.CreditorRegistryDS.CreditorRegistryRow> registry,
            ref List<OBVEVO.Data.CreditorRegistryDS.CreditorClaimHistoryRow> history)
        {
            // A part_num of 0 stays 0, and a value equal to Queue.Four maps to WithOutProperty.
            // Any other positive value goes through ConvertClaimPart together with the queue
            // number.
            byte part = 0;
            if (part_num == (char)OBVEVO.Common.Settings.Queue.Four)
            {
                part = (byte)OBVEVO.Common.Settings.Queue.WithOutProperty;
            }
            else if (part_num > 0)
            {
                part = OBVEVO.Data.BO.CreditorClaimBO.ConvertClaimPart(column, part_num);
            }

            var tdsCClaim1 = OBVEVO.Data.RegistryFacade.GetCreditorClaimListByQueue(args, column, part, bydate);
            // GetRootClaims narrows the list read at bydate to root claims.
            part_claim.AddRange(OBVEVO.Data.RegistryFacade.GetRootClaims(tdsCClaim1));

            // Read at DateTime.MaxValue so it holds the latest state of each claim.
            // _getCreditorClaimsByQueue uses it to see whether a root claim was excluded.
            fullclaim.AddRange(OBVEVO.Data.RegistryFacade.GetCreditorClaimListByQueue(args, column, part, DateTime.MaxValue));

            // Registry lookups use the unconverted part_num, while the claim and history lookups
            // use the converted part.
            var tdsReestr = OBVEVO.Data.RegistryFacade.GetCreditorRegistryListByQueue(args, column, part_num, bydate);
            registry.AddRange(OBVEVO.Data.RegistryFacade.GetRootCreditors(tdsReestr));

            // History rows with no outcome_id are kept, as are rows whose outcome_id matches no
            // loaded transaction. A matched row is kept for type 2 with a confirmed outcome, or
            // for type 3 when a negative amount has a confirmed outcome or a positive amount a
            // confirmed income. Anything else is dropped, including type 3 with amount 0. Example:
            // type 3, amount -500, outcome unconfirmed is dropped.
            foreach (var item in OBVEVO.Data.RegistryFacade.GetCreditorClaimHistoryListByQueue(args, column, part, false, bydate))
            {
                if (item.Isoutcome_idNull())
                {
                    history.Add(item);
                }
                else
                {
                    // Linear search of the transaction list for each history row.
                    var claim = claimsTransaction.FirstOrDefault(t => t.Id == item.outcome_id);
                    if (claim != null)
                    {
                        if (claim.TransactionType == 2 && claim.IsConfirmedOutcome == true)
                        {
                            history.Add(item);
                        }
                        else
                        {
                            if (claim.TransactionType == 3)
                            {
                                if ((claim.Amount < 0 && claim.IsConfirmedOutcome == true) || (claim.Amount > 0 && claim.IsConfirmedIncome == true))
                                {
                                    history.Add(item);
                                }
                            }
                        }
                    }
                    else
                        history.Add(item);
                }
            }
        }

        /// <summary>
        /// Flattens queue rows into report records. Each queue gives a header record numbered "0"
        /// with the creditor flag false, then its attached claims numbered from 1 with the flag
        /// true.
        /// </summary>
        private static ТребованиеКредитора[] GetClaims(OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow manProcRow, bool isThousand, DateTime bydate)
        {
            var result = new List<ТребованиеКредитора>();
            var queues = GetQueues(manProcRow, bydate);
            foreach (var queue in queues)
            {
                // Numbering restarts at 0 for every queue, including the subtotal and total rows.
                int i = 0;
                // Percent prints "0" when it is zero and otherwise uses two decimals, so 37.5
                // gives "37.50" with the current culture's separator.
                var query = new ТребованиеКредитора()
                {
                    Наименование = queue.Name,
                    Сумма = GetSumAsString(queue.Sum, isThousand),
                    Погашено = GetSumAsString(queue.Cancel, isThousand),
                    Процент_погашения = queue.Percent == 0 ? "0" : queue.Percent.ToString("F2"),
                    Дата_погашения = string.Empty,
                    Признак_кредитора = false,
                    Номер = i.ToString(),
                };
                result.Add(query);

                foreach (var registryCommitmentsItem in queue.Claims)
                {
                    // Partly claims with nothing paid are left out and use no number. With a
                    // payment, their Sum is overwritten by Cancel on the ClaimItem inside the
                    // queue row itself, so the record shows the paid part as both sum and paid.
                    if (registryCommitmentsItem.Status == OBVEVO.Data.BaseRegistryTotalItem.StatusType.Partly)
                    {
                        if (registryCommitmentsItem.Cancel == 0)
                        {
                            continue;
                        }
                        else
                        {
                            registryCommitmentsItem.Sum = registryCommitmentsItem.Cancel;
                        }
                    }
                    // Incremented only for emitted claims, so numbers stay consecutive even when
                    // claims are skipped.
                    i++;
                    var query1 = new ТребованиеКредитора()
                    {
                        Наименование = registryCommitmentsItem.Name,
                        Сумма = GetSumAsString(registryCommitmentsItem.Sum, isThousand),
                        Погашено = GetSumAsString(registryCommitmentsItem.Cancel, isThousand),
                        Процент_погашения = registryCommitmentsItem.Percent == 0 ? "0" : registryCommitmentsItem.Percent.ToString("F2"),
                        Дата_погашения = GetDate(registryCommitmentsItem.Date_pawn),
                        Признак_кредитора = true,
                        Номер = i.ToString(),
                    };
                    result.Add(query1);
                }
            }
            return result.ToArray();
        }
        /// <summary>
        /// In thousands mode the value is divided by 1000 and keeps three decimals, otherwise two;
        /// digits are grouped using the current culture. Example with comma grouping: 1234567 gives
        /// 1,234.567 in thousands and 1,234,567.00 otherwise.
        /// </summary>
        private static string GetSumAsString(double d, bool isThousand)
        {
            string strS = string.Empty;
            if (isThousand)
            {
                strS = string.Format("{0:#,0.000}", d / 1000);
            }
            else
            {
                strS = string.Format("{0:#,0.00}", d);
            }
            return strS;
        }
        /// <summary>
        /// Joins the payment dates in short date format, each followed by a space, so the text ends
        /// with a trailing space. A null or empty list gives an empty string.
        /// </summary>
        private static string GetDate(List<DateTime> list)
        {
            string strS = string.Empty;
            if (list != null)
            {
                for (int i = 0; i < list.Count; i++)
                {
                    strS += list[i].ToShortDateString() + " ";
                }
            }
            return strS;
        }
        /// <summary>
        /// One row of AccountTransaction, reduced to the fields used to decide whether a payment in
        /// the claim history counts.
        /// </summary>
        private class TransactionRecord
        {
            /// <summary>
            /// Matched against outcome_id of history rows in _fillByQueuesingle.
            /// </summary>
            public System.Guid Id { get; set; }
            /// <summary>
            /// тип транзакции
            /// </summary>
            public int TransactionType { get; set; }

            public Guid? CurClaimId { get; set; }
            /// <summary>
            /// Подтвержден ли исходящий платеж
            /// </summary>
            public bool IsConfirmedOutcome { get; set; }
            /// <summary>
            /// Подтвержден ли входящий платеж
            /// </summary>
            public bool IsConfirmedIncome { get; set; }
            /// <summary>
            /// Сумма
            /// </summary>
            public decimal Amount { get; set; }

            /// <summary>
            /// Fills properties by column name, so column order does not matter and other columns
            /// are ignored. A NULL column leaves its property at the default: Guid.Empty, 0, null
            /// or false.
            /// </summary>
            public TransactionRecord(System.Data.IDataReader reader)
            {
                for (int i = 0; i < reader.FieldCount; i++)
                {
                    if (!reader.IsDBNull(i))
                    {
                        switch (reader.GetName(i))
                        {
                            case "transaction_id":
                                Id = reader.GetGuid(i);
                                break;
                            case "transaction_type":
                                TransactionType = reader.GetInt32(i);
                                break;
                            case "cur_claim_id":
                                CurClaimId = reader.GetGuid(i);
                                break;
                            case "outcome_is_confirmed":
                                IsConfirmedOutcome = reader.GetBoolean(i);
                                break;
                            case "income_is_confirmed":
                                IsConfirmedIncome = reader.GetBoolean(i);
                                break;
                            case "amount":
                                Amount = reader.GetDecimal(i);
                                break;
                        }
                    }
                }
            }

            /// <summary>
            /// Reads every matching transaction of the procedure into memory through the given
            /// connection. Any failure inside, including a null connection, is rethrown as
            /// BOException with the original exception as the inner exception.
            /// </summary>
            public static List<TransactionRecord> LoadTransactions(IDbConnection conn, Guid manproc_id)
            {
                try
                {
                    var result = new List<TransactionRecord>();
                    using (var cmd = conn.CreateCommand())
                    {
                        cmd.CommandText = _getSelectCommandText();
                        cmd.AddParameterWithValue("@manproc_id", manproc_id, System.Data.DbType.Guid);

                        using (var reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                result.Add(new TransactionRecord(reader));
                            }
                        }
                        return result;
                    }
                }
                catch (Exception ex)
                {
                    throw new OBVEVO.Data.BOException("Произошла ошибка при получении денежных операций связанных с требованием", ex);
                }
            }

            /// <summary>
            /// Selects transactions tied to a claim whose account belongs to the procedure,
            /// excluding transaction type 5. Because the WHERE tests acc.manproc_id, transactions
            /// without a matching account are dropped despite the LEFT JOIN.
            /// </summary>
            private static string _getSelectCommandText()
            {
                var sbSQL = new System.Text.StringBuilder();
                sbSQL.AppendLine("SELECT act.* ");
                sbSQL.AppendLine("FROM AccountTransaction AS act ");
                sbSQL.AppendLine("LEFT JOIN Account AS acc ON acc.account_id = act.account_id ");
                sbSQL.AppendLine("WHERE act.transaction_type <> 5 AND act.cur_claim_id IS NOT NULL AND acc.manproc_id=@manproc_id");
                return sbSQL.ToString();
            }
        }
    }
}
