/*
 * Builds the subsidiary-liability section of a procedure report from two sources: a JSON list
 * stored on the procedure row, and prosecution records loaded from the database for the same
 * procedure. JSON entries are sorted and numbered first, and the database records continue the
 * same numbering. Each entry's claim sum is divided and formatted according to the precision flag.
 * The rounded quotients are added into the section total. The three static precision fields are
 * set at the start of every BuildSubsidiaryReport call and read by both addSub overloads, so they
 * always hold the values of the most recent call.
 */
using GARTARO.Common;
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using OBVEVO.Data;
using OBVEVO.Domain.Procedures;
using System;
using System.Collections.Generic;
using System.Linq;
using GARTARO.Subsidiary.Data.BO;
using GARTARO.Subsidiary.Data;
using System.Web.Script.Serialization;

namespace BankStatementImport
{
    internal class SubsidiaryReportBuilder
    {
        /// <summary>
        /// Делитель для суммы субсидиарки.
        /// </summary>
        private static int _divisor { get; set; }

        /// <summary>
        /// Шаблон для паттерна "{0:0.00}"/"{0:0.000}".
        /// </summary>
        private static string _formatTemplate { get; set; }

        /// <summary>
        /// Кол-во знаков после запятой("{0:0.00}").
        /// </summary>
        private static int _roundDecimals { get; set; }

        /// <summary>
        /// Формирование сведений о субсидиарной ответственности.
        /// </summary>
        /// <param name="attribute1284">Добавить реквизит статики с указанием точности
        /// округлениия денежных сумм до 3 знаков после запятой.</param>
        public static СведенияОСубсидиарке BuildSubsidiaryReport(
            ManagerProcedureDS.ManagerProcedureRow mpRow,
            bool attribute1284)
        {
            // With the flag set, sums are divided by 1000 and shown with three decimals, so a
            // claim of 1234567 becomes 1234.567. Without it, the divisor is 1 and two decimals are
            // shown.
            _divisor = attribute1284 ? 1000 : 1;
            _formatTemplate = attribute1284 ? "{0:0.000}" : "{0:0.00}";
            _roundDecimals = attribute1284 ? 3 : 2;

            // The counter is shared by both loops, so three JSON entries get numbers 1 to 3 and
            // the first database record gets 4.
            var sortedIndex = 1;
            decimal eventStaffCount = 0;
            var subsidiarki = new List<Субсидиарка>();

            if (mpRow != null)
            {
                List<SubsidiaryInfo> rawMessageStrings;

                // A null or empty column skips deserialization and yields an empty list.
                if (!String.IsNullOrEmpty(mpRow.subsidiary))
                {
                    rawMessageStrings = Newtonsoft.Json.JsonConvert.DeserializeObject<List<SubsidiaryInfo>>(mpRow.subsidiary);
                }
                else
                {
                    rawMessageStrings = new List<SubsidiaryInfo>();
                }

                // DeserializeObject returns null for the JSON literal null, so the result is
                // checked before sorting.
                if (rawMessageStrings != null && rawMessageStrings.Count != 0)
                {
                    // Entries are ordered by claim date, with null dates sorting first, and ties
                    // are broken by the comma-separated person text.
                    rawMessageStrings = rawMessageStrings.OrderBy(item => item.ДатаТребований)
                        .ThenBy(item => item.ПривлечённыеЛица).ToList();

                    foreach (var subsidiarka in rawMessageStrings)
                    {
                        addSub(ref subsidiarki, ref eventStaffCount, subsidiarka, sortedIndex);
                        sortedIndex++;
                    }
                }
            }

            if (mpRow != null)
            {
                // Database records are appended in the order GetAllProsecutionsFull returns them,
                // after all JSON entries.
                var controlPersons = new ProsecutionBO(OBVEVO.Data.DB.g_Connection, mpRow.manproc_id)
                    .GetAllProsecutionsFull();

                foreach (var controlPerson in controlPersons)
                {
                    addSub(ref subsidiarki, ref eventStaffCount, controlPerson, sortedIndex);
                    sortedIndex++;
                }
            }

            // The total is the sum of per-entry rounded values, which can differ from rounding the
            // raw sum. With the flag set, two claims of 1000.5 each round to 1.001 and give 2.002,
            // while the raw sum 2001 / 1000 gives 2.001.
            return new СведенияОСубсидиарке()
            {
                Список_субсидиарок = subsidiarki.ToArray(),
                Сумма_требований = string.Format(_formatTemplate, eventStaffCount)
            };
        }

        private static void addSub(ref List<Субсидиарка> subsidiarki,
            ref decimal eventStaffCount,
            SubsidiaryInfo subsidiaryItem,
            int num)
        {
            // The person text is split on commas, each piece is trimmed and blank pieces are
            // dropped, so "A, ,B" yields two persons, A and B.
            var prosecutionList = subsidiaryItem.ПривлечённыеЛица.Split(',').Where(item => item != null && item.Trim() != "")
                .Select(item => new Привлечённое_лицо()
                {
                    Наименование = item.Trim()
                }).ToArray();

            var subsidiaria = new Субсидиарка
            {
                Привлечённые_лица = prosecutionList, 
                Дата_требований = subsidiaryItem.ДатаТребований?.ToShortDateString() ?? string.Empty,
                Номер = num,
                Сумма_требований = subsidiaryItem.СуммаТребований == null
                    ? string.Format(_formatTemplate, 0)
                    : string.Format(_formatTemplate, subsidiaryItem.СуммаТребований / _divisor),
                Результат = subsidiaryItem.Результат
            };

            subsidiarki.Add(subsidiaria);

            // Only entries with a sum contribute to the total, and they are rounded away from zero
            // to the template's decimal count before being added.
            if (subsidiaryItem.СуммаТребований != null)
            {
                eventStaffCount += Math.Round(subsidiaryItem.СуммаТребований.Value / _divisor, _roundDecimals, MidpointRounding.AwayFromZero);
            }
        }

        private static void addSub(ref List<Субсидиарка> subsidiarki,
            ref decimal eventStaffCount,
            ProsecutionFull controlPerson,
            int num)
        {
            if (controlPerson.ClaimSum != null)
            {
                eventStaffCount += Math.Round(controlPerson.ClaimSum.Value / _divisor, _roundDecimals, MidpointRounding.AwayFromZero);
            }

            // Each control person of the prosecution becomes one named person, using the contact's
            // full name.
            var prosecutionNames = controlPerson.ControlPersons
                .Select(name => new Привлечённое_лицо()
                {
                    Наименование = name.Contact.FullName
                }).ToArray();

            var subsidiaria = new Субсидиарка()
            {
                Привлечённые_лица = prosecutionNames,
                Дата_требований = controlPerson.SendDate?.ToShortDateString() ?? string.Empty,
                Номер = num,
                Сумма_требований = controlPerson.ClaimSum == null
                    ? string.Format(_formatTemplate, 0)
                    : string.Format(_formatTemplate, controlPerson.ClaimSum / _divisor),
                Результат = controlPerson.ProsecutionResult ?? string.Empty
            };

            subsidiarki.Add(subsidiaria);
        }
    }
}
