/*
 * Builds the report section on current creditor claims for one managed procedure as of a report
 * date. Collect loads the current claims and removes those whose payment transaction is
 * unconfirmed. It then turns them into display rows with claim and paid amounts, merged per
 * creditor or one per claim depending on a setting; manager reward claims can be merged first by
 * GetCurrentClaims. The rows are split into queues 1 to 4, plus 5 for non-physical procedures,
 * each numbered by SetNumberLine and formatted by GetClaimsByQueue, and a totals entry with queue
 * number 0 closes the list. The helpers share the ref sum and sumPaid totals and the
 * notOutComeSumClaims list, and fill them in call order.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using OBVEVO.Common;
using OBVEVO.Data;
using GARTARO.ReportPreviewPersonal.Report.Models;
using BO = OBVEVO.Data.BO;

namespace GARTARO.ReportPreviewPersonal.Report.DataCollect
{
    /// <summary>
    /// Holds no state; every member is static, and the running totals and row list travel between
    /// methods as ref arguments.
    /// </summary>
    public class CurrentClaimsData
    {
        #region Public methods
        /// <summary>
        /// Returns one entry per queue, followed by a totals entry. When isThousand is true, every
        /// amount is divided by 1000 and shown with three decimals instead of two.
        /// </summary>
        public static СведенияОТекущихТребованияхКредиторов Collect(
            ManagerProcedureDS.ManagerProcedureRow manProcRow, bool isThousand, DateTime dateReport)
        {
            Guid procedureId = manProcRow.procedure_id;
            // Decides below whether the fifth queue is added to the output.
            bool isFizProcedure = DBCommon.ProcedureForPhysical(procedureId);

            decimal sum = 0;
            decimal sumPaid = 0;

            // Example: a claim of 1234567.80 shows as "1234567.80", or as "1234.568" when
            // isThousand is set (1234.5678 rounded to three places). The decimal separator follows
            // the current culture.
            int denominatorRatio = 1;
            string digitsFormat = "{0:0.00}";
            if (isThousand)
            {
                denominatorRatio = 1000;
                digitsFormat = "{0:0.000}";
            }


            // Заполняем список непогашенных требований
            var claimsTable = new CreditorRegistryDS();
            
            // Fills claimsTable.CreditorClaim; every later step reads its rows from that table.
            BO.CreditorClaimBO.GetListCurrent(manProcRow.manproc_id, claimsTable, 0, true, true);
            // Collects the rows that will be displayed. The helpers append to it, and
            // GetClaimsByQueue reads it per queue.
            List<CreditorRegistryDS.CreditorClaimRow> notOutComeSumClaims = new List<CreditorRegistryDS.CreditorClaimRow>();
            // Returns the claims still to be turned into rows. When reward grouping is on, the
            // merged reward rows are already in notOutComeSumClaims and already counted in sum and
            // sumPaid.
            var notPaidClaims = GetCurrentClaims(claimsTable, manProcRow, procedureId, ref notOutComeSumClaims,
                ref sum, ref sumPaid, dateReport);

            // Исключим требования с неподтверждёнными списаниями
            ExcludeUnconfirmedClaims(ref notPaidClaims, manProcRow);

            // The setting chooses between merging claims per creditor and basis, and listing each
            // included claim on its own.
            if (OBVEVO.Common.Settings.Instance.AGroupCreditorCurClaim)
                AddCurrentClaims(notPaidClaims, manProcRow, procedureId, ref notOutComeSumClaims, ref sum, ref sumPaid);
            else
                AddCurrentClaimsNonGroup(notPaidClaims, ref notOutComeSumClaims, ref sum, ref sumPaid);

            // The order of the Add calls fixes the order of the queues in the report.
            var claimsQueues = new List<ТекущиеТребованияОчередь>();
            claimsQueues.Add(GetClaimsByQueue(QueueRegistryCur.FirstQueue,
                notOutComeSumClaims, manProcRow, procedureId, isThousand, dateReport));
            claimsQueues.Add(GetClaimsByQueue(QueueRegistryCur.SecondQueue,
                notOutComeSumClaims, manProcRow, procedureId, isThousand, dateReport));
            claimsQueues.Add(GetClaimsByQueue(QueueRegistryCur.ThirdQueue,
                notOutComeSumClaims, manProcRow, procedureId, isThousand, dateReport));
            claimsQueues.Add(GetClaimsByQueue(QueueRegistryCur.FourthQueue,
                notOutComeSumClaims, manProcRow, procedureId, isThousand, dateReport));
            // Physical-person procedures get no fifth queue.
            if (!isFizProcedure)
            {
                claimsQueues.Add(GetClaimsByQueue(QueueRegistryCur.FifthQueue,
                    notOutComeSumClaims, manProcRow, procedureId, isThousand, dateReport));
            }

            // The totals come from the running sums built above, not from adding the queue totals.
            // A row that GetClaimsByQueue skips (unconfirmed transaction, date after dateReport,
            // or a queue not requested above) still counts here.
            string sumStr = String.Format(digitsFormat, sum / denominatorRatio);
            string sumPaidStr = String.Format(digitsFormat, sumPaid / denominatorRatio);
            // Unlike the per-queue remainder, this one is not clamped at zero, so it can be
            // negative when payments exceed claims.
            decimal sumRemained = (sum - sumPaid) / denominatorRatio;

            // Переходим к задолжности за период
            ТекущиеТребованияОчередь notPaidClaimsSum = new ТекущиеТребованияОчередь
            {
                Номер_очереди = 0,
                Сумма_погашений = sumPaidStr,
                Сумма_требований = sumStr,
                Сумма_остатка = String.Format(digitsFormat, sumRemained)
            };

            // The totals entry, with queue number 0, is always the last element.
            claimsQueues.Add(notPaidClaimsSum);

            return new СведенияОТекущихТребованияхКредиторов
            {
                Текущие_требования_очереди = claimsQueues.ToArray()
            };
        }
        #endregion

        #region Private methods
        /// <summary>
        /// When reward grouping is on, it merges the reward claims of temporary, bankruptcy and
        /// financial managers per creditor and adds them straight to the shared list and totals. It
        /// then returns the remaining claims for the caller to process. Otherwise it returns all
        /// dated claims up to dateReport.
        /// </summary>
        private static List<CreditorRegistryDS.CreditorClaimRow> GetCurrentClaims(CreditorRegistryDS dsClaimHistory,
            ManagerProcedureDS.ManagerProcedureRow manProcRow, Guid procedureId, ref List<CreditorRegistryDS.CreditorClaimRow> notOutComeSumClaims,
            ref decimal sum, ref decimal sumPaid, DateTime dateReport)
        {
            {
                if (OBVEVO.Common.Settings.Instance.AGroupAward)
                {
                    // Case-insensitive, unanchored patterns for the reward wording of each manager
                    // type, in either grammatical ending. \s matches exactly one whitespace
                    // character between words.
                    string patternTime = @"вознаграждение\sвременно(го|му)\sуправляюще(го|му).*";
                    string patternConcurs = @"вознаграждение\sконкурсно(го|му)\sуправляюще(го|му).*";
                    string patternFinan = @"вознаграждение\sфинансово(го|му)\sуправляюще(го|му).*";

                    // The grouped rows come from a copy of the table. The merged rows that
                    // AddCurrentClaims rewrites (sum, basis, period) are therefore not the rows in
                    // dsClaimHistory that the return statement reads.
                    var PartnersData = (CreditorRegistryDS.CreditorClaimDataTable)dsClaimHistory.CreditorClaim.Copy();

                    // The counter i is reset for each loop, so the isLast test is true for the
                    // last group of that loop.
                    int i = 0;

                    // Only included, dated queue-11 rows whose basis matches the pattern are
                    // grouped, one group per creditor contact, in order of first appearance.
                    List<IGrouping<Guid, CreditorRegistryDS.CreditorClaimRow>> groupTime = PartnersData.Where(
                        claimRow => claimRow.include && !claimRow.Isclaim_dateNull() && claimRow._queue == 11 && Regex.IsMatch(claimRow.commitment, patternTime, RegexOptions.IgnoreCase)).GroupBy(claimRow => claimRow._contact_id).ToList();
                    List<IGrouping<Guid, CreditorRegistryDS.CreditorClaimRow>> groupConcurs = PartnersData.Where(
                      claimRow => claimRow.include && !claimRow.Isclaim_dateNull() && claimRow._queue == 11 && Regex.IsMatch(claimRow.commitment, patternConcurs, RegexOptions.IgnoreCase)).GroupBy(claimRow => claimRow._contact_id).ToList();
                    List<IGrouping<Guid, CreditorRegistryDS.CreditorClaimRow>> groupFinan = PartnersData.Where(
                     claimRow => claimRow.include && !claimRow.Isclaim_dateNull() && claimRow._queue == 11 && Regex.IsMatch(claimRow.commitment, patternFinan, RegexOptions.IgnoreCase)).GroupBy(claimRow => claimRow._contact_id).ToList();

                    foreach (IList<CreditorRegistryDS.CreditorClaimRow> part in groupTime)
                    {
                        // The period text is appended only to the last temporary-manager group,
                        // and only in observation procedures.
                        AddCurrentClaims(manProcRow, part, ref sum, ref sumPaid, ref notOutComeSumClaims, "Вознаграждение временного управляющего", (groupTime.Count - 1 == i && (DBCommon.CheckProcedureType(procedureId, DBCommon.ManagerProcedureType.ObservationNew) || DBCommon.CheckProcedureType(procedureId, DBCommon.ManagerProcedureType.Observation))),dateReport);
                        ++i;
                    }

                    // The counter is reset before each loop, so the last-group test in that loop
                    // is measured against that loop's own group count.
                    i = 0;
                    foreach (IList<CreditorRegistryDS.CreditorClaimRow> part in groupConcurs)
                    {
                        AddCurrentClaims(manProcRow, part, ref sum, ref sumPaid, ref notOutComeSumClaims, "Вознаграждение конкурсного управляющего", groupConcurs.Count - 1 == i,dateReport);
                        ++i;
                    }

                    i = 0;
                    foreach (IList<CreditorRegistryDS.CreditorClaimRow> part in groupFinan)
                    {
                        AddCurrentClaims(manProcRow, part, ref sum, ref sumPaid, ref notOutComeSumClaims, "Вознаграждение финансового управляющего", groupFinan.Count - 1 == i,dateReport);
                        ++i;
                    }

                    // Returns queue-11 claims that match none of the reward patterns, together
                    // with every claim above queue 11, dated no later than dateReport. Claims
                    // below queue 11 are dropped in this branch, and the include flag is not
                    // checked here.
                    return dsClaimHistory.CreditorClaim.Where(claimRow => (claimRow._queue == 11 && !Regex.IsMatch(claimRow.commitment, patternTime, RegexOptions.IgnoreCase) && !Regex.IsMatch(claimRow.commitment, patternConcurs, RegexOptions.IgnoreCase) && !Regex.IsMatch(claimRow.commitment, patternFinan, RegexOptions.IgnoreCase) || claimRow._queue > 11) && !claimRow.Isclaim_dateNull() && claimRow.claim_date <= dateReport).ToList();
                }

                // Without reward grouping, every dated claim up to dateReport is returned,
                // whatever its queue.
                return dsClaimHistory.CreditorClaim.Where(claimRow => !claimRow.Isclaim_dateNull() && claimRow.claim_date <= dateReport).ToList();
            }
        }

        /// <summary>
        /// Replaces the list with the claims whose linked transaction is confirmed, missing or
        /// absent. Claims without a transaction id come first in the new list.
        /// </summary>
        private static void ExcludeUnconfirmedClaims(
            ref List<CreditorRegistryDS.CreditorClaimRow> notPaidClaims, ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            AccountDS transactions = BO.AccountTransactionBO.GetIdsAndOutcomeIsConfirmedByManProcId(manProcRow.manproc_id);
            // Claims with no transaction are always kept.
            List<CreditorRegistryDS.CreditorClaimRow> confirmedClaims = notPaidClaims.Where(j => j.Istransaction_idNull()).ToList();

            // When the procedure has no transactions at all, the list is left as it was, including
            // claims that carry a transaction id.
            if (transactions.AccountTransaction.Count == 0)
            {
                return;
            }

            List<AccountDS.AccountTransactionRow> transactionRows = transactions.AccountTransaction.ToList();
            foreach (CreditorRegistryDS.CreditorClaimRow row in notPaidClaims.Where(j => !j.Istransaction_idNull()))
            {
                AccountDS.AccountTransactionRow transaction = transactionRows.Find(transactionRow => transactionRow.transaction_id == row.transaction_id);
                // A transaction id with no matching transaction is treated as confirmed.
                if (transaction == null || transaction.outcome_is_confirmed)
                {
                    confirmedClaims.Add(row);
                }
            }

            // Assigning to the ref parameter hands the filtered list back to Collect.
            notPaidClaims = confirmedClaims;
        }

        /// <summary>
        /// For each row, gathers every included, dated claim with the same queue, basis and
        /// procedure name, groups them by creditor, and adds one merged row per creditor. The
        /// grouped rows are then removed from the working list.
        /// </summary>
        private static void AddCurrentClaims(
            List<CreditorRegistryDS.CreditorClaimRow> notPaidClaims, ManagerProcedureDS.ManagerProcedureRow manProcRow, Guid procedureId,
            ref List<CreditorRegistryDS.CreditorClaimRow> notOutComeSumClaims, ref decimal sum, ref decimal sumPaid)
        {
            foreach (CreditorRegistryDS.CreditorClaimRow row in notPaidClaims)
            {
                // The procedure name (current or past) is part of the grouping key, so claims on
                // either side of the procedure start date are not merged.
                string procedureById = GetProcedureName(manProcRow, row, procedureId);
                int i = 0;
                List<IGrouping<Guid, CreditorRegistryDS.CreditorClaimRow>> groupedClaims;
                groupedClaims = notPaidClaims
                    .Where(claimRow => claimRow.include && !claimRow.Isclaim_dateNull() && claimRow._queue == row._queue &&
                                       claimRow.commitment == row.commitment &&
                                       GetProcedureName(manProcRow, claimRow, procedureId) == procedureById)
                    .GroupBy(claimRow => claimRow._contact_id)
                    .ToList();

                foreach (IList<CreditorRegistryDS.CreditorClaimRow> claimGroup in groupedClaims)
                {
                    string claim = claimGroup[0].claim;

                    // The shared claim text is passed on only when the whole group agrees.
                    // Otherwise the merged row gets an empty claim text through the parameter
                    // default.
                    if (claimGroup.All(claimRow => claimRow.claim == claim))
                    {
                        AddCurrentClaims(claimGroup, ref sum, ref sumPaid,
                            ref notOutComeSumClaims, row.commitment, (groupedClaims.Count == i), claim);
                    }
                    else
                    {
                        AddCurrentClaims(claimGroup, ref sum, ref sumPaid,
                            ref notOutComeSumClaims, row.commitment, (groupedClaims.Count == i));
                    }

                    ++i;

                    foreach (var notPaidClaim in claimGroup)
                    {
                        // Reassigning notPaidClaims does not change the list that the outer
                        // foreach walks. A later row whose matches were already removed finds no
                        // groups and adds nothing.
                        notPaidClaims = notPaidClaims.Where(claimRow => !claimRow.Equals(notPaidClaim)).ToList();
                    }
                }
            }
        }

        /// <summary>
        /// Adds each included claim up to queue 15 as its own row, with its confirmed payments
        /// filled in.
        /// </summary>
        private static void AddCurrentClaimsNonGroup(List<CreditorRegistryDS.CreditorClaimRow> notPaidClaims,
           ref List<CreditorRegistryDS.CreditorClaimRow> notOutComeSumClaims, ref decimal sum, ref decimal sumPaid)
        {
            foreach (CreditorRegistryDS.CreditorClaimRow row in notPaidClaims)
            {
                // Excluded rows and rows above queue 15 do not reach the totals or the report.
                if (!row.include || row._queue > 15)
                {
                    continue;
                }
                sum += row.claim_sum;
                var tableHistoryRow = new CreditorRegistryDS();
                // Payment history is read as of the current time, not as of dateReport.
                BO.CreditorClaimHistoryBO.GetListByClaimID(row.claim_id, System.DateTime.Now, tableHistoryRow);
                BO.CreditorClaimHistoryBO.FillOutcomeIsConfirmed(tableHistoryRow);
                decimal pay = 0;

                // Counts payments that have no outcome or a confirmed outcome. Example: payments
                // of 100 (no outcome), 50 (confirmed) and 30 (unconfirmed) add up to 150.
                pay = tableHistoryRow.CreditorClaimHistory.Aggregate(pay, (current, historyRow) =>
                    historyRow.Isoutcome_idNull() || historyRow._outcome_is_confirmed ? current + historyRow.sum_paid : current);

                sumPaid += pay;
                // Stored on the row so that GetClaimsByQueue can show it.
                row._sum_paid = pay;
                notOutComeSumClaims.Add(row);
            }
        }


        /// <summary>
        /// Builds one queue entry: numbered rows for the queue's included claims dated up to
        /// dateReport, in number_line order, plus the queue totals.
        /// </summary>
        private static ТекущиеТребованияОчередь GetClaimsByQueue(QueueRegistryCur numberOfQueue,
            List<CreditorRegistryDS.CreditorClaimRow> claims,
            ManagerProcedureDS.ManagerProcedureRow manProcRow, Guid procedureId, bool isThousand,DateTime dateReport)
        {
            int denominatorRatio = 1;
            string digitsFormat = "{0:0.00}";
            if (isThousand)
            {
                denominatorRatio = 1000;
                digitsFormat = "{0:0.000}";
            }
            decimal queueSum = 0;
            decimal queueSumPaid = 0;

            // Writes number_line on the shared rows; the ordering in the loop below depends on it.
            SetNumberLine(ref claims, numberOfQueue);

            // Распределяем по очередям
            int count = 0;
            List<ТекущееТребование> claimsList = new List<ТекущееТребование>();
            foreach (CreditorRegistryDS.CreditorClaimRow row in claims.Where(claimRow => claimRow.include && claimRow._queue == (byte)numberOfQueue && claimRow.claim_date <= dateReport).OrderBy(claimRow => claimRow.number_line))
            {
                string contactName = row._name;
                if (!row.Istransaction_idNull())
                {
                    var transactionTable = BO.AccountTransactionBO.GetById(row.transaction_id);
                    if (transactionTable.AccountTransaction.Count > 0)
                    {
                        var transaction = transactionTable.AccountTransaction[0];
                        // Only an explicit false confirmation skips the row; a null confirmation
                        // keeps it. Skipped rows do not advance count, so the displayed numbers
                        // stay consecutive.
                        if (!transaction.Isoutcome_is_confirmedNull() && !transaction.outcome_is_confirmed)
                        {
                            continue;
                        }
                    }
                }
                ++count;
                // Адрес
                if (BO.ContactBO.GetById(row._contact_id, null).Contact[0].type_id != DBCommon.GetGuid(DBCommon.ContactType.Person))
                {
                    string contactAddress = BO.ContactBO.GetContactAddress(row._contact_id);
                    if (!string.IsNullOrEmpty(contactAddress))
                        contactName +=
                            ", " + contactAddress;
                }


                // Процедура

                string procedure = string.Empty;

                // The procedure column stays empty in debt restructuring procedures.
                if (!DBCommon.CheckProcedureType(procedureId, DBCommon.ManagerProcedureType.DebtRestructuring))
                {
                    procedure = GetProcedureName(manProcRow, row, procedureId);
                }

                // Основание требований и сумма требований
                string basis = row.commitment;
                string claim = row.claim;

                // Queue totals add the raw amounts; division by 1000 happens only when formatting.
                queueSum += row.claim_sum;

                //Сумма требований

                string claimSumStr = String.Format(digitsFormat, row.claim_sum / denominatorRatio);

                queueSumPaid += row._sum_paid;

                //Сумма погашением

                string claimSumPaidStr = String.Format(digitsFormat, row._sum_paid / denominatorRatio);

                //Непогашенный остаток
                decimal claimSumRem = ((row.claim_sum - row._sum_paid) > 0) ? row.claim_sum - row._sum_paid : 0;

                // The row remainder is clamped at zero: a claim of 1000 with 1200 paid shows 0,
                // not -200.
                ТекущееТребование claimRow = new ТекущееТребование
                {
                    Номер_требования = count + ".",
                    Наименование_кредитора = contactName,
                    Процедура = procedure,
                    Назначение = (!row.IsclaimNull()) ? row.claim : string.Empty,
                    Основание_возникновения = (!row.IscommitmentNull()) ? basis : string.Empty,
                    Сумма = claimSumStr,
                    Погашено = claimSumPaidStr,
                    Непогашенный_остаток = String.Format(digitsFormat, claimSumRem / denominatorRatio)
                };

                claimsList.Add(claimRow);
            }

            // The queue remainder is clamped on the totals, not summed from the rows. Rows (1000,
            // paid 1200) and (500, paid 0) give 300, while their row remainders add up to 500.
            decimal queueSumRemained = ((queueSum - queueSumPaid) > 0) ? queueSum - queueSumPaid : 0;
            string queueSumStr = String.Format(digitsFormat, queueSum / denominatorRatio);
            string queueSumPaidStr = String.Format(digitsFormat, queueSumPaid / denominatorRatio);
            string queueSumRemainedStr = String.Format(digitsFormat, queueSumRemained / denominatorRatio);

            ТекущиеТребованияОчередь claimQueue = new ТекущиеТребованияОчередь
            {
                Список_требований = claimsList,
                Сумма_требований = queueSumStr,
                Сумма_погашений = queueSumPaidStr,
                Сумма_остатка = queueSumRemainedStr,
                Номер_очереди = (byte)numberOfQueue
            };

            return claimQueue;
        }

        /// <summary>
        /// Uses the resolution start date if present, otherwise the procedure start. A claim dated
        /// before that gets the past procedure's name; a later claim, or one with no date, gets the
        /// current name.
        /// </summary>
        private static string GetProcedureName(ManagerProcedureDS.ManagerProcedureRow ageCert,
            CreditorRegistryDS.CreditorClaimRow contractorClaimsRow,Guid procedureId)
        {
            DateTime procWindupCheckDate;
            if (ageCert.Isproc_start_resoluteNull())
                procWindupCheckDate = ageCert.procedure_start;
            else
                procWindupCheckDate = ageCert.proc_start_resolute;
            
            
            return (!contractorClaimsRow.Isclaim_dateNull() && procWindupCheckDate > contractorClaimsRow.claim_date)
                ? DBCommon.GetPastProcedureName(procedureId)
                : DBCommon.GetCurrentProcedureName(procedureId);
        }

        /// <summary>
        /// Numbers the queue's dated claims 1, 2, 3… by claim date. Undated claims continue the
        /// sequence in their previous number_line order; for example, three dated and two undated
        /// claims get 1–3 and 4–5.
        /// </summary>
        private static void SetNumberLine(
            ref List<CreditorRegistryDS.CreditorClaimRow> notPaidClaims, QueueRegistryCur numberOfQueue)
        {
            List<CreditorRegistryDS.CreditorClaimRow> queueClaims = notPaidClaims.Where(
                claimRow => claimRow._queue == (byte)numberOfQueue && !claimRow.Isclaim_dateNull())
                .OrderBy(claimRow => claimRow.claim_date).ToList();

            int position = 1;

            if (queueClaims.Count > 0)
            {
                foreach (CreditorRegistryDS.CreditorClaimRow row in queueClaims)
                {
                    row.number_line = position;
                    ++position;
                }
            }
            var concurClaims = notPaidClaims.Where(
                j => j._queue == (byte)numberOfQueue && j.Isclaim_dateNull())
                .OrderBy(j => j.number_line).ToList();
            if (concurClaims.Count > 0)
            {
                if (concurClaims.Any())
                {
                    foreach (CreditorRegistryDS.CreditorClaimRow concurClaim in concurClaims)
                    {
                        concurClaim.number_line = position;
                        ++position;
                    }
                }
            }
        }

        /// <summary>
        /// Merges one creditor's reward claims into a single row. Claims are filtered by claim date
        /// and payments are read as of dateReport. Only the latest row is added, carrying the
        /// group's sums.
        /// </summary>
        private static void AddCurrentClaims(ManagerProcedureDS.ManagerProcedureRow manProcRow,
            IList<CreditorRegistryDS.CreditorClaimRow> claims, ref decimal sum, ref decimal sumPaid,
            ref List<CreditorRegistryDS.CreditorClaimRow> notOutComeSumClaims, string commitment, bool isLast, DateTime dateReport)
        {
            // The rows are filtered against dateReport, and payments are read as of dateReport.
            var filtered = claims.Where(claimRow => claimRow.claim_date <= dateReport).OrderBy(claimRow => claimRow.claim_date).ToList();

            if (filtered.Count > 0)
            {
                decimal newPaid = 0;

                foreach (CreditorRegistryDS.CreditorClaimRow row in filtered)
                {
                    var sumPaidTable = new CreditorRegistryDS();

                    // Payment history is limited to dateReport, so later payments are not counted.
                    BO.CreditorClaimHistoryBO.GetListByClaimID(row.claim_id, dateReport, sumPaidTable);
                    BO.CreditorClaimHistoryBO.FillOutcomeIsConfirmed(sumPaidTable);
                    // newPaid sums the payments of every row in the group that have no outcome or a confirmed one.
                    newPaid = sumPaidTable.CreditorClaimHistory.Aggregate(newPaid, (current, historyRow) =>
                        historyRow.Isoutcome_idNull() || historyRow._outcome_is_confirmed ? current + historyRow.sum_paid : current);
                }

                // The latest claim is rewritten in place to stand for the whole group: its claim
                // sum becomes the total of the filtered rows.
                var tempRow = filtered[filtered.Count - 1];
                tempRow.claim_sum = filtered.Sum(g => g.claim_sum);

                DateTime periodStart;
                // The period starts at the manager assignment resolution date if present,
                // otherwise at the assignment date.
                if (manProcRow.Isassigned_manager_resoluteNull())
                    periodStart = manProcRow.assigned_manager_date;
                else
                    periodStart = manProcRow.assigned_manager_resolute;

                tempRow.commitment = commitment;
                string claimForPeriod = filtered[0].claim;

                // Only the last group gets the period text appended to its basis.
                if (isLast)
                {
                    DateTime periodEnd;
                    if (manProcRow.Isprocedure_continueNull())
                        periodEnd = manProcRow.procedure_finish;
                    else
                        periodEnd = manProcRow.procedure_continue;

                    // The period ends on the last day of the previous month, or earlier if the
                    // procedure continuation date (or finish date, when there is none) falls
                    // before it.
                    var reallocatedPeriod = GetEndOfLastMonth();
                    if (reallocatedPeriod > periodEnd)
                    {
                        reallocatedPeriod = periodEnd;
                    }

                    tempRow.commitment = string.Concat(tempRow.commitment, " за период с ", periodStart.ToShortDateString(), " по ", reallocatedPeriod.ToShortDateString());
                }

                // The claim text is kept only when every merged row has the same one; otherwise it
                // is left empty.
                if (filtered.All(claimRow => claimRow.claim == claimForPeriod))
                {
                    tempRow.claim = claimForPeriod;
                }
                else
                {
                    tempRow.claim = string.Empty;
                }

                tempRow._sum_paid = newPaid;

                sum += tempRow.claim_sum;
                sumPaid += newPaid;
                notOutComeSumClaims.Add(tempRow);
            }
        }

        /// <summary>
        /// Merges one creditor group into a single row as the reward version does, but filters and
        /// reads payments as of the current time. A group whose latest row has an unconfirmed
        /// transaction is kept out of the totals.
        /// </summary>
        private static void AddCurrentClaims(IList<CreditorRegistryDS.CreditorClaimRow> claimHistory,
            ref decimal sum, ref decimal sumPaid,
           ref List<CreditorRegistryDS.CreditorClaimRow> notOutComeSumClaims, string commitment, bool isLast, string claimForPeriod = "")
        {
            var filtered = claimHistory.Where(claimRow => claimRow.claim_date <= System.DateTime.Now).OrderBy(claimRow => claimRow.claim_date).ToList();
            // Есть для одного контрагента

            if (filtered.Count > 0)
            {
                decimal newPaid = 0;

                foreach (CreditorRegistryDS.CreditorClaimRow row in filtered)
                {
                    var sumPaidTable = new CreditorRegistryDS();

                    BO.CreditorClaimHistoryBO.GetListByClaimID(row.claim_id, DateTime.Now, sumPaidTable);
                    BO.CreditorClaimHistoryBO.FillOutcomeIsConfirmed(sumPaidTable);
                    newPaid = sumPaidTable.CreditorClaimHistory.Aggregate(newPaid, (current, historyRow) =>
                        historyRow.Isoutcome_idNull() || historyRow._outcome_is_confirmed ? current + historyRow.sum_paid : current);
                }

                var tempRow = filtered[filtered.Count - 1];
                tempRow.claim_sum = filtered.Sum(g => g.claim_sum);
                tempRow.commitment = commitment;
                // When the group's claim texts differ, the caller omits claimForPeriod and the
                // default leaves the text empty.
                tempRow.claim = claimForPeriod;

                bool addFlag = false;
                // Only the transaction of the latest row is checked, not those of the other rows
                // in the group.
                if (!tempRow.Istransaction_idNull())
                {
                    var outcome_is_confirmed = BO.AccountTransactionBO.GetById(tempRow.transaction_id);

                    if (outcome_is_confirmed.AccountTransaction.Count > 0)
                    {
                        var val = outcome_is_confirmed.AccountTransaction[0];

                        // An explicitly unconfirmed transaction sets paid to zero and leaves sum
                        // and sumPaid unchanged. The row is still added to the list.
                        if (!val.Isoutcome_is_confirmedNull() && (!val.outcome_is_confirmed))
                        {
                            tempRow._sum_paid = (decimal)0.0;

                            sum += (decimal)0.0;
                            sumPaid += (decimal)0.0;
                            addFlag = true;
                        }
                    }
                }

                if (!addFlag)
                {
                    tempRow._sum_paid = newPaid;

                    sum += tempRow.claim_sum;
                    sumPaid += newPaid;
                }
                // Every non-empty group adds exactly one row, whichever branch ran.
                notOutComeSumClaims.Add(tempRow);
            }
        }

        /// <summary>
        /// Example: run in any month, it returns the previous month's last day at midnight, whether
        /// that month has 28, 29, 30 or 31 days. AddMonths clamps day 31 to the shorter month
        /// first.
        /// </summary>
        private static DateTime GetEndOfLastMonth()
        {
            DateTime day = DateTime.Now.AddMonths(-1);
            return new DateTime(day.Year, day.Month, DateTime.DaysInMonth(day.Year, day.Month));
        }
        #endregion
    }
}
