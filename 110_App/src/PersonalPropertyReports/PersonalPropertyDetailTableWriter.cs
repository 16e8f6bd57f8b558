/*
 * Builds the text of a property report table from PersonalPropertyItem records: a column-number
 * row, six column titles, one row per item, then a closing fragment and footnotes, all taken from
 * StringTable. Each item's ItemInfo is JSON parsed into a dictionary. That dictionary feeds the
 * value cells, the nested features lookup in GetIndividualFeatures and the mortgagee cell from
 * BuildMortgageeCell. Both helpers catch and log their own errors and fall back to an empty or
 * placeholder cell. A failure in the row loop itself is not caught here and escapes the method.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Text;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Domain.PersonalProperty;
using App.Resources;
using Dialogs2;

namespace PersonalPropertyReports
{
    /// <summary>
    /// Вспомогательные методы для работы с залоговым имуществом (ФС на имущество)
    /// </summary>
    public class PersonalPropertyDetailTableWriter
    {

        // --------------------------------------------
        #region Методы
        /// <summary>
        /// Построение таблицы для отчета по залоговому имуществу
        /// </summary>
        /// <param name="items"></param>
        /// <returns></returns>
        public static string BuildPersonalPropertyDetailTable(IEnumerable<PersonalPropertyItem> items)
        {
            // The builder holds the whole result, and every fragment is appended in output order,
            // so moving an Append moves that piece of the table.
            StringBuilder builder = new StringBuilder();
            builder.Append(StringTable.BPJ());

            // построить строку заголовка
            builder.Append(StringTable.BoU()); // строитель: начало строки
            // The column-number row is written as a single cell built from five StringTable
            // fragments, unlike the separate title cells below.
            builder.Append(StringTable.BQb()).Append(StringTable.aCO()).Append(StringTable.ath())
                .Append(StringTable.aCo()).Append(StringTable.BoV()); // Номера колонок
            builder.Append(StringTable.BoY()); // строитель: конец строки
            builder.Append(StringTable.BoU()); // строитель: начало строки
            // заголовки колонок
            builder.Append(StringTable.Boz()).Append(StringTable.BQC()).Append(StringTable.BoV()); // Номер п.п.
            builder.Append(StringTable.Boz()).Append(StringTable.BQc()).Append(StringTable.BoV()); // Наименование
            builder.Append(StringTable.Boz()).Append(StringTable.BQD()).Append(StringTable.BoV()); // Индивидуальные признаки
            builder.Append(StringTable.Boz()).Append(StringTable.BQd()).Append(StringTable.BoV()); // Балансовая стоимость
            builder.Append(StringTable.Boz()).Append(StringTable.BQE()).Append(StringTable.BoV()); // Кадастровый (условный) номер
            builder.Append(StringTable.Boz()).Append(StringTable.BpA()).Append(StringTable.BoV()); // Оценочная стоимость
            builder.Append(StringTable.BoY()); // строитель: конец строки

            // Count() walks the sequence once and the foreach walks it again. A null items throws
            // ArgumentNullException here, and nothing in this method catches it.
            if (items.Count() == 0)
            {
                // пустая строка
                builder.Append(StringTable.Boz()).Append(StringTable.BPl()).Append(StringTable.BoV());
                // With no items, six placeholder cells built from BPl stand in for a data row, one
                // per title column.
                builder.Append(StringTable.Boz()).Append(StringTable.BPl()).Append(StringTable.BoV());
                builder.Append(StringTable.Boz()).Append(StringTable.BPl()).Append(StringTable.BoV());
                builder.Append(StringTable.Boz()).Append(StringTable.BPl()).Append(StringTable.BoV());
                builder.Append(StringTable.Boz()).Append(StringTable.BPl()).Append(StringTable.BoV());
                builder.Append(StringTable.Boz()).Append(StringTable.BPl()).Append(StringTable.BoV());
            }
            else
            {
                // Row numbers start at 1 because rowNumber is incremented before it is written.
                var rowNumber = 0;
                foreach (var item in items)
                {
                    rowNumber++;
                    // A malformed ItemInfo makes DeserializeObject throw; that exception leaves
                    // this method and no table is returned.
                    var info = JsonConvert.DeserializeObject<Dictionary<string, object>>(item.ItemInfo);
                    var balanceValue = info.GetDouble(StringTable.BQe());
                    var cadastralNumber = info.GetString(StringTable.BQF());
                    var estimatedValue = info.GetString(StringTable.BQf());
                    // The item's own Name wins, and only when it is null or empty is the name read
                    // from ItemInfo.
                    var name = string.IsNullOrEmpty(item.Name)
                        ? info.GetString(StringTable.BQG()) : item.Name;
                    builder.Append(StringTable.BoU()); // строитель: начало строки
                    builder.Append(StringTable.BPC()).Append(rowNumber).Append(StringTable.BoV()); // Номер п.п.
                    // Name and features pass through WebUtility.HtmlEncode before they are
                    // appended.
                    builder.Append(StringTable.BPC()).Append(WebUtility.HtmlEncode(name)).Append(StringTable.BoV()); // Наименование
                    builder.Append(StringTable.BPC()).Append(WebUtility.HtmlEncode(GetIndividualFeatures(info))).Append(StringTable.BoV()); // Индивидуальные признаки
                    // A balance of exactly 0 leaves the cell empty; any other value, for example
                    // 1500.5, goes through string.Format with the CachedString973 pattern.
                    builder.Append(StringTable.BPe()).Append(balanceValue == 0 ? string.Empty : string.Format(StringTable.CachedString973(), balanceValue)).Append(StringTable.BoV()); // Балансовая стоимость
                    builder.Append(StringTable.BPe()).Append(cadastralNumber).Append(StringTable.BoV()); // Кадастровый (условный) номер
                    builder.Append(StringTable.BPC()).Append(estimatedValue).Append(StringTable.BoV()); // Оценочная стоимость
                    // BuildMortgageeCell catches its own errors, so a bad mortgagee entry does not
                    // stop the row or the table.
                    builder.Append(BuildMortgageeCell(info));
                    builder.Append(StringTable.BoY());    // строитель: конец строки
                }
            }

            // The closing fragment follows both the empty and the filled branch.
            builder.Append(StringTable.BoZ());

            // Сноски
            builder.Append(StringTable.BQg());
            // The footnote fragment BQg comes after the table close, then the finished text is
            // returned.
            return builder.ToString();
        }

        /// <summary>
        /// Reads the features text from a nested JSON value under the WD and LY keys. An empty
        /// result or any exception gives string.Empty, and exceptions are logged, not thrown, so
        /// one bad item cannot break the table.
        /// </summary>
        private static string GetIndividualFeatures(IDictionary<string, object> info)
        {
            var result = string.Empty;
            try
            {
                var features = info.GetNestedJsonString(StringTable.WD(), StringTable.LY());
                if (!string.IsNullOrEmpty(features)) { return features; }
            }
            catch (Exception ex)
            {
                Log.ErrorFormat(StringTable.Bpd(), ex);
            }
            return result;
        }

        /// <summary>
        /// Ячейка со сведениями о залогодержателе
        /// </summary>
        /// <param name="info"></param>
        /// <returns></returns>
        private static string BuildMortgageeCell(IDictionary<string, object> info)
        {
            // There are three outcomes: a present key yields a report cell opened with BpE, a
            // missing key yields the BPl placeholder cell, and an exception while parsing or
            // reporting yields the placeholder plus a log entry.
            StringBuilder builder = new StringBuilder();
            try
            {
                if (info.ContainsKey(StringTable.aNQ()))
                {
                    // The stored value is turned back into text with ToString and parsed again as
                    // a Mortgagee; a null stored value or a null Mortgagee throws and lands in the
                    // catch.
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
        private static readonly ILog Log = LogManager.GetLogger(typeof
            (PersonalPropertyDetailTableWriter));

        #endregion
    }
}
