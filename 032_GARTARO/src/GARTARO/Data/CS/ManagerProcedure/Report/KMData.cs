using App.Contacts;
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using log4net;
using OBVEVO.Common.CS.DataMap;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Domain.ItemInfo;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using static OBVEVO.Data.DBCommon;

namespace GARTARO.Data.CS.ManagerProcedure.Report
{
    /// <summary>
    /// Класс для получения наименований и сумм из "Конкурсной массы на МП": the estate's section of
    /// the manager's report.
    /// </summary>
    public static class KMData
    {
        public const string EXTRAFLOATIN_ASSETS_TEXT = "I. Внеоборотные активы всего";
        public const string FLOATING_ASSETS_TEXT = "II. Оборотные активы всего";
        public const string INCLUDING_TEXT = ", в том числе:";
        public const string IS_IN_PLEDGE_TEXT = " (находится в залоге)";

        private static readonly ILog _log = LogManager.GetLogger(typeof(KMData));

        /// <summary>The system groups whose items the fixed-assets row takes in, in their order.</summary>
        private static readonly SystemItemGroups[] FixedAssetsGroups =
        {
            SystemItemGroups.OS, SystemItemGroups.Buildings, SystemItemGroups.Constructions, SystemItemGroups.Transport,
            SystemItemGroups.Equipment, SystemItemGroups.Others, SystemItemGroups.LandPlot, SystemItemGroups.InsulatedSpace
        };

        /// <summary>
        /// Собирает информацию о конкурсной массе. With the setting "Суммировать и объединять в одну
        /// строку: объекты конкурсной массы одной группы" (AGroupObjectsKM) each group of the estate is
        /// one line with its subgroups below it; otherwise each item is a line of fixed sections.
        /// </summary>
        /// <param name="manProcRow">строка из БД с информацией по процедуре</param>
        /// <returns>данные о конкурсной массе</returns>
        public static КонкурснаяМасса Collect(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            if (OBVEVO.Common.Settings.Instance.AGroupObjectsKM)
            {
                return GetGroupedBankruptcyEstate(manProcRow);
            }
            return GetBankruptcyEstate(manProcRow);
        }

        /// <summary>
        /// The estate from the grouped asset tree (AssetsTotals) of the procedure's item groups: the
        /// non-current and the current assets, each with its groups, their categories and
        /// subcategories, the grand total and the pledged total.
        /// </summary>
        public static КонкурснаяМасса GetGroupedBankruptcyEstate(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            var itemList = ItemListBO.GetList(manProcRow.manproc_id);
            var itemGroups = AssetsTotals.CalculateGroupKm(manProcRow.manproc_id, itemList, true);
            var extrafloatingAssets = AssetsTotals.ExtrafloatingAssets(itemGroups);
            var floatingAssets = AssetsTotals.FloatingAssets(itemGroups);
            // Synthetic root that holds both sections, so the grand total comes from the tree.
            var allAssets = new AssetsTotals(Guid.Empty, "Всего имущества", AssetsType.ASSETS, AssetsTag.None);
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

        /// <summary>
        /// The estate from the items, the procedure's own groups and the receivables, put into fixed
        /// sections; the grand totals are the sums of the two sections.
        /// </summary>
        public static КонкурснаяМасса GetBankruptcyEstate(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            // Группировка заранее, чтобы не делать несколько выборок по группам
            var itemsByGroupId = ItemListBO.GetList(manProcRow.manproc_id).ItemList
                .GroupBy(x => x.group_id)
                .ToDictionary(x => x.Key, x => x.ToList());
            var allCustomGroups = ItemGroupBO.GetList(manProcRow.manproc_id).ItemGroup
                .Where(x => x.iscustom && !x.showall).ToList();
            var debtorDebts = DeptorDebtsBO.GetDeptors(manProcRow.manproc_id, true).DeptorsDebt
                .Where(x => x.Isnot_includedNull() || !x.not_included).ToList();

            var extrafloatingAssets = ПолучитьВнеоборотныеАктивы(itemsByGroupId, allCustomGroups);
            var floatingAssets = ПолучитьОборотныеАктивы(itemsByGroupId, allCustomGroups, debtorDebts);
            return new КонкурснаяМасса
            {
                Внеоборотные_активы = extrafloatingAssets,
                Оборотные_активы = floatingAssets,
                Итоговая_стоимость = GetSum(extrafloatingAssets.Стоимость_активов, floatingAssets.Стоимость_активов),
                Итоговая_стоимость_в_залоге = GetSum(extrafloatingAssets.Стоимость_активов_в_залоге, floatingAssets.Стоимость_активов_в_залоге)
            };
        }

        private static СведенияОСтоимости GetSum(СведенияОСтоимости first, СведенияОСтоимости second)
        {
            var sum = GetEmptySum();
            sum.Включается.Балансовая_стоимость = first.Включается.Балансовая_стоимость + second.Включается.Балансовая_стоимость;
            sum.Включается.Рыночная_стоимость = first.Включается.Рыночная_стоимость + second.Включается.Рыночная_стоимость;
            sum.Исключается.Балансовая_стоимость = first.Исключается.Балансовая_стоимость + second.Исключается.Балансовая_стоимость;
            sum.Исключается.Рыночная_стоимость = first.Исключается.Рыночная_стоимость + second.Исключается.Рыночная_стоимость;
            return sum;
        }

        private static Активы ПолучитьВнеоборотныеАктивы(
            Dictionary<Guid, List<ItemListDS.ItemListRow>> itemsByGroupId, List<ItemGroupDS.ItemGroupRow> allCustomGroups)
        {
            var activeList = GetEmptyAsset();
            activeList.Наименование = EXTRAFLOATIN_ASSETS_TEXT + INCLUDING_TEXT;
            activeList.AddGroup(GetDefaultGroup(itemsByGroupId, SystemItemGroups.OS)); // Средства производства
            activeList.AddGroup(GetDefaultGroup(itemsByGroupId, SystemItemGroups.IntangibleAssets)); // Нематериальные активы
            activeList.AddGroup(GetDefaultGroup(itemsByGroupId, SystemItemGroups.IncomplConstr)); // Незавершенное строительство
            activeList.AddGroup(GetDefaultGroup(itemsByGroupId, SystemItemGroups.LongInvestments)); // Долгосрочные финансовые вложения
            activeList.AddGroups(GetCustomGroups(itemsByGroupId, allCustomGroups, AssetsType.Estate)); // Польз. вн. актив группа
            activeList.AddGroup(GetDefaultGroup(itemsByGroupId, SystemItemGroups.ExtrafloatingOthers, hideGroupWithoutObjects: true)); // Прочие внеоборотные активы
            return activeList;
        }

        private static Активы ПолучитьОборотныеАктивы(
            Dictionary<Guid, List<ItemListDS.ItemListRow>> itemsByGroupId, List<ItemGroupDS.ItemGroupRow> allCustomGroups,
            List<DeptorsDebtDS.DeptorsDebtRow> debtorDebts)
        {
            var activeList = GetEmptyAsset();
            activeList.Наименование = FLOATING_ASSETS_TEXT + INCLUDING_TEXT;
            activeList.AddGroup(GetDefaultGroup(itemsByGroupId, SystemItemGroups.Resources)); // Запасы
            activeList.AddGroup(GetDefaultGroup(itemsByGroupId, SystemItemGroups.IncomplProduct)); // Незавершенное производство
            activeList.AddGroup(GetDefaultGroup(itemsByGroupId, SystemItemGroups.FinishedProduct, hideGroupWithoutObjects: true)); // Готовая продукция
            activeList.AddGroup(GetDefaultGroup(itemsByGroupId, SystemItemGroups.CashAssets)); // Денежные средства
            activeList.AddGroup(GetDebtGroup(debtorDebts)); // Дебиторская задолженность
            activeList.AddGroup(GetDefaultGroup(itemsByGroupId, SystemItemGroups.ShortInvestments)); // Краткосрочные финансовые вложения
            if (OBVEVO.Common.Settings.Instance.AVAT)
            {
                activeList.AddGroup(GetDefaultGroup(itemsByGroupId, SystemItemGroups.NDS, hideGroupWithoutObjects: true)); // НДС
            }
            activeList.AddGroups(GetCustomGroups(itemsByGroupId, allCustomGroups, AssetsType.Stock)); // Польз. об. актив группа
            activeList.AddGroup(GetDefaultGroup(itemsByGroupId, SystemItemGroups.FloatingOthers)); // Прочие оборотные активы
            return activeList;
        }

        /// <summary>
        /// One standard group; null only when hideGroupWithoutObjects is set and it has no objects.
        /// </summary>
        private static Группа_объектов_КМ GetDefaultGroup(
            Dictionary<Guid, List<ItemListDS.ItemListRow>> itemsByGroupId, SystemItemGroups itemGroupType,
            bool hideGroupWithoutObjects = false)
        {
            var defaultGroup = GetEmptyGroup();
            var groups = itemGroupType == SystemItemGroups.OS ? FixedAssetsGroups : new[] { itemGroupType };
            foreach (var itemListRow in groups.SelectMany(x => itemsByGroupId.GetItemRows(GetGuid(x))))
            {
                defaultGroup.AddCategory(GetItemKMByGroupType(itemListRow, itemGroupType));
            }
            if (hideGroupWithoutObjects && !defaultGroup.Категории_объектов.Any())
            {
                return null;
            }
            defaultGroup.SetGroupName(CodeAndDescriptionAttribute.GetDescription(itemGroupType));
            return defaultGroup;
        }

        private static Группа_объектов_КМ GetDebtGroup(IEnumerable<DeptorsDebtDS.DeptorsDebtRow> debtorDebts)
        {
            var debtGroup = GetEmptyGroup();
            foreach (var debtRow in debtorDebts)
            {
                var categoryKM = GetEmptyItem();
                categoryKM.Наименование_категории = debtRow.IsDebitorNameNull() ? string.Empty : debtRow.DebitorName;
                categoryKM.AddDebtRow(debtRow);
                debtGroup.AddCategory(categoryKM);
            }
            debtGroup.SetGroupName(CodeAndDescriptionAttribute.GetDescription(SystemItemGroups.DeptorsDebt));
            return debtGroup;
        }

        /// <summary>
        /// The procedure's own groups of one kind that have objects; their items are named as those
        /// of the system group they stand under.
        /// </summary>
        private static IEnumerable<Группа_объектов_КМ> GetCustomGroups(
            Dictionary<Guid, List<ItemListDS.ItemListRow>> itemsByGroupId, List<ItemGroupDS.ItemGroupRow> allCustomGroups, AssetsType assetsType)
        {
            var customGroups = new List<Группа_объектов_КМ>();
            foreach (var groupRow in allCustomGroups.Where(x => !x.IskindNull() && x.kind == (int)assetsType))
            {
                var groupType = groupRow.Isparent_group_idNull() ? SystemItemGroups.None : GetItemGroup(groupRow.parent_group_id);
                var customGroup = GetEmptyGroup();
                foreach (var itemListRow in itemsByGroupId.GetItemRows(groupRow.group_id))
                {
                    customGroup.AddCategory(GetItemKMByGroupType(itemListRow, groupType));
                }
                if (customGroup.Категории_объектов.Any())
                {
                    customGroup.SetGroupName(groupRow.name);
                    customGroups.Add(customGroup);
                }
            }
            return customGroups;
        }

        /// <summary>
        /// Возвращает объект КМ в зависимости от группы объектов; null for a group not listed.
        /// </summary>
        private static Категория_объектов_КМ GetItemKMByGroupType(ItemListDS.ItemListRow itemListRow, SystemItemGroups itemGroupType)
        {
            switch (itemGroupType)
            {
                case SystemItemGroups.Buildings:
                case SystemItemGroups.Constructions:
                case SystemItemGroups.Transport:
                case SystemItemGroups.Equipment:
                case SystemItemGroups.Others:
                case SystemItemGroups.OS:
                case SystemItemGroups.LandPlot:
                case SystemItemGroups.InsulatedSpace:
                    // Real estate gets its cadastral details, the rest year and quantity; by the row's own group.
                    if (itemListRow.group_id == GetGuid(SystemItemGroups.Buildings)
                        || itemListRow.group_id == GetGuid(SystemItemGroups.Constructions)
                        || itemListRow.group_id == GetGuid(SystemItemGroups.LandPlot)
                        || itemListRow.group_id == GetGuid(SystemItemGroups.InsulatedSpace))
                    {
                        return GetItemKMWithNameKadastrApointSquareAddress(itemListRow);
                    }
                    return GetItemKMWithNameYearQuantity(itemListRow);
                case SystemItemGroups.IntangibleAssets:
                case SystemItemGroups.IncomplConstr:
                case SystemItemGroups.LongInvestments:
                case SystemItemGroups.CashAssets:
                case SystemItemGroups.ShortInvestments:
                case SystemItemGroups.NDS:
                    return GetItemKM(itemListRow, new StringBuilder(itemListRow.name));
                case SystemItemGroups.ExtrafloatingOthers:
                case SystemItemGroups.Resources:
                case SystemItemGroups.IncomplProduct:
                case SystemItemGroups.FinishedProduct:
                case SystemItemGroups.FloatingOthers:
                    return GetItemKMWithNameYearQuantity(itemListRow);
                default:
                    return null;
            }
        }

        /// <summary>The item with its name, the pledge mark last, and its sums.</summary>
        private static Категория_объектов_КМ GetItemKM(ItemListDS.ItemListRow itemListRow, StringBuilder nameKM)
        {
            if (itemListRow.item_deposit)
            {
                nameKM.Append(IS_IN_PLEDGE_TEXT);
            }
            var categoryKM = GetEmptyItem();
            categoryKM.Наименование_категории = nameKM.ToString();
            categoryKM.AddItemRow(itemListRow);
            return categoryKM;
        }

        private static Категория_объектов_КМ GetItemKMWithNameYearQuantity(ItemListDS.ItemListRow itemListRow)
        {
            var nameKM = new StringBuilder(itemListRow.name);
            if (!itemListRow.Ismade_yearNull() && itemListRow.made_year != 0)
            {
                nameKM.AppendFormat(", год выпуска: {0}", itemListRow.made_year);
            }
            if (!itemListRow.IsquantityNull() && itemListRow.quantity != 0)
            {
                nameKM.AppendFormat(", количество: {0}", itemListRow.quantity);
            }
            return GetItemKM(itemListRow, nameKM);
        }

        private static Категория_объектов_КМ GetItemKMWithNameKadastrApointSquareAddress(ItemListDS.ItemListRow itemListRow)
        {
            var nameKM = new StringBuilder(itemListRow.name);
            if (!itemListRow.IsjsonNull() && !string.IsNullOrEmpty(itemListRow.json))
            {
                try
                {
                    // A parse failure is logged, and the item keeps just its name and sums.
                    var jObject = Newtonsoft.Json.JsonConvert.DeserializeObject<RealEstateInfo>(itemListRow.json);
                    if (!string.IsNullOrEmpty(jObject.KadastrNumber))
                    {
                        nameKM.AppendFormat(", кадастровый номер: {0}", jObject.KadastrNumber);
                    }
                    if (!string.IsNullOrEmpty(jObject.Appointment))
                    {
                        nameKM.AppendFormat(", назначение: {0}", jObject.Appointment);
                    }
                    if (jObject.SquareObject != 0)
                    {
                        nameKM.AppendFormat(" площадь {0} кв.м.", jObject.SquareObject);
                    }
                    if (!string.IsNullOrEmpty(jObject.Address))
                    {
                        nameKM.AppendFormat(", адрес: {0}", jObject.Address);
                    }
                }
                catch (Exception e)
                {
                    _log.Error("Произошла ошибка при получении данных объекта из json.", e);
                }
            }
            return GetItemKM(itemListRow, nameKM);
        }

        private static Активы GetEmptyAsset()
        {
            return new Активы
            {
                Наименование = string.Empty,
                Группы_объектов = new List<Группа_объектов_КМ>(),
                Стоимость_активов = GetEmptySum(),
                Стоимость_активов_в_залоге = GetEmptySum()
            };
        }

        private static Группа_объектов_КМ GetEmptyGroup()
        {
            return new Группа_объектов_КМ
            {
                Наименование = string.Empty,
                Категории_объектов = new List<Категория_объектов_КМ>(),
                Стоимость_в_группе_КМ = GetEmptySum(),
                Стоимость_в_группе_КМ_в_залоге = GetEmptySum()
            };
        }

        private static Категория_объектов_КМ GetEmptyItem()
        {
            return new Категория_объектов_КМ
            {
                Наименование_категории = string.Empty,
                Стоимость_в_группе_КМ = GetEmptySum(),
                Стоимость_в_группе_КМ_в_залоге = GetEmptySum(),
                Подкатегории_объектов_КМ = new List<Подкатегория_объектов_КМ>(),
            };
        }

        private static СведенияОСтоимости GetEmptySum()
        {
            return new СведенияОСтоимости
            {
                Включается = new СтоимостьОбъекта(),
                Исключается = new СтоимостьОбъекта()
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
