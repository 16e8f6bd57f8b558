/*
 * Builds the expense section of a procedure report from accounting outcome rows. The rows come
 * either from the database for a procedure row or from a preloaded report data buffer. Both public
 * builders first pick a unit: plain amounts with two decimals, or thousands with three. They then
 * filter rows by start date, confirmation, payment date and the procedure flag. Each counted row
 * becomes its own report line, or, when the AGroupAccountCategory setting is on, rows are summed
 * per category. Per-category sums live in a Hashtable and are reread through GetDecimal and
 * AddToCategory, which parse each stored value back from its string form.
 */
namespace Complaints
{
    using GARTARO.ReportPreviewPersonal.Report;

    using GARTARO.ReportPreviewPersonal.Report.Models;

    using Interop.Datamart;

    using Newtonsoft.Json;

    using Newtonsoft.Json.Linq;

    using OBVEVO.Common;

    using OBVEVO.Data;

    using OBVEVO.Data.BO;

    using OBVEVO.Data.CS;


    using OBVEVO.Domain.Procedures;

    using System;

    using System.Collections;

    using System.Collections.Generic;


    using System.Globalization;


    using System.Linq;


    using System.Windows.Forms;

    /// <summary>
    /// Класс для подсчета данных раздела 6 (о расходах)
    /// </summary>
    internal class ProcedureExpenseBuilder
    {
        /// <summary>
        /// Рассчитать данные по расходам на процедуру
        /// </summary>
        /// <param name="procedure">Процедура</param>
        /// <param name="periodEnd">Конец периода учёта</param>
        /// <returns>Данные для отчёта</returns>
        public static РасходыНаПроцедуру BuildProcedureExpenses(ManagerProcedureDS.ManagerProcedureRow procedure, DateTime? periodEnd = null)
        {
            Guid manProcId = procedure.manproc_id;
            Guid procedureId = procedure.procedure_id;
            // Thousands are the default: amounts are divided by 1000 and shown with three
            // decimals, so 1500 becomes 1.500, with the decimal separator taken from the current
            // culture.
            int divisor = 1000;
            string amountFormat = "{0:0.000}";
            // Physical-person procedures follow AIsUnitThousandPhysical and all others follow
            // AIsUnitThousand. When the setting that applies is off, amounts stay in plain units
            // with two decimals, so 1500 shows as 1500.00.
            if ((!DBCommon.ProcedureForPhysical(procedureId) && !(OBVEVO.Common.Settings.Instance.AIsUnitThousand)) ||
                (DBCommon.ProcedureForPhysical(procedureId) && !(OBVEVO.Common.Settings.Instance.AIsUnitThousandPhysical)))
            {
                divisor = 1; amountFormat = "{0:0.00}";
            }
            // A resolution start date, when present, replaces procedure_start as the lower bound
            // for transaction dates.
            DateTime procedureStart = procedure.Isproc_start_resoluteNull() ? procedure.procedure_start : procedure.proc_start_resolute;

            // All transactions of this manager procedure are loaded at once, and every filter
            // below runs in memory over AccountingOutcome.
            InternalDS transactions = AccountTransactionBO.GetTransactionOnProcedure(DB.g_Connection, manProcId);

            Int32 number = 1;
            // Without periodEnd, the current moment is the upper bound for payment dates.
            DateTime endDate = !periodEnd.HasValue ? System.DateTime.Now : periodEnd.Value;
            // The total accumulates absolute amounts in raw units and is divided by divisor only
            // when Итого is formatted.
            decimal total = 0;
            List<Расход> expenses = new List<Расход>();
            // In grouped mode the report gets one line per category instead of one line per
            // transaction.
            if (OBVEVO.Common.Settings.Instance.AGroupAccountCategory)
                {
                    // Maps each category to its running sum, stored as a boxed decimal. Rows with
                    // no category are summed under the empty-string key.
                    Hashtable categorySums = new Hashtable();
                    // Maps each category to its purpose: the subcategory shared by all of its
                    // rows, or an empty string once two rows disagree.
                    Dictionary<string, string> categoryPurposes = new Dictionary<string, string>();

                    // Keeps confirmed rows dated on or after the start whose payment date is
                    // either absent or not later than endDate, ordered by transaction date.
                    foreach (InternalDS.AccountingOutcomeRow row in
                                from x
                                in transactions.AccountingOutcome
                                where (x.transaction_date >= procedureStart) &&
                                (x.outcome_is_confirmed) && (x.Ispayment_dateNull() || !x.Ispayment_dateNull() &&
                                (x.payment_date <= endDate))
                                orderby x.transaction_date
                                select x)
                    {
                        // A null is_outcome_on_procedure flag counts as belonging to the
                        // procedure.
                        if ((row.Isis_outcome_on_procedureNull()) || (row.is_outcome_on_procedure))
                        {
                            // Positive BalanceHolding rows are skipped. A negative BalanceHolding
                            // row is still counted, by its absolute value.
                            if (!((row.transaction_type == (Int32)AccountTransactionBO.AccountTransactionType.BalanceHolding) && (row.amount > 0)))
                            {
                                String categoryName = String.Empty;
                                String category = row.IscategoryNull() ? String.Empty : row.category;

                                // Rows with this category are summed under the reworded key
                                // instead, so the report shows only that wording.
                                if ((!row.IscategoryNull()) && (row.category.Equals("Расходы на опубликование сообщений на ЕФРСБ")))
                                {
                                    categoryName = "Расходы на опубликование сообщений в ЕФРСБ";
                                    // The Hashtable indexer returns null for a missing key, so
                                    // this test decides between adding to an existing sum and
                                    // creating a new one.
                                    if (categorySums[categoryName] != null)
                                    {
                                        AddToCategory(categoryName, Math.Abs(row.amount), categorySums);
                                    }
                                    else
                                    {
                                        categorySums.Add(categoryName, Math.Abs(row.amount));
                                    }
                                }
                                else
                                {
                                    if (categorySums[category] != null)
                                    {
                                        AddToCategory(category, Math.Abs(row.amount), categorySums);
                                    }
                                    else
                                    {
                                        categorySums.Add(category, Math.Abs(row.amount));
                                    }
                                }
                                // The effective key is the reworded name when it is set, otherwise
                                // the row's own category. Example: two rows with subcategory A
                                // keep purpose A. A third row with B sets the purpose to empty,
                                // and it stays empty for every later row.
                                if (categoryPurposes.ContainsKey(categoryName.Equals(String.Empty) ? category : categoryName))
                                {
                                    if ((row.IssubcategoryNull() ? String.Empty : row.subcategory) != categoryPurposes[categoryName.Equals(String.Empty) ? category : categoryName])
                                    {
                                        categoryPurposes[categoryName.Equals(String.Empty) ? category : categoryName] = String.Empty;
                                    }
                                }
                                else
                                {
                                    if (row.IssubcategoryNull())
                                    {
                                        categoryPurposes.Add(categoryName.Equals(String.Empty) ? category : categoryName, String.Empty);
                                    }
                                    else
                                    {
                                        categoryPurposes.Add(categoryName.Equals(String.Empty) ? category : categoryName, row.subcategory);
                                    }
                                }
                            }
                        }
                    }
                // Line numbers follow Hashtable key enumeration, which does not follow insertion
                // or date order. Every key also has a purpose entry, because both maps are filled
                // for each counted row.
                foreach (String category in categorySums.Keys)
                {
                    Расход expense = new Расход()
                    {
                        Номер = number,
                        Сумма = string.Format(amountFormat, GetDecimal(categorySums[category]) / divisor),
                        Вид_расхода = category,
                        Цель_расхода = categoryPurposes[category]
                    };
                    expenses.Add(expense);
                    // GetDecimal reparses the stored sum, so a value that fails to parse adds zero
                    // to the total.
                    total += GetDecimal(categorySums[category]);
                    number++;
                }
            }
            else
            {
                // In ungrouped mode the filter is the same, and each counted row becomes one line,
                // numbered in transaction-date order.
                foreach (InternalDS.AccountingOutcomeRow row in
                            from x
                            in transactions.AccountingOutcome
                            where (x.transaction_date >= procedureStart) &&
                            (x.outcome_is_confirmed) && (x.Ispayment_dateNull() || !x.Ispayment_dateNull() && (x.payment_date <= endDate))
                            orderby x.transaction_date
                            select x)
                {
                    if ((row.Isis_outcome_on_procedureNull()) || (row.is_outcome_on_procedure))
                    {
                        if (!((row.transaction_type == (Int32)AccountTransactionBO.AccountTransactionType.BalanceHolding) && (row.amount > 0)))
                        {
                            // Each line carries the row's own absolute amount and uses its notes
                            // as the protocol field.
                            total += Math.Abs(row.amount);
                            Расход expense = new Расход()
                            {
                                Номер = number,
                                Сумма = string.Format(amountFormat, (Math.Abs(row.amount)) / divisor),
                                Дата_и_номер_протокола = row.notes,
                                Вид_расхода = (!row.IscategoryNull() ? row.category : String.Empty),
                                Цель_расхода = (!row.IssubcategoryNull() ? row.subcategory : String.Empty)
                            };
                            expenses.Add(expense);
                            number++;
                        }
                    }
                }
            }

            // If no rows are counted, the result is an empty array and a zero total formatted in
            // the chosen unit, for example 0.000.
            return new РасходыНаПроцедуру()
            {
                Расходы = expenses.ToArray(),
                Итого = string.Format(amountFormat, total / divisor)
            };
        }
        /// <summary>
        /// Рассчитать данные по расходам на процедуру
        /// </summary>
        /// <param name="dataBuffer">Буфер данных отчёта</param>
        /// <param name="periodEnd">Конец периода учёта</param>
        /// <returns>Данные для отчёта</returns>
        public static РасходыНаПроцедуру BuildBufferExpenses(GARTARO.ReportPreviewPersonal.Models.ManagerReportPreviewDataBuffer dataBuffer
            , DateTime? periodEnd = null)
        {
            // Here the unit comes only from the buffer's IsThousand flag. Thousands divide by 1000
            // and show three decimals; otherwise amounts stay in plain units with two.
            int divisor = 1;
            string amountFormat = "{0:0.00}";
            if (dataBuffer.IsThousand)
            {
                divisor = 1000;
                amountFormat = "{0:0.000}";
            }
            // The start date and the rows come from the preloaded buffer, with no database query.
            // These rows expose the subcategory as _subcategory.
            DateTime procedureStart = dataBuffer.ProcedureStart;

            var transactions = dataBuffer.GetOutcomeAndTransfer();

            Int32 number = 1;
            DateTime endDate = !periodEnd.HasValue ? System.DateTime.Now : periodEnd.Value;
            decimal total = 0;
            List<Расход> expenses = new List<Расход>();
            // Grouping and filtering below follow the same steps as in BuildProcedureExpenses,
            // including the reworded ЕФРСБ key, the empty-string key for rows without a category,
            // and the blanking of mixed purposes.
            if (OBVEVO.Common.Settings.Instance.AGroupAccountCategory)
            {
                Hashtable categorySums = new Hashtable();
                Dictionary<string, string> categoryPurposes = new Dictionary<string, string>();

                foreach (var row in
                            from x
                            in transactions
                            where (x.transaction_date >= procedureStart) &&
                            (x.outcome_is_confirmed) && (x.Ispayment_dateNull() || !x.Ispayment_dateNull() &&
                            (x.payment_date <= endDate))
                            orderby x.transaction_date
                            select x)
                {
                    if ((row.Isis_outcome_on_procedureNull()) || (row.is_outcome_on_procedure))
                    {
                        // Positive BalanceHolding rows are skipped here too, and negative ones
                        // count by absolute value.
                        if (!((row.transaction_type == (Int32)AccountTransactionBO.AccountTransactionType.BalanceHolding) && (row.amount > 0)))
                        {
                            String categoryName = String.Empty;
                            String category = row.IscategoryNull() ? String.Empty : row.category;

                            if ((!row.IscategoryNull()) && (row.category.Equals("Расходы на опубликование сообщений на ЕФРСБ")))
                            {
                                categoryName = "Расходы на опубликование сообщений в ЕФРСБ";
                                if (categorySums[categoryName] != null)
                                {
                                    AddToCategory(categoryName, Math.Abs(row.amount), categorySums);
                                }
                                else
                                {
                                    categorySums.Add(categoryName, Math.Abs(row.amount));
                                }
                            }
                            else
                            {
                                if (categorySums[category] != null)
                                {
                                    AddToCategory(category, Math.Abs(row.amount), categorySums);
                                }
                                else
                                {
                                    categorySums.Add(category, Math.Abs(row.amount));
                                }
                            }
                            // A purpose is kept only while every row of the category has the same
                            // _subcategory.
                            if (categoryPurposes.ContainsKey(categoryName.Equals(String.Empty) ? category : categoryName))
                            {
                                if ((row.Is_subcategoryNull() ? String.Empty : row._subcategory) != categoryPurposes[categoryName.Equals(String.Empty) ? category : categoryName])
                                {
                                    categoryPurposes[categoryName.Equals(String.Empty) ? category : categoryName] = String.Empty;
                                }
                            }
                            else
                            {
                                if (row.Is_subcategoryNull())
                                {
                                    categoryPurposes.Add(categoryName.Equals(String.Empty) ? category : categoryName, String.Empty);
                                }
                                else
                                {
                                    categoryPurposes.Add(categoryName.Equals(String.Empty) ? category : categoryName, row._subcategory);
                                }
                            }
                        }
                    }
                }
                // Each category becomes one line. Its sum is divided for display, while total
                // keeps raw units.
                foreach (String category in categorySums.Keys)
                {
                    Расход expense = new Расход()
                    {
                        Номер = number,
                        Сумма = string.Format(amountFormat, GetDecimal(categorySums[category]) / divisor),
                        Вид_расхода = category,
                        Цель_расхода = categoryPurposes[category]
                    };
                    expenses.Add(expense);
                    total += GetDecimal(categorySums[category]);
                    number++;
                }
            }
            else
            {
                // In ungrouped mode each counted row becomes one line that carries its notes.
                foreach (var row in
                            from x
                            in transactions
                            where (x.transaction_date >= procedureStart) &&
                            (x.outcome_is_confirmed) && (x.Ispayment_dateNull() || !x.Ispayment_dateNull() && (x.payment_date <= endDate))
                            orderby x.transaction_date
                            select x)
                {
                    if ((row.Isis_outcome_on_procedureNull()) || (row.is_outcome_on_procedure))
                    {
                        if (!((row.transaction_type == (Int32)AccountTransactionBO.AccountTransactionType.BalanceHolding) && (row.amount > 0)))
                        {
                            total += Math.Abs(row.amount);
                            Расход expense = new Расход()
                            {
                                Номер = number,
                                Сумма = string.Format(amountFormat, (Math.Abs(row.amount)) / divisor),
                                Дата_и_номер_протокола = row.notes,
                                Вид_расхода = (!row.IscategoryNull() ? row.category : String.Empty),
                                Цель_расхода = (!row.Is_subcategoryNull() ? row._subcategory : String.Empty)
                            };
                            expenses.Add(expense);
                            number++;
                        }
                    }
                }
            }

            return new РасходыНаПроцедуру()
            {
                Расходы = expenses.ToArray(),
                Итого = string.Format(amountFormat, total / divisor)
            };
        }
        /// <summary>
        /// Суммирует данные по категориям расходов
        /// </summary>
        /// <param name="category">Категория</param>
        /// <param name="amount">Сумма</param>
        /// <param name="sums">Таблица данных</param>
        private static void AddToCategory(String category, decimal amount, Hashtable sums)
        {
            // Reads the stored sum back through its string form. ToString may produce a comma
            // separator in the current culture, so commas become dots before parsing with the
            // invariant culture. Example: a stored 1234,5 becomes 1234.5, and adding 100 gives
            // 1334.5. If parsing fails, the sum restarts from this amount. Callers pass only keys
            // already present in sums.
            decimal sum = 0.00M;
            decimal.TryParse(sums[category].ToString().Replace(',', '.'), NumberStyles.Any, CultureInfo.InvariantCulture, out sum);
            sum += amount;
            sums[category] = sum;
        }

        /// <summary>
        /// Получить данные о сумме
        /// </summary>
        /// <param name="value">Объект суммы</param>
        /// <returns>Значения в типе decimal</returns>
        private static decimal GetDecimal(Object value)
        {
            // Uses the same comma-to-dot invariant parse as AddToCategory. A value that fails to
            // parse yields 0.
            decimal result = 0.00M;
            decimal.TryParse(value.ToString().Replace(',', '.'), NumberStyles.Any, CultureInfo.InvariantCulture, out result);
            return result;
        }
    }
}
