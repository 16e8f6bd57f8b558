/*
 * Builds the subsidiary-liability section of a report from two sources. The first is entries
 * stored as JSON in the row. The second is linked members that FamilyRepository returns for
 * IdentifierValue4. Items are numbered from 1 straight across both sources, and their amounts are
 * summed into one total. Collect sets the scale, format and rounding in static fields that both
 * GetSubsidiaryItem overloads read. It must run before them, and the settings are shared by every
 * caller of the class.
 */
using App.Exposure;
using App.Messages;
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using App.Data4;
using CreditorRegistry;
using DataAccess2;
using OBVEVO.Domain.Procedures;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;

namespace GARTARO.Data.CS.ManagerProcedure.Report.DataCollect
{
    class SubsidiaryData
    {
        /// <summary>
        /// Divisor 1000 with three decimals in thousands mode, otherwise 1 with two decimals. Both
        /// helper overloads and the final total use these values.
        /// </summary>
        private static int _divisor { get; set; }
        private static string _formatTemplate { get; set; }
        private static int _roundDecimals { get; set; }

        public static СведенияОСубсидиарке Collect(ManagerProcedureDataSet.ManagerProcedureRow manProcRow, bool isThousand)
        {
            // In thousands mode, 1234567.891 becomes 1234.567891. Its total contribution rounds to
            // 1234.568, and it displays as "1234.568".
            _divisor = isThousand ? 1000 : 1;
            _formatTemplate = isThousand ? "{0:0.000}" : "{0:0.00}";
            _roundDecimals = isThousand ? 3 : 2;

            int subsidiaryIndex = 1;
            decimal totalSum = 0;
            List<Субсидиарка> resultSubsid = new List<GARTARO.Data.CS.ManagerProcedure.Report.Models.Субсидиарка>();

            if (manProcRow != null)
            {
                List<SubsidiaryInfo> subsidiaryInfos;
                // An empty or missing JSON string gives an empty list. A deserialized null is
                // caught by the check below.
                if (!string.IsNullOrEmpty(manProcRow.SubsidiaryInfoData))
                {
                    var serializer = new System.Web.Script.Serialization.JavaScriptSerializer();
                    subsidiaryInfos = serializer.Deserialize<List<SubsidiaryInfo>>(manProcRow.SubsidiaryInfoData);
                }
                else
                {
                    subsidiaryInfos = new List<SubsidiaryInfo>();
                }

                if (subsidiaryInfos != null && subsidiaryInfos.Count > 0)
                {
                    // Stored entries are ordered by claim date, with null dates first, and then by
                    // the names text. The numbers are assigned in that order.
                    subsidiaryInfos = subsidiaryInfos.OrderBy(x => x.ДатаТребований).ThenBy(x => x.ПривлечённыеЛица).ToList();
                    foreach (SubsidiaryInfo subsidiary in subsidiaryInfos)
                    {
                        GetSubsidiaryItem(ref resultSubsid, ref totalSum, subsidiary, subsidiaryIndex);
                        subsidiaryIndex++;
                    }
                }
            }

            // Linked members are appended in repository order after the JSON entries, and their
            // numbering continues from the last JSON index.
            if (manProcRow != null)
            {
                FamilyRepository pros = new FamilyRepository(DbConnectionManager.Connection, manProcRow.IdentifierValue4);
                foreach (OrderBook c in pros.GetLinkedMembers())
                {
                    GetSubsidiaryItem(ref resultSubsid, ref totalSum, c, subsidiaryIndex);
                    subsidiaryIndex++;
                }
            }
            // The total is formatted with the same template as the items, so it shows three or two
            // decimals to match.
            return new СведенияОСубсидиарке()
            {
                Список_субсидиарок = resultSubsid.ToArray(),
                Сумма_требований = string.Format(_formatTemplate, totalSum)
            };
        }

        /// <summary>
        /// The names text is split on commas, trimmed, and blank pieces are dropped, so "A, B,,"
        /// yields A and B. A null amount displays as 0 and adds nothing to the total. The displayed
        /// amount is formatted from the unrounded value, while the total adds the value rounded
        /// away from zero.
        /// </summary>
        private static void GetSubsidiaryItem(ref List<Субсидиарка> списокСубсидиарок, ref decimal totalSum, SubsidiaryInfo subsidiary, int subsidiaryIndex)
        {
            var уровениПривлеченных = subsidiary.ПривлечённыеЛица.Split(',')
                .Where(c => c != null && c.Trim() != "")
                .Select(c => new GARTARO.Data.CS.ManagerProcedure.Report.Models.Привлечённое_лицо() { Наименование = c.Trim() }).ToArray();

            var item = new GARTARO.Data.CS.ManagerProcedure.Report.Models.Субсидиарка()
            {
                Привлечённые_лица = уровениПривлеченных,
                Дата_требований = subsidiary.ДатаТребований == null ? string.Empty : subsidiary.ДатаТребований.Value.ToShortDateString(),
                Номер = subsidiaryIndex,
                Сумма_требований = subsidiary.СуммаТребований == null ? string.Format(_formatTemplate, 0) : string.Format(_formatTemplate, subsidiary.СуммаТребований.Value / _divisor),
                Результат = subsidiary.Результат,
            };

            списокСубсидиарок.Add(item);

            if (subsidiary.СуммаТребований != null)
            {
                totalSum += Math.Round(subsidiary.СуммаТребований.Value / _divisor, _roundDecimals, MidpointRounding.AwayFromZero);
            }

        }

        /// <summary>
        /// Amount, date and result come from the OrderBook accessors, and the people are the
        /// members of its Ordinal entries. A null result becomes an empty string.
        /// </summary>
        static void GetSubsidiaryItem(ref List<Субсидиарка> subsidiaryInfos, ref decimal totalSum, OrderBook prosecution, int subsidiaryIndex)
        {
            //sum
            if (prosecution.ClaimAmount() != null)
            {
                // The total is updated before the item is built, with the same rounding as for the
                // JSON entries.
                totalSum += Math.Round(prosecution.ClaimAmount().Value / _divisor, _roundDecimals, MidpointRounding.AwayFromZero);
            }
            var уровениПривлеченных = prosecution.Ordinal().Select(c => new GARTARO.Data.CS.ManagerProcedure.Report.Models.Привлечённое_лицо() { Наименование = c.Member().FullName() }).ToArray();

            var item = new GARTARO.Data.CS.ManagerProcedure.Report.Models.Субсидиарка()
            {
                Привлечённые_лица = уровениПривлеченных,
                Дата_требований = prosecution.ClaimDate() == null ? string.Empty : prosecution.ClaimDate().Value.ToShortDateString(),
                Номер = subsidiaryIndex,
                Сумма_требований = prosecution.ClaimAmount() == null ? string.Format(_formatTemplate, 0) : string.Format(_formatTemplate, prosecution.ClaimAmount().Value / _divisor),
                Результат = prosecution.Result() ?? string.Empty,
            };

            subsidiaryInfos.Add(item);
        }
    }
}
