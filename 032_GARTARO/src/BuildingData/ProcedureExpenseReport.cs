/*
 * Builds the procedure expense report. It takes confirmed expense transactions from the procedure
 * start up to DateFrom, or up to now, and outputs them with amounts scaled to a unit and a
 * formatted total. If the AGroupAccountCategory setting is on, amounts are summed per category: a
 * Hashtable holds the running sums and a Dictionary holds one purpose per category. If the setting
 * is off, each transaction gets its own line. The two ПолучитьСуммаПроцедура overloads read stored
 * sums back as decimals and add to them. Line numbers Номер run from 1 in output order.
 */
using OBVEVO.Common;
using OBVEVO.Data;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace BuildingData
{
    /// <summary>
	/// Расходы на процедуру
	/// </summary>
    internal class ProcedureExpenseReport
    {
        public static GARTARO.Data.CS.ManagerProcedure.Report.Models.РасходыНаПроцедуру BuildExpenseReport(ManagerProcedureDS.ManagerProcedureRow manProcRow, DateTime? DateFrom = null)
        {
            var manprocId = manProcRow.manproc_id;
            var procedure_id = manProcRow.procedure_id;
            // The default unit is thousands shown with three decimals. For example, 12345.6
            // becomes 12.3456 and prints as "12.346".
            decimal unit = 1000;
            var format = "{0:0.000}";
            // Because && binds tighter than ||, amounts fall back to whole units with two decimals
            // when the thousand-unit setting that matches the procedure kind (physical person or
            // not) is off.
            if (!DBCommon.ProcedureForPhysical(procedure_id) && !Settings.Instance.AIsUnitThousand
                || DBCommon.ProcedureForPhysical(procedure_id) && !Settings.Instance.AIsUnitThousandPhysical)
            {
                unit = 1;
                format = "{0:0.00}";
            }
            // The resolved start date is used when present, and the plain procedure start
            // otherwise.
            var ProcedureBegin = manProcRow.Isproc_start_resoluteNull() ? manProcRow.procedure_start : manProcRow.proc_start_resolute;
            InternalDS validationTable = OBVEVO.Data.BO.AccountTransactionBO.GetTransactionOnProcedure(DB.g_Connection, manprocId);
            var sortOrder = 1;
            // DateFrom is used as the upper bound for payment_date. When it is absent, the current
            // time is used.
            var ProcedureEnd = !DateFrom.HasValue ? DateTime.Now : DateFrom.Value;
            decimal sum;
            sum = 0;
            var result = new List<GARTARO.Data.CS.ManagerProcedure.Report.Models.Расход>();
            //Если Настройка "Суммировать однородные расходы с одинаковыми видами расходов" включена, то расходы следует суммировать
            if (Settings.Instance.AGroupAccountCategory)
            {
                Hashtable hashtable = new Hashtable();
                Dictionary<string, string> targets = new Dictionary<string, string>();
                // A row is kept if its transaction date is on or after the start, it is confirmed,
                // and it has either no payment date or one on or before the end. Rows are ordered
                // by transaction date, so the first row of each category sets its initial purpose.
                foreach (InternalDS.AccountingOutcomeRow r in validationTable.AccountingOutcome.Where(l => l.transaction_date >= ProcedureBegin && l.outcome_is_confirmed &&
                    (l.Ispayment_dateNull() || (!l.Ispayment_dateNull() && l.payment_date <= ProcedureEnd))).OrderBy(t => t.transaction_date))
                {
                    // A null is_outcome_on_procedure flag counts as a procedure expense.
                    if (r.Isis_outcome_on_procedureNull() || r.is_outcome_on_procedure)
                    {
                        // Rows of transaction_type 3 with a positive amount are excluded. All
                        // other rows are added by absolute value.
                        if (r.transaction_type != 3 || !(r.amount > 0))
                        {
                            var Назначения_платежей_на_ЕФРСБ = string.Empty;
                            var category = r.IscategoryNull() ? string.Empty : r.category;
                            // Every row in the ЕФРСБ publication category is pooled under a single
                            // renamed key instead of the category text.
                            if (!r.IscategoryNull() && r.category.Equals("Расходы на опубликование сообщений на ЕФРСБ"))
                            {
                                Назначения_платежей_на_ЕФРСБ = "Расходы на опубликование сообщений в ЕФРСБ";
                                if (hashtable[Назначения_платежей_на_ЕФРСБ] != null)
                                    ПолучитьСуммаПроцедура(Назначения_платежей_на_ЕФРСБ, Math.Abs(r.amount), hashtable);
                                else
                                    hashtable.Add(Назначения_платежей_на_ЕФРСБ, Math.Abs(r.amount));
                            }
                            else
                            {
                                if (hashtable[category] != null)
                                    ПолучитьСуммаПроцедура(category, Math.Abs(r.amount), hashtable);
                                else
                                    hashtable.Add(category, Math.Abs(r.amount));
                            }

                            // The key is the renamed ЕФРСБ key if it was set, and the category
                            // otherwise. The purpose stays while all rows of a key share one
                            // subcategory and is blanked once they differ. For example, "A","A"
                            // keeps "A", while "A","B" gives empty, and the value stays empty for
                            // later rows.
                            if (targets.ContainsKey(Назначения_платежей_на_ЕФРСБ.Equals(string.Empty) ? category : Назначения_платежей_на_ЕФРСБ))
                            {
                                if ((r.IssubcategoryNull() ? string.Empty : r.subcategory) != targets[Назначения_платежей_на_ЕФРСБ.Equals(string.Empty) ? category : Назначения_платежей_на_ЕФРСБ])
                                    targets[Назначения_платежей_на_ЕФРСБ.Equals(string.Empty) ? category : Назначения_платежей_на_ЕФРСБ] = string.Empty; // Цели меняются... пишем пустую
                            }
                            else
                            {
                                // The first row of a key stores r.subcategory, or an empty purpose
                                // when subcategory_id is null.
                                if (r.Issubcategory_idNull())
                                {
                                    targets.Add(Назначения_платежей_на_ЕФРСБ.Equals(string.Empty) ? category : Назначения_платежей_на_ЕФРСБ, string.Empty); // очень странный случай... когда у записи есть назначение платежа, но нет цели расходования
                                }
                                else
                                {
                                    targets.Add(Назначения_платежей_на_ЕФРСБ.Equals(string.Empty) ? category : Назначения_платежей_на_ЕФРСБ, r.subcategory);
                                }
                            }

                        }
                    }
                }
                // Numbers follow the Hashtable's enumeration order, which is not guaranteed to
                // match insertion or date order.
                foreach (string key in hashtable.Keys)
                {
                    var model =
                        new GARTARO.Data.CS.ManagerProcedure.Report.Models.Расход()
                        {
                            Номер = sortOrder,
                            Сумма = string.Format(format, (decimal)ПолучитьСуммаПроцедура(hashtable[key]) / unit),
                            Вид_расхода = key,
                            Цель_расхода = targets[key]
                        };
                    result.Add(model);
                    // The total is added up unscaled and divided by the unit only once, at the
                    // end.
                    sum += (decimal)ПолучитьСуммаПроцедура(hashtable[key]);
                    sortOrder++;
                }

            }
            else //если настройка отключена, то выводим раздельно расходы для каждой строки Учета расходов
            {
                foreach (InternalDS.AccountingOutcomeRow r in validationTable.AccountingOutcome.Where(l => l.transaction_date >= ProcedureBegin && l.outcome_is_confirmed &&
                    (l.Ispayment_dateNull() || (!l.Ispayment_dateNull() && l.payment_date <= ProcedureEnd))).OrderBy(t => t.transaction_date))
                {
                    if (r.Isis_outcome_on_procedureNull() || r.is_outcome_on_procedure)
                    {
                        if (r.transaction_type != 3 || !(r.amount > 0))
                        {
                            // In ungrouped mode each kept row becomes its own line, with its notes
                            // shown as the protocol date and number.
                            sum += Math.Abs(r.amount);
                            var model =
                        new GARTARO.Data.CS.ManagerProcedure.Report.Models.Расход()
                        {
                            Номер = sortOrder,
                            Сумма = string.Format(format, (Math.Abs(r.amount) / unit)),
                            Дата_и_номер_протокола = r.notes,
                            Вид_расхода = r.IscategoryNull() ? string.Empty : r.category,
                            Цель_расхода = r.IssubcategoryNull() ? string.Empty : r.subcategory
                        };
                            result.Add(model);
                            sortOrder++;
                        }
                    }
                }
            }
            return new GARTARO.Data.CS.ManagerProcedure.Report.Models.РасходыНаПроцедуру()
            {
                Расходы = result.ToArray(),
                Итого = string.Format(format, (sum / unit))
            };
        }

        /// <summary>
        /// Converts the stored value to text, swaps a comma for a dot and parses it with the
        /// invariant culture, then adds amount and stores the result back. If the text fails to
        /// parse, it counts as 0.
        /// </summary>
        private static void ПолучитьСуммаПроцедура(string key, decimal amount, Hashtable hashtable)
        {
            decimal total = 0.00m;
            decimal.TryParse(hashtable[key].ToString().Replace(',', '.'), NumberStyles.Any, CultureInfo.InvariantCulture, out total);
            total += amount;
            hashtable[key] = total;
        }

        /// <summary>
        /// Uses the same text round-trip as the overload above, so an unparsable value yields 0.
        /// </summary>
        private static decimal ПолучитьСуммаПроцедура(object value)
        {
            decimal total = 0.00m;
            decimal.TryParse(value.ToString().Replace(',', '.'), NumberStyles.Any, CultureInfo.InvariantCulture, out total);
            return total;
        }
    }
}
