/*
 * Builds the asset valuation tree for a report from the bottom up. Item and debt rows write book
 * and market values into a category's value records, categories add their totals into a group, and
 * groups add theirs into the asset totals. Every value record has an included half and an excluded
 * half, each holding a book and a market value. A parallel pledged record receives only the rows
 * marked as deposited. A group's totals reflect only the categories added through AddCategory, so
 * categories must be filled before they are added, and groups must be filled before AddGroup
 * copies their sums upward.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GARTARO.Data.CS.ManagerProcedure.Report.Models;

namespace App.Contacts
{
    internal static class ReportExtensions
    {
        /// <summary>
        /// Looks up the rows filed under the given id; a missing id yields an empty list rather
        /// than null, so callers can enumerate the result directly.
        /// </summary>
        public static IEnumerable<OBVEVO.Data.ItemListDS.ItemListRow> GetItemRows(this Dictionary<Guid, List<OBVEVO.Data.ItemListDS.ItemListRow>> строкиПоГруппам, Guid идентификатор)
        {
            List<OBVEVO.Data.ItemListDS.ItemListRow> строки;

            // The return value is ignored: on a miss TryGetValue sets строки to null, which the
            // next line turns into an empty list.
            строкиПоГруппам.TryGetValue(идентификатор, out строки);

            // The fallback list is not stored in the dictionary, so adding to it does not create a
            // bucket for the id.
            return строки ?? new List<OBVEVO.Data.ItemListDS.ItemListRow>();
        }

        /// <summary>
        /// Appends the group and adds its eight sums onto the asset totals: the total and pledged
        /// records, each with included and excluded book and market values. A null group is
        /// skipped, so callers can pass optional groups directly.
        /// </summary>
        public static void AddGroup(this Активы активы, Группа_объектов_КМ группаВключаемых)
        {
            if (группаВключаемых == null)
            {
                return;
            }

            активы.Группы_объектов.Add(группаВключаемых);

            // Sums accumulate with +=, so adding the same group twice counts its values twice.
            активы.Стоимость_активов.Включается.Балансовая_стоимость += группаВключаемых.Стоимость_в_группе_КМ.Включается.Балансовая_стоимость;

            активы.Стоимость_активов.Включается.Рыночная_стоимость += группаВключаемых.Стоимость_в_группе_КМ.Включается.Рыночная_стоимость;

            активы.Стоимость_активов.Исключается.Балансовая_стоимость += группаВключаемых.Стоимость_в_группе_КМ.Исключается.Балансовая_стоимость;

            активы.Стоимость_активов.Исключается.Рыночная_стоимость += группаВключаемых.Стоимость_в_группе_КМ.Исключается.Рыночная_стоимость;


            // The pledged totals are built only from the group's pledged record, so they form a
            // subset of the values summed above.
            активы.Стоимость_активов_в_залоге.Включается.Балансовая_стоимость += группаВключаемых.Стоимость_в_группе_КМ_в_залоге.Включается.Балансовая_стоимость;

            активы.Стоимость_активов_в_залоге.Включается.Рыночная_стоимость += группаВключаемых.Стоимость_в_группе_КМ_в_залоге.Включается.Рыночная_стоимость;

            активы.Стоимость_активов_в_залоге.Исключается.Балансовая_стоимость += группаВключаемых.Стоимость_в_группе_КМ_в_залоге.Исключается.Балансовая_стоимость;

            активы.Стоимость_активов_в_залоге.Исключается.Рыночная_стоимость += группаВключаемых.Стоимость_в_группе_КМ_в_залоге.Исключается.Рыночная_стоимость;
        }

        /// <summary>
        /// A null sequence does nothing; null entries inside it are skipped one by one by AddGroup.
        /// </summary>
        public static void AddGroups(this Активы активы, System.Collections.Generic.IEnumerable<Группа_объектов_КМ> группыВключаемых)
        {
            if (группыВключаемых == null)
            {
                return;
            }

            foreach (Группа_объектов_КМ группа in группыВключаемых)
            {
                AddGroup(активы, группа);
            }
        }

        /// <summary>
        /// Adds a category into its group the same way AddGroup adds a group into the assets. The
        /// category is appended, and its included and excluded book and market sums, total and
        /// pledged, are added to the group's; a null category is ignored.
        /// </summary>
        public static void AddCategory(this Группа_объектов_КМ группа, Категория_объектов_КМ Категория)
        {
            if (Категория == null)
            {
                return;
            }

            группа.Категории_объектов.Add(Категория);

            группа.Стоимость_в_группе_КМ.Включается.Балансовая_стоимость += Категория.Стоимость_в_группе_КМ.Включается.Балансовая_стоимость;

            группа.Стоимость_в_группе_КМ.Включается.Рыночная_стоимость += Категория.Стоимость_в_группе_КМ.Включается.Рыночная_стоимость;

            группа.Стоимость_в_группе_КМ.Исключается.Балансовая_стоимость += Категория.Стоимость_в_группе_КМ.Исключается.Балансовая_стоимость;

            группа.Стоимость_в_группе_КМ.Исключается.Рыночная_стоимость += Категория.Стоимость_в_группе_КМ.Исключается.Рыночная_стоимость;


            группа.Стоимость_в_группе_КМ_в_залоге.Включается.Балансовая_стоимость += Категория.Стоимость_в_группе_КМ_в_залоге.Включается.Балансовая_стоимость;

            группа.Стоимость_в_группе_КМ_в_залоге.Включается.Рыночная_стоимость += Категория.Стоимость_в_группе_КМ_в_залоге.Включается.Рыночная_стоимость;

            группа.Стоимость_в_группе_КМ_в_залоге.Исключается.Балансовая_стоимость += Категория.Стоимость_в_группе_КМ_в_залоге.Исключается.Балансовая_стоимость;

            группа.Стоимость_в_группе_КМ_в_залоге.Исключается.Рыночная_стоимость += Категория.Стоимость_в_группе_КМ_в_залоге.Исключается.Рыночная_стоимость;
        }

        /// <summary>
        /// Sets the group title from the trimmed text; null or blank text leaves the current title
        /// unchanged.
        /// </summary>
        public static void SetGroupName(this Группа_объектов_КМ группа, string SortColumn)
        {
            string справочник = SortColumn?.Trim() ?? string.Empty;

            if (string.IsNullOrEmpty(справочник))
            {
                return;
            }

            // The suffix depends on the category count at the moment of the call. For "Запасы" on
            // a group with no categories yet, the title becomes "Запасы, в том числе:", while a
            // group that already has categories gets the bare trimmed text.
            группа.Наименование = $"{справочник}{(группа.Категории_объектов.Any() ? string.Empty : ", в том числе:")}";
        }

        /// <summary>
        /// Writes the row's values into the category's total record, and also into the pledged
        /// record when item_deposit is set, so pledged values also appear in the totals.
        /// </summary>
        public static void AddItemRow(this Категория_объектов_КМ категория, OBVEVO.Data.ItemListDS.ItemListRow req)
        {
            категория.Стоимость_в_группе_КМ.AddItemValues(req);

            if (req.item_deposit)
            {
                категория.Стоимость_в_группе_КМ_в_залоге.AddItemValues(req);
            }
        }

        /// <summary>
        /// Debt rows feed only the total record; nothing here writes to the pledged record for
        /// them.
        /// </summary>
        public static void AddDebtRow(this Категория_объектов_КМ категория, OBVEVO.Data.DeptorsDebtDS.DeptorsDebtRow req)
        {
            категория.Стоимость_в_группе_КМ.AddDebtValues(req);
        }

        /// <summary>
        /// Cash and VAT groups (rights, valued at face) take item_sum as both book and market value. Other groups take book
        /// from price_permanent, and market from price_sold when TakeSoldPrice is set and the item
        /// is sold with a price, otherwise from price_estimation.
        /// </summary>
        public static void AddItemValues(this СведенияОСтоимости стоимость, OBVEVO.Data.ItemListDS.ItemListRow req)
        {
            double баланс = 0;

            double рыночная = 0;

            // The group is resolved from group_id to pick the valuation rule described above.
            OBVEVO.Data.DBCommon.SystemItemGroups группа = OBVEVO.Data.DBCommon.GetItemGroup(req.group_id);

            if (группа == OBVEVO.Data.DBCommon.SystemItemGroups.CashAssets ||
                группа == OBVEVO.Data.DBCommon.SystemItemGroups.NDS)
            {
                баланс = рыночная = req.item_sum;
            }
            else
            {
                баланс = req.price_permanent;

                // Unlike AddDebtValues, a sold price of zero is still taken here, as long as the
                // column is not null.
                if (OBVEVO.Common.Settings.Instance.TakeSoldPrice &&
                    req.item_sold &&
                    !req.Isprice_soldNull())
                {
                    рыночная = req.price_sold;
                }
                else
                {
                    рыночная = req.price_estimation;
                }
            }

            // item_exclude picks which half of the record receives the pair.
            SetValues(стоимость, req.item_exclude, баланс, рыночная);
        }

        /// <summary>
        /// Book value is the Summ column, or 0 when it is null. Market value is price_sold when
        /// TakeSoldPrice is set and the debt is sold with a non-null, non-zero price; otherwise it
        /// is DebtValue, or 0 when that is null.
        /// </summary>
        public static void AddDebtValues(this СведенияОСтоимости стоимость, OBVEVO.Data.DeptorsDebtDS.DeptorsDebtRow req)
        {
            double суммаЦессии = req.IsSummNull() ? 0 : req.Summ;

            double рыночная = 0;

            // With TakeSoldPrice on, a debt sold with price_sold 0 still falls back to DebtValue.
            if (OBVEVO.Common.Settings.Instance.TakeSoldPrice
                && req.item_sold && !req.Isprice_soldNull() && req.price_sold != 0)
            {
                рыночная = req.price_sold;
            }
            else
            {
                рыночная = req.IsDebtValueNull()
                    ? 0
                    : req.DebtValue;
            }//если по цене реализации, то берем эту цену

            SetValues(стоимость, req.item_exclude, суммаЦессии, рыночная);
        }

        /// <summary>
        /// Assigns, rather than adds, the book and market pair: to the excluded half when
        /// исключается is true, to the included half otherwise. The other half is left untouched.
        /// </summary>
        public static void SetValues(this СведенияОСтоимости стоимость, bool исключается, double баланс, double рыночная)
        {
            if (исключается)
            {
                стоимость.Исключается.Балансовая_стоимость = баланс;

                стоимость.Исключается.Рыночная_стоимость = рыночная;
            }
            else
            {
                стоимость.Включается.Балансовая_стоимость = баланс;

                стоимость.Включается.Рыночная_стоимость = рыночная;
            }
        }
    }
}
