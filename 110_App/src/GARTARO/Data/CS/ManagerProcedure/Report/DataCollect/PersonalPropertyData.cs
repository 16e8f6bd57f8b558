/*
 * Builds the citizen property section of the procedure report (ИмуществоГражданина) from the
 * personal property items stored for the procedure. Collect loads the property groups and items
 * through PersonalPropertyService and drops debtors-debt items marked NotIncluded. It splits the
 * rest with MortgageeChecker.HasMortgagee into pledged and unpledged sets. Each set is walked
 * group by group in ReportOrderBy order, giving one category per group that has items, with
 * included and excluded prices per item, and then totals over that set. GetCurrencyTitle reads
 * each item's ItemInfo JSON and serves both as the per-item currency label and as the filter that
 * keeps foreign-currency items out of the totals.
 */
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using App.Data4;
using App.Formats2;
using App.Mail.Tracking;
using CreditorRegistry;
using Dialogs2;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Domain.PersonalProperty;
using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;
using System;
using System.Collections.Generic;
using System.Linq;

namespace GARTARO.Data.CS.ManagerProcedure.Report.DataCollect
{
    /// <summary>
    /// Holds no instance state: Collect is the entry point, and the static logger is used only by
    /// GetCurrencyTitle.
    /// </summary>
    public class PersonalPropertyData
    {
        private static readonly ILog _log = LogManager.GetLogger(typeof(PersonalPropertyData));

        /// <summary>
        /// Returns a fully populated object: both category lists are created even when empty and
        /// both totals are always replaced, so callers get no null lists or totals. Items are
        /// loaded by manProcRow.IdentifierValue4.
        /// </summary>
        public static ИмуществоГражданина Collect(ManagerProcedureDataSet.ManagerProcedureRow manProcRow)
        {
            PersonalPropertyService lPersonalPropertyDao = new PersonalPropertyService(DbConnectionManager.Connection, new Guid());
            // IsEnabled returns the property groups that serve as report categories; a group with
            // no matching items produces no category.
            var lPersonalPropertyGroupList = lPersonalPropertyDao.IsEnabled();

            // Renames the group for RecordHelper.AssetKind.OtherSecurities before the list is
            // ordered, so its category shows this fixed title. First throws
            // InvalidOperationException if no loaded group has that id.
            lPersonalPropertyGroupList.First(x => x.GroupId == RecordHelper.GetEnumGuid(RecordHelper.AssetKind.OtherSecurities)).Title = "Ценные бумаги";

            // This order sets the category order in both the pledged and unpledged sections.
            var groupPersonalPropertyItemList = lPersonalPropertyGroupList.OrderBy(g => g.ReportOrderBy).ToList();

            var lPersonalPropertyItemsList = lPersonalPropertyDao.GetItems(manProcRow.IdentifierValue4).ToList();
            var personalPropertyItemListAfterCitizenDebt = new List<PersonalPropertyItem>();

            // An item of the debtors-debt group is skipped when its ItemInfo JSON, read as
            // DebtorsDebtItem, has NotIncluded set. Every other item is kept whatever its group,
            // and the JSON is parsed only for that group.
            foreach (var debtItem in lPersonalPropertyItemsList)
            {
                if ((debtItem.GroupId == GroupIds.DebtorsDebtGroupId && JsonConvert.DeserializeObject<DebtorsDebtItem>(debtItem.ItemInfo).NotIncluded))
                    continue;

                personalPropertyItemListAfterCitizenDebt.Add(debtItem);

            }

            // The zero totals here are placeholders that give the object a complete shape; both
            // are overwritten after their categories are built.
            ИмуществоГражданина personalProperty = new ИмуществоГражданина
            {
                Объекты_в_залоге = new List<Категория_объектов_ИГ>(),
                Итоговая_стоимость_в_залоге = new СведенияОСтоимостиИГ
                {
                    Включается = new СтоимостьОбъектаИГ
                    {
                        Стоимость_от_АУ = 0.00,
                        Стоимость_от_оценщика = 0.00
                    },
                    Исключается = new СтоимостьОбъектаИГ
                    {
                        Стоимость_от_АУ = 0.00,
                        Стоимость_от_оценщика = 0.00
                    }
                },
                Объекты_не_в_залоге = new List<Категория_объектов_ИГ>(),
                Итоговая_стоимость_не_в_залоге = new СведенияОСтоимостиИГ
                {
                    Включается = new СтоимостьОбъектаИГ
                    {
                        Стоимость_от_АУ = 0.00,
                        Стоимость_от_оценщика = 0.00
                    },
                    Исключается = new СтоимостьОбъектаИГ
                    {
                        Стоимость_от_АУ = 0.00,
                        Стоимость_от_оценщика = 0.00
                    }
                },

            };

            // Pledged items are those for which HasMortgagee is true; the unpledged set below uses
            // the negated test, so every kept item lands in exactly one section.
            var onDepositeItemsList = personalPropertyItemListAfterCitizenDebt.Where(i => MortgageeChecker.HasMortgagee(i)).ToList();

            groupPersonalPropertyItemList.ForEach(g =>
            {
                // Items are matched to groups by GroupId. An item whose GroupId matches no loaded
                // group appears in no category but is still counted in the totals, which sum the
                // whole set.
                var groupItemList = onDepositeItemsList.Where(i => i.GroupId == g.GroupId).ToList();

                if (groupItemList.Count > 0)
                {
                    var cat = new Категория_объектов_ИГ
                    {
                        Наименование = g.Title,
                        Список_объектов = new List<Объект_ИГ>()
                    };

                    groupItemList.ForEach(i =>
                    {
                        var obj = new Объект_ИГ()
                        {
                            Наименование_объекта = i.ReportString,
                            Сведения_о_стоимости = new СведенияОСтоимостиИГ()
                            {
                                Валюта = GetCurrencyTitle(i)
                            },
                            Подгруппа = PersonalPropertyFormatter.GetGroupedValue(i, g)
                        };

                        // Each item puts its prices on exactly one side. Excluded items fill
                        // Исключается and get zeros in Включается, others the reverse. For
                        // example, an item that is not excluded, with PriceByManager 500 and
                        // PriceByAppraisal 450, shows 500/450 under Включается and 0/0 under
                        // Исключается.
                        if (i.IsExcluded)
                        {
                            obj.Сведения_о_стоимости.Исключается = new СтоимостьОбъектаИГ
                            {
                                Стоимость_от_АУ = i.PriceByManager,
                                Стоимость_от_оценщика = i.PriceByAppraisal
                            };
                            obj.Сведения_о_стоимости.Включается = new СтоимостьОбъектаИГ
                            {
                                Стоимость_от_АУ = 0.00,
                                Стоимость_от_оценщика = 0.00
                            };
                        }
                        else
                        {
                            obj.Сведения_о_стоимости.Исключается = new СтоимостьОбъектаИГ
                            {
                                Стоимость_от_АУ = 0.00,
                                Стоимость_от_оценщика = 0.00
                            };
                            obj.Сведения_о_стоимости.Включается = new СтоимостьОбъектаИГ
                            {
                                Стоимость_от_АУ = i.PriceByManager,
                                Стоимость_от_оценщика = i.PriceByAppraisal
                            };

                        }
                        cat.Список_объектов.Add(obj);
                    });
                    personalProperty.Объекты_в_залоге.Add(cat);
                }
            });

            // Totals sum only items whose GetCurrencyTitle is empty: no valuta key, a value equal
            // to _VALUTA_TITLE_RUB, or unreadable ItemInfo. Items in another currency are listed
            // in categories but left out of these sums. For example, included items priced 100 in
            // the base currency and 50 in another currency give Стоимость_от_АУ 100.
            personalProperty.Итоговая_стоимость_в_залоге = new СведенияОСтоимостиИГ
            {
                Включается = new СтоимостьОбъектаИГ
                {
                    Стоимость_от_АУ = onDepositeItemsList.Where(i => !i.IsExcluded && GetCurrencyTitle(i) == String.Empty).Sum(i => i.PriceByManager),
                    Стоимость_от_оценщика = onDepositeItemsList.Where(i => !i.IsExcluded && GetCurrencyTitle(i) == String.Empty).Sum(i => i.PriceByAppraisal),
                },
                Исключается = new СтоимостьОбъектаИГ
                {
                    Стоимость_от_АУ = onDepositeItemsList.Where(i => i.IsExcluded && GetCurrencyTitle(i) == String.Empty).Sum(i => i.PriceByManager),
                    Стоимость_от_оценщика = onDepositeItemsList.Where(i => i.IsExcluded && GetCurrencyTitle(i) == String.Empty).Sum(i => i.PriceByAppraisal),
                }
            };

            // The unpledged set is the complement of onDepositeItemsList within the kept items.
            var notOnDepositeItemsList = personalPropertyItemListAfterCitizenDebt.Where(i => !MortgageeChecker.HasMortgagee(i)).ToList();

            // Mirrors the pledged loop step for step, but adds its categories to
            // Объекты_не_в_залоге.
            groupPersonalPropertyItemList.ForEach(g =>
            {
                var groupItemList = notOnDepositeItemsList.Where(i => i.GroupId == g.GroupId).ToList();

                if (groupItemList.Count > 0)
                {
                    var cat = new Категория_объектов_ИГ
                    {
                        Наименование = g.Title,
                        Список_объектов = new List<Объект_ИГ>()
                    };

                    groupItemList.ForEach(i =>
                    {
                        var obj = new Объект_ИГ()
                        {
                            Наименование_объекта = i.ReportString,
                            Сведения_о_стоимости = new СведенияОСтоимостиИГ()
                            {
                                Валюта = GetCurrencyTitle(i)
                            },
                            Подгруппа = PersonalPropertyFormatter.GetGroupedValue(i, g)
                        };

                        if (i.IsExcluded)
                        {
                            obj.Сведения_о_стоимости.Исключается = new СтоимостьОбъектаИГ
                            {
                                Стоимость_от_АУ = i.PriceByManager,
                                Стоимость_от_оценщика = i.PriceByAppraisal
                            };
                            obj.Сведения_о_стоимости.Включается = new СтоимостьОбъектаИГ
                            {
                                Стоимость_от_АУ = 0.00,
                                Стоимость_от_оценщика = 0.00
                            };
                        }
                        else
                        {
                            obj.Сведения_о_стоимости.Исключается = new СтоимостьОбъектаИГ
                            {
                                Стоимость_от_АУ = 0.00,
                                Стоимость_от_оценщика = 0.00
                            };   
                            obj.Сведения_о_стоимости.Включается = new СтоимостьОбъектаИГ
                            {
                                Стоимость_от_АУ = i.PriceByManager,
                                Стоимость_от_оценщика = i.PriceByAppraisal
                            };
                            
                        }
                        cat.Список_объектов.Add(obj);
                    });
                    personalProperty.Объекты_не_в_залоге.Add(cat);
                }
            });

            // Applies the same base-currency rule as the pledged totals, over the unpledged set.
            personalProperty.Итоговая_стоимость_не_в_залоге = new СведенияОСтоимостиИГ
            {
                Включается = new СтоимостьОбъектаИГ
                {
                    Стоимость_от_АУ = notOnDepositeItemsList.Where(i => !i.IsExcluded && GetCurrencyTitle(i) == String.Empty).Sum(i => i.PriceByManager),
                    Стоимость_от_оценщика = notOnDepositeItemsList.Where(i => !i.IsExcluded && GetCurrencyTitle(i) == String.Empty).Sum(i => i.PriceByAppraisal),
                },
                Исключается = new СтоимостьОбъектаИГ
                {
                    Стоимость_от_АУ = notOnDepositeItemsList.Where(i => i.IsExcluded && GetCurrencyTitle(i) == String.Empty).Sum(i => i.PriceByManager),
                    Стоимость_от_оценщика = notOnDepositeItemsList.Where(i => i.IsExcluded && GetCurrencyTitle(i) == String.Empty).Sum(i => i.PriceByAppraisal),
                }
            };

            return personalProperty;
        }

        /// <summary>
        /// Currency value that counts as the base currency; items with it get an empty currency
        /// title.
        /// </summary>
        private const string _VALUTA_TITLE_RUB = "Рубль";
          
        /// <summary>
        /// Returns the item's currency title, or an empty string when ItemInfo has no valuta key,
        /// its value equals _VALUTA_TITLE_RUB, or parsing throws. Each call reparses the JSON: once
        /// per item for the label and up to four more times per item in each section's totals.
        /// </summary>
        private static string GetCurrencyTitle (PersonalPropertyItem ppi)
        {
            string valutaStr = string.Empty;

            try
            {
                // Values are read as object and turned to text with ToString, so a non-string JSON
                // value is compared in its text form.
                var data = JsonConvert.DeserializeObject<Dictionary<string, object>>(ppi.ItemInfo);

                if (data.ContainsKey("valuta"))
                {
                    var valuta = data["valuta"].ToString();

                    if (valuta != _VALUTA_TITLE_RUB)
                    {
                        valutaStr = valuta;
                    }
                }
            }
            catch (Exception ex)
            {
                // The error is logged and swallowed, so a bad ItemInfo makes the item count as
                // base currency instead of failing the whole report.
                _log.ErrorFormat("Ошибка при получении валюты для денежных средств и счетов: {0}", ex);
            }
            return valutaStr;
        }
    }
}
