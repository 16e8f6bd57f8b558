/*
 * Assembles the sold-property section of a report for one managed procedure. BuildSaleReport loads
 * the procedure's items and debts, chooses a variant by the procedure's name, and returns null for
 * names it does not handle. Both Получить variants walk the items, then the debts stored as JSON,
 * emitting one row per sale and one per item kept by a secured creditor while keeping a running
 * total that is formatted last. The personal-property variant also reads each property's JSON
 * attributes, filters sales by sortDate instead of the current date, and sorts rows by date then
 * name. Amounts are parsed by GetDouble and formatted by the two-argument Получить, in units or in
 * thousands.
 */
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using GARTARO.Domain.DebtorDebt;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;

namespace App.DebtorContacts
{
    internal class SaleReportBuilder
    {
        #region Методы

        private const string РеализацияИмуществаПоложениеСообщения3 = "3";

        /// <summary>
        /// Dispatch is by exact match on p_name; items and debts are loaded for every procedure
        /// before the switch, even one that ends in null.
        /// </summary>
        public static СведенияОПродажеИмущества BuildSaleReport(OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow mpRow, bool isThousands, DateTime? sortDate = null)
        {
            string процедура = mpRow.p_name;

            OBVEVO.Data.ItemListDS имущество = OBVEVO.Data.BO.ItemListBO.
                GetList(mpRow.manproc_id);

            OBVEVO.Data.DeptorsDebtDS debts = OBVEVO.Data.BO.DeptorDebtsBO.
                GetByManProcId(mpRow.manproc_id, null, null);

            switch (процедура)
            {
                case "Конкурсное производство":
                case "Отсутствующий должник":
                    // These procedures compare sale dates with the current date and ignore
                    // sortDate.
                    return Получить(имущество, debts, isThousands);
                case "Реализация имущества":
                case "Умерший должник":
                    // Personal property is fetched only for these two procedures; the controller
                    // is built on the shared connection with Guid.Empty.
                    GARTARO.PersonalProperty.Core.Interfaces.IPersonalPropertyController pPController = new GARTARO.PersonalProperty.Core.PersonalPropertyController(OBVEVO.Data.DB.g_Connection, Guid.Empty);
                    var personalProperties = pPController
                        .GetPersonalPropertyList(mpRow.manproc_id);
                    // With sortDate null, this variant lists no sold items and none of the debts
                    // or properties that carry a sale date, since each of those checks needs
                    // sortDate.HasValue. Undated sold debts and properties, and creditor-retained
                    // items, still appear.
                    return Получить(имущество, debts, personalProperties, isThousands, sortDate);
                default:
                    return null;
            }
        }

        /// <summary>
        /// Lists items sold on or before today and items kept by a secured creditor, then debts
        /// whose JSON marks them sold on or before today, adding each listed sum to the total.
        /// </summary>
        private static СведенияОПродажеИмущества Получить(OBVEVO.Data.ItemListDS имущество, OBVEVO.Data.DeptorsDebtDS debts, bool isThousands)
        {
            double общаяСуммаПродажи = 0;

            var itemsSolds = new СведенияОПродажеИмущества
            {
                Проданные_объекты_КМ = new List<СведенияОПродажеОбъектаКМ>(),
                Итоговая_сумма_продажи = string.Empty,
            };

            foreach (var item in имущество.ItemList)
            {
                // A sold flag alone is not enough: the item also needs a sale date, and that date
                // must not be in the future.
                if (!item.Isdate_soldNull()
                    && item.date_sold.Date <= DateTime.Now
                    && item.item_sold)
                {
                    itemsSolds.Проданные_объекты_КМ.Add(new СведенияОПродажеОбъектаКМ
                    {
                        ДатаПродажи = item.Isdate_soldNull()
                            ? string.Empty
                            : item.date_sold.Date.ToShortDateString(),

                        РеквизитыДоговора = item.Issold_contract_numberNull()
                            ? string.Empty
                            : item.sold_contract_number,

                        Наименование = item.IsnameNull()
                            ? string.Empty
                            : item.name,

                        Сумма = Получить(item.price_sold, isThousands),

                        НаименованиеГруппы = item.Isg_nameNull()
                            ? string.Empty
                            : item.g_name,

                        СведенияОбОставлении = new СведенияОбОставлении()
                    });

                    общаяСуммаПродажи += item.price_sold;
                }

                // Retention is checked independently of the sale, so an item that is both sold and
                // retained yields two rows.
                if (item.owned_by_mortgagee)
                {
                    string creditorName = string.Empty;
                    if (!item.Isclaim_idNull())
                    {
                        // The creditor name is fetched from the claim separately for each retained
                        // item.
                        creditorName = OBVEVO.Data.BO.CreditorClaimBO.GetById(item.claim_id, null)._name;
                    }
                    // Цена stays empty when owned_by_price is null or 0. The row's Сумма is empty
                    // either way, and the price goes only into the total below.
                    var ostavlenieInfo = new СведенияОбОставлении
                    {
                        ОбъектОставленЗаЗалоговымКредитором = item.owned_by_mortgagee,
                        Основание = item.Isowned_by_reasonNull() ? string.Empty : item.owned_by_reason,
                        НаименованиеКредитора = creditorName,
                        Цена = item.Isowned_by_priceNull() || item.owned_by_price == 0 ? string.Empty : Получить((double)item.owned_by_price, isThousands) 
                    };
                    itemsSolds.Проданные_объекты_КМ.Add(new СведенияОПродажеОбъектаКМ
                    {
                        ДатаПродажи = string.Empty,
                        РеквизитыДоговора = string.Empty,
                        Наименование = item.IsnameNull() ? string.Empty : item.name,
                        Сумма = string.Empty,
                        НаименованиеГруппы = item.Isg_nameNull() ? string.Empty : item.g_name,
                        СведенияОбОставлении = ostavlenieInfo
                    });
                    // The retention price counts toward the sale total, just as a sale price does.
                    общаяСуммаПродажи += (double)item.owned_by_price;
                }
            }

            foreach (var debt in debts.DeptorsDebt)
            {
                if (!debt.Isdebt_saleNull())
                {
                    // debt_sale holds the sale details as JSON; a fresh serializer maps it onto
                    // DebtSaleData.
                    var debtSale = new System.Web.Script.Serialization.JavaScriptSerializer().Deserialize<DebtSaleData>(debt.debt_sale);

                    // DateParse returns DateTime.MinValue for a date it cannot parse, so a
                    // non-empty but unreadable SoldDate passes the date test.
                    if (!string.IsNullOrEmpty(debtSale.SoldDate) && DateParse(debtSale.SoldDate) <= DateTime.Now && debtSale.IsSold)
                    {
                        // Whitespace is stripped first so that grouped amounts parse: "1 250,50"
                        // becomes "1250,50", which GetDouble reads as 1250.5.
                        string summToDouble = Regex.Replace(debtSale.SoldSum, @"\s+", "");
                        itemsSolds.Проданные_объекты_КМ.Add(new СведенияОПродажеОбъектаКМ
                        {
                            Наименование = debt.DebitorName,
                            ДатаПродажи = debtSale.SoldDate,
                            РеквизитыДоговора = debtSale.SoldDocNum,
                            Сумма = Получить(GetDouble(summToDouble), isThousands),
                            НаименованиеГруппы = "Дебиторская задолженность",
                            СведенияОбОставлении = new СведенияОбОставлении()
                        });

                        // The sum is parsed a second time for the total; an unparseable amount
                        // adds 0 and shows as 0.00.
                        общаяСуммаПродажи += GetDouble(summToDouble);
                    }
                }
            }

            // The total is formatted once, after all rows, in the same units as the rows.
            itemsSolds.Итоговая_сумма_продажи = Получить(общаяСуммаПродажи, isThousands);

            return itemsSolds;
        }

        /// <summary>
        /// Runs the same item and debt passes as above, but the cut-off is sortDate instead of
        /// today, rows carry no group name, and personal-property records are added before sorting.
        /// </summary>
        private static СведенияОПродажеИмущества Получить(
            OBVEVO.Data.ItemListDS имущество, OBVEVO.Data.DeptorsDebtDS debts, IList<OBVEVO.Domain.PersonalProperty.PersonalPropertyItem> personalProperties, bool isThousands, DateTime? sortDate = null)
        {
            double общаяСуммаПродажи = 0;

            var itemsSolds = new СведенияОПродажеИмущества
            {
                Проданные_объекты_КМ = new List<СведенияОПродажеОбъектаКМ>(),
                Итоговая_сумма_продажи = string.Empty,
            };

            foreach (var item in имущество.ItemList)
            {
                // Without sortDate, no sold-item row is produced, whatever the item's sale state.
                if (!item.Isdate_soldNull() && sortDate.HasValue
                    && item.date_sold.Date <= sortDate.Value
                    && item.item_sold)
                {
                    itemsSolds.Проданные_объекты_КМ.Add(new СведенияОПродажеОбъектаКМ
                    {
                        ДатаПродажи = item.date_sold.Date.ToShortDateString(),

                        РеквизитыДоговора = item.sold_contract_number,

                        Наименование = item.name,

                        Сумма = Получить(item.price_sold, isThousands),

                        СведенияОбОставлении = new СведенияОбОставлении()
                    });

                    общаяСуммаПродажи += item.price_sold;
                }

                if (item.owned_by_mortgagee)
                {
                    string creditorName = string.Empty;
                    if (!item.Isclaim_idNull())
                    {
                        creditorName = OBVEVO.Data.BO.CreditorClaimBO.GetById(item.claim_id, null)._name;
                    }
                    var ostavlenieInfo = new СведенияОбОставлении
                    {
                        ОбъектОставленЗаЗалоговымКредитором = item.owned_by_mortgagee,
                        Основание = item.Isowned_by_reasonNull() ? string.Empty : item.owned_by_reason,
                        НаименованиеКредитора = creditorName,
                        Цена = item.Isowned_by_priceNull() || item.owned_by_price == 0 ? string.Empty : Получить((double)item.owned_by_price, isThousands) 
                    };
                    itemsSolds.Проданные_объекты_КМ.Add(new СведенияОПродажеОбъектаКМ
                    {
                        ДатаПродажи = string.Empty,
                        РеквизитыДоговора = string.Empty,
                        Наименование = item.IsnameNull() ? string.Empty : item.name,
                        Сумма = string.Empty,
                        СведенияОбОставлении = ostavlenieInfo
                    });
                    общаяСуммаПродажи += (double)item.owned_by_price;
                }
            }

            foreach (var debt in debts.DeptorsDebt)
            {
                if (!debt.Isdebt_saleNull())
                {
                    var debtSale = new System.Web.Script.Serialization.JavaScriptSerializer().Deserialize<DebtSaleData>(debt.debt_sale);

                    // Unlike the first variant, SoldSum is cleaned before the sold and date
                    // checks, so it is read for every debt that has sale data.
                    string summToDouble = Regex.Replace(debtSale.SoldSum, @"\s+", "");
                    // A sold debt is listed when its date is empty or falls on or before sortDate.
                    // DateTime.Parse throws on a malformed date.
                    if (debtSale.IsSold && (string.IsNullOrEmpty(debtSale.SoldDate) || (!string.IsNullOrEmpty(debtSale.SoldDate) && sortDate.HasValue && DateTime.Parse(debtSale.SoldDate) <= sortDate.Value)))
                    {
                        itemsSolds.Проданные_объекты_КМ.Add(new СведенияОПродажеОбъектаКМ
                        {
                            Наименование = debt.DebitorName,
                            ДатаПродажи = debtSale.SoldDate,
                            РеквизитыДоговора = debtSale.SoldDocNum,
                            Сумма = Получить(GetDouble(summToDouble), isThousands),
                            СведенияОбОставлении = new СведенияОбОставлении()
                        });

                        общаяСуммаПродажи += GetDouble(summToDouble);
                    }
                }
            }

            // Each property keeps its attributes as a JSON object in ItemInfo; DeserializeObject
            // returns JSON objects as Dictionary<string, object>, which the cast relies on.
            foreach (var pp in personalProperties)
            {
                var dict = (Dictionary<string, object>)new System.Web.Script.Serialization.JavaScriptSerializer().DeserializeObject(pp.ItemInfo);

                bool objectIsSale = false;

                // Receivables count as sold when accounts_receivable_status reads "3"; other
                // groups use the boolean object_is_sale.
                if (pp.GroupId == GARTARO.PersonalProperty.Core.PersonalPropertyGroupsHelper.ACCOUNTS_RECEIVABLE_GROUP)
                {
                    if (dict.ContainsKey("accounts_receivable_status"))
                    {
                        // A failure while reading the status leaves the property treated as not
                        // sold.
                        try
                        {
                            if (dict["accounts_receivable_status"].ToString() == "3")
                            {
                                objectIsSale = true;
                            }
                        }
                        catch (Exception)
                        {
                        }
                    }
                }
                else if (dict.ContainsKey("object_is_sale"))
                {
                    objectIsSale = (bool)dict["object_is_sale"];
                }

                bool objectNotInKM = false;
                // Properties flagged object_not_in_KM are never listed as sales, even when sold.
                if (dict.ContainsKey("object_not_in_KM"))
                {
                    objectNotInKM = (bool)dict["object_not_in_KM"];
                }

                if (objectIsSale && !objectNotInKM)
                {
                    // The sale date comes from whichever of the two date keys
                    // ObjectSaleNumberDogovorDataManager finds. An empty date still lets the sale
                    // through, while a dated one must fall on or before sortDate.
                    string objectDSDate = ObjectSaleNumberDogovorDataManager(dict).ToString();
                    if (string.IsNullOrEmpty(objectDSDate) || (!string.IsNullOrEmpty(objectDSDate) && sortDate.HasValue && DateTime.Parse(objectDSDate) <= sortDate.Value))
                    {
                        itemsSolds.Проданные_объекты_КМ.Add(new СведенияОПродажеОбъектаКМ
                        {
                            ДатаПродажи = ObjectSaleNumberDogovorDataManager(dict).ToString(),
                            Наименование = GetItemName(dict),
                            РеквизитыДоговора = dict["object_sale_number_dogovor"].ToString(),
                            Сумма = Получить(GetDouble(dict["object_sale_value"].ToString()), isThousands),
                            СведенияОбОставлении = new СведенияОбОставлении()
                        });

                        // object_sale_value is parsed again for the total, using the same
                        // comma-tolerant GetDouble.
                        общаяСуммаПродажи += GetDouble(dict["object_sale_value"].ToString());
                    }
                }

                bool colInField = false;
                // Retention by a secured creditor is read from owned_by_mortgagee, and the
                // creditor name is taken from the nested mortgagee object.
                if (dict.ContainsKey("owned_by_mortgagee"))
                {
                    colInField = (bool)dict["owned_by_mortgagee"];
                }
                if (colInField)
                {
                    var mortgagee = (Dictionary<string, object>)dict["mortgagee"];
                    // An empty owned_by_price leaves Цена empty, and GetDouble then adds 0 to the
                    // total below.
                    var ostavlenieInfo = new СведенияОбОставлении
                    {
                        ОбъектОставленЗаЗалоговымКредитором = colInField,
                        Основание = dict["owned_by_reason"].ToString(),
                        НаименованиеКредитора = mortgagee["name"].ToString(),
                        Цена = dict["owned_by_price"].ToString() != "" ? Получить(GetDouble(dict["owned_by_price"].ToString()), isThousands) : string.Empty
                    };
                    // The retained row reuses the sale date and contract number keys, so it shows
                    // whatever sale details the record holds.
                    itemsSolds.Проданные_объекты_КМ.Add(new СведенияОПродажеОбъектаКМ
                    {
                        ДатаПродажи = ObjectSaleNumberDogovorDataManager(dict).ToString(),
                        Наименование = GetItemName(dict),
                        РеквизитыДоговора = dict["object_sale_number_dogovor"].ToString(),
                        Сумма = string.Empty,
                        СведенияОбОставлении = ostavlenieInfo
                    });
                    общаяСуммаПродажи += GetDouble(dict["owned_by_price"].ToString());
                }
            }
            itemsSolds.Итоговая_сумма_продажи = Получить(общаяСуммаПродажи, isThousands);
            // The second OrderBy re-sorts the whole list by date. Because LINQ ordering is stable,
            // rows on the same date keep the name order from the first sort. Rows with empty or
            // unparseable dates map to DateTime.MinValue and come first.
            itemsSolds.Проданные_объекты_КМ = itemsSolds.Проданные_объекты_КМ.OrderBy(n => n.Наименование).OrderBy(n => DateParse(n.ДатаПродажи)).ToList();
            return itemsSolds;
        }

        /// <summary>
        /// Accepts either a comma or a dot as the decimal mark by turning commas into dots and
        /// parsing with the invariant culture; text that fails to parse yields 0. For example,
        /// "1250,5" gives 1250.5 and "abc" gives 0.
        /// </summary>
        private static double GetDouble(string valueStr)
        {
            valueStr = valueStr.Replace(",", ".");
            double valueDbl;
            double.TryParse(valueStr, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, out valueDbl);
            return valueDbl;
        }

        /// <summary>
        /// Formats an amount in units with two decimals, or in thousands with three, using the
        /// current culture. For example, 1234567 becomes "1234567.00", or "1234.567" when
        /// isThousands is set, each with the culture's own decimal separator.
        /// </summary>
        private static string Получить(double value, bool isThousands)
        {
            string result = string.Empty;

            if (isThousands)
            {
                result = (value / 1000).ToString("F3");
            }
            else
            {
                result = (value).ToString("F2");
            }

            return result;
        }

        /// <summary>
        /// Parses with the current culture and maps any failure, including an empty string, to
        /// DateTime.MinValue, which both the date filter and the final sort depend on.
        /// </summary>
        private static DateTime DateParse(string value)
        {
            DateTime dt;
            if (!DateTime.TryParse(value, out dt))
            {
                return DateTime.MinValue;
            }
            return dt;
        }

        /// <summary>
        /// Reads the sale date from object_sale_data_dogovor. When that key is missing, the indexer
        /// throws and the value under object_sale_date_dogovor is returned instead; if neither key
        /// exists, the second lookup throws to the caller.
        /// </summary>
        private static object ObjectSaleNumberDogovorDataManager(Dictionary<string, object> dict)
        {
            try
            {
                return dict["object_sale_data_dogovor"];
            }
            catch
            {
                return dict["object_sale_date_dogovor"];
            }
        }

        /// <summary>
        /// Prefers a non-empty report_string, then name, and returns an empty string when neither
        /// key is present.
        /// </summary>
        private static string GetItemName(Dictionary<string, object> dict)
        {
            string name = string.Empty;

            if (dict.ContainsKey("report_string") && !string.IsNullOrEmpty(dict["report_string"].ToString()))
            {
                name = dict["report_string"].ToString();
            }
            else if (dict.ContainsKey("name"))
            {
                name = dict["name"].ToString();
            }

            return name;
        }

        #endregion Методы
    }
}
