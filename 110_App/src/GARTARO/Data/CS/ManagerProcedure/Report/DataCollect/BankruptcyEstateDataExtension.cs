using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using AmaCore;
using App.Data4;
using CreditorRegistry;
using System;
using System.Collections.Generic;
using System.Linq;

namespace GARTARO.Data.CS.ManagerProcedure.Report.DataCollect
{
    /// <summary>
    /// Расширение для сбора отчётных данных
    /// </summary>
    static class BankruptcyEstateDataExtension
    {
        /// <summary>
        /// Возвращает список записей с заданным Id группы категории объектов
        /// </summary>
        /// <param name="itemsByGroupId">Словарь записей конкурсной массы по Id группы категории объектов</param>
        /// <param name="groupId">Id группы категории объектов</param>
        public static IEnumerable<DebtAccount.ItemListRow> GetItemsByGroupId(this Dictionary<Guid, List<DebtAccount.ItemListRow>> itemsByGroupId, Guid groupId)
        {
            // A missing group yields an empty list, not null, so callers can enumerate without a
            // check.
            List<DebtAccount.ItemListRow> items;
            itemsByGroupId.TryGetValue(groupId, out items);
            return items ?? new List<DebtAccount.ItemListRow>();
        }


        /// <summary>
        /// Добавить группу активов и обновить суммы
        /// </summary>
        /// <param name="asset">Активы в отчёте</param>
        /// <param name="groupKM">Группа конкурсной массы в отчёте</param>
        public static void AddGroupAndSum(this Активы asset, Группа_объектов_КМ groupKM)
        {
            // A null group is skipped, so callers may pass the result of a builder that found
            // nothing.
            if (groupKM == null)
            {
                return;
            }

            // The group is added and its totals are folded in together; adding a group that is
            // later changed leaves the asset totals stale, so fill the group before this call.
            asset.Группы_объектов.Add(groupKM);

            // Totals accumulate with +=, so adding the same group twice counts its values twice.
            asset.Стоимость_активов.Включается.Балансовая_стоимость += groupKM.Стоимость_в_группе_КМ.Включается.Балансовая_стоимость;
            asset.Стоимость_активов.Включается.Рыночная_стоимость += groupKM.Стоимость_в_группе_КМ.Включается.Рыночная_стоимость;
            asset.Стоимость_активов.Исключается.Балансовая_стоимость += groupKM.Стоимость_в_группе_КМ.Исключается.Балансовая_стоимость;
            asset.Стоимость_активов.Исключается.Рыночная_стоимость += groupKM.Стоимость_в_группе_КМ.Исключается.Рыночная_стоимость;

            // Pledged values are a separate running total, not a subset subtracted from the main
            // one.
            asset.Стоимость_активов_в_залоге.Включается.Балансовая_стоимость += groupKM.Стоимость_в_группе_КМ_в_залоге.Включается.Балансовая_стоимость;
            asset.Стоимость_активов_в_залоге.Включается.Рыночная_стоимость += groupKM.Стоимость_в_группе_КМ_в_залоге.Включается.Рыночная_стоимость;
            asset.Стоимость_активов_в_залоге.Исключается.Балансовая_стоимость += groupKM.Стоимость_в_группе_КМ_в_залоге.Исключается.Балансовая_стоимость;
            asset.Стоимость_активов_в_залоге.Исключается.Рыночная_стоимость += groupKM.Стоимость_в_группе_КМ_в_залоге.Исключается.Рыночная_стоимость;
        }

        /// <summary>
        /// Добавить группы активов и обновить суммы
        /// </summary>
        /// <param name="asset">Активы в отчёте</param>
        /// <param name="groupsKM">Группы конкурсной массы в отчёте</param>
        public static void AddGroupAndSum(this Активы asset, IEnumerable<Группа_объектов_КМ> groupsKM)
        {
            // A null sequence adds nothing; null elements inside it are skipped one by one by the
            // single-group overload.
            if (groupsKM == null)
            {
                return;
            }

            foreach (Группа_объектов_КМ groupKM in groupsKM)
            {
                asset.AddGroupAndSum(groupKM);
            }
        }

        /// <summary>
        /// Добавить элемент активов и обновить суммы
        /// </summary>
        /// <param name="groupKM">Группа конкурсной массы в отчёте</param>
        /// <param name="itemKM">Элемент конкурсной массы в отчёте</param>
        public static void AddItemAndSum(this Группа_объектов_КМ groupKM, Категория_объектов_КМ itemKM)
        {
            if (itemKM == null)
            {
                return;
            }

            // The category is folded into the group totals at once, so set its sums before adding
            // it.
            groupKM.Категории_объектов.Add(itemKM);
            groupKM.Стоимость_в_группе_КМ.Включается.Балансовая_стоимость += itemKM.Стоимость_в_группе_КМ.Включается.Балансовая_стоимость;
            groupKM.Стоимость_в_группе_КМ.Включается.Рыночная_стоимость += itemKM.Стоимость_в_группе_КМ.Включается.Рыночная_стоимость;
            groupKM.Стоимость_в_группе_КМ.Исключается.Балансовая_стоимость += itemKM.Стоимость_в_группе_КМ.Исключается.Балансовая_стоимость;
            groupKM.Стоимость_в_группе_КМ.Исключается.Рыночная_стоимость += itemKM.Стоимость_в_группе_КМ.Исключается.Рыночная_стоимость;

            groupKM.Стоимость_в_группе_КМ_в_залоге.Включается.Балансовая_стоимость += itemKM.Стоимость_в_группе_КМ_в_залоге.Включается.Балансовая_стоимость;
            groupKM.Стоимость_в_группе_КМ_в_залоге.Включается.Рыночная_стоимость += itemKM.Стоимость_в_группе_КМ_в_залоге.Включается.Рыночная_стоимость;
            groupKM.Стоимость_в_группе_КМ_в_залоге.Исключается.Балансовая_стоимость += itemKM.Стоимость_в_группе_КМ_в_залоге.Исключается.Балансовая_стоимость;
            groupKM.Стоимость_в_группе_КМ_в_залоге.Исключается.Рыночная_стоимость += itemKM.Стоимость_в_группе_КМ_в_залоге.Исключается.Рыночная_стоимость;
        }

        /// <summary>
        /// Установить название категории с добавлением ", в том числе:"
        /// если группа имеет подгруппы (если имя не пустое)
        /// </summary>
        /// <param name="groupKM">Группа конкурсной массы в отчёте</param>
        /// <param name="groupName">Название группы</param>
        public static void SetName(this Группа_объектов_КМ groupKM, string groupName)
        {
            // Whitespace-only or null names leave the current name untouched.
            string name = groupName?.Trim() ?? string.Empty;
            if (string.IsNullOrEmpty(name))
            {
                return;
            }

            // The suffix is added only while the group has no categories yet, so calling this
            // before or after adding categories gives different names.
            groupKM.Наименование = string.Format("{0}{1}", name, groupKM.Категории_объектов.Any() ? string.Empty : ", в том числе:");
        }

        /// <summary>
        /// Установить суммы на основе записи конкурсной массы
        /// </summary>
        /// <param name="itemKM">Категория объектов конкурсной массы в отчёте</param>
        /// <param name="itemListRow">Запись конкурсной массы</param>
        public static void SetSum(this Категория_объектов_КМ itemKM, DebtAccount.ItemListRow itemListRow)
        {
            // Every row counts toward the main totals; only pledged rows also feed the pledge
            // totals.
            itemKM.Стоимость_в_группе_КМ.SetSum(itemListRow);

            if (itemListRow.pledget)
            {
                itemKM.Стоимость_в_группе_КМ_в_залоге.SetSum(itemListRow);
            }
        }

        /// <summary>
        /// Установить суммы на основе записи долга дебитора
        /// </summary>
        /// <param name="itemKM">Категория объектов конкурсной массы в отчёте</param>
        /// <param name="debtRow">Запись долга дебитора</param>
        public static void SetSum(this Категория_объектов_КМ itemKM, DebtorsDataSet.DebtorsRow debtRow)
        {
            itemKM.Стоимость_в_группе_КМ.SetSum(debtRow);
        }

        /// <summary>
        /// Установить суммы на основе записи конкурсной массы
        /// </summary>
        /// <param name="itemListRow">Запись конкурсной массы</param>
        public static void SetSum(this СведенияОСтоимости сведенияОСтоимости, DebtAccount.ItemListRow itemListRow)
        {
            double bookValue = 0.0;
            double marketValue = 0.0;

            // Cash and VAT rows are rights, valued at face: book and market both take cost_book.
            RecordHelper.AssetGroup assetGroup = RecordHelper.FindAssetGroup(itemListRow.item_km_code);
            bool isRights = assetGroup == RecordHelper.AssetGroup.CashAssets
                        || assetGroup == RecordHelper.AssetGroup.ValueAddedTax;

            if (isRights)
            {
                bookValue = marketValue = itemListRow.cost_book;
            }
            else
            {
                bookValue = itemListRow.cost_book_km;

                // With ShowComments on, a sold item with a recorded auction price is valued at
                // that price instead of the base market value.
                if (AppConfig.GetInstance().ShowComments && itemListRow.item_is_sale && !itemListRow.IsEmpty_auction_price())
                {
                    marketValue = itemListRow.auction_price;
                }
                else
                {
                    marketValue = itemListRow.cost_base_market;
                }
            }

            // Only one side is written: an excluded row sets the excluded pair, otherwise the
            // included pair, and the other side keeps its prior values.
            сведенияОСтоимости.SetSum(itemListRow.item_exclude, bookValue, marketValue);
        }

        /// <summary>
        /// Установить суммы на основе записи долга дебитора
        /// </summary>
        /// <param name="debtRow">Запись долга дебитора</param>
        public static void SetSum(this СведенияОСтоимости сведенияОСтоимости, DebtorsDataSet.DebtorsRow debtRow)
        {
            // Null balance or principal counts as zero.
            double bookValue = debtRow.IsBalanceNull() ? 0.0 : debtRow.Balance;
            double marketValue = 0.0;

            // A zero fee is treated like a missing one and falls back to the principal.
            if (AppConfig.GetInstance().ShowComments && debtRow.IsFlagged && !debtRow.IsFeeNull() && !debtRow.Fee.Equals(0.0))
            {
                marketValue = debtRow.Fee;
            }
            else
            {
                marketValue = debtRow.IsPrincipalNull() ? 0.0 : debtRow.Principal;
            }

            // IsPrinted chooses the excluded side here, as item_exclude does for estate rows.
            сведенияОСтоимости.SetSum(debtRow.IsPrinted, bookValue, marketValue);
        }

        /// <summary>
        /// Установить суммы
        /// </summary>
        /// <param name="сведенияОСтоимости">Сведения о стоимости в отчёте</param>
        /// <param name="item_exclude">Исключается из КМ</param>
        /// <param name="bookValue">Балансовая стоимость</param>
        /// <param name="marketValue">Рыночная стоимость</param>
        public static void SetSum(this СведенияОСтоимости сведенияОСтоимости, bool item_exclude, double bookValue, double marketValue)
        {
            // Values are assigned, not added, so a second call for the same object replaces the
            // first.
            if (item_exclude)
            {
                сведенияОСтоимости.Исключается.Балансовая_стоимость = bookValue;
                сведенияОСтоимости.Исключается.Рыночная_стоимость = marketValue;
            }
            else
            {
                сведенияОСтоимости.Включается.Балансовая_стоимость = bookValue;
                сведенияОСтоимости.Включается.Рыночная_стоимость = marketValue;
            }
        }
    }
}
