/*
 * Builds the "current claims" preview table for one manager procedure. It loads the procedure's
 * current creditor claims and drops rows whose account transaction is explicitly unconfirmed.
 * Depending on settings, it either keeps rows one by one or merges each contact's matching claims
 * into a single row; award claims may be merged beforehand. The kept rows are split into one
 * CurrentQueueModel per queue, and a totals row with QueueNum 0 comes last. The grouping methods
 * share the creditorRows list and the restSum/restPaid totals through ref parameters. The merged
 * output rows are the latest source rows, changed in place.
 */
using OBVEVO.CaseBook.DatamartExport.Xml.ReportPreviewModels.CurrentClaimsData;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;

namespace OBVEVO.CaseBook.DatamartExport.Xml.ReportPreviewService
{
    public class CurrentClaimsService
    {
        /// <summary>
        /// Procedure type GUID. It picks the physical-person queue set, the procedure-name wording,
        /// and whether the award period is appended.
        /// </summary>
        private Guid _procType;
        private Guid _manProcID;
        /// <summary>
        /// When true, queue Q15th is left out of the table.
        /// </summary>
        private bool _forPhysical;
        /// <summary>
        /// When true, every amount is divided by 1000 and shown with three decimals instead of two.
        /// </summary>
        private bool _threeSign;
        public CurrentClaimsService(Guid procType, Guid manProcID)
        {
            _procType = procType;
            _manProcID = manProcID;
            _forPhysical = DBCommon.ProcedureForPhysical(procType);
            // Both flags are fixed here, so each formatting method only reads them.
            _threeSign = GenerationParametersPreviewService.IsThousand(_forPhysical);
        }

        /// <summary>
        /// Turns the prepared rows of one queue into a model. It keeps included rows of that queue
        /// with a claim date up to now, in number_line order, and formats each one. The queue
        /// totals come from the rows actually shown.
        /// </summary>
        private CurrentQueueModel BuildQueue(QueueRegistryCur qu, List<CreditorRegistryDS.CreditorClaimRow> creditorRows, ManagerProcedureDS.ManagerProcedureRow manRow)
        {
            // Amounts are divided before formatting. With _threeSign, 12345.678 becomes "12.346";
            // without it, the same value becomes "12345.68".
            int multiplier = 1;
            string stringFormat = "{0:0.00}";
            if (_threeSign)
            {
                multiplier = 1000;
                stringFormat = "{0:0.000}";
            }

            decimal claimSum = 0M;
            decimal restSum = 0M;
            // Renumbers the rows of this queue first, because the loop below orders by
            // number_line.
            NumberLines(ref creditorRows, qu);
            var num = 0;
            List<CurrentClaimModel> list = new List<CurrentClaimModel>();
            foreach (var creditor in creditorRows.Where((Func<CreditorRegistryDS.CreditorClaimRow, bool>)(k => k.include && k._queue == (byte)qu && k.claim_date <= DateTime.Now)).OrderBy(k => k.number_line))
            {
                // This check is repeated per row: a row whose transaction has outcome_is_confirmed
                // explicitly false is skipped. A null flag, or no transaction row, counts as
                // confirmed.
                if (!creditor.Istransaction_idNull())
                {
                    var accountDS = AccountTransactionBO.GetById(creditor.transaction_id);
                    if (accountDS.AccountTransaction.Count > 0)
                    {
                        var row = accountDS.AccountTransaction[0];
                        if (!row.Isoutcome_is_confirmedNull() && !row.outcome_is_confirmed)
                            continue;
                    }
                }
                // Counted only after the skip, so visible lines are numbered "1.", "2.", ... with
                // no gaps.
                num++;
                var title = creditor._name;
                var creditorRow = ContactBO.GetById(creditor._contact_id).Contact[0];
                // Only non-person contacts get their address appended to the title, and only when
                // the address is non-empty.
                if ((Guid)creditorRow.type_id != DBCommon.GetGuid(DBCommon.ContactType.Person))
                {
                    var address = ContactBO.GetContactAddress(creditor._contact_id);
                    if (!string.IsNullOrEmpty(address))
                        title = title + ", " + address;
                }

                string manProc = string.Empty;
                // The procedure column stays empty for debt restructuring. Otherwise it names the
                // past or current procedure, based on the claim date.
                if (!DBCommon.CheckProcedureType(_procType, DBCommon.ManagerProcedureType.DebtRestructuring))
                {
                    manProc = GetProcedureName(manRow, creditor);
                }
                var commitmentStr = creditor.commitment;
                var claimStr = creditor.claim;
                claimSum += creditor.claim_sum;
                var claimSumStr = string.Format(stringFormat, creditor.claim_sum / multiplier);
                restSum += creditor._sum_paid;
                var histSumStr = string.Format(stringFormat, creditor._sum_paid / multiplier);
                // The per-claim remainder is clamped at zero. A claim of 100 with 150 paid shows a
                // rest of 0.
                var rest = creditor.claim_sum - creditor._sum_paid > 0 ? creditor.claim_sum - creditor._sum_paid : 0;
                var creditorRestStr = string.Format(stringFormat, rest / multiplier);

                var claim = new CurrentClaimModel
                {
                    ClaimLineNumber = num + ".",
                    CreditorTitle = title,
                    Procedure = manProc,
                    Purpose = !creditor.IsclaimNull() ? creditor.claim : string.Empty,
                    Reason = !creditor.IscommitmentNull() ? creditor.commitment : string.Empty,
                    Sum = string.Format(stringFormat, creditor.claim_sum / multiplier),
                    HistSum = string.Format(stringFormat, creditor._sum_paid / multiplier),
                    RestSum = string.Format(stringFormat, rest / multiplier)
                };
                list.Add(claim);
            }
            // The queue remainder is clamped the same way, but on the queue totals, not as a sum
            // of the clamped row values.
            var queueRest = claimSum - restSum > 0 ? claimSum - restSum : 0;
            var queue = new CurrentQueueModel
            {
                ClaimsList = list,
                QueueSum = string.Format(stringFormat, claimSum / multiplier),
                QueueHistSum = string.Format(stringFormat, restSum / multiplier),
                QueueRest = string.Format(stringFormat, queueRest / multiplier),
                QueueNum = (byte)qu
            };
            return queue;
        }

        /// <summary>
        /// Entry point for the whole table. Order matters: award merging seeds creditorRows and the
        /// totals, confirmed-transaction filtering runs before grouping, and grouping fills
        /// creditorRows before any queue is built.
        /// </summary>
        public List<CurrentQueueModel> GetRegistryCurrentTable()
        {
            decimal restSum = 0M;
            decimal restPaid = 0M;
            int multiplier = 1;
            string stringFormat = "{0:0.00}";
            if (_threeSign)
            {
                multiplier = 1000;
                stringFormat = "{0:0.000}";
            }
            var ds = new CreditorRegistryDS();
            // Fills ds with the current claim rows of the procedure. Every later step reads rows
            // from this dataset.
            CreditorClaimBO.GetListCurrent(_manProcID, ds, 0, true, true);
            ManagerProcedureDS.ManagerProcedureRow manprocRow = ManagerProcedureBO.GetByManProcId(_manProcID).ManagerProcedure[0];
            List<CreditorRegistryDS.CreditorClaimRow> creditorRows = new List<CreditorRegistryDS.CreditorClaimRow>();
            // With award grouping on, this already adds merged award rows to creditorRows and
            // their amounts to restSum/restPaid. It returns the remaining candidate rows.
            List<CreditorRegistryDS.CreditorClaimRow> creditors = FilterListByIncluded(ds, ref creditorRows, ref restSum, ref restPaid);
            FilterByConfirmedTransactions(ref creditors, manprocRow);
            // The setting picks between merging each contact's claims and copying included rows
            // one by one. Both paths add to the same list and totals.
            if (Settings.Instance.AGroupCreditorCurClaim)
            {
                GroupCreditorClaim(creditors, manprocRow, ref creditorRows, ref restSum, ref restPaid);
            }
            else
            {
                GroupEqual(creditors, ref creditorRows, ref restSum, ref restPaid);
            }

            List<CurrentQueueModel> outList = new List<CurrentQueueModel>();
            outList.Add(BuildQueue(QueueRegistryCur.Q11th, creditorRows, manprocRow));
            outList.Add(BuildQueue(QueueRegistryCur.Q12th, creditorRows, manprocRow));
            outList.Add(BuildQueue(QueueRegistryCur.Q13th, creditorRows, manprocRow));
            outList.Add(BuildQueue(QueueRegistryCur.Q14th, creditorRows, manprocRow));
            // Queue Q15th is only shown for non-physical procedures.
            if (!_forPhysical)
            {
                outList.Add(BuildQueue(QueueRegistryCur.Q15th, creditorRows, manprocRow));
            }
            var restSumStr = string.Format(stringFormat, restSum / multiplier);
            var restPaidStr = string.Format(stringFormat, restPaid / multiplier);
            // Unlike the per-queue remainder, this grand remainder is not clamped. When more was
            // paid than claimed, it comes out negative.
            var totalRest = (restSum - restPaid) / multiplier;

            // The totals row has no ClaimsList. Consumers can tell it apart by QueueNum 0.
            var queue = new CurrentQueueModel
            {
                QueueNum = 0,
                QueueHistSum = restPaidStr,
                QueueSum = restSumStr,
                QueueRest = string.Format(stringFormat, totalRest)
            };
            outList.Add(queue);
            return outList;
        }

        /// <summary>
        /// Replaces the list with the rows to keep. Rows without a transaction are always kept. A
        /// row with a transaction is dropped only when that transaction is among the procedure's
        /// transactions and is marked not confirmed.
        /// </summary>
        private void FilterByConfirmedTransactions(ref List<CreditorRegistryDS.CreditorClaimRow> creditorRows, ManagerProcedureDS.ManagerProcedureRow manRow)
        {
            var acrDS = AccountTransactionBO.GetIdsAndOutcomeIsConfirmedByManProcId(manRow.manproc_id);
            var confirmedRows = creditorRows.Where(k => k.Istransaction_idNull()).ToList();
            // With no transactions for the procedure, the list is left exactly as passed in.
            if (acrDS.AccountTransaction.Count == 0)
                return;
            var transactions = acrDS.AccountTransaction.ToList();
            foreach (var creditor in creditorRows.Where(k => !k.Istransaction_idNull()))
            {
                var n = transactions.Find(f => f.transaction_id == creditor.transaction_id);
                // A transaction id not found in the procedure's transactions keeps the row.
                if (n == null || n.outcome_is_confirmed)
                    confirmedRows.Add(creditor);
            }
            creditorRows = confirmedRows;
        }

        /// <summary>
        /// Non-grouping path: each included row in queues up to Q15th is added as is. Its payment
        /// history up to now is totalled into _sum_paid and into the running sums.
        /// </summary>
        private void GroupEqual(List<CreditorRegistryDS.CreditorClaimRow> filteredRows, ref List<CreditorRegistryDS.CreditorClaimRow> creditorRows, ref decimal restSum, ref decimal restPaid)
        {
            foreach (CreditorRegistryDS.CreditorClaimRow row in filteredRows)
            {
                if (row.include && row._queue <= (byte)QueueRegistryCur.Q15th)
                {
                    restSum += row.claim_sum;
                    var historyds = new CreditorRegistryDS();

                    CreditorClaimHistoryBO.GetListByClaimID(row.claim_id, DateTime.Now, historyds);
                    decimal paid = 0M;
                    // Aggregate seeded with 0. Two history rows of 10 and 5 give a paid value of
                    // 15.
                    paid = historyds.CreditorClaimHistory.Aggregate(paid, (sum, rowHist) => sum + rowHist.sum_paid);
                    restPaid += paid;
                    row._sum_paid = paid;
                    creditorRows.Add(row);
                }
            }
        }

        /// <summary>
        /// Merges claims per contact. For each row, it finds the included, dated rows left in
        /// source with the same queue, the same commitment text and the same past/current procedure
        /// name, and groups them by contact. Each group becomes one row through GroupCreditor.
        /// </summary>
        private void GroupCreditorClaim(List<CreditorRegistryDS.CreditorClaimRow> creditorRows, ManagerProcedureDS.ManagerProcedureRow manRow, ref List<CreditorRegistryDS.CreditorClaimRow> retDataTable, ref decimal restSum, ref decimal restPaid)
        {
            List<CreditorRegistryDS.CreditorClaimRow> source = creditorRows;
            // группировка кредиторов с одинаковыми id
            int i = 0;
            foreach (var row in creditorRows)
            {
                var procType = GetProcedureName(manRow, row);

                // GetProcedureName runs for every candidate row. This splits claims dated before
                // and after the procedure start into separate groups.
                var groups = source.Where(f => f.include && !f.Isclaim_dateNull() && f._queue == row._queue && f.commitment == row.commitment && GetProcedureName(manRow, f) == procType).GroupBy(f => f._contact_id).ToList();

                foreach (var commit in groups)
                {
                    string LockCreditor = commit.ToList()[0].claim;
                    // The claim text is kept only when every row in the group has the same text;
                    // otherwise it is blanked.
                    if (commit.All(k => k.claim == LockCreditor))
                    {
                        GroupCreditor(commit.ToList(), ref restSum, ref restPaid, retDataTable, row.commitment, groups.Count == i, LockCreditor);
                    }
                    else
                    {
                        GroupCreditor(commit.ToList(), ref restSum, ref restPaid, retDataTable, row.commitment, groups.Count == i, "");
                    }
                    i++;
                    foreach (CreditorRegistryDS.CreditorClaimRow row2 in commit)
                    {
                        // Merged rows are removed from source, so a later row of the outer loop
                        // cannot merge them again. The loop still walks the original list.
                        source = source.Where(item => !item.Equals(row2)).ToList();
                    }
                }
            }
        }

        /// <summary>
        /// Returns the rows left for grouping. With award grouping on, it first merges award claims
        /// of queue Q11th per contact and adds them, with their sums, to retDataTable. num and num2
        /// are the running claim and paid totals.
        /// </summary>
        private List<CreditorRegistryDS.CreditorClaimRow> FilterListByIncluded(CreditorRegistryDS creditorDS, ref List<CreditorRegistryDS.CreditorClaimRow> retDataTable, ref decimal num, ref decimal num2)
        {
            //группировка кредиторов с одинаковыми id
            if (Settings.Instance.AGroupAward)
            {
                string str2 = @"вознаграждение\sвременно(го|му)\sуправляюще(го|му).*";
                string str3 = @"вознаграждение\sконкурсно(го|му)\sуправляюще(го|му).*";
                string str4 = @"вознаграждение\sфинансово(го|му)\sуправляюще(го|му).*";
                // Award rows are taken from a copy of the table. The merging writes summed amounts
                // into the copied rows, leaving the dataset's own rows untouched.
                CreditorRegistryDS.CreditorClaimDataTable table = (CreditorRegistryDS.CreditorClaimDataTable)creditorDS.CreditorClaim.Copy();

                int num3 = 0;
                var list = (from f in table
                            where f.include && !f.Isclaim_dateNull() && f._queue == (byte)QueueRegistryCur.Q11th && Regex.IsMatch(f.commitment, str2, RegexOptions.IgnoreCase)
                            group f by f._contact_id into f
                            select f).ToList();
                foreach (var row in list)
                {
                    // Award rows are matched by regex on the commitment text, in either
                    // grammatical case, and grouped per contact into a single row carrying
                    // standard wording. The isLast check compares the count with the counter of
                    // this award list.
                    getSumClaim(row.ToList(), ref num, ref num2, retDataTable, "Вознаграждение временного управляющего", list.Count - 1 == num3 && (DBCommon.CheckProcedureType(_procType, DBCommon.ManagerProcedureType.ObservationNew) || DBCommon.CheckProcedureType(_procType, DBCommon.ManagerProcedureType.Observation)));
                    num3++;
                }
                // The counter is reset before each award list, because each list has its own
                // isLast check.
                num3 = 0;
                var list2 = (from f in table
                             where f.include && !f.Isclaim_dateNull() && f._queue == (byte)QueueRegistryCur.Q11th && Regex.IsMatch(f.commitment, str3, RegexOptions.IgnoreCase)
                             group f by f._contact_id into f
                             select f).ToList();
                foreach (var row in list2)
                {
                    getSumClaim(row.ToList(), ref num, ref num2, retDataTable, "Вознаграждение конкурсного управляющего", list2.Count - 1 == num3);
                    num3++;
                }

                num3 = 0;
                var list3 = (from f in table
                             where f.include && !f.Isclaim_dateNull() && f._queue == (byte)QueueRegistryCur.Q11th && Regex.IsMatch(f.commitment, str4, RegexOptions.IgnoreCase)
                             group f by f._contact_id into f
                             select f).ToList();
                foreach (var row in list3)
                {
                    getSumClaim(row.ToList(), ref num, ref num2, retDataTable, "Вознаграждение финансового управляющего", list3.Count - 1 == num3);
                    num3++;
                }

                // The remaining rows are those of Q11th matching none of the three patterns, plus
                // every row of a later queue, all dated up to now. The include flag is not checked
                // here; the later grouping and BuildQueue check it.
                return (from f in creditorDS.CreditorClaim
                        where (f._queue == (byte)QueueRegistryCur.Q11th && !Regex.IsMatch(f.commitment, str2, RegexOptions.IgnoreCase) && !Regex.IsMatch(f.commitment, str3, RegexOptions.IgnoreCase) && !Regex.IsMatch(f.commitment, str4, RegexOptions.IgnoreCase) || f._queue > (byte)QueueRegistryCur.Q11th) && !f.Isclaim_dateNull() && f.claim_date <= DateTime.Now
                        select f).ToList();

            }
            else
            {
                // Without award grouping, every dated row up to now is returned and retDataTable
                // is left empty.
                return (from f in creditorDS.CreditorClaim
                        where !f.Isclaim_dateNull() && f.claim_date <= DateTime.Now
                        select f).ToList();
            }
        }

        /// <summary>
        /// Расчет сумм по кредиторам
        /// </summary>
        /// <param name="creditorRows">требования кредитора</param>
        /// <param name="restSum">Входящее значение суммы по процедуре</param>
        /// <param name="restPaid">Входящее значение выплат по процедуре</param>
        /// <param name="retDataTable">Таблица выходных результатов</param>
        /// <param name="commitment">основание требования</param>
        /// <param name="isLast"> Является ли этот кредитор последним, если да то к основанию добавляется период</param>
        private void getSumClaim(IList<CreditorRegistryDS.CreditorClaimRow> creditorRows, ref decimal restSum, ref decimal restPaid, IList<CreditorRegistryDS.CreditorClaimRow> retDataTable, string commitment, bool isLast)
        {
            DateTime pdate;
            // Rows are sorted by claim date, so the last row is the latest claim and becomes the
            // merged output row.
            creditorRows = creditorRows.Where(f => f.claim_date <= DateTime.Now).OrderBy(f => f.claim_date).ToList();
            if (creditorRows.Count > 0)
            {
                decimal paid = 0;
                foreach (var creditor in creditorRows)
                {
                    var historyDS = new CreditorRegistryDS();
                    CreditorClaimHistoryBO.GetListByClaimID(creditor.claim_id, DateTime.Now, historyDS);
                    // The seed is carried over between claims, so paid ends up as the history
                    // total of all merged claims.
                    paid = historyDS.CreditorClaimHistory.Aggregate(paid, (sum, hRow) => sum + hRow.sum_paid);
                }
                var outCreditor = creditorRows[creditorRows.Count - 1];

                // Claims of 100 and 50 leave a single row with claim_sum 150. The earlier rows are
                // not added to the output.
                outCreditor.claim_sum = creditorRows.Sum(k => k.claim_sum);
                var manRow = ManagerProcedureBO.GetByManProcId(_manProcID).ManagerProcedure[0];
                if (!manRow.Isassigned_manager_resoluteNull())
                {
                    // The period start is the manager's assignment resolution date, falling back
                    // to the assignment date.
                    pdate = manRow.assigned_manager_resolute;
                }
                else
                {
                    pdate = manRow.assigned_manager_date;
                }

                outCreditor.commitment = commitment;
                var claimString = creditorRows[0].claim;
                if (isLast)
                {
                    DateTime pfinish;
                    if (!manRow.Isprocedure_continueNull())
                    {
                        pfinish = manRow.procedure_continue;
                    }
                    else
                    {
                        pfinish = manRow.procedure_finish;
                    }
                    var cdate = getCurrentDate();//дата отчетности (текущая)
                    // The period end is the last day of the previous month, but never later than
                    // the procedure's continuation or finish date.
                    if (cdate > pfinish) cdate = pfinish;
                    outCreditor.commitment += " за период с " + pdate.ToShortDateString() + " по " + cdate.ToShortDateString();
                }


                if (creditorRows.All(k => k.claim == claimString))
                {
                    outCreditor.claim = claimString;
                }
                else
                {
                    outCreditor.claim = string.Empty;
                }

                outCreditor._sum_paid = paid;
                restSum += outCreditor.claim_sum;
                restPaid += paid;
                retDataTable.Add(outCreditor);
            }
        }
        /// <summary>
        /// Текущая дата в пределах отчетности
        /// </summary>
        private DateTime getCurrentDate()
        {
            // Moves back one month and takes that month's last day. Called on the 15th of a month,
            // it returns the last day of the month before.
            DateTime dt = DateTime.Now.AddMonths(-1);
            return new DateTime(dt.Year, dt.Month, DateTime.DaysInMonth(dt.Year, dt.Month));
        }

        /// <summary>
        /// Like getSumClaim, it merges one contact's claims into the latest row with summed
        /// claim_sum and paid history. It also sets the given commitment and claim text, and
        /// appends no period.
        /// </summary>
        private void GroupCreditor(IList<CreditorRegistryDS.CreditorClaimRow> creditorRows, ref decimal num, ref decimal num2, IList<CreditorRegistryDS.CreditorClaimRow> retDataTable, string commitment, bool isLast, string claim = "")
        {
            creditorRows = (from f in creditorRows
                            where f.claim_date <= DateTime.Now
                            select f).OrderBy(f => f.claim_date).ToList();
            if (creditorRows.Count > 0)
            {
                decimal num3 = 0M;
                foreach (var creditorRow in creditorRows)
                {
                    var historyds = new CreditorRegistryDS();
                    CreditorClaimHistoryBO.GetListByClaimID(creditorRow.claim_id, DateTime.Now, historyds);
                    num3 = historyds.CreditorClaimHistory.Aggregate(num3, (sum, hrow) => sum + hrow.sum_paid);
                }
                CreditorRegistryDS.CreditorClaimRow row3 = creditorRows[creditorRows.Count - 1];
                row3.claim_sum = creditorRows.Sum(f => f.claim_sum);
                row3.commitment = commitment;
                row3.claim = claim;

                bool flag = false;
                if (!row3.Istransaction_idNull())
                {
                    var accountDS = AccountTransactionBO.GetById(row3.transaction_id);
                    if (accountDS.AccountTransaction.Count > 0)
                    {
                        var oRow = accountDS.AccountTransaction[0];
                        if (!oRow.Isoutcome_is_confirmedNull() && !oRow.outcome_is_confirmed)
                        {
                            // When the merged row's own transaction is explicitly unconfirmed, its
                            // paid amount is zeroed and nothing goes into the totals. The row is
                            // still added to the output.
                            row3._sum_paid = 0M;
                            num += 0M;
                            num2 += 0M;
                            flag = true;
                        }
                    }
                }

                if (!flag)
                {
                    row3._sum_paid = num3;
                    num += row3.claim_sum;
                    num2 += num3;
                }
                retDataTable.Add(row3);
            }
        }

        /// <summary>
        /// Picks the past or current procedure name for a claim. The procedure start is the start
        /// resolution date, falling back to procedure_start. A claim dated before it gets the past
        /// name.
        /// </summary>
        private string GetProcedureName(ManagerProcedureDS.ManagerProcedureRow manRow, CreditorRegistryDS.CreditorClaimRow crRow)
        {
            DateTime manDate;
            if (!manRow.Isproc_start_resoluteNull())
            {
                manDate = manRow.proc_start_resolute;
            }
            else
            {
                manDate = manRow.procedure_start;
            }
            // A claim without a date always gets the current name.
            if (!crRow.Isclaim_dateNull() && manDate > crRow.claim_date)
            {
                return DBCommon.GetPastProcedureName(_procType);
            }
            else
            {
                return DBCommon.GetCurrentProcedureName(_procType);
            }
        }

        /// <summary>
        /// Gives the rows of one queue consecutive number_line values. Dated rows come first, by
        /// claim date; undated rows follow, keeping their existing number_line order. With three
        /// dated rows and one undated row, the undated row gets 4.
        /// </summary>
        private void NumberLines(ref List<CreditorRegistryDS.CreditorClaimRow> Tab, QueueRegistryCur qu)
        {
            int number = 1;
            var registry = Tab.Where(k => k._queue == (byte)qu && !k.Isclaim_dateNull()).OrderBy(k => k.claim_date);//рабочий реестр
            var registryNew = Tab.Where(k => k._queue == (byte)qu && k.Isclaim_dateNull()).OrderBy(k => k.number_line);//список нового кредитора
            foreach (var row in registry)
            {
                row.number_line = number;
                number++;
            }
            foreach (var row in registryNew)
            {
                row.number_line = number;
                number++;
            }
        }

    }

}
