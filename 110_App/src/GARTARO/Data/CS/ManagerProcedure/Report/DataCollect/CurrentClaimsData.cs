/*
 * Builds the report section on current creditor claims for one managed procedure: it loads the
 * procedure's registry claims, merges manager fee claims and, depending on configuration, other
 * claims per creditor, then splits the result into one block per status queue plus a closing total
 * block. Collect drives the flow. FillAward and DeleteClaimIfOutcomeNotConfirmed decide which rows
 * take part. FillGroupCurrentClaim or FillCurrentClaimSum move them into the shared curClaimList
 * and add to two running totals passed by ref. GetRegistryCurrentQueue then formats each queue
 * from that list. Merging rewrites Fee2, Title2, Address and CreditLimit on the kept row, and
 * numbering rewrites Count, so later steps read the changed values rather than the loaded ones.
 */
using static CreditorRegistry.ManagerProcedureDataSet;
using static CreditorRegistry.CreditorRegistryDataSet;
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using System.Collections.Generic;
using System.Linq;
using System;
using CreditorRegistry;
using System.Data;
using System.Text.RegularExpressions;
using AmaCore;
using App.Data4;
using AppointmentSync;
using DataAccess;
using Reporting;

namespace GARTARO.Data.CS.ManagerProcedure.Report.DataCollect
{
    // Коллекция данных для секции СВЕДЕНИЯ О ТЕКУЩИХ ТРЕБОВАНИЯХ КРЕДИТОРОВ
    public class CurrentClaimsData
    {
        /// <summary>
        /// Returns one block per queue in a fixed order (Pending, Running, Completed, Failed, then
        /// Cancelled when allowed), followed by a total block. Amounts are strings, scaled by
        /// isThousand.
        /// </summary>
        public static СведенияОТекущихТребованияхКредиторов Collect(ManagerProcedureRow manProcRow, bool isThousand, DateTime dateReport)
        {
            var procTypeId = manProcRow.ProcedureTypeId;
            // When this is true, the Cancelled queue block is left out of the section entirely.
            var isArbitratiol = RecordHelper.IsJointOwnershipInDb(procTypeId);

            decimal totalClaims = 0;
            decimal totalPayments = 0;
            
            // Worked example: a sum of 1234567 prints as "1234567.00" in units, or as 1234567 /
            // 1000 = "1234.567" when isThousand is set.
            int coef = 1;
            string format = "{0:0.00}";
            if (isThousand)
            {
                coef = 1000;
                format = "{0:0.000}";
            }

            var claimDS = new CreditorRegistryDataSet();
            AmountQueries.FillByCode(manProcRow.IdentifierValue4, claimDS, 0, true, true);
            
            List<CreditorRegistryRow> curClaimList = new List<CreditorRegistryRow>();
            // curClaimList starts empty. FillAward adds the merged fee rows to it and returns the
            // other candidate rows, which are handled below.
            List<CreditorRegistryRow> includedClaims = FillAward(claimDS, manProcRow, procTypeId, ref curClaimList, ref totalClaims, ref totalPayments, dateReport);
            // Must run before grouping, so that rows tied to unconfirmed outcomes never reach the
            // sums.
            DeleteClaimIfOutcomeNotConfirmed(ref includedClaims, manProcRow);
            // With the side panel setting, rows are merged per creditor and per basis. Otherwise
            // each row is listed on its own.
            if (AppConfig.GetInstance().ShowSidePanel)
            {
                FillGroupCurrentClaim(includedClaims, manProcRow, procTypeId, ref curClaimList, ref totalClaims, ref totalPayments);
            }
            else
            {
                FillCurrentClaimSum(includedClaims, ref curClaimList, ref totalClaims, ref totalPayments);
            }

            List<ТекущиеТребованияОчередь> curClaimPart = new List<ТекущиеТребованияОчередь>();

            // Each call renumbers the rows of its own queue only, so the order of these calls does
            // not change the numbering inside a queue.
            var regCurrentQueue = GetRegistryCurrentQueue(StatusCode.Pending, curClaimList, manProcRow, procTypeId, isThousand, dateReport);
            curClaimPart.Add(regCurrentQueue);
            regCurrentQueue = GetRegistryCurrentQueue(StatusCode.Running, curClaimList, manProcRow, procTypeId, isThousand, dateReport);
            curClaimPart.Add(regCurrentQueue);
            regCurrentQueue = GetRegistryCurrentQueue(StatusCode.Completed, curClaimList, manProcRow, procTypeId, isThousand, dateReport);
            curClaimPart.Add(regCurrentQueue);
            regCurrentQueue = GetRegistryCurrentQueue(StatusCode.Failed, curClaimList, manProcRow, procTypeId, isThousand, dateReport);
            curClaimPart.Add(regCurrentQueue);

            if (!isArbitratiol)
            {
                regCurrentQueue = GetRegistryCurrentQueue(StatusCode.Cancelled, curClaimList, manProcRow, procTypeId, isThousand, dateReport);
                curClaimPart.Add(regCurrentQueue);
            }

            // These totals come from the running sums built by the fill step, not from the queue
            // blocks, so they are not recomputed from what the blocks list.
            string totalClaimsFormat = string.Format(format, totalClaims / coef);
            string totalPaymentsFormat = string.Format(format, totalPayments / coef);
            // Unlike the per-queue remainders, this difference is not clamped at zero and can be
            // negative.
            decimal totalRemainsDecimal = (totalClaims - totalPayments) / coef;
            // Queue number 0 marks the overall total row.
            var regTotalQueue = new ТекущиеТребованияОчередь
            {
                Номер_очереди = 0,
                Сумма_погашений = totalPaymentsFormat,
                Сумма_требований = totalClaimsFormat,
                Сумма_остатка = string.Format(format, totalRemainsDecimal)
            };

            curClaimPart.Add(regTotalQueue);

            var resultSection = new СведенияОТекущихТребованияхКредиторов
            {
                Текущие_требования_очереди = curClaimPart.ToArray()
            };

            return resultSection;
        }

        /// <summary>
        /// When confirm dialogs are enabled, pending fee claims of temporary, bankruptcy and
        /// financial managers are merged per contact into listForSorting. The merging works on a
        /// copy of the claims table, so edits to the merged rows stay out of claimDS. The return
        /// value always holds the remaining rows with a non-null Reference and an EndDate on or
        /// before dateReport.
        /// </summary>
        private static List<CreditorRegistryRow> FillAward(CreditorRegistryDataSet claimDS, ManagerProcedureRow manProcRow, Guid procTypeId, ref List<CreditorRegistryRow> listForSorting, ref decimal currDebtTotal, ref decimal paymentTotal, DateTime dateReport)
        {
            if (AppConfig.GetInstance().ShowConfirmDialogs)
            {
                // The patterns are case-insensitive and unanchored, so they match the genitive or
                // dative phrase anywhere in Title2.
                string awardTextVU = @"вознаграждение\sвременно(го|му)\sуправляюще(го|му).*";
                string awardTextKU = @"вознаграждение\sконкурсно(го|му)\sуправляюще(го|му).*";
                string awardTextFU = @"вознаграждение\sфинансово(го|му)\sуправляюще(го|му).*";

                // Вознаграждение арбитражных управляющих разложить отдельно по каждому управляющему
                CreditorTable currentClaims = (CreditorTable)claimDS.CreditorClaims.Copy();
                // i counts groups so that only the last group of each manager kind can print the
                // fee period.
                int i = 0;

                // Временный управляющий
                var groupListVU = currentClaims.Where(row => row.IsActive && !row.IsReferenceNull() && row.StatusCode == (byte)StatusCode.Pending &&
                                    Regex.IsMatch(row.Title2, awardTextVU, RegexOptions.IgnoreCase)).GroupBy(row => row.ContactId).ToList();
                foreach (IList<CreditorRegistryRow> group in groupListVU)
                {
                    // For temporary managers the period is printed only under observation or
                    // financial recovery procedure types.
                    FillGroupAward(manProcRow, group, ref currDebtTotal, ref paymentTotal, listForSorting,
                        "Вознаграждение временного управляющего", i == groupListVU.Count - 1 && (RecordHelper.IsGuidOfType(procTypeId, RecordHelper.OwnershipType2.Observation) || RecordHelper.IsGuidOfType(procTypeId, RecordHelper.OwnershipType2.FinancialRecovery)), dateReport);
                    i++;
                }

                i = 0;
                // Конкурсный управляющий
                var groupListKU = currentClaims.Where(row => row.IsActive && !row.IsReferenceNull() && row.StatusCode == (byte)StatusCode.Pending &&
                                    Regex.IsMatch(row.Title2, awardTextKU, RegexOptions.IgnoreCase)).GroupBy(row => row.ContactId).ToList();
                foreach (IList<CreditorRegistryRow> group in groupListKU)
                {
                    FillGroupAward(manProcRow, group, ref currDebtTotal, ref paymentTotal, listForSorting,
                        "Вознаграждение конкурсного управляющего", i == groupListKU.Count - 1, dateReport);
                    i++;
                }

                i = 0;
                // Финансовый управляющий
                var groupListFU = currentClaims.Where(row => row.IsActive && !row.IsReferenceNull() && row.StatusCode == (byte)StatusCode.Pending &&
                                    Regex.IsMatch(row.Title2, awardTextFU, RegexOptions.IgnoreCase)).GroupBy(row => row.ContactId).ToList();
                foreach (IList<CreditorRegistryRow> group in groupListFU)
                {
                    FillGroupAward(manProcRow, group, ref currDebtTotal, ref paymentTotal, listForSorting,
                        "Вознаграждение финансового управляющего", i == groupListFU.Count - 1, dateReport);
                    i++;
                }

                // The fee rows merged above are excluded here to avoid counting them twice. Rows
                // of later statuses pass whatever their title.
                return claimDS.CreditorClaims.Where(row => (row.StatusCode == (byte)StatusCode.Pending && !Regex.IsMatch(row.Title2, awardTextVU, RegexOptions.IgnoreCase) &&
                    !Regex.IsMatch(row.Title2, awardTextKU, RegexOptions.IgnoreCase) && !Regex.IsMatch(row.Title2, awardTextFU, RegexOptions.IgnoreCase) || row.StatusCode > (byte)StatusCode.Pending) && !row.IsReferenceNull() && row.EndDate <= dateReport).ToList();
            }
            else
            {
                // Without the setting no fee merging happens, and listForSorting stays untouched.
                return claimDS.CreditorClaims.Where(r => !r.IsReferenceNull() && r.EndDate <= dateReport).ToList();
            }
        }

        /// <summary>
        /// Keeps rows without Column53 and, for rows with it, keeps only those whose matching
        /// transaction is absent or confirmed. The surviving rows are reordered: rows without
        /// Column53 first.
        /// </summary>
        private static void DeleteClaimIfOutcomeNotConfirmed(ref List<CreditorRegistryRow> includedClaims, ManagerProcedureRow manprocRow)
        {
            var claims = AccountRepository2.LoadByIdentifier(manprocRow.IdentifierValue4);
            // Despite its name, this list collects the rows that are kept.
            var excludedClaims = includedClaims.Where(x => x.IsColumn53Null()).ToList();
            // подтвержденных реестров нет, включаем все требования
            if (claims.Transactions.Count == 0)
            {
                // With no transactions loaded for the procedure, every row stays.
                return;
            }
            var listOutcomeClaim = claims.Transactions.ToList();
            var tempClaims = includedClaims.Where(x => !x.IsColumn53Null()).ToList();
            foreach (var creditorClaimRow in tempClaims)
            {
                // Rows are matched to transactions by OwnerId.
                var claimCurrent = listOutcomeClaim.Find(x => x.TransactionId == creditorClaimRow.OwnerId);
                if (claimCurrent == null || claimCurrent.IsConfirmed)
                {
                    excludedClaims.Add(creditorClaimRow);
                }
            }
            // The ref list is replaced, not edited in place.
            includedClaims = excludedClaims;
        }

        /// <summary>
        /// Collapses one manager's fee claims into the latest of them. Fee2 becomes the group sum
        /// and CreditLimit the summed ledger amounts up to dateReport. Rows dated after dateReport
        /// are dropped before merging.
        /// </summary>
        private static void FillGroupAward(ManagerProcedureRow manProcRow, IList<CreditorRegistryRow> group, ref decimal currDebtTotal, ref decimal paymentTotal, IList<CreditorRegistryRow> listForSorting, string awardText, bool printPeriod, DateTime dateReport)
        {
            // Rows later than dateReport are removed before the merge, and an empty result adds
            // nothing to the totals or the list.
            group = group.Where(r => r.EndDate <= dateReport).OrderBy(row => row.EndDate).ToList();
            if (group.Count > 0)
            {
                decimal payments = 0;
                foreach (var claim1 in group)
                {
                    var claimDS = new CreditorRegistryDataSet();
                    LedgerRepository.FillByGuidAndDate(claim1.Identifier, dateReport, claimDS, null);
                    LedgerRepository.RefreshMarks(claimDS);
                    // Ledger entries with a parent that are inactive are skipped, and every other
                    // entry's Amount is added. The running payments value is passed as the seed,
                    // so the payments of all rows in the group add up.
                    payments = claimDS.ClaimHistory.Aggregate(payments, (current, histRow) => !histRow.IsParentIdNull() && !histRow.IsActive ? current : current + histRow.Amount);
                }

                // Worked example: fees of 100 (earlier) and 50 (later) leave the later row
                // carrying Fee2 = 150, and the earlier row is not added.
                var aggregateRow = group[group.Count - 1];
                aggregateRow.Fee2 = group.Sum(row => row.Fee2);
                // The period starts at DateValue14, or at DateValue3 when Column37 is null.
                var startDebtDate = manProcRow.IsColumn37Null() ? manProcRow.DateValue3 : manProcRow.DateValue14;
                aggregateRow.Title2 = awardText;
                var claim = @group[0].Address;
                if (printPeriod)
                {
                    // The period ends at the last day of the previous month, but never later than
                    // DateValue8, or DateValue2 when Column15 is null.
                    var endDebtDate = manProcRow.IsColumn15Null() ? manProcRow.DateValue2 : manProcRow.DateValue8;
                    var lastDayOfPrevMonth = GetLastDayOfPastMonth();
                    if (lastDayOfPrevMonth > endDebtDate)
                    {
                        lastDayOfPrevMonth = endDebtDate;
                    }
                    aggregateRow.Title2 += " за период с " + startDebtDate.ToShortDateString() + " по " + lastDayOfPrevMonth.ToShortDateString();
                }
                // The address is kept only when every row in the group shares it. Otherwise it is
                // blanked.
                if (@group.All(row => row.Address == claim))
                    aggregateRow.Address = claim;
                else
                    aggregateRow.Address = string.Empty;
                    // Only the line above belongs to the else, so this assignment runs for every
                    // group.
                    aggregateRow.CreditLimit = payments;

                currDebtTotal += aggregateRow.Fee2;
                paymentTotal += payments;
                listForSorting.Add(aggregateRow);
            }
        }

        /// <summary>
        /// Walks the rows in order. For each row not yet consumed, it gathers the active rows that
        /// share its status, Title2 and procedure label, and merges them per contact through
        /// FillGroup.
        /// </summary>
        private static void FillGroupCurrentClaim(List<CreditorRegistryRow> listCurClaim, ManagerProcedureRow manProcRow, Guid procTypeId, ref List<CreditorRegistryRow> listForSorting, ref decimal currDebtTotal, ref decimal paymentTotal)
        {
            // сортируем и фильтруем список актуальных требований в реестре для группировки
            IList<CreditorRegistryRow> sortedList = listCurClaim;
            var i = 0;
            // The loop reads the original list, while removals go to sortedList, which becomes a
            // new list after the first removal.
            foreach (var rowClaim in listCurClaim)
            {
                var procName = GetProcedureNameForClaim(manProcRow, rowClaim, procTypeId);
                // Worked example: rows for contacts A, A and B with the same status and basis give
                // two groups, A with two rows and B with one. When the loop later reaches those
                // rows, they are already removed and nothing is added.
                var list = sortedList.Where(row => row.IsActive && !row.IsReferenceNull() && row.StatusCode == rowClaim.StatusCode && row.Title2 == rowClaim.Title2 &&
                                        GetProcedureNameForClaim(manProcRow, row, procTypeId) == procName).GroupBy(row => row.ContactId).ToList();

                foreach (IList<CreditorRegistryRow> group in list)
                {
                    var claim = @group[0].Address;

                    // The shared address is passed only when all rows in the group agree.
                    // Otherwise FillGroup's default empty string is used.
                    if (@group.All(row => row.Address == claim))
                        FillGroup(group, ref currDebtTotal, ref paymentTotal, listForSorting, rowClaim.Title2, list.Count == i, claim);
                    else
                        FillGroup(group, ref currDebtTotal, ref paymentTotal, listForSorting, rowClaim.Title2, list.Count == i);
                    i++;

                    // убираем все требования из заполненной группы
                    foreach (var item in group)
                    {
                        // Removing the group's rows keeps each row from being merged twice.
                        sortedList = sortedList.Where(row => !row.Equals(item)).ToList();
                    }
                }
            }
        }

        /// <summary>
        /// Lists each active row whose status is not above Cancelled without merging it, setting
        /// CreditLimit to its paid amount.
        /// </summary>
        private static void FillCurrentClaimSum(List<CreditorRegistryRow> includedClaims, ref List<CreditorRegistryRow> listForSorting, ref decimal currDebtTotal, ref decimal paymentTotal)
        {
            foreach (var creditorClaimRow in includedClaims)
            {
                if (creditorClaimRow.IsActive && creditorClaimRow.StatusCode <= (byte)StatusCode.Cancelled)
                {
                    currDebtTotal += creditorClaimRow.Fee2;
                    var claimDS = new CreditorRegistryDataSet();
                    // Payments here are read as of the current time, not dateReport.
                    LedgerRepository.FillByGuidAndDate(creditorClaimRow.Identifier, DateTime.Now, claimDS, null);
                    LedgerRepository.RefreshMarks(claimDS);

                    decimal totalPayments = 0;
                    // Uses the same skip rule as the grouped paths: inactive ledger entries with a
                    // parent are ignored.
                    totalPayments = claimDS.ClaimHistory.Aggregate(totalPayments, (current, histRow) => !histRow.IsParentIdNull() && !histRow.IsActive ? current : current + histRow.Amount);
                    paymentTotal += totalPayments;
                    creditorClaimRow.CreditLimit = totalPayments;
                    listForSorting.Add(creditorClaimRow);
                }
            }
        }

        /// <summary>
        /// Builds one queue block from the active rows with this status that are dated on or before
        /// dateReport, skipping rows whose outcome is dated but unconfirmed.
        /// </summary>
        private static ТекущиеТребованияОчередь GetRegistryCurrentQueue(StatusCode queue, List<CreditorRegistryRow> claimsList, ManagerProcedureRow proc, Guid procTypeId, bool isThousand, DateTime dateReport)
        {
            int coef = 1;
            string format = "{0:0.00}";
            if (isThousand)
            {
                coef = 1000;
                format = "{0:0.000}";
            }

            decimal totalClaim = 0;
            decimal totalPayments = 0;
            // Rewrites Count on the rows of this queue, and the loop below orders by it.
            SetNumbersForCurrentClaim(ref claimsList, queue);
            var claimNum = 0;
            var claimList = new List<ТекущееТребование>();
            foreach (var claim in claimsList.Where(claim => claim.IsActive && claim.StatusCode == (byte)queue && claim.EndDate <= dateReport).OrderBy(claim => claim.Count))
            {
                // Исключаем неподтвержденные требования
                if (!claim.IsColumn53Null())
                {
                    // Only the first transaction of the owner is checked.
                    var list = AccountRepository2.LoadByGuid(claim.OwnerId, null);
                    if (list.Transactions.Count > 0)
                    {
                        var claimRow = list.Transactions[0];
                        if (!claimRow.IsOutcomeDateNull() && !claimRow.IsConfirmed)
                        {
                            continue;
                        }
                    }
                }

                // Skipped rows do not use up a number, so the printed numbers stay consecutive:
                // "1.", "2.", and so on.
                claimNum++;
                string creditorName = claim.CreditorCode;
                // Contacts[0] is read directly, so the contact must exist. The short address is
                // appended for every group except Person2.
                if (AddressRepository.LoadByKey(claim.ContactId, (IDbTransaction)null, (IDbConnection)null).Contacts[0].CreditorGroupId != RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2))
                {
                    var creditorRealName = AddressRepository.GetShortAddress(claim.ContactId);
                    if (!string.IsNullOrEmpty(creditorRealName))
                    {
                        creditorName += ", " + creditorRealName;
                    }
                }
                var procName = string.Empty;
                // Realization procedures show no procedure label.
                if (!RecordHelper.IsGuidOfType(procTypeId, RecordHelper.OwnershipType2.Realization))
                {
                    procName = GetProcedureNameForClaim(proc, claim, procTypeId);
                }
                var belong = claim.Title2;
                var purpose = claim.Address;

                totalClaim += claim.Fee2;
                var sum = string.Format(format, claim.Fee2 / coef);

                totalPayments += claim.CreditLimit;
                var payment = string.Format(format, claim.CreditLimit / coef);

                // Worked example: Fee2 = 100 and CreditLimit = 130 give a row remainder of 0, not
                // -30.
                var rem = (claim.Fee2 - claim.CreditLimit > 0 ? claim.Fee2 - claim.CreditLimit : 0) / coef;
                var remains = string.Format(format, rem);

                var debt = new ТекущееТребование
                {
                    Номер_требования = claimNum + ".",
                    Наименование_кредитора = creditorName,
                    Процедура = procName,
                    Назначение = claim.IsLevelNull() ? string.Empty : purpose,
                    Основание_возникновения = claim.IsKindNull() ? string.Empty : belong,
                    Сумма = sum,
                    Погашено = payment,
                    Непогашенный_остаток = remains
                };
                claimList.Add(debt);
            }

            // The queue remainder is clamped on the totals, not summed from row remainders. Rows
            // 100/130 and 50/0 show 0 and 50 per row, but 150 - 130 = 20 in the total.
            var totalRemains = (totalClaim - totalPayments > 0 ? totalClaim - totalPayments : 0) / coef;
            var regCurrentQueue = new ТекущиеТребованияОчередь
            {
                Список_требований = claimList,
                Сумма_требований = string.Format(format, totalClaim / coef),
                Сумма_погашений = string.Format(format, totalPayments / coef),
                Сумма_остатка = string.Format(format, totalRemains),
                Номер_очереди = (byte)queue
            };

            return regCurrentQueue;
        }

        /// <summary>
        /// Rows with a Reference that ended before the procedure began get the rights label. All
        /// other rows, including those with no Reference, get the ownership label.
        /// </summary>
        private static string GetProcedureNameForClaim(ManagerProcedureRow manProcRow, CreditorRegistryRow regRow, Guid procTypeId)
        {
            // The begin date is DateValue13, or DateValue1 when Column36 is null.
            var procBeginDate = manProcRow.IsColumn36Null() ? manProcRow.DateValue1 : manProcRow.DateValue13;
            if (!regRow.IsReferenceNull() && procBeginDate > regRow.EndDate)
            {
                return RecordHelper.GetRightsLabel(procTypeId);
            }
            return RecordHelper.GetOwnershipLabel(procTypeId);
        }

        /// <summary>
        /// Numbers this queue's rows from 1: first rows with a Reference by EndDate, then rows
        /// without one in their previous Count order.
        /// </summary>
        private static void SetNumbersForCurrentClaim(ref List<CreditorRegistryRow> listForSorting, StatusCode queueNumber)
        {
            var num = 1;
            var lastReges_orderby = listForSorting.Where(r => r.StatusCode == (byte)queueNumber && !r.IsReferenceNull()).OrderBy(r => r.EndDate);
            // Both queries are lazy and read Count while enumerating. The first loop changes Count
            // only on rows with a Reference, so the second ordering still sees the old values.
            var oldRegLastReges_orderby = listForSorting.Where(r => r.StatusCode == (byte)queueNumber && r.IsReferenceNull()).OrderBy(r => r.Count);

            foreach (var row in lastReges_orderby)
            {
                row.Count = num;
                num++;
            }

            foreach (var row in oldRegLastReges_orderby)
            {
                row.Count = num;
                num++;
            }
        }

        /// <summary>
        /// Merges a group the same way as FillGroupAward, but filters and reads payments as of the
        /// current time. It also leaves Title2 without a period and applies the address passed in
        /// by the caller.
        /// </summary>
        private static void FillGroup(IList<CreditorRegistryRow> group, ref decimal currDebtTotal, ref decimal paymentTotal, IList<CreditorRegistryRow> listForSorting, string awardText, bool printPeriod, string claim = "")
        {
            group = group.Where(r => r.EndDate <= DateTime.Now).OrderBy(row => row.EndDate).ToList();
            if (group.Count > 0)
            {
                decimal payments = 0;
                foreach (var claim1 in group)
                {
                    var claimDS = new CreditorRegistryDataSet();
                    LedgerRepository.FillByGuidAndDate(claim1.Identifier, DateTime.Now, claimDS, null);
                    LedgerRepository.RefreshMarks(claimDS);
                    payments = claimDS.ClaimHistory.Aggregate(payments,
                        (current, histRow) =>
                            !histRow.IsParentIdNull() && !histRow.IsActive ? current : current + histRow.Amount);
                }

                var aggregateRow = group[group.Count - 1];
                aggregateRow.Fee2 = group.Sum(row => row.Fee2);

                aggregateRow.Title2 = awardText;
                aggregateRow.Address = claim;
                // If the merged row's owner has a dated but unconfirmed outcome, the row is listed
                // with zero paid and left out of both totals. GetRegistryCurrentQueue later skips
                // such rows by the same check.
                if (!aggregateRow.IsColumn53Null())
                {
                    var claims = AccountRepository2.LoadByGuid(aggregateRow.OwnerId, null);
                    if (claims.Transactions.Count > 0)
                    {
                        var claimRow = claims.Transactions[0];
                        if (!claimRow.IsOutcomeDateNull() && !claimRow.IsConfirmed)
                        {
                            aggregateRow.CreditLimit = 0;
                            currDebtTotal += 0;
                            paymentTotal += 0;
                            listForSorting.Add(aggregateRow);
                            return;
                        }
                    }
                }
                // Only confirmed or unchecked rows reach here, so their fee and payments add to
                // the totals.
                aggregateRow.CreditLimit = payments;

                currDebtTotal += aggregateRow.Fee2;
                paymentTotal += payments;
                listForSorting.Add(aggregateRow);
            }
        }

        /// <summary>
        /// Uses the local current time.
        /// </summary>
        private static DateTime GetLastDayOfPastMonth()
        {
            var now = DateTime.Now;
            var prevMonth = now.AddMonths(-1);
            // AddMonths rolls the year, so a January run yields the last day of December of the
            // previous year. DaysInMonth handles February in leap years.
            var lastDayOfPrevMonth = new DateTime(prevMonth.Year, prevMonth.Month, DateTime.DaysInMonth(prevMonth.Year, prevMonth.Month));
            return lastDayOfPrevMonth;
        }
    }
}
