/*
 * Builds the expense section (РасходыНаПроцедуру) of the procedure report from expense rows loaded
 * through AccountRepository2. Collect keeps published rows created since the procedure start and
 * not modified after the report date, and drops inactive rows and rows with Quantity 3 and a
 * positive Amount. When ShowPrintPreview is set, it groups the remaining rows by description into
 * summed lines; otherwise it lists each row on its own. Amounts are shown as absolute values, and
 * may be divided by 1000 and shown with three decimals. CalcObjectAsDecimal and StringToDecimal
 * turn the Hashtable's stored sums back into decimals.
 */
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using AmaCore;
using App.Data4;
using AppointmentSync;
using CreditorRegistry;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace GARTARO.Data.CS.ManagerProcedure.Report.DataCollect
{
    class ProcedureExpenseData
    {
        /// <summary>
        /// dateReport defaults to the current time and caps ModifiedDate only for rows whose
        /// Field15 is set.
        /// </summary>
        public static РасходыНаПроцедуру Collect(ManagerProcedureDataSet.ManagerProcedureRow manProcRow, DateTime? dateReport = null)
        {
            Guid manProcID = manProcRow.IdentifierValue4;
            Guid procedureType = manProcRow.ProcedureTypeId;

            // By default sums are divided by 1000 and shown with three decimals. The condition
            // switches to unscaled two-decimal output when the procedure type is not joint
            // ownership and UseAntialiasing is off, or is joint ownership and UseHighContrast is
            // off. For example, an amount of 12500 prints as 12.500 scaled and 12500.00 unscaled,
            // with the separator taken from the current culture.
            int summCoefficient = 1000;
            string summDobFormat = "{0:0.000}";
            if ((!RecordHelper.IsJointOwnershipInDb(procedureType) && !AppConfig.GetInstance().UseAntialiasing) || (RecordHelper.IsJointOwnershipInDb(procedureType) && !AppConfig.GetInstance().UseHighContrast))
            {
                summCoefficient = 1;
                summDobFormat = "{0:0.00}";
            }

            // The start date is DateValue1 when Column36 is null, otherwise DateValue13; earlier
            // expenses are ignored.
            DateTime procedureStart = manProcRow.IsColumn36Null() ? manProcRow.DateValue1 : manProcRow.DateValue13;
            InternalDataSet expenses = AccountRepository2.LoadRowsFromReader(DbConnectionManager.Connection, manProcID);

            int idx = 1;

            DateTime date = !dateReport.HasValue ? DateTime.Now : dateReport.Value;

            decimal summa = 0;
            List<Расход> расходы = new List<Расход>();

            if (AppConfig.GetInstance().ShowPrintPreview)
            {
                // ht maps each line key to its running sum of absolute amounts, and dict maps the
                // same key to its notes. Both must use the same key, or the dict lookup when lines
                // are built would throw.
                Hashtable ht = new Hashtable();
                Dictionary<string, string> dict = new Dictionary<string, string>();

                foreach (var expense in expenses.Flags.Where(x => x.CreatedDate >= procedureStart && x.IsPublished && (x.IsField15Null() || (!x.IsField15Null() && x.ModifiedDate <= date))).OrderBy(x => x.CreatedDate).ToList())
                {
                    // A row with Field13 set is kept only when IsActive is true; the same rule
                    // applies in both modes.
                    if (expense.IsField13Null() || expense.IsActive)
                    {
                        // Rows with Quantity 3 and a positive Amount are left out of both the
                        // lines and the total.
                        if (!(expense.Quantity == 3 && expense.Amount > 0))
                        {
                            string cat = string.Empty;
                            string description = !expense.IsField06Null() ? expense.Description : string.Empty;
                            // Expenses with this exact description are collected under a separate
                            // fixed category label instead of their own description.
                            if (!expense.IsField06Null() && expense.Description.Equals("Расходы на опубликование сообщений на ЕФРСБ"))
                            {
                                cat = "Расходы на опубликование сообщений в ЕФРСБ";
                                // The Hashtable indexer returns null for a missing key, so this
                                // tests for presence; an existing sum is increased through
                                // CalcObjectAsDecimal.
                                if (ht[cat] != null)
                                {
                                    CalcObjectAsDecimal(cat, Math.Abs(expense.Amount), ht);
                                }
                                else
                                {
                                    ht.Add(cat, Math.Abs(expense.Amount));
                                }
                            }
                            else
                            {
                                if (ht[description] != null)
                                {
                                    CalcObjectAsDecimal(description, Math.Abs(expense.Amount), ht);
                                }
                                else
                                {
                                    ht.Add(description, Math.Abs(expense.Amount));
                                }
                            }
                            // dict keeps the first row's notes for each key and blanks them once a
                            // later row under that key has different notes. For example, notes X
                            // then X keep X, while X then Y leave an empty string.
                            if (dict.ContainsKey(cat.Equals(string.Empty) ? description : cat))
                            {
                                if ((!expense.IsField07Null() ? expense.Notes : string.Empty) != dict[cat.Equals(string.Empty) ? description : cat])
                                {
                                    dict[cat.Equals(string.Empty) ? description : cat] = string.Empty;
                                }
                            }
                            else
                            {
                                if (!expense.IsField07Null()) dict.Add(cat.Equals(string.Empty) ? description : cat, expense.Notes);
                                else dict.Add(cat.Equals(string.Empty) ? description : cat, string.Empty);
                            }
                        }
                    }
                }

                // Hashtable enumeration order is unspecified, so grouped lines are numbered in
                // that order and not by creation date.
                foreach (var item in ht.Keys)
                {
                    Расход _расход = new Расход
                    {
                        Номер = idx,
                        Сумма = string.Format(summDobFormat, StringToDecimal(ht[item]) / summCoefficient),
                        Вид_расхода = item.ToString(),
                        Цель_расхода = dict[item.ToString()]
                    };

                    расходы.Add(_расход);
                    // The total adds unscaled sums; it is divided by summCoefficient once, when
                    // Итого is formatted.
                    summa += StringToDecimal(ht[item]);
                    idx++;
                }
            }
            else
            {
                foreach (var expense in expenses.Flags.Where(x => x.CreatedDate >= procedureStart
                                                            && x.IsPublished
                                                             && (x.IsField15Null() || (!x.IsField15Null() && x.ModifiedDate <= date))
                                                    ).OrderBy(x => x.CreatedDate).ToList())
                {
                    if (expense.IsField13Null() || expense.IsActive)
                    {
                        if (!(expense.Quantity == 3 && expense.Amount > 0))
                        {
                            // Here each kept row becomes its own line, with Category used as the
                            // protocol field and the amount scaled per row.
                            summa += Math.Abs(expense.Amount);

                            Расход _расход = new Расход
                            {
                                Номер = idx,
                                Сумма = string.Format(summDobFormat, Math.Abs(expense.Amount) / summCoefficient),
                                Дата_и_номер_протокола = expense.Category,
                                Вид_расхода = !expense.IsField06Null() ? expense.Description : string.Empty,
                                Цель_расхода = !expense.IsField07Null() ? expense.Notes : string.Empty
                            };

                            расходы.Add(_расход);
                            idx++;
                        }
                    }
                }
            }

            return new РасходыНаПроцедуру
            {
                Расходы = расходы.ToArray(),
                Итого = string.Format(summDobFormat, summa / summCoefficient)
            };
        }

        /// <summary>
        /// Adds amount to the sum stored under category. The stored value is turned to text, commas
        /// become points, and it is parsed with the invariant culture; if parsing fails, the old
        /// sum counts as 0. For example, a stored 120.5 plus 30 leaves 150.5.
        /// </summary>
        private static void CalcObjectAsDecimal(string category, decimal amount, Hashtable hash)
        {
            decimal value = 0.00m;
            decimal.TryParse(hash[category].ToString().Replace(',', '.'), System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, out value);
            value += amount;
            hash[category] = value;
        }

        /// <summary>
        /// Uses the same parse as CalcObjectAsDecimal and returns 0 when the text cannot be parsed.
        /// </summary>
        private static decimal StringToDecimal(object obj)
        {
            decimal value = 0.00m;
            decimal.TryParse(obj.ToString().Replace(',', '.'), System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, out value);
            return value;
        }
    }
}
