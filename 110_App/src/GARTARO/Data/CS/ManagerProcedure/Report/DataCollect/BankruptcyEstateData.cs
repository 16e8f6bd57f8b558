/*
 * Builds the КонкурснаяМасса report model for one procedure row: a non-current and a current asset
 * section, their groups, item rows and totals, both overall and pledged. Collect chooses between
 * two paths based on a user setting. The grouped path walks an AssetNode tree loaded through
 * RecordRepository2 and copies each node's costs level by level. The flat path queries ItemList,
 * ItemGroup and DeptorsDebt for the row's IdentifierValue4, buckets items once by ItemGroupId, and
 * adds built-in and custom groups to each section in a fixed order. Each item row gets a name
 * formatter chosen by its group type, and the two section totals are summed into the report
 * totals.
 */
using OBVEVO.Domain.ItemInfo;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using log4net;
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using AmaCore;
using DataAccess;
using CreditorRegistry;
using AppointmentSync;
using App.Core2;
using App.Data;
using App.Data4;
using DataSync;
using ManagerProcedureRow = CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow;
using ItemListRow = CreditorRegistry.DebtAccount.ItemListRow;
using AssetCategoryRow = CreditorRegistry.ItemGroup.AssetCategoryRow;
using DebtorsRow = CreditorRegistry.DebtorsDataSet.DebtorsRow;
using AssetGroup = App.Data4.RecordHelper.AssetGroup;
using AssetsType = App.Data4.RecordHelper.AssetsType;
using PropertyCategory = App.Data4.RecordHelper.PropertyCategory;

namespace GARTARO.Data.CS.ManagerProcedure.Report.DataCollect
{
    /// <summary>
    /// Класс для получения наименований и сумм из "Конкурсной массы на МП"
    /// </summary>
    internal class BankruptcyEstateData
    {
        /// <summary>
        /// Section headings used only by the flat path. Each one is joined with INCLUDING_TEXT,
        /// giving for example "I. Внеоборотные активы всего, в том числе:".
        /// </summary>
        public const string EXTRAFLOATIN_ASSETS_TEXT = "I. Внеоборотные активы всего";
        public const string FLOATING_ASSETS_TEXT = "II. Оборотные активы всего";
        public const string INCLUDING_TEXT = ", в том числе:";
        /// <summary>
        /// Suffix added to an item name by all three ItemList name formatters when the row's
        /// IsPledged is set. For example, "Склад" becomes "Склад (находится в залоге)".
        /// </summary>
        public const string IS_IN_PLEDGE_TEXT = " (находится в залоге)";

        /// <summary>
        /// Used only by the real-estate formatter, which logs JSON parse failures here and does not
        /// rethrow them.
        /// </summary>
        private static readonly ILog _log = LogManager.GetLogger(typeof(BankruptcyEstateData));
            
        /// <summary>
        /// Собирает информацию о конкурсной массе
        /// </summary>
        /// <param name="manProcRow">строка из БД с информацией по КА,
        /// для которого получаем информацию о конкурсной массе</param>
        /// <returns>данные о конкурсной массе</returns>
        public static КонкурснаяМасса Collect(ManagerProcedureRow manProcRow)
        {
            // The ShowSearchBar user setting picks the path: true reads the AssetNode tree, false
            // queries the tables directly. Both paths return the same model shape. Only the flat
            // path creates the per-section and per-group pledged cost objects
            // (Стоимость_активов_в_залоге, Стоимость_в_группе_КМ_в_залоге); the grouped path sets
            // only the report-level pledged total.
            if (AppConfig.usersettings().ShowSearchBar)
            {
                return GetGroupedBankruptcyEstate(manProcRow);
            }
            else
            {
                return GetBankruptcyExtate(manProcRow);
            }
        }

        /// <summary>
        /// Grouped path: the non-current section comes from AssetNode.AllReporting and the current
        /// section from AssetNode.Others, both over the same groups. The overall total comes from a
        /// root node holding both sections. The pledged total comes from AssetNode.Others applied
        /// to the RecordRepository2 result rather than to the combined groups.
        /// </summary>
        public static КонкурснаяМасса GetGroupedBankruptcyEstate(ManagerProcedureRow manProcRow)
        {
            // This result is used twice: as input when reading the reporting and personal groups,
            // and later as the source of pledgedAssets.
            var extrafloatingItemGroups = RecordRepository2.LoadByKey(manProcRow.IdentifierValue4);
            var itemGroups = AssetNode.ReadReportingAndPersonalGroups(manProcRow.IdentifierValue4, extrafloatingItemGroups);
            var extrafloatingAssets = AssetNode.AllReporting(itemGroups);
            var floatingAssets = AssetNode.Others(itemGroups);
            // A node built here with Guid.Empty and the title "Всего имущества" receives both
            // sections through Add. Its cost methods then give the overall total in one call
            // instead of summing the two sections by hand.
            var otherAssets = new AssetNode(Guid.Empty, "Всего имущества", AssetsType.Floating, PropertyCategory.All);
            var pledgedAssets = AssetNode.Others(extrafloatingItemGroups);
            otherAssets.Add(extrafloatingAssets);
            otherAssets.Add(floatingAssets);

            // Every level (section, group, category, subcategory) is mapped the same way.
            // Включается takes BalanceCostInUse and MarketCostInUse, Исключается takes
            // BalanceCostNotUsed and MarketCostNotUsed. When the ShowComments setting is on, the
            // two market figures switch to BalanceCostAllOther and MarketCostAllOwn. Any "<br/>"
            // in a node name becomes a space.
            var КонкурснаяМасса = new КонкурснаяМасса()
            {
                Внеоборотные_активы = new Активы()
                {
                    Наименование = extrafloatingAssets.Name.Replace("<br/>", " "),
                    Группы_объектов = extrafloatingAssets.All().Select((subGroup) =>
                    {
                        return new Группа_объектов_КМ()
                        {
                            Наименование = subGroup.Name.Replace("<br/>", " "),
                            Стоимость_в_группе_КМ = new СведенияОСтоимости
                            {
                                Включается = new СтоимостьОбъекта()
                                {
                                    Балансовая_стоимость = subGroup.BalanceCostInUse(),
                                    Рыночная_стоимость = AppConfig.usersettings().ShowComments ? subGroup.BalanceCostAllOther() : subGroup.MarketCostInUse()
                                },
                                Исключается = new СтоимостьОбъекта()
                                {
                                    Балансовая_стоимость = subGroup.BalanceCostNotUsed(),
                                    Рыночная_стоимость = AppConfig.usersettings().ShowComments ? subGroup.MarketCostAllOwn() : subGroup.MarketCostNotUsed()
                                },
                            },
                            Категории_объектов = subGroup.All().Select((category) =>
                            {
                                return new Категория_объектов_КМ()
                                {
                                    Наименование_категории = category.Name.Replace("<br/>", " "),
                                    Стоимость_в_группе_КМ = new СведенияОСтоимости
                                    {
                                        Включается = new СтоимостьОбъекта()
                                        {
                                            Балансовая_стоимость = category.BalanceCostInUse(),
                                            Рыночная_стоимость = AppConfig.usersettings().ShowComments ? category.BalanceCostAllOther() : category.MarketCostInUse()
                                        },
                                        Исключается = new СтоимостьОбъекта()
                                        {
                                            Балансовая_стоимость = category.BalanceCostNotUsed(),
                                            Рыночная_стоимость = AppConfig.usersettings().ShowComments ? category.MarketCostAllOwn() : category.MarketCostNotUsed()
                                        },
                                    },
                                    Подкатегории_объектов_КМ = category.All().Select((subCategory) =>
                                    {
                                        return new Подкатегория_объектов_КМ()
                                        {
                                            Наименование_категории = subCategory.Name.Replace("<br/>", " "),
                                            Стоимость_в_группе_КМ = new СведенияОСтоимости
                                            {
                                                Включается = new СтоимостьОбъекта()
                                                {
                                                    Балансовая_стоимость = subCategory.BalanceCostInUse(),
                                                    Рыночная_стоимость = AppConfig.usersettings().ShowComments ? subCategory.BalanceCostAllOther() : subCategory.MarketCostInUse()
                                                },
                                                Исключается = new СтоимостьОбъекта()
                                                {
                                                    Балансовая_стоимость = subCategory.BalanceCostNotUsed(),
                                                    Рыночная_стоимость = AppConfig.usersettings().ShowComments ? subCategory.MarketCostAllOwn() : subCategory.MarketCostNotUsed()
                                                },
                                            }
                                        };
                                    }).ToList()
                                };
                            }).ToList()
                        };
                    }).ToList(),
                    Стоимость_активов = new СведенияОСтоимости
                    {
                        Включается = new СтоимостьОбъекта()
                        {
                            Балансовая_стоимость = extrafloatingAssets.BalanceCostInUse(),
                            Рыночная_стоимость = AppConfig.usersettings().ShowComments ? extrafloatingAssets.BalanceCostAllOther() : extrafloatingAssets.MarketCostInUse()
                        },
                        Исключается = new СтоимостьОбъекта()
                        {
                            Балансовая_стоимость = extrafloatingAssets.BalanceCostNotUsed(),
                            Рыночная_стоимость = AppConfig.usersettings().ShowComments ? extrafloatingAssets.MarketCostAllOwn() : extrafloatingAssets.MarketCostNotUsed()
                        }
                    }
                },
                Оборотные_активы = new Активы()
                {
                    Наименование = floatingAssets.Name.Replace("<br/>", " "),
                    Группы_объектов = floatingAssets.All().Select((subGroup) =>
                    {
                        // Same mapping as the non-current section, applied to the children of
                        // floatingAssets.
                        return new Группа_объектов_КМ()
                        {
                            Наименование = subGroup.Name.Replace("<br/>", " "),
                            Стоимость_в_группе_КМ = new СведенияОСтоимости
                            {
                                Включается = new СтоимостьОбъекта()
                                {
                                    Балансовая_стоимость = subGroup.BalanceCostInUse(),
                                    Рыночная_стоимость = AppConfig.usersettings().ShowComments ? subGroup.BalanceCostAllOther() : subGroup.MarketCostInUse()
                                },
                                Исключается = new СтоимостьОбъекта()
                                {
                                    Балансовая_стоимость = subGroup.BalanceCostNotUsed(),
                                    Рыночная_стоимость = AppConfig.usersettings().ShowComments ? subGroup.MarketCostAllOwn() : subGroup.MarketCostNotUsed()
                                },
                            },
                            Категории_объектов = subGroup.All().Select((category) =>
                            {
                                return new Категория_объектов_КМ()
                                {
                                    Наименование_категории = category.Name.Replace("<br/>", " "),
                                    Стоимость_в_группе_КМ = new СведенияОСтоимости
                                    {
                                        Включается = new СтоимостьОбъекта()
                                        {
                                            Балансовая_стоимость = category.BalanceCostInUse(),
                                            Рыночная_стоимость = AppConfig.usersettings().ShowComments ? category.BalanceCostAllOther() : category.MarketCostInUse()
                                        },
                                        Исключается = new СтоимостьОбъекта()
                                        {
                                            Балансовая_стоимость = category.BalanceCostNotUsed(),
                                            Рыночная_стоимость = AppConfig.usersettings().ShowComments ? category.MarketCostAllOwn() : category.MarketCostNotUsed()
                                        },
                                    },
                                    Подкатегории_объектов_КМ = category.All().Select((subCategory) =>
                                    {
                                        return new Подкатегория_объектов_КМ()
                                        {
                                            Наименование_категории = subCategory.Name.Replace("<br/>", " "),
                                            Стоимость_в_группе_КМ = new СведенияОСтоимости
                                            {
                                                Включается = new СтоимостьОбъекта()
                                                {
                                                    Балансовая_стоимость = subCategory.BalanceCostInUse(),
                                                    Рыночная_стоимость = AppConfig.usersettings().ShowComments ? subCategory.BalanceCostAllOther() : subCategory.MarketCostInUse()
                                                },
                                                Исключается = new СтоимостьОбъекта()
                                                {
                                                    Балансовая_стоимость = subCategory.BalanceCostNotUsed(),
                                                    Рыночная_стоимость = AppConfig.usersettings().ShowComments ? subCategory.MarketCostAllOwn() : subCategory.MarketCostNotUsed()
                                                },
                                            }
                                        };
                                    }).ToList()
                                };
                            }).ToList()
                        };
                    }).ToList(),
                    Стоимость_активов = new СведенияОСтоимости
                    {
                        Включается = new СтоимостьОбъекта()
                        {
                            Балансовая_стоимость = floatingAssets.BalanceCostInUse(),
                            Рыночная_стоимость = AppConfig.usersettings().ShowComments ? floatingAssets.BalanceCostAllOther() : floatingAssets.MarketCostInUse()
                        },
                        Исключается = new СтоимостьОбъекта()
                        {
                            Балансовая_стоимость = floatingAssets.BalanceCostNotUsed(),
                            Рыночная_стоимость = AppConfig.usersettings().ShowComments ? floatingAssets.MarketCostAllOwn() : floatingAssets.MarketCostNotUsed()
                        }
                    }
                },
                Итоговая_стоимость = new СведенияОСтоимости
                {
                    Включается = new СтоимостьОбъекта()
                    {
                        Балансовая_стоимость = otherAssets.BalanceCostInUse(),
                        Рыночная_стоимость = AppConfig.usersettings().ShowComments ? otherAssets.BalanceCostAllOther() : otherAssets.MarketCostInUse()
                    },
                    Исключается = new СтоимостьОбъекта()
                    {
                        Балансовая_стоимость = otherAssets.BalanceCostNotUsed(),
                        Рыночная_стоимость = AppConfig.usersettings().ShowComments ? otherAssets.MarketCostAllOwn() : otherAssets.MarketCostNotUsed()
                    }
                },
                Итоговая_стоимость_в_залоге = new СведенияОСтоимости
                {
                    Включается = new СтоимостьОбъекта()
                    {
                        Балансовая_стоимость = pledgedAssets.BalanceCostInUse(),
                        Рыночная_стоимость = AppConfig.usersettings().ShowComments ? pledgedAssets.BalanceCostAllOther() : pledgedAssets.MarketCostInUse()
                    },
                    Исключается = new СтоимостьОбъекта()
                    {
                        Балансовая_стоимость = pledgedAssets.BalanceCostNotUsed(),
                        Рыночная_стоимость = AppConfig.usersettings().ShowComments ? pledgedAssets.MarketCostAllOwn() : pledgedAssets.MarketCostNotUsed()
                    }
                }

            };
            // Итоговая_стоимость was read from the combined root node and
            // Итоговая_стоимость_в_залоге from pledgedAssets, with the same ShowComments switch as
            // every other level.
            return КонкурснаяМасса;
        }



        /// <summary>
        /// Flat path: three queries by the procedure id, then two section builders, then the totals
        /// computed here from the two sections.
        /// </summary>
        public static КонкурснаяМасса GetBankruptcyExtate(ManagerProcedureRow manProcRow)
        {
            // Группировка заранее, чтобы не делать несколько выборок по ItemsByGroup
            var itemsByGroupId = GetItemListByManProcId(manProcRow.IdentifierValue4)
                .GroupBy(x => x.ItemGroupId)
                .ToDictionary(x => x.Key, x => x.ToList());
            // Custom groups are loaded once and filtered by asset type inside each section
            // builder. Debtor debts feed only the current-asset section.
            var allCustomGroups = GetCustomGroupsByManProcId(manProcRow.IdentifierValue4);
            var debtorDebts = GetDebtorDebtsByManProcId(manProcRow.IdentifierValue4);

            // Both totals start as empty sums because the assignments below write into their
            // Включается and Исключается objects, which must already exist.
            var bankruptcyEstate = new КонкурснаяМасса
            {
                Внеоборотные_активы = ПолучитьВнеоборотныеАктивы(itemsByGroupId, allCustomGroups),
                Оборотные_активы = ПолучитьОборотныеАктивы(itemsByGroupId, allCustomGroups, debtorDebts),
                Итоговая_стоимость = GetEmptySum(),
                Итоговая_стоимость_в_залоге = GetEmptySum()
            };
            // Each of the four total components (included or excluded, balance or market) is the
            // sum of the same component in the two sections. For example, an included balance of
            // 100 in non-current assets and 40 in current assets gives 140.
            bankruptcyEstate.Итоговая_стоимость.Включается.Балансовая_стоимость
                = bankruptcyEstate.Внеоборотные_активы.Стоимость_активов.Включается.Балансовая_стоимость
                    + bankruptcyEstate.Оборотные_активы.Стоимость_активов.Включается.Балансовая_стоимость;
            bankruptcyEstate.Итоговая_стоимость.Включается.Рыночная_стоимость
                = bankruptcyEstate.Внеоборотные_активы.Стоимость_активов.Включается.Рыночная_стоимость
                    + bankruptcyEstate.Оборотные_активы.Стоимость_активов.Включается.Рыночная_стоимость;

            bankruptcyEstate.Итоговая_стоимость.Исключается.Балансовая_стоимость
                = bankruptcyEstate.Внеоборотные_активы.Стоимость_активов.Исключается.Балансовая_стоимость
                    + bankruptcyEstate.Оборотные_активы.Стоимость_активов.Исключается.Балансовая_стоимость;
            bankruptcyEstate.Итоговая_стоимость.Исключается.Рыночная_стоимость
                = bankruptcyEstate.Внеоборотные_активы.Стоимость_активов.Исключается.Рыночная_стоимость
                    + bankruptcyEstate.Оборотные_активы.Стоимость_активов.Исключается.Рыночная_стоимость;

            // The pledged total is summed the same way from each section's
            // Стоимость_активов_в_залоге, which GetEmptyAsset creates as an empty sum before the
            // groups are added.
            bankruptcyEstate.Итоговая_стоимость_в_залоге.Включается.Балансовая_стоимость
                = bankruptcyEstate.Внеоборотные_активы.Стоимость_активов_в_залоге.Включается.Балансовая_стоимость
                    + bankruptcyEstate.Оборотные_активы.Стоимость_активов_в_залоге.Включается.Балансовая_стоимость;
            bankruptcyEstate.Итоговая_стоимость_в_залоге.Включается.Рыночная_стоимость
                = bankruptcyEstate.Внеоборотные_активы.Стоимость_активов_в_залоге.Включается.Рыночная_стоимость
                    + bankruptcyEstate.Оборотные_активы.Стоимость_активов_в_залоге.Включается.Рыночная_стоимость;

            bankruptcyEstate.Итоговая_стоимость_в_залоге.Исключается.Балансовая_стоимость
                = bankruptcyEstate.Внеоборотные_активы.Стоимость_активов_в_залоге.Исключается.Балансовая_стоимость
                    + bankruptcyEstate.Оборотные_активы.Стоимость_активов_в_залоге.Исключается.Балансовая_стоимость;
            bankruptcyEstate.Итоговая_стоимость_в_залоге.Исключается.Рыночная_стоимость
                = bankruptcyEstate.Внеоборотные_активы.Стоимость_активов_в_залоге.Исключается.Рыночная_стоимость
                    + bankruptcyEstate.Оборотные_активы.Стоимость_активов_в_залоге.Исключается.Рыночная_стоимость;

            return bankruptcyEstate;
        }

        /// <summary>
        /// Groups are added in report order: fixed assets, intangible assets, incomplete
        /// construction, long-term investments, custom non-current groups, other non-current
        /// assets. AddGroupAndSum is given either one group, which is null when a hidden group has
        /// no items, or the list of custom groups.
        /// </summary>
        public static Активы ПолучитьВнеоборотныеАктивы(
            Dictionary<Guid, List<ItemListRow>> itemsByGroupId, IEnumerable<AssetCategoryRow> allCustomGroups)
        {
            var activeList = GetEmptyAsset();
            activeList.Наименование = EXTRAFLOATIN_ASSETS_TEXT + INCLUDING_TEXT;
            #region Внеоборотные активы, в том числе                                       
            // FixedAssets gathers rows from eight built-in group ids (see GetItemsByGroup), so
            // buildings, land, transport, equipment and similar rows all appear under one heading.
            activeList.AddGroupAndSum
                (GetDefaultGroup(itemsByGroupId, AssetGroup.FixedAssets)); // Средства производства
            activeList.AddGroupAndSum
                (GetDefaultGroup(itemsByGroupId, AssetGroup.IntangibleAssets)); // Нематериальные активы
            activeList.AddGroupAndSum
                (GetDefaultGroup(itemsByGroupId, AssetGroup.IncompleteConstruction)); // Незавершенное строительство
            activeList.AddGroupAndSum
                (GetDefaultGroup(itemsByGroupId, AssetGroup.LongInvestments)); // Долгосрочные финансовые вложения
            activeList.AddGroupAndSum
                (GetCustomGroups(itemsByGroupId, allCustomGroups, AssetsType.Extrafloating)); // Польз. вн. аквтив группа
            // Only this heading in the section is dropped when it has no items. The four built-in
            // groups above appear even when empty.
            activeList.AddGroupAndSum
                (GetDefaultGroup(itemsByGroupId, AssetGroup.ExtrafloatingOthers, hideGroupWithoutObjects: true)); // Прочие внеоборотные активы
            #endregion Внеоборотные активы
            
            return activeList;
        }
        

        /// <summary>
        /// Current-asset counterpart of ПолучитьВнеоборотныеАктивы with the same call pattern. Its
        /// order is inventories, work in progress, finished goods, cash, debtor debts, short-term
        /// investments, optional VAT, custom current groups, other current assets.
        /// </summary>
        private static Активы ПолучитьОборотныеАктивы(
            Dictionary<Guid, List<ItemListRow>> itemsByGroupId,
            IEnumerable<AssetCategoryRow> allCustomGroups,
            IEnumerable<DebtorsRow> debtorDebts)
        {
            var activeList = GetEmptyAsset();
            activeList.Наименование = FLOATING_ASSETS_TEXT + INCLUDING_TEXT;
            #region Оборотные активы, в том числе                                          
            activeList.AddGroupAndSum
                (GetDefaultGroup(itemsByGroupId, AssetGroup.Resources)); // Запасы                                              
            activeList.AddGroupAndSum
                (GetDefaultGroup(itemsByGroupId, AssetGroup.IncompleteProduction)); // Незавершенное производство                                         
            // Finished goods are hidden when no item was formatted; inventories, work in progress,
            // cash and short-term investments are always shown.
            activeList.AddGroupAndSum
                (GetDefaultGroup(itemsByGroupId, AssetGroup.FinishedProducts, hideGroupWithoutObjects: true)); // Готовая продукция                                      
            activeList.AddGroupAndSum
                (GetDefaultGroup(itemsByGroupId, AssetGroup.CashAssets)); // Денежные средства                                               
            // Debtor debts come from DeptorsDebt rows, not ItemList. GetDebtGroup never returns
            // null, so this heading appears even with no debts.
            activeList.AddGroupAndSum
                (GetDebtGroup(debtorDebts)); // Дебиторская задолженность                                         
            activeList.AddGroupAndSum
                (GetDefaultGroup(itemsByGroupId, AssetGroup.ShortInvestments)); // Краткосрочные финансовые вложения                                       
            // Не должно учитываться в формах КУ из_за уникальности учета НДС
            if (AppConfig.usersettings().ShowThumbnails)
            {
                // VAT is added only when the ShowThumbnails setting is on, and even then it is
                // dropped if it has no items.
                activeList.AddGroupAndSum
                    (GetDefaultGroup(itemsByGroupId, AssetGroup.ValueAddedTax, hideGroupWithoutObjects: true)); // НДС                                        
            }
            activeList.AddGroupAndSum
                (GetCustomGroups(itemsByGroupId, allCustomGroups, AssetsType.Floating)); //Польз. об. аквтив группа
            // Other current assets are always added, even when empty.
            activeList.AddGroupAndSum
                (GetDefaultGroup(itemsByGroupId, AssetGroup.FloatingOthers)); // Прочие оборотные активы                                 
            #endregion Оборотные активы
            
            return activeList;
        }


        #region Заполнение КМ из БД по типам групп

        /// <summary>
        /// Builds one built-in group by formatting every ItemList row that GetItemsByGroup returns
        /// for the type. The type must be one that GetItemsByGroup handles; all call sites pass
        /// such types. With hideGroupWithoutObjects set, a group with no items gives null;
        /// otherwise an empty group with its title is returned.
        /// </summary>
        private static Группа_объектов_КМ GetDefaultGroup(
            Dictionary<Guid, List<ItemListRow>> itemsByGroupId, AssetGroup itemGroupType,
            bool hideGroupWithoutObjects = false)
        {
            var defaultGroup = GetEmptyGroup();
            // For FixedAssets the rows come from several group ids, but each row is formatted with
            // the FixedAssets type. ПолучитьОбъектОсновныеСредства then checks the row's own
            // ItemGroupId to choose the name format.
            foreach (var itemListRow in GetItemsByGroup(itemsByGroupId, itemGroupType))
            {
                var item = GetItemKMByGroupType(itemListRow, itemGroupType);
                if (item != null)
                {
                    defaultGroup.AddItemAndSum(item);
                }
            }
            if (hideGroupWithoutObjects
                && !defaultGroup.Категории_объектов.Any())
            {
                return null;
            }
            // The heading is the EnumTitles title of the type, so it does not depend on any row
            // and is set only after the empty check.
            defaultGroup.SetName(EnumTitles.GetTitle(itemGroupType));
            return defaultGroup;
        }

        /// <summary>
        /// Builds the debtor debt group from every DeptorsDebt row passed in, titled with the
        /// DebtorsDebt enum title. It returns a group even when there are no rows.
        /// </summary>
        private static Группа_объектов_КМ GetDebtGroup(IEnumerable<DebtorsRow> debtorDebts)
        {
            var debtGroup = GetEmptyGroup();
            foreach (var debtRow in debtorDebts)
            {
                var item = ПолучитьОбъектДебиторскаяЗадолженность(debtRow);
                if (item != null)
                {
                    debtGroup.AddItemAndSum(item);
                }
            }
            debtGroup.SetName(EnumTitles.GetTitle(AssetGroup.DebtorsDebt));
            return debtGroup;
        }

        /// <summary>
        /// Формирование группы
        /// </summary>
        /// <param name="itemsInGroup">Строки из таблицы ItemList, относящиеся к группе</param>
        /// <param name="groupRow">Строка из таблицы ItemGroup</param>
        /// <returns>Группа КУ</returns>
        private static Группа_объектов_КМ GetCustomGroup(IEnumerable<ItemListRow> itemsInGroup, AssetCategoryRow groupRow)
        {
            var customGroup = GetEmptyGroup();
            // The custom group's GroupTypeId is mapped to a built-in AssetGroup so its rows use
            // that type's name format. A type that GetItemKMByGroupType does not handle gives null
            // items, which are skipped.
            var groupType = RecordHelper.FindAssetGroup(groupRow.GroupTypeId);
            foreach (var itemListRow in itemsInGroup)
            {                
                var item = GetItemKMByGroupType(itemListRow, groupType);
                if (item != null)
                {
                    // Each item in a custom group is given a new empty subcategory list before it
                    // is added.
                    item.Подкатегории_объектов_КМ = new List<Подкатегория_объектов_КМ>();
                    customGroup.AddItemAndSum(item);
                }
            }
            // Unlike built-in groups, a custom group is always dropped when no row produced an
            // item. The caller only adds non-null results.
            if (!customGroup.Категории_объектов.Any())
            {
                return null;
            }
            // The heading is the ItemGroup row's own Name, not an enum title.
            customGroup.SetName(groupRow.Name);
            return customGroup;
        }

        /// <summary>
        /// Returns the custom groups of one section, each built by GetCustomGroup, in the order the
        /// ItemGroup query returned them.
        /// </summary>
        private static IEnumerable<Группа_объектов_КМ> GetCustomGroups(
            Dictionary<Guid, List<ItemListRow>> itemsByGroupId, IEnumerable<AssetCategoryRow> allCustomGroups, AssetsType assetsType)
        {
            var customGroups = new List<Группа_объектов_КМ>();
            // Despite the variable name, this filters only by AssetsTypeCode equal to the
            // section's AssetsType. Pledge status is a per-row flag handled by the formatters.
            var pledgedAssetsList = allCustomGroups.Where(x => x.AssetsTypeCode == (int) assetsType);
            foreach (var groupRow in pledgedAssetsList)
            {
                // Rows are looked up by the custom group's own Id in the dictionary keyed by
                // ItemGroupId, so a custom group shows only rows filed directly under it. A group
                // with no rows is skipped before any formatting.
                var itemsInCustomGroup = itemsByGroupId.GetItemsByGroupId(groupRow.Id);
                if (itemsInCustomGroup.Any())
                {
                    var pledgedAssets = GetCustomGroup(itemsInCustomGroup, groupRow);
                    if (pledgedAssets != null)
                    {
                        customGroups.Add(pledgedAssets);
                    }
                }
            }
            // The list is empty when no custom group of this asset type produced items.
            return customGroups;
        }

        /// <summary>
        /// Maps a built-in group type to the ItemList rows to show under it, using the dictionary
        /// built once in GetBankruptcyExtate instead of querying per group.
        /// </summary>
        private static IEnumerable<ItemListRow> GetItemsByGroup(
            Dictionary<Guid, List<ItemListRow>> itemsByGroupId, AssetGroup itemGroupType)
        {
            var itemsListByGroupType = new List<ItemListRow>();
            switch (itemGroupType)
            {
                // FixedAssets concatenates eight group ids in this order, and that order becomes
                // the order of its items in the report. Rows filed under Buildings, Transport and
                // the others are therefore never shown under separate headings in the flat path.
                case AssetGroup.FixedAssets:
                    itemsListByGroupType.AddRange(itemsByGroupId.GetItemsByGroupId(RecordHelper.GetEnumGuid(AssetGroup.FixedAssets)));
                    itemsListByGroupType.AddRange(itemsByGroupId.GetItemsByGroupId(RecordHelper.GetEnumGuid(AssetGroup.Buildings)));
                    itemsListByGroupType.AddRange(itemsByGroupId.GetItemsByGroupId(RecordHelper.GetEnumGuid(AssetGroup.Constructions)));
                    itemsListByGroupType.AddRange(itemsByGroupId.GetItemsByGroupId(RecordHelper.GetEnumGuid(AssetGroup.Transport)));
                    itemsListByGroupType.AddRange(itemsByGroupId.GetItemsByGroupId(RecordHelper.GetEnumGuid(AssetGroup.Equipment)));
                    itemsListByGroupType.AddRange(itemsByGroupId.GetItemsByGroupId(RecordHelper.GetEnumGuid(AssetGroup.Others)));
                    itemsListByGroupType.AddRange(itemsByGroupId.GetItemsByGroupId(RecordHelper.GetEnumGuid(AssetGroup.LandPlot)));
                    itemsListByGroupType.AddRange(itemsByGroupId.GetItemsByGroupId(RecordHelper.GetEnumGuid(AssetGroup.InsulatedSpace)));
                    break;
                // Every remaining handled type maps one-to-one to its own enum Guid.
                case AssetGroup.IntangibleAssets:
                    itemsListByGroupType.AddRange(itemsByGroupId.GetItemsByGroupId(RecordHelper.GetEnumGuid(AssetGroup.IntangibleAssets)));
                    break;
                case AssetGroup.IncompleteConstruction:
                    itemsListByGroupType.AddRange(itemsByGroupId.GetItemsByGroupId(RecordHelper.GetEnumGuid(AssetGroup.IncompleteConstruction)));
                    break;
                case AssetGroup.LongInvestments:
                    itemsListByGroupType.AddRange(itemsByGroupId.GetItemsByGroupId(RecordHelper.GetEnumGuid(AssetGroup.LongInvestments)));
                    break;
                case AssetGroup.ExtrafloatingOthers:
                    itemsListByGroupType.AddRange(itemsByGroupId.GetItemsByGroupId(RecordHelper.GetEnumGuid(AssetGroup.ExtrafloatingOthers)));
                    break;
                case AssetGroup.Resources:
                    itemsListByGroupType.AddRange(itemsByGroupId.GetItemsByGroupId(RecordHelper.GetEnumGuid(AssetGroup.Resources)));
                    break;
                case AssetGroup.IncompleteProduction:
                    itemsListByGroupType.AddRange(itemsByGroupId.GetItemsByGroupId(RecordHelper.GetEnumGuid(AssetGroup.IncompleteProduction)));
                    break;
                case AssetGroup.FinishedProducts:
                    itemsListByGroupType.AddRange(itemsByGroupId.GetItemsByGroupId(RecordHelper.GetEnumGuid(AssetGroup.FinishedProducts)));
                    break;
                case AssetGroup.CashAssets:
                    itemsListByGroupType.AddRange(itemsByGroupId.GetItemsByGroupId(RecordHelper.GetEnumGuid(AssetGroup.CashAssets)));
                    break;
                case AssetGroup.ShortInvestments:
                    itemsListByGroupType.AddRange(itemsByGroupId.GetItemsByGroupId(RecordHelper.GetEnumGuid(AssetGroup.ShortInvestments)));
                    break;
                case AssetGroup.ValueAddedTax:
                    itemsListByGroupType.AddRange(itemsByGroupId.GetItemsByGroupId(RecordHelper.GetEnumGuid(AssetGroup.ValueAddedTax)));
                    break;
                case AssetGroup.FloatingOthers:
                    itemsListByGroupType.AddRange(itemsByGroupId.GetItemsByGroupId(RecordHelper.GetEnumGuid(AssetGroup.FloatingOthers)));
                    break;
                // Any type not listed, such as DebtorsDebt, gives null rather than an empty list,
                // which is why GetDefaultGroup is only called with the types above.
                default:
                    return null;
            }
            return itemsListByGroupType;
        }

        /// <summary>
        /// Возвращает объект КМ в зависимости от группы объектов
        /// </summary>
        /// <param name="itemListRow">Строка таблицы ItemList</param>
        /// <param name="itemGroupType">Группа объектов</param>
        /// <returns>Объект</returns>
        private static Категория_объектов_КМ GetItemKMByGroupType(ItemListRow itemListRow, AssetGroup itemGroupType)
        {
            // Picks the name formatter for a row. The eight fixed-asset types share one formatter
            // and the other types map one-to-one. Unlisted types return null, and both callers
            // drop null items.
            switch (itemGroupType)
            {
                case AssetGroup.Buildings:
                case AssetGroup.Constructions:
                case AssetGroup.Transport:
                case AssetGroup.Equipment:
                case AssetGroup.Others:
                case AssetGroup.FixedAssets:
                case AssetGroup.LandPlot:
                case AssetGroup.InsulatedSpace:
                    return ПолучитьОбъектОсновныеСредства(itemListRow);
                case AssetGroup.IntangibleAssets:
                    return ПолучитьОбъектНематериальныеАктивы(itemListRow);
                case AssetGroup.IncompleteConstruction:
                    return ПолучитьОбъектНезавершенноеСтроительство(itemListRow);
                case AssetGroup.LongInvestments:
                    return ПолучитьОбъектДолгосрочныеФинансовыеВложения(itemListRow);
                case AssetGroup.ExtrafloatingOthers:
                    return ПолучитьОбъектПрочиеВнеоборотныеАктивы(itemListRow);
                case AssetGroup.Resources:
                    return ПолучитьОбъектЗапасы(itemListRow);
                case AssetGroup.IncompleteProduction:
                    return ПолучитьОбъектНезавершенноеПроизводство(itemListRow);
                case AssetGroup.FinishedProducts:
                    return ПолучитьОбъектГотоваяПродукция(itemListRow);
                case AssetGroup.CashAssets:
                    return ПолучитьОбъектДенежныеСредства(itemListRow);
                case AssetGroup.ShortInvestments:
                    return ПолучитьОбъектКраткосрочныеФинансовыеВложения(itemListRow);
                case AssetGroup.ValueAddedTax:
                    return ПолучитьОбъектНДС(itemListRow);
                case AssetGroup.FloatingOthers:
                    return ПолучитьОбъектПрочиеОборотныеАктивы(itemListRow);
                default:
                    return null;
            }
        }

        /// <summary>
        /// Возвращает объект только с именем и значением суммы
        /// </summary>
        /// <param name="itemListRow">Строка из результата select</param>
        /// <returns>КМ только с именем</returns>
        private static Категория_объектов_КМ GetItemKMWithName(ItemListRow itemListRow)
        {
            // Simplest format: the row name, the pledge suffix when IsPledged is set, and the
            // sums.
            var categoryKM = GetEmptyItem();
            categoryKM.Наименование_категории = itemListRow.Name;
            if (itemListRow.IsPledged)
            {
                categoryKM.Наименование_категории += IS_IN_PLEDGE_TEXT;
            }
            // All three formatters call SetSum on the row in the same way, so they differ only in
            // how the name is built.
            categoryKM.SetSum(itemListRow);
            return categoryKM;
        }

        /// <summary>
        /// Возвращает объект с именем с годом выпуска и значением суммы
        /// </summary>
        /// <param name="itemListRow">Строка из результата select</param>
        /// <returns>КМ с именем и годом выпуска</returns>
        private static Категория_объектов_КМ GetItemKMWithNameYearQuantity(ItemListRow itemListRow)
        {
            var categoryKM = GetEmptyItem();
            var nameKM = new StringBuilder();
            nameKM.Append(itemListRow.Name);
            // The production year is appended only when it is present and nonzero.
            if (!itemListRow.IsProductionYearNull() && itemListRow.ProductionYear != 0)
            {
                nameKM.AppendFormat(", год выпуска: {0}", itemListRow.ProductionYear);
            }
            // Quantity is appended only when present and nonzero, and the unit only together with
            // a quantity. For example, name "Трактор", Quantity 3, MeasureUnit "шт" and IsPledged
            // give "Трактор, количество: 3 шт (находится в залоге)".
            if (!itemListRow.IsQuantityNull() && itemListRow.Quantity != 0)
            {
                nameKM.AppendFormat(", количество: {0}", itemListRow.Quantity);

                if (!itemListRow.IsMeasureUnitNull() && itemListRow.MeasureUnit != null)
                {
                    nameKM.AppendFormat(" {0}", itemListRow.MeasureUnit);
                }
            }
            if (itemListRow.IsPledged)
            {
                nameKM.Append(IS_IN_PLEDGE_TEXT);
            }
            categoryKM.Наименование_категории = nameKM.ToString();
            categoryKM.SetSum(itemListRow);
            return categoryKM;
        }

        /// <summary>
        /// Возвращает объект с именем, значение суммы, кадастровый номер, назначение, площадь, адрес
        /// </summary>
        /// <param name="itemListRow">Строка из результата select</param>
        /// <returns>КМ с именем, кадастровым номером, назначением, площадью, адресом</returns>
        private static Категория_объектов_КМ GetItemKMWithNameKadastrApointSquareAddress(ItemListRow itemListRow)
        {
            var categoryKM = GetEmptyItem();
            var nameKM = new StringBuilder();
            nameKM.Append(itemListRow.Name);
            // PropertyInfo is parsed only when it is present and non-empty; otherwise the name
            // stays as the plain row name plus the pledge suffix.
            if (!itemListRow.IsPropertyInfoNull() && !string.IsNullOrEmpty(itemListRow.PropertyInfo))
            {
                try
                {
                    // PropertyInfo holds JSON for RealEstateInfo. Each non-empty field is appended
                    // in a fixed order: cadastral number, purpose, area, address.
                    var jObject = Newtonsoft.Json.JsonConvert.DeserializeObject<RealEstateInfo>(itemListRow.PropertyInfo);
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
                        // The area is appended without a leading comma. For example, "Склад" with
                        // an area of 120 and no other fields gives "Склад площадь 120 кв.м.".
                        nameKM.AppendFormat(" площадь {0} кв.м.", jObject.SquareObject);
                    }
                    if (!string.IsNullOrEmpty(jObject.Address))
                    {
                        nameKM.AppendFormat(", адрес: {0}", jObject.Address);
                    }
                }
                catch (Exception e)
                {
                    // A parse error, or a JSON "null" that leaves jObject null, is logged and
                    // swallowed. Text appended before the failure stays in the name, and the item
                    // is still built with its pledge suffix and sums.
                    _log.Error("Произошла ошибка при получении данных объекта из json.", e);
                }
            }
            if (itemListRow.IsPledged)
            {
                nameKM.Append(IS_IN_PLEDGE_TEXT);
            }
            categoryKM.Наименование_категории = nameKM.ToString();
            categoryKM.SetSum(itemListRow);
            return categoryKM;
        }

        /// <summary>
        /// Rows filed directly under Buildings, Constructions, LandPlot or InsulatedSpace get the
        /// real-estate format. Other fixed-asset rows get the year and quantity format: Transport,
        /// Equipment, Others, FixedAssets itself, and rows reached through a custom group, whose
        /// ItemGroupId is that group's own Id.
        /// </summary>
        private static Категория_объектов_КМ ПолучитьОбъектОсновныеСредства(ItemListRow itemListRow)
        {
            if (itemListRow.ItemGroupId == RecordHelper.GetEnumGuid(AssetGroup.Buildings)
                || itemListRow.ItemGroupId == RecordHelper.GetEnumGuid(AssetGroup.Constructions)
                || itemListRow.ItemGroupId == RecordHelper.GetEnumGuid(AssetGroup.LandPlot)
                || itemListRow.ItemGroupId == RecordHelper.GetEnumGuid(AssetGroup.InsulatedSpace))
            {
                return GetItemKMWithNameKadastrApointSquareAddress(itemListRow);
            }
            return GetItemKMWithNameYearQuantity(itemListRow);
        }

        /// <summary>
        /// The wrappers below only choose a formatter. Intangible assets, incomplete construction,
        /// long-term and short-term investments, cash and VAT use the name-only format. Other
        /// non-current assets, inventories, work in progress, finished goods and other current
        /// assets use the name with year and quantity.
        /// </summary>
        private static Категория_объектов_КМ ПолучитьОбъектНематериальныеАктивы(ItemListRow itemListRow)
        {
            return GetItemKMWithName(itemListRow);
        }

        private static Категория_объектов_КМ ПолучитьОбъектНезавершенноеСтроительство(ItemListRow itemListRow)
        {
            return GetItemKMWithName(itemListRow);
        }

        private static Категория_объектов_КМ ПолучитьОбъектДолгосрочныеФинансовыеВложения(ItemListRow itemListRow)
        {
            return GetItemKMWithName(itemListRow);
        }

        private static Категория_объектов_КМ ПолучитьОбъектПрочиеВнеоборотныеАктивы(ItemListRow itemListRow)
        {
            return GetItemKMWithNameYearQuantity(itemListRow);
        }

        private static Категория_объектов_КМ ПолучитьОбъектЗапасы(ItemListRow itemListRow)
        {
            return GetItemKMWithNameYearQuantity(itemListRow);
        }

        private static Категория_объектов_КМ ПолучитьОбъектНезавершенноеПроизводство(ItemListRow itemListRow)
        {
            return GetItemKMWithNameYearQuantity(itemListRow);
        }

        private static Категория_объектов_КМ ПолучитьОбъектГотоваяПродукция(ItemListRow itemListRow)
        {
            return GetItemKMWithNameYearQuantity(itemListRow);
        }

        private static Категория_объектов_КМ ПолучитьОбъектДенежныеСредства(ItemListRow itemListRow)
        {
            return GetItemKMWithName(itemListRow);
        }

        private static Категория_объектов_КМ ПолучитьОбъектКраткосрочныеФинансовыеВложения(ItemListRow itemListRow)
        {
            return GetItemKMWithName(itemListRow);
        }

        private static Категория_объектов_КМ ПолучитьОбъектНДС(ItemListRow itemListRow)
        {
            return GetItemKMWithName(itemListRow);
        }

        private static Категория_объектов_КМ ПолучитьОбъектПрочиеОборотныеАктивы(ItemListRow itemListRow)
        {
            return GetItemKMWithNameYearQuantity(itemListRow);
        }

        /// <summary>
        /// Заполняем элемент "Дебиторской задолженность"
        /// </summary>
        /// <param name="debtRow">Элемент "Дебиторской задолженности"</param>
        /// <returns>Возвращает объект КМ с именем дебиторской задолженности</returns>
        private static Категория_объектов_КМ ПолучитьОбъектДебиторскаяЗадолженность(DebtorsRow debtRow)
        {
            // A debtor debt item is named by the row's Code alone, with no pledge suffix, and its
            // sums come from SetSum applied to the DebtorsRow.
            var categoryKM = GetEmptyItem();
            categoryKM.Наименование_категории = debtRow.Code;
            categoryKM.SetSum(debtRow);
            return categoryKM;
        }

        #region Заполнение моделей нулями
        
        /// <summary>
        /// The empty builders create every list and cost object up front. Group and item additions
        /// and the totals in GetBankruptcyExtate therefore always have existing objects to write
        /// into, and callers set the names afterwards.
        /// </summary>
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

        /// <summary>
        /// Each call creates two new cost objects, so no two models share one, and adding to one
        /// total never changes another.
        /// </summary>
        private static СведенияОСтоимости GetEmptySum()
        {
            return new СведенияОСтоимости
            {
                Включается = new СтоимостьОбъекта(),
                Исключается = new СтоимостьОбъекта()
            };
        }
        #endregion

        #endregion Заполнение КМ из БД по типам групп

        #region Выборка объектов из БД

        /// <summary>
        /// Loads the custom ItemGroup rows visible to this procedure. The flat path then splits
        /// them by asset type.
        /// </summary>
        private static IEnumerable<AssetCategoryRow> GetCustomGroupsByManProcId(Guid manProcId)
        {
            try
            {
                // Each query method creates its adapter on the shared
                // DbConnectionManager.Connection passed by ref. It replaces the select text, adds
                // @manproc_id as a Guid parameter, and only then calls Fill.
                var groupsDA = new ItemQueryAdapter(ref DbConnectionManager.Connection);
                groupsDA.DataAdapter.SelectCommand.CommandText = GetGroupsByManProcIdCommandText();
                DbAdapterHelper.AddParameter(groupsDA.DataAdapter.SelectCommand, "@manproc_id", manProcId, DbType.Guid);
                var groupsTable = new ItemGroup();
                groupsDA.DataAdapter.Fill(groupsTable);
                return groupsTable.AssetCategory.ToList();
            }
            catch (Exception e)
            {
              // Any failure, including one during Fill, is rethrown as DataAccessException with
              // the original exception inside, so building the report stops.
              throw new DataAccessException("Произошла ошибка при получении пользовательских групп КМ", e);
            }            
        }

        private static string GetGroupsByManProcIdCommandText()
        {
            var selectCommand = new StringBuilder();
            selectCommand.Append("SELECT * ");
            selectCommand.Append("FROM ItemGroup ");
            // Keeps groups that are custom, are not personal-property groups and have showall
            // false. It includes both global groups (manproc_id null) and groups belonging to this
            // procedure.
            selectCommand.Append("WHERE showall = false AND is_personal_property_group = false AND iscustom = true AND (manproc_id is null OR manproc_id = @manproc_id)");
            return selectCommand.ToString();
        }

        /// <summary>
        /// Список элементов ItemList для выбранного КУ
        /// </summary>
        /// <param name="manProcId">Id процедуры</param>
        /// <returns>Таблица с элементами</returns>
        private static IEnumerable<ItemListRow> GetItemListByManProcId(Guid manProcId)
        {
            try
            {
                // Same query pattern as GetCustomGroupsByManProcId, filling the ItemList table of
                // a DebtAccount set.
                var itemListDa = new ItemCommandSet(ref DbConnectionManager.Connection);
                itemListDa.DataAdapter.SelectCommand.CommandText = GetItemListByManProcIdCommandText();
                DbAdapterHelper.AddParameter(itemListDa.DataAdapter.SelectCommand, "@manproc_id", manProcId, DbType.Guid);
                var itemListTable = new DebtAccount();
                itemListDa.DataAdapter.Fill(itemListTable);
                return itemListTable.ItemList.ToList();
            }
            catch (Exception e)
            {
                throw new DataAccessException("Произошла ошибка при получении объектов КМ", e);
            }
        }
        private static string GetItemListByManProcIdCommandText()
        {
            var selectCommand = new StringBuilder();
            selectCommand.Append("SELECT * ");
            selectCommand.Append("FROM ItemList ");
            // Personal items are excluded, and only rows of this procedure are read. These rows
            // are the only source for built-in and custom groups.
            selectCommand.Append("WHERE is_personal = false AND manproc_id = @manproc_id");
            return selectCommand.ToString();
        }

        /// <summary>
        /// Дебиторская задолженность
        /// </summary>
        /// <param name="manProcId">Id процедуры</param>
        /// <returns>Строки дебиторской задолженности</returns>
        private static IEnumerable<DebtorsRow> GetDebtorDebtsByManProcId(Guid manProcId)
        {
            try
            {
                // Same query pattern, filling the Debtors table of a DebtorsDataSet.
                var debortDebtDa = new DebtDataAccess(ref DbConnectionManager.Connection);
                debortDebtDa.DataAdapter.SelectCommand.CommandText = GetDebtorDebtsByManProcIdCommandText();
                DbAdapterHelper.AddParameter(debortDebtDa.DataAdapter.SelectCommand, "@manproc_id", manProcId, DbType.Guid);
                DebtorsDataSet debortDebtTable = new DebtorsDataSet();
                debortDebtDa.DataAdapter.Fill(debortDebtTable);
                return debortDebtTable.Debtors.ToList();
            }
            catch (Exception e)
            {
                // Errors here abort the flat path just like the other two queries.
                throw new DataAccessException("Произошла ошибка при получении дебиторской задолженности", e);
            }
        }

        private static string GetDebtorDebtsByManProcIdCommandText()
        {
            var selectCommand = new StringBuilder();
            selectCommand.Append("SELECT * ");
            selectCommand.Append("FROM DeptorsDebt ");
            // Debts flagged not_included are left out, so every returned row becomes an item in
            // the debtor debt group.
            selectCommand.Append("WHERE manproc_id = @manproc_id AND not_included = false");
            return selectCommand.ToString();
        }

        #endregion Выборка элементов из БД
    }
}
