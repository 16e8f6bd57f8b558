/*
 * Builds the citizen-property section of a manager procedure report from the personal property
 * items stored for one procedure. Collect loads property groups and items through
 * PersonalPropertyController and drops receivable items whose JSON is marked NotIncluded. It
 * splits the rest by MortgageChecker.IsPledged into pledged and non-pledged halves, grouped into
 * categories in ReportOrderBy order. Each object's prices go into either its included or its
 * excluded slot, and per-half totals are summed. GetValute reads a currency name from an item's
 * JSON, and the totals add only items for which it returns an empty string.
 */
using System.Collections.Generic;
using System.Linq;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Data;
using OBVEVO.Domain.PersonalProperty;
using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using GARTARO.PersonalProperty.Core;
using static OBVEVO.Data.ManagerProcedureDS;
using App.Contacts;
using BankStatementImport;

namespace GARTARO.Data.CS.ManagerProcedure.Report.DataCollect
{
    /// <summary>
    /// Stateless static helper; the only shared member is the logger used by GetValute.
    /// </summary>
    public class PersonalPropertyData
    {
        #region Поля

        /// <summary>
        /// Currency treated as the home one: GetValute returns an empty string instead of this
        /// name, so such items count toward the totals.
        /// </summary>
        private const string RUBLE = "Рубль";

        private static readonly ILog Log = LogManager.GetLogger(typeof (PersonalPropertyData));
        #endregion

        #region Методы

        /// <summary>
        /// Заполнение сведения об имуществе гражданина.
        /// </summary>
        /// <param name="manProcRow"> Строка таблицы процедуры.</param>
        /// <returns> Сведения об имуществе гражданина.</returns>
        public static ИмуществоГражданина Collect(ManagerProcedureRow manProcRow)
        {
            // Groups and items come from the same controller over the shared DB.g_Connection.
            var personalPropertyController = new PersonalPropertyController(DB.g_Connection);
            var lstPersonalPropertyGroup = personalPropertyController.GetPersonalPropertyGroups();

            // First throws InvalidOperationException if no group has the OtherSecurities id, so
            // Collect fails without that system group. The title is changed on the loaded group
            // object, which is why the category for it carries this name in the report.
            lstPersonalPropertyGroup.First(k => k.GroupId == DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.OtherSecurities)).Title = "Ценные бумаги";
            // OrderBy is stable, so groups with equal ReportOrderBy keep the order the controller
            // returned them in.
            var lstSortedPersonalPropertyGroup = lstPersonalPropertyGroup.OrderBy(group => group.ReportOrderBy).ToList();

            var personalProperties = personalPropertyController.GetPersonalPropertyList(manProcRow.manproc_id).ToList();

            // Holds every item except receivables flagged NotIncluded; both halves below are cut
            // from this list.
            var personalPropertiesWithoutDzhin = new List<PersonalPropertyItem>();
            foreach (var personalPropertyItem in personalProperties)
            {
                if (personalPropertyItem.GroupId == PersonalPropertyGroupsHelper.ACCOUNTS_RECEIVABLE_GROUP)
                {
                    // Only receivable items are parsed here, and unlike GetValute nothing is
                    // caught, so malformed ItemInfo on such an item aborts Collect.
                    var debtItemJson = JsonConvert.DeserializeObject<DebtorsDebtItem>(personalPropertyItem.ItemInfo);
                    if (debtItemJson.NotIncluded)
                    {
                        continue;
                    }
                }
                personalPropertiesWithoutDzhin.Add(personalPropertyItem);
            }
            
            // The zero totals set here only stand until each half is built; both total blocks are
            // replaced after their category pass.
            var result = new ИмуществоГражданина()
            {
                Объекты_в_залоге = new List<Категория_объектов_ИГ>(),
                Итоговая_стоимость_в_залоге = new СведенияОСтоимостиИГ()
                {
                    Включается = new СтоимостьОбъектаИГ {Стоимость_от_АУ = 0, Стоимость_от_оценщика = 0},
                    Исключается = new СтоимостьОбъектаИГ {Стоимость_от_АУ = 0, Стоимость_от_оценщика = 0}
                },
                Объекты_не_в_залоге = new List<Категория_объектов_ИГ>(),
                Итоговая_стоимость_не_в_залоге = new СведенияОСтоимостиИГ()
                {
                    Включается = new СтоимостьОбъектаИГ {Стоимость_от_АУ = 0, Стоимость_от_оценщика = 0},
                    Исключается = new СтоимостьОбъектаИГ {Стоимость_от_АУ = 0, Стоимость_от_оценщика = 0}
                }
            };

            // в залоге
            List<PersonalPropertyItem> propertyInPledge = personalPropertiesWithoutDzhin.Where(item => MortgageChecker.IsPledged(item)).ToList();
            // A group with no pledged items yields no category, so with no pledged property
            // Объекты_в_залоге stays an empty list.
            lstSortedPersonalPropertyGroup.ForEach(group =>
            {
                var propertyFromGroup = propertyInPledge.Where(p => p.GroupId == group.GroupId).ToList();

                if (propertyFromGroup.Count > 0)
                {
                    var category = new Категория_объектов_ИГ()
                    {
                        Наименование = group.Title,
                        Список_объектов = new List<Объект_ИГ>()
                    };

                    propertyFromGroup.ForEach(p =>
                        {
                            // Валюта is empty for rubles, for items without a "valuta" key, and
                            // for items whose JSON cannot be read.
                            var property = new Объект_ИГ()
                            {
                                Наименование_объекта = p.ReportString,
                                Сведения_о_стоимости = new СведенияОСтоимостиИГ(){
                                    Валюта = GetValute(p)
                                },
                                Подгруппа = PropertyGroupNames.GetSubgroupName(p, group)
                            };

                            // проверка включено объект либо нет
                            if (p.IsExcluded)
                            {
                                // Example: an excluded item with PriceByManager 100 and
                                // PriceByAppraisal 120 gets Исключается {100, 120} and Включается
                                // {0, 0}; an included one gets the mirror image.
                                property.Сведения_о_стоимости.Исключается = new СтоимостьОбъектаИГ { Стоимость_от_АУ = p.PriceByManager, Стоимость_от_оценщика = p.PriceByAppraisal };
                                property.Сведения_о_стоимости.Включается = new СтоимостьОбъектаИГ { Стоимость_от_АУ = 0, Стоимость_от_оценщика = 0 };
                            }
                            else
                            {
                                property.Сведения_о_стоимости.Исключается = new СтоимостьОбъектаИГ { Стоимость_от_АУ = 0, Стоимость_от_оценщика = 0 };
                                property.Сведения_о_стоимости.Включается = new СтоимостьОбъектаИГ { Стоимость_от_АУ = p.PriceByManager, Стоимость_от_оценщика = p.PriceByAppraisal };
                            }
                            category.Список_объектов.Add(property);
                        });

                    result.Объекты_в_залоге.Add(category);
                }
            });

            // Only items whose GetValute result is empty are summed, so foreign-currency amounts
            // appear on their objects but not in the total. Example: included pledged items of 500
            // in rubles and 200 in another currency give Включается.Стоимость_от_АУ = 500. Each of
            // the four queries parses every item's JSON again.
            result.Итоговая_стоимость_в_залоге = new СведенияОСтоимостиИГ()
            {
                Включается = new СтоимостьОбъектаИГ
                {
                    Стоимость_от_АУ = propertyInPledge.Where(d =>  !d.IsExcluded && GetValute(d) == string.Empty).Sum(p => p.PriceByManager),
                    Стоимость_от_оценщика = propertyInPledge.Where(d => !d.IsExcluded && GetValute(d) == string.Empty).Sum(p => p.PriceByAppraisal)
                },
                Исключается = new СтоимостьОбъектаИГ
                {
                    Стоимость_от_АУ = propertyInPledge.Where(d => d.IsExcluded && GetValute(d) == string.Empty).Sum(p => p.PriceByManager),
                    Стоимость_от_оценщика = propertyInPledge.Where(d => d.IsExcluded && GetValute(d) == string.Empty).Sum(p => p.PriceByAppraisal)
                },
            };

            // не в залоге
            var propertyNotInPledge = personalPropertiesWithoutDzhin.Where(item => !MortgageChecker.IsPledged(item)).ToList();
            // Mirrors the pledged pass over items for which IsPledged is false, filling
            // Объекты_не_в_залоге.
            lstSortedPersonalPropertyGroup.ForEach(group =>
            {
                var propertyFromGroup = propertyNotInPledge.Where(t => t.GroupId == group.GroupId).ToList();

                if (propertyFromGroup.Count > 0)
                {
                    var category = new Категория_объектов_ИГ()
                    {
                        Наименование = group.Title,
                        Список_объектов = new List<Объект_ИГ>()
                    };

                    propertyFromGroup.ForEach(p =>
                    {
                        var property = new Объект_ИГ()
                        {
                            Наименование_объекта = p.ReportString,
                            Сведения_о_стоимости = new СведенияОСтоимостиИГ()
                            {
                                Валюта = GetValute(p)
                            },
                            Подгруппа = PropertyGroupNames.GetSubgroupName(p, group)
                        };

                        // проверка включено объект либо нет
                        if (p.IsExcluded)
                        {
                            property.Сведения_о_стоимости.Исключается = new СтоимостьОбъектаИГ { Стоимость_от_АУ = p.PriceByManager, Стоимость_от_оценщика = p.PriceByAppraisal };
                            property.Сведения_о_стоимости.Включается = new СтоимостьОбъектаИГ { Стоимость_от_АУ = 0, Стоимость_от_оценщика = 0 };
                        }
                        else
                        {
                            property.Сведения_о_стоимости.Исключается = new СтоимостьОбъектаИГ { Стоимость_от_АУ = 0, Стоимость_от_оценщика = 0 };
                            property.Сведения_о_стоимости.Включается = new СтоимостьОбъектаИГ { Стоимость_от_АУ = p.PriceByManager, Стоимость_от_оценщика = p.PriceByAppraisal };
                        }
                        category.Список_объектов.Add(property);
                    });

                    result.Объекты_не_в_залоге.Add(category);
                }
            });

            // Same currency rule as the pledged totals: only items with an empty GetValute result
            // are added.
            result.Итоговая_стоимость_не_в_залоге = new СведенияОСтоимостиИГ()
            {
                Включается = new СтоимостьОбъектаИГ
                {
                    Стоимость_от_АУ = propertyNotInPledge.Where(d => !d.IsExcluded && GetValute(d) == string.Empty).Sum(p => p.PriceByManager),
                    Стоимость_от_оценщика = propertyNotInPledge.Where(d => !d.IsExcluded && GetValute(d) == string.Empty).Sum(p => p.PriceByAppraisal)
                },
                Исключается = new СтоимостьОбъектаИГ
                {
                    Стоимость_от_АУ = propertyNotInPledge.Where(d => d.IsExcluded && GetValute(d) == string.Empty).Sum(p => p.PriceByManager),
                    Стоимость_от_оценщика = propertyNotInPledge.Where(d => d.IsExcluded && GetValute(d) == string.Empty).Sum(p => p.PriceByAppraisal)
                }
            };

            return result;
        }

        /// <summary>
        /// Returns the item's currency name, or an empty string for rubles, a missing key or any
        /// parse failure.
        /// </summary>
        private static string GetValute(OBVEVO.Domain.PersonalProperty.PersonalPropertyItem item)
        {
            var result = string.Empty;
            try
            {
                // ItemInfo is read as a generic dictionary, so any item type with a top-level
                // "valuta" key is handled; if ItemInfo is the JSON null, paramsV is null and the
                // resulting exception is caught below.
                var paramsV = JsonConvert.DeserializeObject<Dictionary<string, object>>(item.ItemInfo);
                if (paramsV.ContainsKey("valuta"))
                {
                    // The key match is exact and case-sensitive, and the value is compared through
                    // ToString, so a non-string value is compared by its text form.
                    var valute = paramsV["valuta"].ToString();
                    if (valute != RUBLE)
                    {
                        result = valute;
                    }
                }
            }
            catch (System.Exception ex)
            {
                // After logging, the empty result is returned, so an unreadable item is treated as
                // ruble-valued and is included in the totals.
                Log.ErrorFormat("Ошибка при получении валюты для денежных средств и счетов: {0}", ex);
            }

            return result;
        }

        #endregion
    }
}
