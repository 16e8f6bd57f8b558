/*
 * Builds a property report table from PersonalPropertyItem records: a column-number row, five
 * column titles, one row per item plus a mortgagee cell, then a closing fragment and two footnote
 * fragments. Each item's ItemInfo JSON is parsed into a dictionary that supplies the balance, the
 * estimated value and the features. BuildMortgageeCell turns the mortgagee entry into a cell. The
 * whole body sits in one try, so a parsing failure is logged and the table is still closed and
 * returned.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Text;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Domain.PersonalProperty;

using Dialogs2;
using App.Resources;

namespace PersonalPropertyReports
{
    /// <summary>
    /// Вспомогательные методы для работы с залоговым имуществом (движимое имущество)
    /// </summary>
    public class PersonalPropertyTableWriter
    {

        // --------------------------------------------
        #region Методы
        /// <summary>
        /// Построение таблицы для отчета по залоговому имуществу
        /// </summary>
        /// <param name="items"></param>
        /// <returns></returns>
        public static string BuildPersonalPropertyTable(IEnumerable<PersonalPropertyItem> items)
        {
            StringBuilder builder = new StringBuilder();
            builder.Append(StringTable.BPJ());

            // построить строку заголовка
            builder.Append(StringTable.BoU()); // строитель: начало строки
            // Column numbers use BpF and Bpw around the aCO and aCo fragments, so this header
            // differs from the one in PersonalPropertyDetailTableWriter.
            builder.Append(StringTable.BpF()).Append(StringTable.aCO()).Append(StringTable.Bpw())
                .Append(StringTable.aCo()).Append(StringTable.BoV()); // Номера колонок
            builder.Append(StringTable.BoY()); // строитель: конец строки
            builder.Append(StringTable.BoU()); // строитель: начало строки
            // заголовки колонок
            builder.Append(StringTable.Boz()).Append(StringTable.BpX()).Append(StringTable.BoV()); // Номер п. п.
            builder.Append(StringTable.Boz()).Append(StringTable.Bpx()).Append(StringTable.BoV()); // Наименование
            builder.Append(StringTable.Boz()).Append(StringTable.BpY()).Append(StringTable.BoV()); // Индивидуальные признаки
            builder.Append(StringTable.Boz()).Append(StringTable.Bpy()).Append(StringTable.BoV()); // Балансовая стоимость
            builder.Append(StringTable.Boz()).Append(StringTable.BpA()).Append(StringTable.BoV()); // Оценочная стоимость
            builder.Append(StringTable.BoY()); // строитель: конец строки

            // The try covers only the body. If items is null or an item fails, the error is logged
            // and rows already appended stay in the output. The close and footnotes below still
            // follow.
            try
            {
                // Count() and the foreach each enumerate items separately.
                if (items.Count() == 0)
                {
                    // пустая строка
                    builder.Append(StringTable.Boz()).Append(StringTable.BPl()).Append(StringTable.BoV());
                    // With no items, five placeholder cells, one per title column, stand in for a
                    // data row.
                    builder.Append(StringTable.Boz()).Append(StringTable.BPl()).Append(StringTable.BoV());
                    builder.Append(StringTable.Boz()).Append(StringTable.BPl()).Append(StringTable.BoV());
                    builder.Append(StringTable.Boz()).Append(StringTable.BPl()).Append(StringTable.BoV());
                    builder.Append(StringTable.Boz()).Append(StringTable.BPl()).Append(StringTable.BoV());
                }
                else
                {
                    // rowNumber starts at 0 and is pre-incremented in the first Append, so the
                    // first row is numbered 1.
                    int rowNumber = 0;
                    foreach (var item in items)
                    {
                        var info = JsonConvert.DeserializeObject<Dictionary<string, object>>(item.ItemInfo);
                        // All three values come from flat keys in ItemInfo; features here is a
                        // plain string, not a nested lookup.
                        var balanceValue = info.GetDouble(StringTable.BpZ());
                        var estimatedValue = info.GetString(StringTable.Bpz());
                        var features = info.GetString(StringTable.BQA());
                        builder.Append(StringTable.BoU()); // строитель: начало строки
                        builder.Append(StringTable.BPC()).Append(++rowNumber).Append(StringTable.BoV()); // Номер п. п.
                        // Item name and features are HTML-encoded before they are appended to the
                        // table.
                        builder.Append(StringTable.BPC()).Append(WebUtility.HtmlEncode(item.Name)).Append(StringTable.BoV()); // Наименование
                        builder.Append(StringTable.BPC()).Append(WebUtility.HtmlEncode(features)).Append(StringTable.BoV()); // Индивидуальные признаки
                        // Non-zero balances are formatted with the BQa pattern, for example
                        // string.Format(BQa, 2500); exactly 0 leaves the cell empty.
                        builder.Append(StringTable.BPe()).Append(balanceValue != 0 ? string.Format(StringTable.BQa(), balanceValue) : string.Empty).Append(StringTable.BoV()); // Балансовая стоимость
                        builder.Append(StringTable.BPe()).Append(estimatedValue).Append(StringTable.BoV()); // Оценочная стоимость
                        // The mortgagee cell goes after the value cells and handles its own
                        // errors, so a bad entry leaves a placeholder instead of aborting the row.
                        builder.Append(BuildMortgageeCell(info));
                        builder.Append(StringTable.BoY());    // строитель: конец строки
                    }
                }
            }
            catch (Exception ex)
            {
                // The error is logged and swallowed, so callers get the table text rather than an
                // exception.
                Log.ErrorFormat(StringTable.BQB(), ex);
            }

            builder.Append(StringTable.BoZ());

            // Сноски
            builder.Append(StringTable.BPm()).Append(StringTable.BPN());
            // Two footnote fragments, BPm then BPN, follow the table close before the text is
            // returned.
            return builder.ToString();
        }

        /// <summary>
        /// Ячейка со сведениями о залогодержателе
        /// </summary>
        /// <param name="info"></param>
        /// <returns></returns>
        private static string BuildMortgageeCell(IDictionary<string, object> info)
        {
            // A present key gives a BpE report cell. A missing key gives the BPl placeholder cell.
            // Any exception gives the placeholder and is logged with Bpe.
            StringBuilder builder = new StringBuilder();
            try
            {
                if (info.ContainsKey(StringTable.aNQ()))
                {
                    // ToString turns the parsed value back into JSON text so it can be read as a
                    // Mortgagee; a null value or a null result throws into the catch.
                    var mortgagee = JsonConvert.DeserializeObject<Mortgagee>(info[StringTable.aNQ()].ToString());
                    builder.Append(StringTable.BpE()).Append(mortgagee.MortgageeReport()).Append(StringTable.BoV());
                }
                else
                {
                    builder.Append(StringTable.Boz()).Append(StringTable.BPl()).Append(StringTable.BoV());
                }
            }
            catch (Exception ex)
            {
                builder.Append(StringTable.Boz()).Append(StringTable.BPl()).Append(StringTable.BoV());
                Log.ErrorFormat(StringTable.Bpe(), ex);
            }

            return builder.ToString();

        }

        #endregion

        // --------------------------------------------
        #region Служебные

        /// <summary>
        /// Журналирование
        /// </summary>
        private static readonly ILog Log = LogManager.GetLogger(typeof(PersonalPropertyTableWriter));

        #endregion
    }
}
