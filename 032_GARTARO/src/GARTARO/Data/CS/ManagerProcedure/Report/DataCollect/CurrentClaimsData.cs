/*
 * Builds the current-creditor-claims section of a manager procedure report as of a report date. It
 * loads the procedure's current claims and filters them by date. It can merge manager fee claims
 * per creditor, drops claims tied to unconfirmed transactions, then either groups the rest per
 * creditor or lists them one by one. Every step shares one result row list and two running totals
 * (claimed, paid), passed by ref. Collect then turns that list into sections for queues 11–15 plus
 * a totals entry. The order matters: fee rows are placed first, and only the remaining claims pass
 * through the transaction filter and grouping.
 */
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;

namespace GARTARO.Data.CS.ManagerProcedure.Report.DataCollect
{
    public class CurrentClaimsData
    {
        /// <summary>
        /// Returns sections for queues 11, 12, 13 and 14, plus 15 when
        /// DBCommon.ProcedureForPhysical is false, and then a totals entry with queue number 0. The
        /// queue sections are built from the shared row list; the totals come from the running
        /// sums.
        /// </summary>
        public static СведенияОТекущихТребованияхКредиторов Collect(
            ManagerProcedureDS.ManagerProcedureRow manProcRow,
            bool isThousand, DateTime dateReport)
        {
            var procId = manProcRow.procedure_id;
            var fl = DBCommon.ProcedureForPhysical(procId);
            var sumClaims = (decimal)0;
            var retrieved = (decimal)0;
            var currentClaim = new СведенияОТекущихТребованияхКредиторов();
            // Amounts are divided by div and printed with format. For example, 1234567.891 prints
            // as "1234567.89", or as "1234.568" when isThousand is set.
            var div = 1;
            var format = "{0:0.00}";
            if (isThousand)
            {
                div = 1000;
                format = "{0:0.000}";
            }
            var dsCreditor = new CreditorRegistryDS();
            CreditorClaimBO.GetListCurrent(manProcRow.manproc_id, dsCreditor, 0, true, true);

            var rows = new List<CreditorRegistryDS.CreditorClaimRow>();
            // Fills rows, sumClaims and retrieved with the merged fee rows when AGroupAward is on.
            // It returns in buff the dated claims up to dateReport that still need placing.
            var buff = GetData4SeniorFirstDebtorList(dsCreditor.CreditorClaim, manProcRow, procId, ref rows, ref sumClaims, ref retrieved, dateReport);

            // Runs before grouping so that claims whose linked transaction is found and
            // unconfirmed never reach the totals. The fee rows already in rows are not affected.
            FillCreditorOutcome(ref buff, manProcRow);

            // Chooses between grouping claims per creditor and key (GetData4SeniorListNew) and
            // adding each included claim as its own row (GetData4SeniorList).
            if (OBVEVO.Common.Settings.Instance.AGroupCreditorCurClaim)
            {
                GetData4SeniorListNew(buff, manProcRow, procId, ref rows, ref sumClaims, ref retrieved);
            }
            else
            {
                GetData4SeniorList(buff, ref rows, ref sumClaims, ref retrieved);
            }


            var спискиТребований = new List<ТекущиеТребованияОчередь>();
            // Each call reads the same rows list and renumbers the number_line of that queue's
            // rows before reading them.
            спискиТребований.Add(GetCurrentClaims(11, rows, manProcRow, procId, isThousand, dateReport));
            спискиТребований.Add(GetCurrentClaims(12, rows, manProcRow, procId, isThousand, dateReport));
            спискиТребований.Add(GetCurrentClaims(13, rows, manProcRow, procId, isThousand, dateReport));
            спискиТребований.Add(GetCurrentClaims(14, rows, manProcRow, procId, isThousand, dateReport));
            if (!fl)
            {
                спискиТребований.Add(GetCurrentClaims(15, rows, manProcRow, procId, isThousand, dateReport));
            }

            // These totals come from the grouping step's accumulators, not from the queue
            // sections. They can include rows the sections never show, such as included rows
            // outside queues 11–15, so they need not equal the sum of the section totals.
            var сумма_требований = string.Format(format, (sumClaims / div));
            var сумма_погашений = string.Format(format, (retrieved / div));
            // Unlike the per-queue remainders, this overall remainder is not clamped at zero, so
            // overpayment gives a negative value.
            var precessSums = (sumClaims - retrieved) / div;
            var итого = new ТекущиеТребованияОчередь
            {
                Номер_очереди = 0,
                Сумма_погашений = сумма_погашений,
                Сумма_требований = сумма_требований,
                Сумма_остатка = string.Format(format, precessSums)
            };
            спискиТребований.Add(итого);
            currentClaim.Текущие_требования_очереди = спискиТребований.ToArray();
            return currentClaim;
        }

        /// <summary>
        /// Merges manager fee claims in queue 11 into one row per creditor when AGroupAward is set.
        /// It adds those rows and their sums through the ref parameters and returns the other
        /// claims dated on or before dateReport. With the flag off, it only applies the date filter
        /// and adds nothing.
        /// </summary>
        private static List<CreditorRegistryDS.CreditorClaimRow> GetData4SeniorFirstDebtorList(CreditorRegistryDS.CreditorClaimDataTable creditorClaim,
                                                                                        ManagerProcedureDS.ManagerProcedureRow manProcRow,
                                                                                        System.Guid manProcId,
                                                                                        ref List<CreditorRegistryDS.CreditorClaimRow> resultRows,
                                                                                        ref decimal claimsSum,
                                                                                        ref decimal paidSum,
                                                                                        DateTime dateReport)
        {
            if (OBVEVO.Common.Settings.Instance.AGroupAward)
            {
                // Case-insensitive and unanchored, so the phrase may appear anywhere in
                // commitment. Each pattern accepts either of the two spelled case endings of the
                // fee phrase.
                const string временныйУправляющий = @"вознаграждение\sвременно(го|му)\sуправляюще(го|му).*";
                const string конкурсный = @"вознаграждение\sконкурсно(го|му)\sуправляюще(го|му).*";
                const string финансовый = @"вознаграждение\sфинансово(го|му)\sуправляюще(го|му).*";

                // A copy of the table is used because FillSenirorDebtsList overwrites claim_sum,
                // commitment, claim and _sum_paid on the rows it merges. The rows returned at the
                // end stay untouched.
                var copiedClaims = (CreditorRegistryDS.CreditorClaimDataTable)creditorClaim.Copy();

                // Only included, dated queue-11 rows whose commitment matches the pattern are
                // merged.
                var creditorClaimRows = copiedClaims
                    .Where(g => g.include && !g.Isclaim_dateNull() && g._queue == 11 &&
                                Regex.IsMatch(g.commitment, временныйУправляющий, RegexOptions.IgnoreCase));
                // The counter is reset for each fee kind, so each "last group" check compares
                // the count of its own kind with that kind's index.
                int aCounter = 0;
                // One group per creditor contact. Each group becomes one result row.
                var creditorClaimRowsGroups = creditorClaimRows
                    .GroupBy(j => j._contact_id).ToList();

                foreach (IList<CreditorRegistryDS.CreditorClaimRow> group in creditorClaimRowsGroups)
                {
                    // The period suffix is added only to the last group, and only when the
                    // procedure is Observation or ObservationNew. With three groups, only the
                    // group at index 2 gets it.
                    FillSenirorDebtsList(manProcRow, group, ref claimsSum, ref paidSum, resultRows, "Вознаграждение временного управляющего", creditorClaimRowsGroups.Count - 1 == aCounter && (DBCommon.CheckProcedureType(manProcId, DBCommon.ManagerProcedureType.ObservationNew) || DBCommon.CheckProcedureType(manProcId, DBCommon.ManagerProcedureType.Observation)), dateReport);
                    aCounter++;
                }


                aCounter = 0;
                var creditorClaimRowsK = copiedClaims
                    .Where(g => g.include && !g.Isclaim_dateNull() && g._queue == 11 &&
                                Regex.IsMatch(g.commitment, конкурсный, RegexOptions.IgnoreCase));

                var creditorClaimRowsGroupsK = creditorClaimRowsK
                    .GroupBy(j => j._contact_id).ToList();
                foreach (IList<CreditorRegistryDS.CreditorClaimRow> group in creditorClaimRowsGroupsK)
                {
                    // For these fees the last group always gets the period suffix, whatever the
                    // procedure type.
                    FillSenirorDebtsList(manProcRow, group, ref claimsSum, ref paidSum, resultRows, "Вознаграждение конкурсного управляющего", creditorClaimRowsGroupsK.Count - 1 == aCounter, dateReport);
                    aCounter++;
                }

                aCounter = 0;
                var creditorClaimRowsF = copiedClaims
                    .Where(g => g.include && !g.Isclaim_dateNull() && g._queue == 11 &&
                                Regex.IsMatch(g.commitment, финансовый, RegexOptions.IgnoreCase));

                var creditorClaimRowsGroupsF = creditorClaimRowsF
                    .GroupBy(j => j._contact_id).ToList();
                foreach (IList<CreditorRegistryDS.CreditorClaimRow> group in creditorClaimRowsGroupsF)
                {
                    FillSenirorDebtsList(manProcRow, group, ref claimsSum, ref paidSum, resultRows, "Вознаграждение финансового управляющего", creditorClaimRowsGroupsF.Count - 1 == aCounter, dateReport);
                    aCounter++;
                }

                // Because && binds tighter than ||, this keeps queue-11 rows that match none of
                // the fee patterns, plus every row above queue 11, and then requires a claim_date
                // on or before dateReport. Rows below queue 11 are dropped, and include is not
                // checked here.
                return creditorClaim.Where(g => (g._queue == 11 &&
                                !Regex.IsMatch(g.commitment, временныйУправляющий, RegexOptions.IgnoreCase) &&
                                !Regex.IsMatch(g.commitment, конкурсный, RegexOptions.IgnoreCase) &&
                                !Regex.IsMatch(g.commitment, финансовый, RegexOptions.IgnoreCase) || g._queue > 11) &&
                                !g.Isclaim_dateNull() && g.claim_date <= dateReport).ToList();
            }
            else
            {
                // Every queue is kept here, including queues below 11.
                return creditorClaim.Where(g => !g.Isclaim_dateNull() && g.claim_date <= dateReport).ToList();
            }
        }

        /// <summary>
        /// Drops claims whose linked transaction is found among the procedure's account
        /// transactions and is not confirmed. Claims with no transaction, or whose transaction is
        /// not found, stay. The list is passed by ref because it is replaced with a new one.
        /// </summary>
        private static void FillCreditorOutcome(ref List<CreditorRegistryDS.CreditorClaimRow> claims, ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            AccountDS accountDs = AccountTransactionBO.GetIdsAndOutcomeIsConfirmedByManProcId(manProcRow.manproc_id);

            // Rows without a transaction come first in the new list and rows with a transaction
            // follow, so the original order is not kept.
            List<CreditorRegistryDS.CreditorClaimRow> result = claims.Where(j => j.Istransaction_idNull()).ToList();

            // With no transactions at all, the caller's list is left exactly as it was, including
            // the rows that have a transaction id.
            if (accountDs.AccountTransaction.Count == 0)
            {
                return;
            }

            List<AccountDS.AccountTransactionRow> transactions = accountDs.AccountTransaction.ToList();

            List<CreditorRegistryDS.CreditorClaimRow> claimsWithTransaction = claims.Where(j => !j.Istransaction_idNull()).ToList();

            foreach (CreditorRegistryDS.CreditorClaimRow creditorClaimRow in claimsWithTransaction)
            {
                AccountDS.AccountTransactionRow accountTransactionRow = transactions.Find(g => g.transaction_id == creditorClaimRow.transaction_id);
                if (accountTransactionRow == null || accountTransactionRow.outcome_is_confirmed)
                {
                    result.Add(creditorClaimRow);
                }
            }
            claims = result;
        }

        /// <summary>
        /// Merges one creditor's group of fee claims into the latest of them. The payments counted
        /// are history entries up to dateReport that have no outcome or a confirmed outcome. The
        /// merged row is always counted into both totals.
        /// </summary>
        private static void FillSenirorDebtsList(ManagerProcedureDS.ManagerProcedureRow manProcRow,
            IList<CreditorRegistryDS.CreditorClaimRow> claims,
            ref decimal claimsSum,
            ref decimal paidSum,
            IList<CreditorRegistryDS.CreditorClaimRow> resultRows,
            string commitment,
            bool addPeriod, DateTime dateReport)
        {
            // Filters on dateReport, as the payments below are read as of dateReport.
            claims = claims.Where(j => j.claim_date <= dateReport).OrderBy(j => j.claim_date).ToList();
            if (claims.Count > 0)
            {
                decimal result = 0;
                foreach (var claim in claims)
                {
                    CreditorRegistryDS creditorClaimHistoryDS = new CreditorRegistryDS();
                    CreditorClaimHistoryBO.GetListByClaimID(claim.claim_id, dateReport, creditorClaimHistoryDS);
                    CreditorClaimHistoryBO.FillOutcomeIsConfirmed(creditorClaimHistoryDS);
                    // The aggregate is seeded with result, so paid amounts accumulate across every
                    // claim of the group rather than resetting per claim.
                    result = creditorClaimHistoryDS.CreditorClaimHistory.Aggregate(result, (j, k) => k.Isoutcome_idNull() || k._outcome_is_confirmed ? j + k.sum_paid : j);
                }
                // Despite its name, this is the latest claim by date. If claims of 100 and 200 are
                // merged, that row ends with claim_sum 300 while keeping its own identity.
                var firstClaim = claims[claims.Count - 1];
                firstClaim.claim_sum = claims.Sum(j => j.claim_sum);
                // The period starts at the manager assignment resolution date, or at the
                // assignment date when there is no resolution date.
                var periodStart = manProcRow.Isassigned_manager_resoluteNull() ? manProcRow.assigned_manager_date : manProcRow.assigned_manager_resolute;
                firstClaim.commitment = commitment;

                var claimName = claims[0].claim;
                if (addPeriod)
                {
                    // The period ends at the last day of the previous month, but never after the
                    // procedure end. The end is the continuation date when set, otherwise the
                    // finish date.
                    var procedureFinish = manProcRow.Isprocedure_continueNull() ? manProcRow.procedure_finish : manProcRow.procedure_continue;
                    var dateMin = GetLastDayOfPreviousMonth();
                    if (dateMin > procedureFinish)
                    {
                        dateMin = procedureFinish;
                    }

                    firstClaim.commitment += " за период с "
                                              + periodStart.ToShortDateString()
                                              + " по "
                                              + dateMin.ToShortDateString();
                }

                // The claim text survives only if every merged claim has the same text; otherwise
                // it is blanked.
                if (claims.All(e => e.claim == claimName))
                {
                    firstClaim.claim = claimName;
                }
                else
                {
                    firstClaim.claim = string.Empty;
                }

                firstClaim._sum_paid = result;
                claimsSum += firstClaim.claim_sum;
                paidSum += result;
                resultRows.Add(firstClaim);
            }
        }

        /// <summary>
        /// Groups the remaining claims by queue, commitment text and procedure source, then by
        /// creditor contact. Each group becomes one merged row through the overload that reads
        /// payments as of the current time.
        /// </summary>
        private static void GetData4SeniorListNew(List<CreditorRegistryDS.CreditorClaimRow> claims, ManagerProcedureDS.ManagerProcedureRow manProcRow, System.Guid manProcId, ref List<CreditorRegistryDS.CreditorClaimRow> resultRows, ref decimal claimsSum, ref decimal paidSum)
        {
            // Starts as the same list as claims. It is reassigned, never changed in place, so the
            // enumeration over claims below stays valid.
            List<CreditorRegistryDS.CreditorClaimRow> remainingClaims = claims;

            int groupCounter = 0;

            foreach (CreditorRegistryDS.CreditorClaimRow currentClaim in claims)
            {
                byte queue = currentClaim._queue;
                string commitment = currentClaim.commitment;
                string source = GetSource(manProcRow, currentClaim, manProcId);

                // Rows with include false never match any key, so they are neither added to the
                // result nor counted.
                var groups = remainingClaims
                    .Where(g => g.include && !g.Isclaim_dateNull() && g._queue == queue && g.commitment == commitment && GetSource(manProcRow, g, manProcId) == source)
                    .GroupBy(j => j._contact_id)
                    .ToList();

                foreach (IList<CreditorRegistryDS.CreditorClaimRow> group in groups)
                {
                    var claimName = group[0].claim;

                    // Passes the shared claim text when all rows agree, otherwise an empty text.
                    if (group.All(g => g.claim == claimName))
                    {
                        FillSenirorDebtsList(group, ref claimsSum, ref paidSum, resultRows, currentClaim.commitment, groups.Count == groupCounter, claimName);
                    }
                    else
                    {
                        FillSenirorDebtsList(group, ref claimsSum, ref paidSum, resultRows, currentClaim.commitment, groups.Count == groupCounter, "");
                    }

                    groupCounter++;

                    foreach (var groupRow in group)
                    {
                        // Consumed rows leave remainingClaims, so a later claim with the same key
                        // finds no groups and is not merged twice. Building a new list avoids
                        // modifying the list being enumerated.
                        remainingClaims = remainingClaims.Where(g => !g.Equals(groupRow)).ToList();
                    }
                }
            }
        }

        /// <summary>
        /// Adds every included claim of queue 15 or lower as its own row and adds its sum to
        /// claimsSum. The paid amount counts history entries with no outcome or a confirmed
        /// outcome, read as of the current time rather than the report date.
        /// </summary>
        private static void GetData4SeniorList(List<CreditorRegistryDS.CreditorClaimRow> claims, ref List<CreditorRegistryDS.CreditorClaimRow> resultRows, ref decimal claimsSum, ref decimal paidSum)
        {
            foreach (var j in claims)
            {
                if (j.include && j._queue <= 15)
                {
                    claimsSum += j.claim_sum;
                    CreditorRegistryDS creditorClaimHistoryDS = new CreditorRegistryDS();
                    CreditorClaimHistoryBO.GetListByClaimID(j.claim_id, DateTime.Now, creditorClaimHistoryDS);
                    CreditorClaimHistoryBO.FillOutcomeIsConfirmed(creditorClaimHistoryDS);
                    decimal sum = 0;
                    sum = creditorClaimHistoryDS.CreditorClaimHistory.Aggregate(sum, (decimal a, CreditorRegistryDS.CreditorClaimHistoryRow b) =>
                    {
                        if (b.Isoutcome_idNull() || b._outcome_is_confirmed)
                        {
                            return a + b.sum_paid;
                        }

                        return a;
                    });
                    paidSum += sum;
                    j._sum_paid = sum;
                    resultRows.Add(j);

                }
            }
        }

        /// <summary>
        /// Builds one queue section. It lists included rows of the queue dated on or before
        /// dateReport, in number_line order, each with its creditor, source, purpose and basis, and
        /// the amounts of sum, paid and remainder.
        /// </summary>
        private static ТекущиеТребованияОчередь GetCurrentClaims(byte queue,
            List<CreditorRegistryDS.CreditorClaimRow> claims,
            ManagerProcedureDS.ManagerProcedureRow manProcRow,
            System.Guid procId, bool isThousand, DateTime dateReport)
        {
            int div = 1;
            string format = "{0:0.00}";
            if (isThousand)
            {
                div = 1000;
                format = "{0:0.000}";
            }
            decimal claimsSum = 0;
            decimal paidSum = 0;
            // Renumbers the queue's rows first, so the listing below follows claim date order.
            FillSort(ref claims, queue);
            int num = 0;
            List<ТекущееТребование> списокТребований = new List<ТекущееТребование>();
           
            foreach (var claimRow in claims.Where(j => j.include && j._queue == queue && j.claim_date <= dateReport).OrderBy(j => j.number_line))
            {
                // A row whose transaction exists and is explicitly unconfirmed is skipped. A
                // missing transaction or a null confirmation flag still lists the row.
                if (!claimRow.Istransaction_idNull())
                {
                    AccountDS accountDs = AccountTransactionBO.GetById(claimRow.transaction_id);
                    if (accountDs.AccountTransaction.Count > 0)
                    {
                        AccountDS.AccountTransactionRow transactionRow = accountDs.AccountTransaction[0];
                        if (!transactionRow.Isoutcome_is_confirmedNull() && !transactionRow.outcome_is_confirmed)
                        {
                            continue;
                        }
                    }
                }
                // Only listed rows are numbered, so the numbers stay contiguous after skips: "1.",
                // "2.", and so on.
                num++;
                string creditor = claimRow._name;
                ContactDS contactDs = ContactBO.GetById(claimRow._contact_id);
                // The address is appended only for contacts that are not persons, and only when it
                // is non-empty.
                if (contactDs.Contact[0].type_id != DBCommon.GetGuid(DBCommon.ContactType.Person))
                {
                    string address = ContactBO.GetContactAddress(claimRow._contact_id);
                    if (!string.IsNullOrEmpty(address))
                    {
                        creditor = $"{creditor}, {address}";
                    }
                }
                string source = string.Empty;
                // The source column stays blank for debt restructuring procedures.
                if (!DBCommon.CheckProcedureType(procId, DBCommon.ManagerProcedureType.DebtRestructuring))
                {
                    source = GetSource(manProcRow, claimRow, procId);
                }

                claimsSum += claimRow.claim_sum;
                paidSum += claimRow._sum_paid;
                // Clamped at zero: a claim of 1000 with 1200 paid shows a remainder of 0.
                decimal remainder = claimRow.claim_sum - claimRow._sum_paid > 0 ? claimRow.claim_sum - claimRow._sum_paid : 0;
                var requirement = new ТекущееТребование
                {
                    Номер_требования = $"{num}.",
                    Наименование_кредитора = creditor,
                    Процедура = source,
                    Назначение = !claimRow.IsclaimNull() ? claimRow.claim : string.Empty,
                    Основание_возникновения = !claimRow.IscommitmentNull() ? claimRow.commitment : string.Empty,
                    Сумма = string.Format(format, (claimRow.claim_sum / div)),
                    Погашено = string.Format(format, (claimRow._sum_paid / div)),
                    Непогашенный_остаток = string.Format(format, (remainder / div))
                };

                списокТребований.Add(requirement);
            }
            // The queue total is clamped the same way, after summing the signed differences. Rows
            // of 100 paid 150 and 100 paid 0 give a remainder of 50.
            decimal remainderSum = claimsSum - paidSum > (decimal)0
                ? claimsSum - paidSum
                : (decimal)0;
           var сумма_требований = 
                string.Format(format, (claimsSum / div));
            var сумма_погашений = 
                string.Format(format, (paidSum / div));
            var сумма_остатка = 
                string.Format(format, (remainderSum / div));
            var queueResult = new ТекущиеТребованияОчередь
            {
                Список_требований = списокТребований,
                Сумма_требований = сумма_требований,
                Сумма_погашений = сумма_погашений,
                Сумма_остатка = сумма_остатка,
                Номер_очереди = queue
            };
            return queueResult;
        }
        /// <summary>
        /// A claim dated before the procedure start (the resolution date when set, otherwise
        /// procedure_start) belongs to the past procedure name. An undated claim, or one dated on
        /// or after the start, gets the current procedure name.
        /// </summary>
        private static string GetSource(ManagerProcedureDS.ManagerProcedureRow manProcRow, CreditorRegistryDS.CreditorClaimRow claimRow, Guid procId)
        {
            DateTime dateTime = manProcRow.Isproc_start_resoluteNull() ? manProcRow.procedure_start : manProcRow.proc_start_resolute;
            return (!claimRow.Isclaim_dateNull() && dateTime > claimRow.claim_date) ? DBCommon.GetPastProcedureName(procId) : DBCommon.GetCurrentProcedureName(procId);
        }
        /// <summary>
        /// Assigns number_line within one queue. Dated rows are numbered first by claim date, then
        /// undated rows follow in their previous number_line order. For example, three dated and
        /// two undated rows get 1–3 and 4–5.
        /// </summary>
        private static void FillSort(ref List<CreditorRegistryDS.CreditorClaimRow> claims, byte queue)
        {
            long num = 1L;
            foreach (var datedClaim in claims.Where(j => j._queue == queue && !j.Isclaim_dateNull()).OrderBy(j => j.claim_date))
            {
                datedClaim.number_line = (int)num;
                num += 1L;
            }

            foreach (var undatedClaim in claims.Where(j => j._queue == queue && j.Isclaim_dateNull()).OrderBy(j => j.number_line))
            {
                undatedClaim.number_line = (int)num;
                num += 1L;
            }
        }
        /// <summary>
        /// Merges a group into its latest row by date, using payments read as of the current time.
        /// If that row's transaction exists and is explicitly unconfirmed, the row is still added
        /// but with zero paid, and neither total changes.
        /// </summary>
        private static void FillSenirorDebtsList(IList<CreditorRegistryDS.CreditorClaimRow> claims, ref decimal claimsSum, ref decimal paidSum, IList<CreditorRegistryDS.CreditorClaimRow> resultRows, string commitment, bool isLastGroup, string claim = "")
        {
            // The filter and the history below use the current time, not the report date.
            claims = claims.Where(j => j.claim_date <= System.DateTime.Now).OrderBy(j => j.claim_date).ToList();
            if (claims.Count > 0)
            {
                decimal paid = 0;
                foreach (var claimRow in claims)
                {
                    CreditorRegistryDS historyDs = new CreditorRegistryDS();
                    CreditorClaimHistoryBO.GetListByClaimID(claimRow.claim_id, System.DateTime.Now, historyDs);
                    CreditorClaimHistoryBO.FillOutcomeIsConfirmed(historyDs);
                    paid = historyDs.CreditorClaimHistory.Aggregate(paid, (a, b) =>
                    {
                        if (b.Isoutcome_idNull() || b._outcome_is_confirmed)
                        {
                            return a + b.sum_paid;
                        }

                        return a;
                    });
                }

                // The latest row receives the group's summed claim_sum and the given commitment
                // and claim text, overwriting its own values.
                var lastClaim = claims[claims.Count - 1];
                lastClaim.claim_sum = claims.Sum(h1 => h1.claim_sum);
                lastClaim.commitment = commitment;
                lastClaim.claim = claim;

                bool isUnconfirmed = false;
                if (!lastClaim.Istransaction_idNull())
                {
                    AccountDS accountDs = AccountTransactionBO.GetById(lastClaim.transaction_id);
                    if (accountDs.AccountTransaction.Count > 0)
                    {
                        AccountDS.AccountTransactionRow transactionRow = accountDs.AccountTransaction[0];
                        if (!transactionRow.Isoutcome_is_confirmedNull() && !transactionRow.outcome_is_confirmed)
                        {
                            lastClaim._sum_paid = 0;
                            isUnconfirmed = true;
                        }
                    }
                }

                // Only a confirmed or transaction-free merged row adds to the totals.
                // GetCurrentClaims applies the same transaction test and skips the unconfirmed
                // row.
                if (!isUnconfirmed)
                {
                    lastClaim._sum_paid = paid;
                    claimsSum += lastClaim.claim_sum;
                    paidSum += paid;
                }

                resultRows.Add(lastClaim);
            }
        }

        /// <summary>
        /// AddMonths(-1) handles January by moving to December of the previous year. DaysInMonth
        /// then gives the last day, so March yields 28 or 29 February.
        /// </summary>
        private static DateTime GetLastDayOfPreviousMonth()
        {
            DateTime previousMonth = DateTime.Now.AddMonths(-1);
            return new DateTime(previousMonth.Year, previousMonth.Month, DateTime.DaysInMonth(previousMonth.Year, previousMonth.Month));
        }

    }
}
