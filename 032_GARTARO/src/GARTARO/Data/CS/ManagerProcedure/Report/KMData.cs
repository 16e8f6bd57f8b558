using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using System;
using System.Linq;

namespace GARTARO.Data.CS.ManagerProcedure.Report
{
    /// <summary>
    /// Класс для получения наименований и сумм из "Конкурсной массы на МП": the estate's section of
    /// the manager's report, built from the grouped asset tree (AssetsTotals) of the procedure's item
    /// groups, as 117's copy of the same report builds it.
    /// </summary>
    internal static class KMData
    {
        /// <summary>
        /// Собирает информацию о конкурсной массе: the non-current and the current assets, each with
        /// its groups, their categories and subcategories, the grand total and the pledged total.
        /// </summary>
        /// <param name="manProcRow">строка из БД с информацией по процедуре</param>
        /// <returns>данные о конкурсной массе</returns>
        public static КонкурснаяМасса Collect(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            var itemList = ItemListBO.GetList(manProcRow.manproc_id);
            var itemGroups = AssetsTotals.CalculateGroupKm(manProcRow.manproc_id, itemList, true);
            var extrafloatingAssets = AssetsTotals.ExtrafloatingAssets(itemGroups);
            var floatingAssets = AssetsTotals.FloatingAssets(itemGroups);
            // Synthetic root that holds both sections, so the grand total comes from the tree.
            var allAssets = new AssetsTotals(Guid.Empty, "Всего имущества", DBCommon.AssetsType.ASSETS, DBCommon.AssetsTag.None);
            allAssets.AddSubGroup(extrafloatingAssets);
            allAssets.AddSubGroup(floatingAssets);
            var pledgedAssets = AssetsTotals.CreateDepositTotals(itemList);

            return new КонкурснаяМасса()
            {
                Внеоборотные_активы = GetAssets(extrafloatingAssets),
                Оборотные_активы = GetAssets(floatingAssets),
                Итоговая_стоимость = GetCost(allAssets),
                Итоговая_стоимость_в_залоге = GetCost(pledgedAssets)
            };
        }

        private static Активы GetAssets(AssetsTotals assets)
        {
            return new Активы()
            {
                Наименование = assets.grpName.Replace("<br/>", " "),
                Группы_объектов = assets.SubGroup.Select(subGroup => new Группа_объектов_КМ()
                {
                    Наименование = subGroup.grpName.Replace("<br/>", " "),
                    Стоимость_в_группе_КМ = GetCost(subGroup),
                    Категории_объектов = subGroup.SubGroup.Select(category => new Категория_объектов_КМ()
                    {
                        Наименование_категории = category.grpName.Replace("<br/>", " "),
                        Стоимость_в_группе_КМ = GetCost(category),
                        Подкатегории_объектов_КМ = category.SubGroup.Select(subCategory => new Подкатегория_объектов_КМ()
                        {
                            Наименование_категории = subCategory.grpName.Replace("<br/>", " "),
                            Стоимость_в_группе_КМ = GetCost(subCategory)
                        }).ToList()
                    }).ToList()
                }).ToList(),
                Стоимость_активов = GetCost(assets)
            };
        }

        /// <summary>
        /// Book (residual) value and market value, included and excluded; the market value is the
        /// sale price of what was sold when the settings take it (TakeSoldPrice), else the estimate.
        /// </summary>
        private static СведенияОСтоимости GetCost(AssetsTotals node)
        {
            bool takeSoldPrice = OBVEVO.Common.Settings.Instance.TakeSoldPrice;
            return new СведенияОСтоимости
            {
                Включается = new СтоимостьОбъекта()
                {
                    Балансовая_стоимость = node.ItogBalancedInc,
                    Рыночная_стоимость = takeSoldPrice ? node.ItogoMarketPlaceInc : node.ItogEstimatedInc
                },
                Исключается = new СтоимостьОбъекта()
                {
                    Балансовая_стоимость = node.ItogBalancedExc,
                    Рыночная_стоимость = takeSoldPrice ? node.ItogoMarketPlaceExc : node.ItogEstimatedExc
                }
            };
        }
    }
}
