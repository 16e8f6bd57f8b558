/*
 * Builds the grouped summary of a debtor's financial obligations. It reads orders (measures),
 * their provisions (plans) and the related accounts from the database, then merges and filters
 * them. It groups them into fixed Status/Channel groups and renders detail, group-total and
 * grand-total ReportRow objects into an AttachmentBatch. Both public entry points run the same
 * pipeline: MergeWith, MergeRowWithTheSamePK, SortBySequence, MakeFinObligatorRows,
 * FormReportTable. The helpers change Order objects in place, so their call order matters.
 */
using GARTARO.DBHelpers;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using App.Core;
using App.Data4;
using App.Forms2;
using App.Resources;
using CreditorRegistry;

namespace Reports2
{
    /// <summary>
    /// Сведения и условиях финансовых обязательств должника
    /// </summary>
    class SummaryReportBuilder
    {
        /// <summary>
        /// Сформировать данные для отчета
        /// </summary>
        /// <param name="p_Customer">Пунк меню выбранный для отчета</param>
        /// <param name="p_HasThousands">Формат данных в тысячах(т.е. с тремя 0 в конце)</param>
        /// <param name="p_dtServer">Дата времени сервера</param>
        /// <returns></returns>
        public static AttachmentBatch BuildSummaryReport(ManagerProcedureDataSet.ManagerProcedureRow p_Customer, bool p_HasThousands, DateTime p_dtServer)
        {
            // This entry point reads through the connection held by DbConnectionManager and does
            // not dispose it.
            MeasureReader dbFact = new MeasureReader(DbConnectionManager.Connection);

            // The leasehold check decides the flag passed to both reads, so orders and provisions
            // are loaded in the same mode.
            Boolean isInnerFirstmod = RecordHelper.FindAssetType(p_Customer.IdentifierValue2, null) == RecordHelper.OwnershipType2.Leasehold;
            List<Order> finObligators = dbFact.GetMeasures(p_Customer.IdentifierValue4, p_dtServer, isInnerFirstmod);
            List<OrderItem> dbProvisions = dbFact.GetPlans(p_Customer.IdentifierValue4, p_dtServer, isInnerFirstmod);

            List<Account2> arbitrations = ReportLoader.LoadReportRows(DbConnectionManager.Connection, p_Customer.IdentifierValue4);

            // Provisions are attached and filtered first, so that orders whose recomputed value is
            // not positive are dropped before rows with the same ReturnId are merged. Sorting
            // comes last, so merged rows are ordered by the Sequence they took over.
            finObligators = MergeWith(finObligators, dbProvisions, arbitrations);
            finObligators = MergeRowWithTheSamePK(finObligators);
            finObligators = SortBySequence(finObligators);

            List<Summary> rows = MakeFinObligatorRows(finObligators);

            AttachmentBatch prepareReport = new AttachmentBatch();
            prepareReport.ReportData(FormReportTable(rows, p_HasThousands));

            return prepareReport;
        }


        /// <summary>
        /// Сформировать данные для отчета
        /// </summary>
        /// <param name="p_Customer">объект полученных значений:ID должника,даты наблюдения и признак из first модели</param>
        /// <param name="p_dtServer">Дата времени сервера</param>
        /// <returns></returns>
        public static AttachmentBatch BuildReportFromConnection(
           PersonalPropertyContext p_Customer, DateTime p_dtServer)
        {
            List<Order> finObligators;
            List<OrderItem> dbProvisions;
            List<Account2> arbitrations;
            // This entry point opens its own connection and disposes it when the using block ends.
            // All three reads finish inside the block, and the merging afterwards works only on
            // the loaded lists.
            using (System.Data.IDbConnection first = DbConnectionUtils.GetAndOpenConnectionByConfig())
            {
                MeasureReader dbFact = new MeasureReader(first);

                Boolean isInnerFirstmod = p_Customer.IsLeasehold();
                finObligators = dbFact.GetMeasures(p_Customer.RecordId(), p_dtServer, isInnerFirstmod);
                dbProvisions = dbFact.GetPlans(p_Customer.RecordId(), p_dtServer, isInnerFirstmod);

                arbitrations = ReportLoader.LoadReportRows(first, p_Customer.RecordId());
            }

            finObligators = MergeWith(finObligators, dbProvisions, arbitrations);
            finObligators = MergeRowWithTheSamePK(finObligators);
            finObligators = SortBySequence(finObligators);

            List<Summary> rows = MakeFinObligatorRows(finObligators);

            AttachmentBatch prepareReport = new AttachmentBatch();
            // Here the thousands flag comes from IsEligibleForTenancy on the context, not from a
            // caller parameter.
            prepareReport.ReportData(FormReportTable(rows, p_Customer.IsEligibleForTenancy()));

            return prepareReport;
        }

        /// <summary>
        /// Поиск без учета контракта и кредитора
        /// </summary>
        /// <param name="p_FinObligators"></param>
        /// <returns></returns>
        private static IEnumerable<Order> TryToFindRegardlessContractAndCreditor(IEnumerable<Order> p_FinObligators)
        {
            // Orders with a ReturnId pass through unchanged. Orders without one are collapsed so
            // that a single order remains for each BatchId. For example, three such orders in
            // batch B with values 100, 50 and 25 become one order valued 175 that carries all
            // their items.
            List<Order> result = new List<Order>();

            HashSet<Guid> HashPKParents = new HashSet<Guid>();

            foreach (Order finObligator in p_FinObligators)
            {
                if (finObligator.ReturnId().HasValue)
                {
                    result.Add(finObligator);
                }
                else if (!HashPKParents.Contains(finObligator.BatchId()))
                {
                    // The siblings are the other orders of the same batch that also have no
                    // ReturnId. They are found by rescanning the whole input.
                    IEnumerable<Order> TransferedFinObligators = p_FinObligators.Where(en => en.Id() != finObligator.Id()
                                                                                        && !en.ReturnId().HasValue
                                                                                        && en.BatchId() == finObligator.BatchId());
                    // This is the same object as finObligator, so the summed value and the
                    // appended items change the order in the caller's list itself.
                    Order TransferedFin = finObligator;
                    foreach (Order TransferedSingleFin in TransferedFinObligators)
                    {
                        TransferedFin.Value(TransferedFin.Value() + TransferedSingleFin.Value());
                        TransferedFin.Items().AddRange(TransferedSingleFin.Items());
                    }

                    result.Add(TransferedFin);
                    // Recording the batch means later siblings fail the check above and are
                    // dropped, because their values are already counted in the first order.
                    HashPKParents.Add(finObligator.BatchId());
                }
            }
            return result;
        }

        /// <summary>
        /// Слияние финобязательств
        /// </summary>
        /// <param name="FinObligators"></param>
        /// <param name="dbProvisions"></param>
        /// <param name="arbitrations"></param>
        /// <returns></returns>
        private static List<Order> MergeWith(List<Order> FinObligators, List<OrderItem> dbProvisions, List<Account2> arbitrations)
        {
            // Maps a ReturnId to the provision list of the first order seen with it. Later orders
            // with the same ReturnId append to that list and are then given it, so all of them
            // refer to one combined list.
            Dictionary<Guid, List<OrderItem>> hashProvisions = new Dictionary<Guid, List<OrderItem>>();//хеш для оптимизации используем
            List<Order> Result = new List<Order>();

            foreach (Order finObl in FinObligators)
            {
                Guid? pk = finObl.ReturnId();
                if (pk.HasValue)
                {
                    if (hashProvisions.ContainsKey(pk.Value))
                    {
                        List<OrderItem> provisions = hashProvisions[pk.Value];
                        // A provision belongs to an order when its ProductId equals the order's
                        // Id.
                        foreach (OrderItem current in dbProvisions.Where(en => en.ProductId() == finObl.Id()))
                        {
                            Account2 arbitration = current.CouponId().HasValue
                                ? arbitrations.FirstOrDefault(ar => ar.Id() == current.CouponId().Value)
                                : null;
                            // A provision is kept when it has no coupon or its account is not
                            // found, when the account is rank 2 and active, or when it is rank 3
                            // and either active with a negative balance or locked with a positive
                            // balance. A rank 3 account with a zero balance drops the provision.
                            if (arbitration == null
                                || (arbitration.Rank() == 2 && arbitration.IsActive())
                                || (arbitration.Rank() == 3 && (arbitration.Balance() < 0 && arbitration.IsActive() || arbitration.Balance() > 0 && arbitration.IsLocked())))
                            {
                                provisions.Add(current);
                            }
                        }
                        // This order now holds the shared list, which already contains the
                        // provisions of earlier orders with the same ReturnId.
                        finObl.Items(provisions);
                    }
                    else
                    {
                        foreach (OrderItem current in dbProvisions.Where(en => en.ProductId() == finObl.Id()))
                        {
                            Account2 arbitration = current.CouponId().HasValue
                                ? arbitrations.FirstOrDefault(ar => ar.Id() == current.CouponId().Value)
                                : null;
                            if (arbitration == null
                                || (arbitration.Rank() == 2 && arbitration.IsActive())
                                || (arbitration.Rank() == 3 && (arbitration.Balance() < 0 && arbitration.IsActive() || arbitration.Balance() > 0 && arbitration.IsLocked())))
                            {
                                finObl.Items().Add(current);
                            }
                        }
                        // The first order with this ReturnId registers its own Items list, so
                        // later duplicates add to that same list.
                        hashProvisions.Add(pk.Value, finObl.Items());
                    }
                }
                else
                {
                    foreach (OrderItem current in dbProvisions.Where(en => en.ProductId() == finObl.Id()))
                    {
                        Account2 arbitration = current.CouponId().HasValue
                            ? arbitrations.FirstOrDefault(ar => ar.Id() == current.CouponId().Value)
                            : null;
                        if (arbitration == null
                            || (arbitration.Rank() == 2 && arbitration.IsActive())
                            || (arbitration.Rank() == 3 && (arbitration.Balance() < 0 && arbitration.IsActive() || arbitration.Balance() > 0 && arbitration.IsLocked())))
                        {
                            finObl.Items().Add(current);
                        }
                    }
                }

                // When Version has a value, the order's Value is replaced by the sum of its kept
                // provision prices. Orders without a Version keep their stored Value.
                if (finObl.Version().HasValue)
                {
                    finObl.Value(finObl.Items().Sum(sq => sq.Price()));
                    // For example, items priced 300 and -300 sum to 0, so the order is left out of
                    // the result.
                    if (finObl.Value() <= 0)
                    {
                        continue;
                    }
                }

                Result.Add(finObl);
            }

            return Result;
        }

        /// <summary>
        /// Упорядочить по номеру
        /// </summary>
        /// <param name="finObligators"></param>
        /// <returns></returns>
        private static List<Order> SortBySequence(IEnumerable<Order> finObligators)
        {
            // A missing Sequence sorts as 0. OrderBy is stable, so orders with equal keys keep
            // their earlier order.
            return finObligators.OrderBy(ord => ord.Sequence().HasValue ? ord.Sequence().Value : 0L).ToList();
        }

        /// <summary>
        /// Сведение финобязательств в финальной строки отчета
        /// </summary>
        /// <param name="finObligators"></param>
        /// <returns>Сведение финобязательсв в финальной строки отчета</returns>
        private static List<Summary> MakeFinObligatorRows(List<Order> finObligators)
        {
            // Twelve fixed groups are created: codes 1 and 2 at level 1, code 3 at levels 1 to 4,
            // codes 41 and 42 at level 1, and code 43 at levels 1 to 4. Groups with no matching
            // orders still appear, with zero sums.
            List<Summary> Rows = new List<Summary>();

            Summary summary = new Summary();
            summary.Code(1);
            summary.Level(1);
            Rows.Add(summary);
            summary = new Summary();
            summary.Code(2);
            summary.Level(1);
            Rows.Add(summary);
            summary = new Summary();
            summary.Code(3);
            summary.Level(1);
            Rows.Add(summary);
            summary = new Summary();
            summary.Code(3);
            summary.Level(2);
            Rows.Add(summary);
            summary = new Summary();
            summary.Code(3);
            summary.Level(3);
            Rows.Add(summary);
            summary = new Summary();
            summary.Code(3);
            summary.Level(4);
            Rows.Add(summary);
            summary = new Summary();
            summary.Code(41);
            summary.Level(1);
            Rows.Add(summary);
            summary = new Summary();
            summary.Code(42);
            summary.Level(1);
            Rows.Add(summary);
            summary = new Summary();
            summary.Code(43);
            summary.Level(1);
            Rows.Add(summary);
            summary = new Summary();
            summary.Code(43);
            summary.Level(2);
            Rows.Add(summary);
            summary = new Summary();
            summary.Code(43);
            summary.Level(3);
            Rows.Add(summary);
            summary = new Summary();
            summary.Code(43);
            summary.Level(4);
            Rows.Add(summary);

            foreach (Summary report in Rows)
            {
                // An order joins a group when its Status equals the group's Code and its Channel
                // equals the group's Level.
                IEnumerable<Order> query = finObligators.Where(fin => fin.Status() == report.Code()
                                                                   && fin.Channel() == report.Level());
                // The collapse runs within each group only, so orders from the same batch that
                // fall in different groups are not combined.
                query = TryToFindRegardlessContractAndCreditor(query);

                report.Orders(query.ToList());
                report.Subtotal(query.Sum(summ => summ.Value()));
                report.Tax(query.Sum(summ => summ.Items().Sum(item => item.Price())));
                // Discount is set only for a non-zero Subtotal. For example, Tax 50 on Subtotal
                // 200 gives 25. With a zero Subtotal it stays at whatever the Summary holds by
                // default.
                if (report.Subtotal() != 0)
                {
                    report.Discount(report.Tax() / report.Subtotal() * 100);
                }
            }

            return Rows;
        }

        /// <summary>
        /// Список строк для отчета
        /// </summary>
        /// <param name="p_Rows"></param>
        /// <param name="p_Has_Thousands"></param>
        /// <returns></returns>
        private static ReportRow[] FormReportTable(List<Summary> p_Rows, bool p_Has_Thousands)
        {
            // In thousands mode every amount is divided by 1000 and formatted with the thousands
            // format string.
            int divideMult = 1;
            string Str_Sum_Format = StringTable.AmountFormat();
            if (p_Has_Thousands)
            {
                divideMult = 1000;
                Str_Sum_Format = StringTable.ThousandsAmountFormat();
            }

            List<ReportRow> rows = new List<ReportRow>();

            #region Все что меньше или равно 3
            // Each of the six groups with Code up to 3 gets its own captioned total row, followed
            // by its orders numbered from 1.
            foreach (Summary report in from reports in p_Rows
                                       where reports.Code() <= 3
                                       select reports)
            {
                string caption = GetCaption(report);
                ReportRow row = MakeRow(report, Str_Sum_Format, divideMult, caption);
                rows.Add(row);

                int rowNum = 0;
                foreach (Order finObl in report.Orders())
                {
                    ReportRow rowExt = MakeRow(finObl, Str_Sum_Format, divideMult);
                    rowExt.RowNumber((++rowNum).ToString());
                    rows.Add(rowExt);
                }
            }
            #endregion

            #region Все что больше 3
            // The groups with Code above 3 (41, 42 and 43) share one total row, and their orders
            // are numbered in a single run across all of them.
            IEnumerable<Summary> query = p_Rows.Where(finObl => finObl.Code() > 3);
            {
                // The shared total row reuses the multi-group overload, so its percent is computed
                // from the combined sums.
                ReportRow row = MakeRow(query, Str_Sum_Format, divideMult, StringTable.OtherGroupsCaption());
                rows.Add(row);

                int rowNum = 0;
                foreach (Summary report in query)
                {
                    foreach (Order finObl in report.Orders())
                    {
                        ReportRow rowExt = MakeRow(finObl, Str_Sum_Format, divideMult);
                        rowExt.RowNumber((++rowNum).ToString());
                        rows.Add(rowExt);
                    }
                }
            }
            #endregion
            {
                // The grand total covers all twelve groups, whether they are shown separately or
                // together.
                ReportRow row = MakeRow(p_Rows, Str_Sum_Format, divideMult, StringTable.GrandTotalCaption());
                rows.Add(row);
            }
            return rows.ToArray();
        }
        /// <summary>
        /// Сделать строку из финобязательства
        /// </summary>
        /// <param name="p_FinOligatorData"></param>
        /// <param name="Str_Sum_Format"></param>
        /// <param name="p_DivideMult"></param>
        /// <returns></returns>
        private static ReportRow MakeRow(Order p_FinOligatorData, string Str_Sum_Format, int p_DivideMult)
        {
            ReportRow rowEx = new ReportRow();
            // The order's collateral is the sum of its provision prices. It is compared with the
            // order's Value to get the percent.
            decimal provisionSum = p_FinOligatorData.Items().Sum(item => item.Price());
            // A zero Value gives a 0 percent instead of dividing by zero.
            if (p_FinOligatorData.Value() != 0)
            {
                rowEx.Percent(string.Format(StringTable.PercentFormat(), provisionSum / p_FinOligatorData.Value() * 100));
            }
            else
            {
                rowEx.Percent(string.Format(StringTable.PercentFormat(), 0));
            }
            rowEx.Collateral(string.Format(Str_Sum_Format, (provisionSum / p_DivideMult)));
            rowEx.Guarantees(string.Format(Str_Sum_Format, (p_FinOligatorData.Value() / p_DivideMult)));
            rowEx.MainRow(true);
            // Provision dates are sorted ascending and joined with the separator, with none after
            // the last date.
            rowEx.DocumentDate(string.Join(StringTable.DateSeparator(), p_FinOligatorData.Items().Select(item => item.CreatedOn()).OrderBy(ord => ord).Select(date => date.ToString(StringTable.DateFormat()))));
            rowEx.CreditorName(p_FinOligatorData.Reference());
            rowEx.DocumentNo(p_FinOligatorData.Title());
            return rowEx;
        }
        /// <summary>
        /// Сделать строку итога по группе
        /// </summary>
        /// <param name="p_J"></param>
        /// <param name="Str_Sum_Format"></param>
        /// <param name="p_DivideMult"></param>
        /// <param name="caption"></param>
        /// <returns></returns>
        private static ReportRow MakeRow(Summary p_J, string Str_Sum_Format, int p_DivideMult, string caption)
        {
            ReportRow row = new ReportRow();
            // The percent is the Discount already computed in MakeFinObligatorRows and is not
            // recomputed here.
            row.Percent(string.Format(StringTable.PercentFormat(), p_J.Discount()));
            row.Collateral(string.Format(Str_Sum_Format, p_J.Tax() / p_DivideMult));
            row.Guarantees(string.Format(Str_Sum_Format, p_J.Subtotal() / p_DivideMult));
            row.MainRow(false);
            row.DocumentDate(string.Empty);
            row.RowNumber(StringTable.LocalText511());
            row.CreditorName(caption);
            return row;
        }
        /// <summary>
        /// Сделать строку итога по множеству групп
        /// </summary>
        /// <param name="query"></param>
        /// <param name="Str_Sum_Format"></param>
        /// <param name="p_DivideMult"></param>
        /// <param name="All4Reason"></param>
        /// <returns></returns>
        private static ReportRow MakeRow(IEnumerable<Summary> query, string Str_Sum_Format, int p_DivideMult, string All4Reason)
        {
            // Tax and Subtotal are summed across the groups before dividing, so the percent is
            // weighted by amount.
            decimal totalProvisionSum = query.Sum(sums => sums.Tax());
            decimal totalSum = query.Sum(sums => sums.Subtotal());

            ReportRow row = new ReportRow();
            if (totalSum != 0)
            {
                // For example, groups with (Tax 50, Subtotal 100) and (Tax 0, Subtotal 300) give
                // 50 / 400 * 100 = 12.5, not the average of 50 and 0.
                row.Percent(string.Format(StringTable.PercentFormat(), totalProvisionSum / totalSum * 100));
            }
            else
            {
                row.Percent(string.Format(StringTable.PercentFormat(), 0));
            }
            row.Collateral(string.Format(Str_Sum_Format, (totalProvisionSum / p_DivideMult)));
            row.Guarantees(string.Format(Str_Sum_Format, (totalSum / p_DivideMult)));
            row.MainRow(false);
            row.DocumentDate(string.Empty);
            row.RowNumber(StringTable.LocalText511());
            row.CreditorName(All4Reason);
            return row;
        }

        /// <summary>
        /// Заголовок строки группы
        /// </summary>
        /// <param name="p_J"></param>
        /// <returns></returns>
        private static string GetCaption(Summary p_J)
        {
            // Only codes 1 and 2, and code 3 at levels 1 to 4, have captions. Any other
            // combination gets an empty caption.
            if (p_J.Code() == 1)
            {
                return StringTable.Group1Caption();
            }
            if (p_J.Code() == 2)
            {
                return StringTable.Group2Caption();
            }
            if (p_J.Code() == 3 && p_J.Level() == 1)
            {
                return StringTable.Group3Level1Caption();
            }
            if (p_J.Code() == 3 && p_J.Level() == 2)
            {
                return StringTable.Group3Level2Caption();
            }
            if (p_J.Code() == 3 && p_J.Level() == 3)
            {
                return StringTable.Group3Level3Caption();
            }
            if (p_J.Code() == 3 && p_J.Level() == 4)
            {
                return StringTable.Group3Level4Caption();
            }
            return string.Empty;
        }

        /// <summary>
        /// ФИНОБЯЗАТЕЛЬСТВА С ОДИНАКОВЫМ PK записать в одну строку
        /// </summary>
        /// <param name="finObligators"></param>
        /// <returns></returns>
        private static List<Order> MergeRowWithTheSamePK(List<Order> finObligators)
        {
            List<Order> Result = new List<Order>();

            HashSet<Guid> hashPK = new HashSet<Guid>();
            foreach (Order _finObligatorData in finObligators)
            {
                // Orders without a ReturnId are passed through unchanged. Orders that share a
                // ReturnId are replaced by one new row, placed where the first of them appears.
                if (_finObligatorData.ReturnId().HasValue)
                {
                    if (!hashPK.Contains(_finObligatorData.ReturnId().Value))
                    {
                        // The duplicates include the current order itself, so its Title and
                        // Reference are the first parts concatenated.
                        List<Order> duplicates = finObligators.Where(fin => fin.ReturnId() == _finObligatorData.ReturnId()).ToList();
                        Order mergedRow = new Order();
                        mergedRow.Title(string.Empty);
                        mergedRow.Reference(string.Empty);
                        mergedRow.Status(_finObligatorData.Status());
                        mergedRow.Channel(_finObligatorData.Channel());
                        // Value, Items, Sequence and the other copied fields come from the first
                        // duplicate only. The duplicates' values are not added together.
                        mergedRow.Value(_finObligatorData.Value());
                        mergedRow.ShippedOn(_finObligatorData.ShippedOn());
                        mergedRow.Items(_finObligatorData.Items());
                        mergedRow.Sequence(_finObligatorData.Sequence());
                        mergedRow.ReturnId(_finObligatorData.ReturnId());
                        foreach (Order item in duplicates)
                        {
                            // The separator goes only between parts. For example, titles "A" and
                            // "B" become "A", the LocalText487 text, then "B".
                            if (!string.IsNullOrEmpty(mergedRow.Title()))
                            {
                                mergedRow.Title(mergedRow.Title() + StringTable.LocalText487());
                            }

                            mergedRow.Title(mergedRow.Title() + item.Title());

                            if (!string.IsNullOrEmpty(mergedRow.Reference()))
                            {
                                mergedRow.Reference(mergedRow.Reference() + StringTable.LocalText487());
                            }

                            mergedRow.Reference(mergedRow.Reference() + item.Reference());
                        }
                        Result.Add(mergedRow);
                        // Recording the ReturnId makes later duplicates fail the check above, so
                        // they add no rows of their own.
                        hashPK.Add(_finObligatorData.ReturnId().Value);
                    }
                }
                else
                {
                    Result.Add(_finObligatorData);
                }
            }
            return Result;
        }
    }
}
