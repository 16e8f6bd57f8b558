/*
 * Builds the creditor claims registry section of a bankruptcy procedure report as a flat list of
 * numbered rows. Collect calls GetCreditorClaims, which calls GetQueues. GetQueues walks a fixed
 * table of queue and part rows, picked by whether the debtor has a default debtor, and keeps only
 * the rows that the settings and permissions allow. Each row is filled by SetQueueInfo, then
 * GetClaimsForQueue, then SetData, which load registry rows and history. History entries are
 * filtered against account transactions that are loaded once per report and shared by every queue.
 * GetCreditorClaims then turns each queue and its claims into rows with formatted amounts,
 * percentages and repayment dates.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using AmaCore;
using App.Data4;
using App.Reporting;
using CreditorRegistry;
using DataAccess;
using DataSync;
using Reporting;

namespace GARTARO.Data.CS.ManagerProcedure.Report.DataCollect
{
    /// <summary>
    /// Реестр требований кредиторов
    /// </summary>
    public class CreditorClaimsData
    {
        #region Constants
        /// <summary>
        /// Статус транзакции Перечислено
        /// </summary>
        const byte TRANSFER_STATUS = 1;

        /// <summary>
        /// Первая очередь
        /// </summary>
        const byte QUEUE_FIRST = 1;

        /// <summary>
        /// Вторая очередь
        /// </summary>
        const byte QUEUE_SECOND = 2;

        /// <summary>
        /// Третья очередь (четвертая при банкротстве застройщика)
        /// </summary>
        const byte QUEUE_THIRD = 3;

        /// <summary>
        /// Требования, учитываемые за реестром
        /// </summary>
        const byte QUEUE_EXTRA = 4;

        /// <summary>
        /// Третья очередь при банкротстве застройщика
        /// </summary>
        const byte QUEUE_BUILDER_THIRD = 10;

        /// <summary>
        /// Требования, предшествующие распределению ликвидационной квоты
        /// </summary>
        const byte QUEUE_TILL_LIQUIDATION = 50;

        /// <summary>
        /// Очередь в целом
        /// </summary>
        const byte QUEUE_PART_TOTAL = 0;

        /// <summary>
        /// Part numbers 1 to 4 of a queue. They are used as the Minor value of Package rows and
        /// passed as the part argument to the loaders; 0 (QUEUE_PART_TOTAL) marks the row for the
        /// whole queue.
        /// </summary>
        const byte QUEUE_PART_FIRST = 1;

        const byte QUEUE_PART_SECOND = 2;

        const byte QUEUE_PART_THIRD = 3;

        const byte QUEUE_PART_FOURTH = 4;

        /// <summary>
        /// Тип денежной операции: списание
        /// </summary>
        const int TRANSACTION_TYPE_OUTGOING = 2;

        /// <summary>
        /// Тип денежной операции: возврат
        /// </summary>
        const int TRANSACTION_TYPE_RETURNED = 3;
        #endregion

        #region Private fileds
        /// <summary>
        /// Report layout used when the debtor has no default debtor. Order matters: each queue's
        /// total row comes before its parts, and GetQueues inserts the subtotal row right after the
        /// QUEUE_THIRD part 4 entry, so moving rows moves the subtotal.
        /// </summary>
        private static readonly Package[] QueueDataSimple =
     new[]
                {
                 new Package(QUEUE_FIRST, QUEUE_PART_TOTAL,0,              "Первая очередь всего, в том числе:"),
                 new Package(QUEUE_SECOND,    QUEUE_PART_TOTAL, 0,                   "Вторая очередь всего, в том числе:"),
                 new Package(QUEUE_THIRD,    QUEUE_PART_TOTAL, 0,                   "Третья очередь всего, в том числе:"),
                 new Package(QUEUE_THIRD,    QUEUE_PART_FIRST, 0,                   "Третья очередь (часть 1): требования кредиторов по обязательствам, обеспеченным залогом имущества должника, всего, в том числе:"),
                 new Package(QUEUE_THIRD,    QUEUE_PART_SECOND, 0,                  "Третья очередь (часть 2): требования кредиторов (за исключением требований первой и второй очереди, а также требований, указанных в частях 1, 3, 4 третьей очереди), всего, в том числе:"),
                 new Package(QUEUE_THIRD,    QUEUE_PART_THIRD, 0,                   "Третья очередь (часть 3): требования кредиторов по процентам, начисленным на сумму требований кредиторов в ходе процедур банкротства, всего, в том числе:"),
                 new Package(QUEUE_THIRD,    QUEUE_PART_FOURTH, 0,                   "Третья очередь (часть 4): требования кредиторов по возмещению убытков в форме упущенной выгоды, взысканию неустоек (штрафов, пеней) и применению иных финансовых санкций, в том числе за неисполнение или ненадлежащее исполнение обязанности по уплате обязательных платежей, всего, в том числе:"),
                 new Package(QUEUE_EXTRA,    QUEUE_PART_TOTAL, 0,                   "Справочно: требования, учитываемые за реестром:"),
                 new Package(QUEUE_TILL_LIQUIDATION,    QUEUE_PART_TOTAL, 0,                   "Справочно: требования очередности предшествующей распределению ликвидационной квоты"),
                };
        
        /// <summary>
        /// Layout used when DebtorRepository reports a default debtor. Major QUEUE_BUILDER_THIRD
        /// rows are labelled as the third queue, and the QUEUE_THIRD rows are relabelled as the
        /// fourth queue. So the GetQueues subtotal, placed after QUEUE_THIRD part 4, lands after
        /// the fourth queue here.
        /// </summary>
        private static readonly Package[] QueueDataBuilder =

            new[]
                {
                 new Package(QUEUE_FIRST, QUEUE_PART_TOTAL,0,              "Первая очередь всего, в том числе:"),
                 new Package(QUEUE_SECOND,    QUEUE_PART_TOTAL, 0,                   "Вторая очередь всего, в том числе:"),
                 new Package(QUEUE_BUILDER_THIRD,     QUEUE_PART_TOTAL, 0,                   "Третья очередь всего, в том числе:"),
                 new Package(QUEUE_BUILDER_THIRD,     QUEUE_PART_FIRST, 0,                   "Третья очередь (часть 1): требования кредиторов по обязательствам, обеспеченным залогом имущества должника, всего, в том числе:"),
                 new Package(QUEUE_BUILDER_THIRD,     QUEUE_PART_SECOND, 0,                  "Третья очередь (часть 2): требования кредиторов (за исключением требований первой, второй, четвертой очереди, а также требований, указанных в частях 1, 3, 4 третьей очереди), всего, в том числе:"),
                 new Package(QUEUE_BUILDER_THIRD,     QUEUE_PART_THIRD, 0,                   "Третья очередь (часть 3): требования кредиторов по процентам, начисленным на сумму требований кредиторов в ходе процедур банкротства, всего, в том числе:"),
                 new Package(QUEUE_BUILDER_THIRD,     QUEUE_PART_FOURTH, 0,                   "Третья очередь (часть 4): требования кредиторов по возмещению убытков в форме упущенной выгоды, взысканию неустоек (штрафов, пеней) и применению иных финансовых санкций, в том числе за неисполнение или ненадлежащее исполнение обязанности по уплате обязательных платежей, всего, в том числе:"),
                 new Package(QUEUE_THIRD,     QUEUE_PART_TOTAL, 0,                   "Четвертая очередь всего, в том числе:"),
                 new Package(QUEUE_THIRD,     QUEUE_PART_FIRST, 0,                   "Четвертая очередь (часть 1): требования кредиторов по обязательствам, обеспеченным залогом имущества должника, всего, в том числе:"),
                 new Package(QUEUE_THIRD,     QUEUE_PART_SECOND, 0,                  "Четвертая очередь (часть 2): требования кредиторов (за исключением требований первой, второй, третьей очереди, а также требований, указанных в частях 1, 3, 4 четвертой очереди), всего, в том числе:"),
                 new Package(QUEUE_THIRD,     QUEUE_PART_THIRD, 0,                   "Четвертая очередь (часть 3): требования кредиторов по процентам, начисленным на сумму требований кредиторов в ходе процедур банкротства, всего, в том числе:"),
                 new Package(QUEUE_THIRD,     QUEUE_PART_FOURTH, 0,                   "Четвертая очередь (часть 4): требования кредиторов по возмещению убытков в форме упущенной выгоды, взысканию неустоек (штрафов, пеней) и применению иных финансовых санкций, в том числе за неисполнение или ненадлежащее исполнение обязанности по уплате обязательных платежей, всего, в том числе:"),
                 new Package(QUEUE_EXTRA,     QUEUE_PART_TOTAL, 0,                   "Справочно: требования, учитываемые за реестром:"),
                 new Package(QUEUE_TILL_LIQUIDATION,     QUEUE_PART_TOTAL, 0,                   "Справочно: требования очередности предшествующей распределению ликвидационной квоты"),
                };
        #endregion

        #region Public methods
        /// <summary>
        /// Picks the row layout for the report. QueueDataBuilder is returned when
        /// DebtorRepository.HasDefaultDebtor is true for the debtor id, otherwise QueueDataSimple.
        /// The static arrays are returned as is, so callers must not change them.
        /// </summary>
        private static Package[] GetQueueData(Guid deptorId)
        {
         if (DebtorRepository.HasDefaultDebtor(deptorId, null))
         {
             return QueueDataBuilder;
         }
         else
         {
            return QueueDataSimple;   
         }
         
        }

        /// <summary>
        /// Entry point: wraps the flattened row array from GetCreditorClaims in the report's
        /// registry data object, using the procedure row, the thousands flag and the report date
        /// unchanged.
        /// </summary>
        public static СведенияОРеестреТребованийКредиторов Collect(
            ManagerProcedureDataSet.ManagerProcedureRow manProcRow, bool isThousand, DateTime dateReport)
        {
            return new СведенияОРеестреТребованийКредиторов
                       {
                           Список_требований_кредиторов = GetCreditorClaims(
                           manProcRow,
                           isThousand,
                           dateReport)
                       };
        }
        #endregion

        /// <summary>
        /// Получение очередей кредиторов по реестру
        /// </summary>
        /// <param name="manProcRow">Процедура банкротства</param>
        /// <param name="bydate">Дата, по состоянию на которую отбирается информация</param>
        /// <returns></returns>
        public static List<Package> GetQueues(ManagerProcedureDataSet.ManagerProcedureRow manProcRow, DateTime bydate)
        {
            // Running totals over whole-queue rows only. They feed the subtotal row after
            // QUEUE_THIRD part 4 and, when reference queues are shown, the final total row.
            double queueSum = 0;
            double queueAmount = 0;
            List<Package> ov = new List<Package>();
          
            // Procedure settings built from the case, procedure and debtor ids. They decide which
            // part rows and claim lists may appear, through CanPrint, DataAccess, CanEdit and
            // CanView.
            Assignment args = new Assignment(manProcRow.caseid,
                                           manProcRow.id, manProcRow.deptorid);

          args.ApplyPermissions(AppConfig.Instance().AllowSharedAccess, AppConfig.Instance().AllowLocking,
            AppConfig.Instance().AllowVersioning, AppConfig.Instance().AllowRollback);

            // This one flag controls both whether the reference rows (QUEUE_EXTRA, 41 to 44,
            // QUEUE_TILL_LIQUIDATION) are included and whether a closing total row is appended.
            args.IsShowBuilderQueues = AppConfig.Instance().ShowOutline;

            // Loaded once here and passed down to every SetData call, so the history filter for
            // all queues works from the same snapshot of claim-linked transactions.
            List<AccountTransactionInfo> transactions =
                AccountTransactionInfo.GetAccountTransactionsLinkedWithClaim(DbConnectionManager.Connection, manProcRow.IdentifierValue4);


         // Rows are handled in table order, because the subtotal check below depends on which rows
         // have already been summed.
         foreach (Package item in GetQueueData(manProcRow.deptorid))
            {
                // All later work is done on the Package that item.Recalculate() returns; that
                // object is what gets added to the output and filled with totals.
                Package queueInfo = item.Recalculate();

                // Справочные очереди выводятся только при включенной настройке
                if ((item.Major != QUEUE_EXTRA
                    && (item.Major < 41 || item.Major > 44)
                    && item.Major != QUEUE_TILL_LIQUIDATION)
                    || args.IsShowBuilderQueues)
                {
                    // Whole-queue rows (Minor 0) are always added. Part rows of QUEUE_THIRD need
                    // CanPrint, and part rows of QUEUE_BUILDER_THIRD need DataAccess. A hidden
                    // part is still filled by SetQueueInfo below, but it never reaches the output.
                    if (((item.Major != QUEUE_THIRD || args.CanPrint())
                        && (item.Major != QUEUE_BUILDER_THIRD || args.DataAccess()))
                        || item.Minor <= QUEUE_PART_TOTAL)
                    {
                        ov.Add(queueInfo);
                    }

                    // Собираем информацию
                    SetQueueInfo(queueInfo, args, bydate, transactions);

                    // Итоги суммируем только в разрезе целых очередей
                    if (item.Minor == QUEUE_PART_TOTAL)
                    {
                        // Only Minor 0 rows are summed, so parts are not counted twice. Example:
                        // first queue 500/200, second 300/100, third 1000/0 give a subtotal of
                        // 1800/300.
                        queueSum += queueInfo.Total;
                        queueAmount += queueInfo.Completed;
                    }

                    // После части 4 третьей очереди добавляем промежуточный итог
                    if (item.Major == QUEUE_THIRD && item.Minor == QUEUE_PART_FOURTH)
                    {
                        // The subtotal row has an empty name and holds the totals of every
                        // whole-queue row seen so far. In the builder layout that covers the
                        // first, second, builder-third and fourth queues.
                        ov.Add(Package.Create("", queueSum, queueAmount));
                    }
                }
            }

            // The closing total also includes the QUEUE_EXTRA and QUEUE_TILL_LIQUIDATION whole
            // rows, since they are Minor 0 and were added to the running sums above. It is
            // therefore larger than the earlier subtotal whenever those rows hold amounts.
            if (args.IsShowBuilderQueues)
                {
                    ov.Add(Package.Create("", queueSum, queueAmount));
                }

            return ov;
        }

        #region Private methods

        /// <summary>
        /// Устанавливает сумму и список требований в очереди
        /// </summary>
        /// <param name="queueItem">Очередь, по которой необходима выборка</param>
        /// <param name="sett">Параметры процедуры</param>
        /// <param name="bydate">Дата запроса (от ее наличия зависит вывод исторических данных)</param>
        /// <param name="transactions">Список денежных операций связанных с требованиями процедуры</param>
        static void SetQueueInfo(Package queueItem, Assignment sett, DateTime bydate, IEnumerable<AccountTransactionInfo> transactions)
        {
            // Whole rows of QUEUE_THIRD, QUEUE_TILL_LIQUIDATION and QUEUE_BUILDER_THIRD get only
            // totals: claims are loaded with part 0 but are never attached to the row, so their
            // individual claims do not appear under the total.
            if ((queueItem.Major == QUEUE_THIRD 
                || queueItem.Major == QUEUE_TILL_LIQUIDATION
                || queueItem.Major == QUEUE_BUILDER_THIRD
                )
                && queueItem.Minor == QUEUE_PART_TOTAL)
            {
                List<Track> claims = GetClaimsForQueue(sett, bydate, queueItem.Major, queueItem.Minor, transactions);
                Double sum = 0;
                Double amount = 0;

                foreach (var item in claims)
                {
                    // A claim with Mode 1 adds its Completed amount to the row sum instead of its
                    // Total. Example: claims (Mode 0, Total 100, Completed 40) and (Mode 1, Total
                    // 80, Completed 30) give sum 130 and amount 70.
                    if (item.Mode == 1)
                    {
                        sum += item.Completed;
                    }
                    else
                    {
                        sum += item.Total;
                    }


                    amount += item.Completed;
                }

                // Totals are overwritten, not added to. The Progress recalculation afterwards
                // refreshes the values derived from them, such as Percent, which GetCreditorClaims
                // reads.
                queueItem.Total = sum;
                queueItem.Completed = amount;
                ((Progress)queueItem).Recalculate();
            }
            else if (queueItem.Major == QUEUE_EXTRA)
            {
                // Требования за реестром собираются по подочередям 41-44
                List<Track> claims = GetClaimsForQueue(sett, bydate, 41, queueItem.Minor, transactions);
         
                // The four sub-queues are loaded separately and joined into one list, so the
                // QUEUE_EXTRA row holds the combined sum of 41, 42, 43 and 44 under the same Mode
                // 1 rule.
                claims.AddRange(GetClaimsForQueue(sett, bydate, 42, queueItem.Minor,transactions));
                claims.AddRange(GetClaimsForQueue(sett, bydate, 43, queueItem.Minor, transactions));
                claims.AddRange(GetClaimsForQueue(sett, bydate, 44, queueItem.Minor,transactions));
             

                double sum = 0;
                double amount = 0;

                foreach (var item in claims)
                {
                    if (item.Mode == 1)
                    {
                        sum += item.Completed;
                    }
                    else
                    {
                        sum += item.Total;
                    }
                    amount += item.Completed;
                }

                queueItem.Total = sum;
                queueItem.Completed = amount;
                ((Progress)queueItem).Recalculate();
            }
            else
            {
                // Remaining rows are first-queue and second-queue totals and the part rows of the
                // third and builder-third queues. Totals are always computed below; the claim list
                // is attached only when the settings check passes.
                List<Track> claims = GetClaimsForQueue(sett, bydate, queueItem.Major, queueItem.Minor, transactions);
                // Список требований выводится в зависимости от настроек отображения очереди
                if (((queueItem.Major == QUEUE_FIRST && sett.CanEdit()) ||              //Первая
                     (queueItem.Major == QUEUE_SECOND && sett.CanView()) ||             //Вторая
                     (queueItem.Major == QUEUE_BUILDER_THIRD && sett.DataAccess() && queueItem.Minor > 0) ||
                     (queueItem.Major == QUEUE_THIRD && sett.CanPrint() && queueItem.Minor > 0)))
                {
                    // Attached claims are the ones GetCreditorClaims later prints as "в том числе"
                    // lines under this row. Whole-queue rows of the third queues are excluded by
                    // the Minor > 0 test.
                    queueItem.Claims.AddRange(claims);
                }

                {
                    // Same summing rule as the other branches: Mode 1 claims add Completed, all
                    // others add Total, and Completed always goes to the amount.
                    Double sum = 0;
                    {
                        Double amount = 0;
                        foreach (var item in claims)
                        {
                            {
                                if (item.Mode == 1)
                                {
                                    sum += item.Completed;
                                }
                                else
                                {
                                    sum += item.Total;
                                }


                                amount += item.Completed;
                            }
                        }

                        queueItem.Total = sum;
                        queueItem.Completed = amount;

                        ((Progress)queueItem).Recalculate();
                    }
                }
            }
        }

        
        /// <summary>
        /// Получение списка требований в очереди
        /// </summary>
        /// <param name="sett">Параметры очереди</param>
        /// <param name="bydate">Дата запроса</param>
        /// <param name="queue">Очередь, для которой получаются требования</param>
        /// <param name="part">Подчасть очереди, для которой получаются требования</param>
        /// <param name="transactions">Список денежных операций связанных с требованием</param>
        /// <returns></returns>
        static List<Track> GetClaimsForQueue(Assignment sett, DateTime bydate, byte queue, byte part, IEnumerable<AccountTransactionInfo> transactions)
        {
            List<Track> ov = new List<Track>();
            List<CreditorRegistryDataSet.CreditorRegistryRow> rowsClaims = new List<CreditorRegistryDataSet.CreditorRegistryRow>();
            // Holds every claim of the queue regardless of date. It is used only to look up the
            // root claim of a derived claim when deciding whether to skip it.
            List<CreditorRegistryDataSet.CreditorRegistryRow> rowsAllClaims = new List<CreditorRegistryDataSet.CreditorRegistryRow>();
            List<CreditorRegistryDataSet.CreditorRow> rowsRegs = new List<CreditorRegistryDataSet.CreditorRow>();
            // Starts out as the filtered history from SetData. For part 3 of the queues listed
            // below, it is replaced by per-claim history inside the loop.
            List<CreditorRegistryDataSet.CreditorRow2> allhistory = new List<CreditorRegistryDataSet.CreditorRow2>();

            // Часть 3 очереди: требования отбираются отдельно
            if (part == QUEUE_PART_THIRD
                && (queue == QUEUE_THIRD || queue == QUEUE_BUILDER_THIRD || queue == 43 || queue == 44))
            {
                // SetData still runs here to fill the all-claims list, the registry rows and the
                // history. The claim list it fills is then replaced by the LoadByKind result
                // below.
                SetData(sett, queue, part, bydate,transactions, rowsClaims, rowsAllClaims, rowsRegs, allhistory);

                CreditorRegistryDataSet lrc = new CreditorRegistryDataSet();
                AmountQueries.LoadByKind(
                            sett.RecordId,
                            queue,
                            AmountQueries.MapStatusToCode(queue, part),
                            bydate,
                            lrc,
                            false,
                            false,
                            null
                            );
                // From here on, part 3 claims come from the dedicated dataset loaded by kind code,
                // not from the holdings SetData loaded.
                rowsClaims = lrc.ClaimRows.ToList();
            }
            else
            {
                // Получаем список требований
                SetData(sett, queue, part, bydate, transactions,rowsClaims, rowsAllClaims, rowsRegs, allhistory);
            }

            // Supplier ids that already produced a grouped claim, so each group becomes exactly
            // one Track even though several of its rows appear in rowsClaims.
            List<Guid> usedGroupIds = new List<Guid>();

            foreach (CreditorRegistryDataSet.CreditorRegistryRow row in rowsClaims)
            {
                // Only rows with a null Ordinal, or created after bydate, go on. A row with an
                // Ordinal and a Created date on or before bydate is never emitted.
                if (row.IsOrdinalNull() || !(row.Created <= bydate))
                {
                    Guid rootId = row.ProfileId;
                    // A row whose Identifier differs from its ProfileId is derived from a root
                    // claim. It is dropped when that root, looked up among all claims at any date,
                    // has an Ordinal and was created by bydate.
                    if (row.Identifier != row.ProfileId)
                    {
                        CreditorRegistryDataSet.CreditorRegistryRow firstRoot = rowsAllClaims.FirstOrDefault(c => c.Identifier == rootId);
                        if (firstRoot != null && !firstRoot.IsOrdinalNull() 
                            && firstRoot.Created <= bydate) 
                        {
                            continue;
                        }
                    }

                    // Part 3 of these queues, now including QUEUE_TILL_LIQUIDATION, needs a group
                    // value. Rows without one are skipped, and each remaining row gets its own
                    // history loaded by its Identifier.
                    if (part == QUEUE_PART_THIRD
                        && (queue == QUEUE_THIRD || queue == QUEUE_BUILDER_THIRD || queue == 43 || queue == 44
                            || queue == QUEUE_TILL_LIQUIDATION))
                    {
                        if (row.IsGroupNull())
                        {
                            continue;
                        }

                        CreditorRegistryDataSet prow = new CreditorRegistryDataSet();
                        LedgerRepository.FillByGuidAndDate(row.Identifier, bydate, prow, null);
                        // The new list replaces the history for this row and any later ones. The
                        // per-claim filter in the ungrouped branch below then reads this list
                        // instead of the SetData history.
                        allhistory = prow.ClaimHistRows.ToList();
                    }

                    string creditor_name = string.Empty;

                    // Rows with Column45 set are grouped by SupplierId: the first row of a group
                    // emits one combined claim, and later rows with the same SupplierId emit
                    // nothing.
                    if (!row.IsColumn45Null())
                    {
                        Guid groupId = row.SupplierId;
                        if (usedGroupIds.FindIndex(c => c == groupId) == -1)
                        {
                            usedGroupIds.Add(groupId);
                            // Builds the name from every grouped row in rowsClaims with this
                            // SupplierId, joined by ", ". Example: codes "A" and "B" give "A, B".
                            foreach (CreditorRegistryDataSet.CreditorRegistryRow rowClaims in rowsClaims.FindAll(rowClaims => !rowClaims.IsColumn45Null() && rowClaims.SupplierId.Equals(row.SupplierId)))
                            {
                                if (!(creditor_name).Equals(string.Empty))
                                {
                                    creditor_name += ", ";
                                }

                                creditor_name += rowClaims.CreditorCode;
                            }

                            Guid registry_id = row.CreditorId;

                            CreditorRegistryDataSet.CreditorRow row_reg = rowsRegs.FirstOrDefault(rr => rr.SessionId == registry_id);

                            // The registry name (OverClaimNameFull, or Status if that is empty) is
                            // used only when the group produced no codes at all, which is the
                            // reverse of the ungrouped branch, where the registry name takes
                            // priority.
                            if (row_reg != null && creditor_name.Equals(string.Empty))
                            {
                                creditor_name = row_reg.OverClaimNameFull.Length > 0
                                                    ? row_reg.OverClaimNameFull
                                                    : row_reg.Status;
                            }

                            Track claim = new Track(creditor_name);

                            CreditorRegistryDataSet lregG = new CreditorRegistryDataSet();
                            // Group history is loaded by the supplier id at bydate. Its amounts
                            // are summed, and each entry's ModifiedDate is added to the repayment
                            // date list in history order.
                            LedgerRepository.FillByGuidAndDateAlt(groupId,
                                                    bydate,
                                                    lregG,
                                                    null);

                            List<CreditorRegistryDataSet.CreditorRow2> RegelRows = lregG.ClaimHistRows.ToList();

                            decimal totalAmountRoot = RegelRows.Sum(h => h.Amount);

                            foreach (CreditorRegistryDataSet.CreditorRow2 reg in RegelRows)
                            {
                                claim.Timestamps.Add(reg.ModifiedDate);
                            }
                            //для очереди
                            if (!row.IsColumn41Null())
                            {
                                // Mode is copied from Rank only when Column41 is set. Otherwise
                                // the Track keeps whatever Mode its constructor gave it, and that
                                // value drives the Mode 1 rules in SetQueueInfo and
                                // GetCreditorClaims.
                                claim.Mode = row.Rank;
                            }

                            // Fee2 and the summed history amount are passed to Track.Update, whose
                            // result supplies the Total and Completed values that the queue totals
                            // read.
                            claim.Update((double)row.Fee2, (double)totalAmountRoot);

                            ov.Add(claim);
                        }
                    }
                    else
                    {
                        // Для всех оставшихся создаём свои категории "В том числе"
                        creditor_name += row.CreditorCode;

                        // Starts from the row's CreditorCode. A registry row matched by SessionId
                        // overrides it with OverClaimNameFull, or with Status when the full name
                        // is empty.
                        Guid registry_id = row.CreditorId;

                        CreditorRegistryDataSet.CreditorRow row_reg = rowsRegs.FirstOrDefault(rr => rr.SessionId == registry_id); 

                        if (row_reg != null)
                        {
                            creditor_name = row_reg.OverClaimNameFull.Length > 0
                                                ? row_reg.OverClaimNameFull
                                                : row_reg.Status;
                        }

                        string transaction_type = string.Empty;

                        // A second registry lookup, matched on claimhistid instead of SessionId,
                        // supplies an optional transaction type label (Nickname). It stays empty
                        // when there is no match or Column14 is null.
                        CreditorRegistryDataSet.CreditorRow trow = rowsRegs.FirstOrDefault(rr => rr.claimhistid == registry_id);

                        if (trow != null && !trow.IsColumn14Null())
                        {
                            transaction_type = trow.Nickname;
                        }

                        Track claim = new Track(creditor_name, transaction_type);

                        // Only history entries of this claim's root (AltId equal to rootId) count,
                        // and only those with Cold set and RegistryId equal to ParentId. Derived
                        // claims therefore report the payments recorded against their root.
                        List<CreditorRegistryDataSet.CreditorRow2> RegelRowsHist = allhistory.Where(h => h.AltId == rootId && !h.IsColdNull()
                                                                                     && h.RegistryId == h.ParentId)
                                                                        .ToList();

                        decimal totalAmountRoot = RegelRowsHist.Sum(h => h.Amount);
                        foreach (CreditorRegistryDataSet.CreditorRow2 m in RegelRowsHist)
                        {
                            claim.Timestamps.Add(m.ModifiedDate);
                        }
                        //для очереди
                        if (!row.IsColumn41Null())
                        {
                            claim.Mode = row.Rank;
                        }

                        // As in the grouped branch, Fee2 and the summed history go to
                        // Track.Update. Each ungrouped row yields exactly one Track.
                        claim.Update((double)row.Fee2, (double)totalAmountRoot);

                        ov.Add(claim);
                    }
                }
            }

            return ov;
        }

      /// <summary>
        /// Получение общих данных реестра
        /// </summary>
        /// <param name="args">Параметры процедуры</param>
        /// <param name="queue">Очередь, для которой получаются требования</param>
        /// <param name="part">Подчасть очереди, для которой получаются требования</param>
        /// <param name="bydate">Дата запроса</param>     
      /// <param name="transactions">Список денежных операций связанных с требованием</param>
      /// <param name="claims">Список требований реестра для заполнения</param>
      /// <param name="allClaims">Список требований процедуры для заполнения</param>
      /// <param name="registry">Регистр процедуры для заполнения</param>
      /// <param name="allHistories">Вся история для заполнения</param>
      static void SetData(Assignment args, byte queue, byte part, DateTime bydate, IEnumerable<AccountTransactionInfo> transactions, List<CreditorRegistryDataSet.CreditorRegistryRow> claims, List<CreditorRegistryDataSet.CreditorRegistryRow> allClaims, List<CreditorRegistryDataSet.CreditorRow> registry, List<CreditorRegistryDataSet.CreditorRow2> allHistories)
      {
            //Версия требования кредитора
            byte version = 0;

        // Picks the claim version for the loaders: part 4 always uses 2, parts 1 to 3 use the code
        // from MapStatusToCode for the queue and part, and a whole queue (part 0) uses 0.
        if (part == QUEUE_PART_FOURTH)
        {
            version = 2;
       }
        else
        if (part > 0)
        {
            version = AmountQueries.MapStatusToCode(queue, part);
        }


            // Holdings as of the report date. ExcludeLinks then filters this list before it is
            // added to the caller's claim list.
            IList<CreditorRegistryDataSet.CreditorRegistryRow> claim_list = ReportBuilder.LoadHoldings(args, queue, version, bydate, null);//передаем тек расчетную дату

            claims.AddRange(ReportBuilder.ExcludeLinks(claim_list));


            // The same holdings query with DateTime.MaxValue has no date limit. GetClaimsForQueue
            // uses this list to find root claims that may fall outside the report-date set.
            allClaims.AddRange(ReportBuilder.LoadHoldings(args, queue, version, DateTime.MaxValue, null));


            // Registry rows are loaded with the raw part, not the derived version, and are
            // filtered by ExcludeLinks before the caller uses them for creditor names and
            // transaction labels.
            IList<CreditorRegistryDataSet.CreditorRow> reg_list = ReportBuilder.LoadSortedLinks(args, queue, part, bydate);

            registry.AddRange(ReportBuilder.ExcludeLinks(reg_list));


            // Each history entry is kept or dropped based on the account transaction it is linked
            // to; entries that match no kept case are silently dropped.
            foreach (CreditorRegistryDataSet.CreditorRow2 histRow in ReportBuilder.LoadLots(args, queue, version, false, bydate, false, null))
                {
                // Entries with a null ParentId are kept without any transaction check.
                if (histRow.IsParentIdNull())
                {
                    allHistories.Add(histRow);
                    continue;
                }

                // Matches on ParentId2 against the transaction Id. The list holds only
                // transactions with a cur_claim_id for this procedure, so entries linked elsewhere
                // find no match.
                var transaction = transactions.FirstOrDefault(x => x.Id == histRow.ParentId2);

                // An entry whose transaction is not in the list is kept as is.
                if (transaction == null)
                {
                    allHistories.Add(histRow);
                    continue;
                }

                // A transaction of type 2 (outgoing) counts only once its outcome is confirmed; an
                // unconfirmed outgoing transaction drops its history entry.
                if (transaction.TransactionType == TRANSACTION_TYPE_OUTGOING
                    && transaction.IsConfirmedOutcome)
                {
                    allHistories.Add(histRow);
                    continue;
                }

                if (transaction.TransactionType == TRANSACTION_TYPE_RETURNED)
                {
                    // For a return of type 3, a negative amount needs a confirmed outcome and a
                    // positive amount needs a confirmed income. A zero-amount return, or a
                    // transaction of any other type, drops the entry.
                    if((transaction.Amount<0 && transaction.IsConfirmedOutcome) 
                        || (transaction.Amount > 0 && transaction.IsConfirmedIncome))
                        allHistories.Add(histRow);
                }
            }
        }

      /// <summary>
      /// Получение списка требований для заполнения используемого шаблона
      /// </summary>
      /// <param name="manProcRow">Процедура банкротства</param>
      /// <param name="isThousand">Указывать в формате тысяч или в рублях</param>
      /// <param name="dateReport"></param>
      /// <returns></returns>
        static ТребованиеКредитора[] GetCreditorClaims(ManagerProcedureDataSet.ManagerProcedureRow manProcRow, bool isThousand, DateTime dateReport)
        {
            // Rows are emitted queue by queue: one group row for each queue, then one row for each
            // of its attached claims that is not skipped.
            List<ТребованиеКредитора> result = new List<ТребованиеКредитора>();

            foreach (Package queue in GetQueues(manProcRow, dateReport))
            {
                // Claim numbering restarts at 1 under every queue row, and the queue row itself is
                // given the value of i before any claims, which is 0.
                int i = 0;

                // The group row shows the queue's name, totals and Percent. Percent 0 prints as
                // "0"; any other value uses two decimals, so 37.5 becomes "37.50" with the current
                // culture's decimal separator.
                ТребованиеКредитора reestrGroup = new ТребованиеКредитора
                                       {
                                           Наименование = queue.Name,
                                           Сумма =
                                               GetFormattedNumber(
                                                   queue.Total, isThousand),
                                           Погашено = GetFormattedNumber(queue.Completed, isThousand),
                                           Процент_погашения =
                                               queue.Percent == 0
                                                   ? "0"
                                                   : queue.Percent.ToString("F2"),
                                           Дата_погашения = string.Empty,
                                           Признак_кредитора = false,
                                           Номер = i.ToString()
                                       };

                result.Add(reestrGroup);

                foreach (Track claim in queue.Claims)
                {
                         // Mode 1 claims with nothing repaid are not printed. Those with
                         // repayments print Completed as their amount, matching how SetQueueInfo
                         // counted them in the queue sum.
                         if (claim.Mode == 1 && claim.Completed == 0)
                    {
                        continue;
                    }
                    else
                    if (claim.Mode == 1 && claim.Completed != 0)
                    {
                        // This changes the Track held in queue.Claims, so the new Total stays on
                        // that object after this method returns.
                        claim.Total = claim.Completed;
                    }

            


                    // Incremented only for printed claims, so skipped Mode 1 claims leave no gaps
                    // in the numbering.
                    i++;

                    // Claim rows are flagged as creditor rows and carry the repayment dates
                    // collected from history, joined into one string by NormalizeDate.
                    ТребованиеКредитора creditor = new ТребованиеКредитора
                                                    {
                                                        Наименование = claim.Title,
                                                        Сумма = GetFormattedNumber(
                                                            claim.Total, isThousand),
                                                        Погашено = GetFormattedNumber(claim.Completed, isThousand),
                                                        Процент_погашения =
                                                            claim.Percent == 0
                                                                ? "0"
                                                                : claim.Percent.ToString("F2"),
                                                        Дата_погашения = NormalizeDate(claim.Timestamps),
                                                        Признак_кредитора = true,
                                                        Номер = i.ToString()
                                                    };

                    result.Add(creditor);
                }
            }

            return result.ToArray();
        }

        /// <summary>
        /// Получение отформатированного значения суммы требования
        /// </summary>
        /// <param name="value">Сумма</param>
        /// <param name="isThousand">В тысячах</param>
        /// <returns></returns>
        static string GetFormattedNumber(double value, bool isThousand)
        {
            string result = string.Empty;
            if (isThousand)
            {
                // The value is divided by 1000 and shown with three decimals and group separators.
                // Example: 1234567.891 becomes "1,234.568" under a culture that groups with commas
                // and uses a dot for decimals.
                result = string.Format("{0:#,0.000}", value/1000);
            }
            else
            {
                // In rubles, two decimals with group separators; 1234567.891 becomes
                // "1,234,567.89" under the same kind of culture.
                result = string.Format("{0:#,0.00}", value);
            }
            return result;
        }

        /// <summary>
        /// Получение строки содержащей список дат
        /// </summary>
        /// <param name="dateTimes"></param>
        /// <returns></returns>
        static string NormalizeDate(List<DateTime> dateTimes)
        {
            // A null list gives an empty string. Otherwise each date is written in the current
            // culture's short format followed by a space, so two dates leave a trailing space.
            string result = string.Empty;

            if (dateTimes != null)
            {
                for (int i = 0; i < dateTimes.Count; i++)
                {
                    result += dateTimes[i].ToShortDateString() + " ";
                }
            }
            return result;
        }


      #endregion

      #region AccountTransactionInfo


      /// <summary>
      /// One row from the AccountTransaction table, holding only the fields SetData needs to decide
      /// whether a history entry is kept.
      /// </summary>
      private class AccountTransactionInfo
      {
          public Guid Id { get; set; }

          public int TransactionType { get; set; }

          public Guid? CurClaimId { get; set; }

          public bool IsConfirmedOutcome { get; set; }

          public bool IsConfirmedIncome { get; set; }

          public decimal Amount { get; set; }

          /// <summary>
          /// Fields are mapped by column name, so the column order of SELECT act.* does not matter.
          /// Columns with no case below are ignored, and NULL columns leave the property at its
          /// default (Guid.Empty, 0, false, or null for CurClaimId).
          /// </summary>
          public AccountTransactionInfo(IDataReader reader)
          {
              for (int i = 0; i < reader.FieldCount; i++)
              {
                  if (reader.IsDBNull(i))
                      continue;
                  switch (reader.GetName(i))
                  {
                      case "transaction_id":Id = reader.GetGuid(i); break;
                      case "transaction_type": TransactionType = reader.GetInt32(i); break;
                      case "cur_claim_id": CurClaimId = reader.GetGuid(i); break;
                      case "outcome_is_confirmed": IsConfirmedOutcome = reader.GetBoolean(i); break;
                      case "income_is_confirmed": IsConfirmedIncome = reader.GetBoolean(i); break;
                      case "amount": Amount = reader.GetDecimal(i); break;
                  }
              }
          }

          /// <summary>
          /// Reads all matching transactions into memory in one query. Any failure while building
          /// or running the command, or while reading, is rethrown as a DataAccessException with
          /// the original exception inside.
          /// </summary>
          public static List<AccountTransactionInfo> GetAccountTransactionsLinkedWithClaim(IDbConnection conn, Guid manProcId)
          {
              try
              {
                  var list = new List<AccountTransactionInfo>();

                  using (IDbCommand cmd = conn.CreateCommand())
                  {
                      cmd.CommandText = GetAccountTransactionsLinkedWithClaimCommandText();

                      // The caller passes the procedure row's IdentifierValue4, which the query
                      // compares with Account.manproc_id.
                      DbAdapterHelper.AddParameter(cmd, "@manproc_id", manProcId, DbType.Guid);

                      using (IDataReader reader = cmd.ExecuteReader())
                      {
                          while (reader.Read())
                          {
                              list.Add(new AccountTransactionInfo(reader));
                          }   
                      }

                      return list;
                  }
              }
              catch (Exception exception)
              {
                  throw new DataAccessException("Произошла ошибка при получении денежных операций связанных с требованием", exception);
              }
          }

          /// <summary>
          /// Selects transactions that have a cur_claim_id, whose account belongs to the given
          /// procedure, and whose transaction_type is not 5. The WHERE test on acc.manproc_id also
          /// drops transactions that have no matching account.
          /// </summary>
          private static string GetAccountTransactionsLinkedWithClaimCommandText()
          {
              StringBuilder sb = new StringBuilder();

              sb.AppendLine("SELECT act.* ");
              sb.AppendLine("FROM AccountTransaction AS act ");
              sb.AppendLine("LEFT JOIN Account AS acc ON acc.account_id = act.account_id ");
              sb.AppendLine("WHERE act.transaction_type <> 5 AND act.cur_claim_id IS NOT NULL AND acc.manproc_id=@manproc_id");
            
              return sb.ToString();
          }
      }

      #endregion
    }
}
