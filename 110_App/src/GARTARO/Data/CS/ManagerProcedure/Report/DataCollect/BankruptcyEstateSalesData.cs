/*
 * Builds the report section on sold and retained property of a debtor from three sources: estate
 * item rows, debtor debt rows whose Category column holds JSON sale data, and, for the stages
 * handled by CollectForRI, personal property items whose ItemInfo is a JSON dictionary. Collect
 * loads the data and picks one of two collectors by the procedure's stage text. Each collector
 * appends a row per sold object and a separate row per object retained by a pledge creditor, while
 * keeping a running total that is formatted once at the end. The private helpers parse amounts and
 * dates from strings and format sums either in units or in thousands.
 */
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using GARTARO.Domain.DebtorDebt;
using App.Data4;
using App.Formats2;
using CreditorRegistry;
using DataAccess;
using Dialogs2;
using OBVEVO.Domain.PersonalProperty;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using System.Web.Script.Serialization;

namespace GARTARO.Data.CS.ManagerProcedure.Report.DataCollect
{
    /// <summary>
    /// Сбор данных о продаже имущества
    /// </summary>
    class BankruptcyEstateSalesData
    {
        /// <summary>
        /// Собрать данные о продаже имущества должника
        /// </summary>
        /// <param name="useThousandsInReport">Признак, указывающий, следует ли в отчёте указывать суммы в тысячах рублей</param>
        public static СведенияОПродажеИмущества Collect(ManagerProcedureDataSet.ManagerProcedureRow manProcRow, bool useThousandsInReport, DateTime? dateReport = null)
        {
            // Both data sets are loaded by the same procedure key, IdentifierValue4, before the
            // stage is examined, so they are fetched even for stages that end up returning null.
            DebtAccount itemListDS = RecordRepository2.LoadByKey(manProcRow.IdentifierValue4);
            DebtorsDataSet debtorsDebtDS = OrderDataAccess.FetchByIdOnConnection(manProcRow.IdentifierValue4, null, null);
            // Stage is matched as exact text; any stage not listed below yields null rather than
            // an empty section, so callers must handle null.
            switch (manProcRow.Stage)
            {
                case "Конкурсное производство":
                case "Отсутствующий должник":
                {
                    return CollectForKP(itemListDS, debtorsDebtDS, useThousandsInReport);
                }
                case "Реализация имущества":
                case "Умерший должник":
                {
                    // Personal property items are used only by CollectForRI, so they are loaded
                    // only in this branch.
                    var personalPropertyList = new PersonalPropertyService(DbConnectionManager.Connection, default(Guid)).GetItems(manProcRow.IdentifierValue4);
                    return CollectForRI(itemListDS, debtorsDebtDS, personalPropertyList, useThousandsInReport, dateReport);
                }
                default:
                {
                    return null;
                }
            }
        }

        /// <summary>
        /// The sale cut-off here is the current moment rather than a report date, and every row
        /// carries a group name.
        /// </summary>
        private static СведенияОПродажеИмущества CollectForKP(DebtAccount itemListDS, DebtorsDataSet debtorsDebtDS, bool useThousandsInReport)
        {
            // Accumulates auction prices, retained prices and debt sale sums as raw amounts; it is
            // formatted only once at the end, so rounding applies to the total and not to each
            // part.
            double totalBalanceSum = 0;

            СведенияОПродажеИмущества saleData = new СведенияОПродажеИмущества()
            {
                Проданные_объекты_КМ = new List<СведенияОПродажеОбъектаКМ>(),
                Итоговая_сумма_продажи = string.Empty
            };

            // An item that is both sold and retained by a pledge creditor produces two rows, and
            // both amounts go into the total.
            foreach (var item in itemListDS.ediList)
            {
                // Only items whose sale date, by calendar day, is not after today reach the
                // sold-row branch; the retained branch below does not depend on this check.
                if (!item.IsEmpty_item_sale_data() && item.sale_date.Date <= DateTime.Now)
                {
                    if (item.item_is_sale)
                    {
                        // Inside this branch the sale date is known to be set, so the IsEmpty
                        // check on ДатаПродажи always takes the date branch.
                        var sellData = new СведенияОПродажеОбъектаКМ()
                        {
                            ДатаПродажи = item.IsEmpty_item_sale_data() ? string.Empty : item.sale_date.ToShortDateString(),
                            РеквизитыДоговора = item.IsEmpty_item_sale_number() ? string.Empty : item.item_sale_number,
                            Наименование = item.IsEmpty_item_name() ? string.Empty : item.item_name,
                            Сумма = GetFormattedNumber(item.auction_price, useThousandsInReport),
                            НаименованиеГруппы = item.IsEmpty_item_group() ? string.Empty : item.debit_category,
                            СведенияОбОставлении = new СведенияОбОставлении
                            {

                            }
                        };
                        saleData.Проданные_объекты_КМ.Add(sellData);

                        totalBalanceSum += item.auction_price;
                    }
                }

                // Retained objects get a row with empty date, contract and sum; their details are
                // carried in СведенияОбОставлении instead.
                if (item.owned_by_mortgagee)
                {
                    string mortgageeName = string.Empty;

                    if (!item.IsEmpty_mortgagee_id())
                    {
                        // The creditor name is looked up by id once for each retained item.
                        mortgageeName= AmountQueries.LoadFirst(item.mortgagee_id, null).name;
                    }


                    // A zero or empty retained price is shown as an empty string rather than as
                    // 0.00.
                    var leavingInfo = new СведенияОбОставлении()
                    {
                        ОбъектОставленЗаЗалоговымКредитором = item.owned_by_mortgagee,
                        Основание = item.IsEmpty_owned_by_reason() ? string.Empty : item.owned_by_reason,
                        НаименованиеКредитора = mortgageeName,
                        Цена = item.IsEmpty_owned_by_price() || item.owned_by_price == 0 ? string.Empty : GetFormattedNumber(item.owned_by_price, useThousandsInReport)
                    };

                    saleData.Проданные_объекты_КМ.Add(
                        new СведенияОПродажеОбъектаКМ
                        {
                            ДатаПродажи = string.Empty,
                            РеквизитыДоговора = string.Empty,
                            Наименование = item.IsEmpty_item_name() ? string.Empty : item.item_name,
                            Сумма = string.Empty,
                            НаименованиеГруппы = item.IsEmpty_item_group() ? string.Empty : item.debit_category,
                            СведенияОбОставлении = leavingInfo
                        }
                    );
                    // The retained price is added to the total whether or not it was shown in
                    // Цена.
                    totalBalanceSum += item.owned_by_price;
                }
            }

            foreach (var debit in debtorsDebtDS.Debtors)
            {
                if (!debit.IsCategoryNull())
                {
                    // Category holds the debt's sale data as JSON; a new serializer is created for
                    // each row.
                    DebtSaleData debtSaleData = new JavaScriptSerializer().Deserialize<DebtSaleData>(debit.Category);
                    // A debt is listed only when it has a sale date not later than now and is
                    // flagged sold; a date that cannot be parsed becomes DateTime.MinValue and
                    // therefore passes the date check.
                    if (!String.IsNullOrEmpty(debtSaleData.SoldDate) && GetStringToDate(debtSaleData.SoldDate) <= DateTime.Now && debtSaleData.IsSold)
                    {
                        // Whitespace is stripped so that grouped amounts such as "1 234,50" parse;
                        // GetDoubleFromString then turns the comma into a dot, giving 1234.5.
                        string soldSum = Regex.Replace(debtSaleData.SoldSum, @"\s+", "");
                        saleData.Проданные_объекты_КМ.Add(new СведенияОПродажеОбъектаКМ
                        {
                            Наименование = debit.Code,
                            ДатаПродажи = debtSaleData.SoldDate,
                            РеквизитыДоговора = debtSaleData.SoldDocNum,
                            Сумма = GetFormattedNumber(GetDoubleFromString(soldSum), useThousandsInReport),
                            НаименованиеГруппы = "Дебиторская задолженность",
                            СведенияОбОставлении = new СведенияОбОставлении
                            {

                            }
                        });
                        // The sum is parsed again from the same cleaned string, so the listed and
                        // totalled amounts agree.
                        totalBalanceSum += GetDoubleFromString(soldSum);
                    }
                }
            }

            saleData.Итоговая_сумма_продажи = GetFormattedNumber(totalBalanceSum, useThousandsInReport);
            return saleData;
        }

        /// <summary>
        /// Dates are compared with the optional report date instead of now, group names are not
        /// filled in, personal property items are added as a third source, and the final list is
        /// sorted.
        /// </summary>
        private static СведенияОПродажеИмущества CollectForRI(DebtAccount itemListDS,
            DebtorsDataSet debtorsDebtDS, IList<PersonalPropertyItem> personalPropertyItems,
            bool useThousandsInReport, DateTime? dateReport = null)
        {
            double totalBalanceSum = 0;

            СведенияОПродажеИмущества saleData = new СведенияОПродажеИмущества()
            {
                Проданные_объекты_КМ = new List<СведенияОПродажеОбъектаКМ>(),
                Итоговая_сумма_продажи = string.Empty
            };
            foreach (var item in itemListDS.ediList)
            {
                // Without a report date no estate item is listed as sold, though retained items
                // below are still listed.
                if (!item.IsEmpty_item_sale_data() && dateReport.HasValue)
                {
                    // sale_date.Date is midnight of the sale day, so a sale on the report day
                    // itself is included even when dateReport has a time part.
                    if (item.sale_date.Date <= dateReport && item.item_is_sale)
                    {
                        saleData.Проданные_объекты_КМ.Add(
                            new СведенияОПродажеОбъектаКМ
                            {
                                ДатаПродажи = item.sale_date.Date.ToShortDateString(),
                                РеквизитыДоговора = item.item_sale_number,
                                Наименование = item.item_name,
                                Сумма = GetFormattedNumber(item.auction_price, useThousandsInReport),
                                СведенияОбОставлении = new СведенияОбОставлении
                                {

                                }
                            }
                        );
                        totalBalanceSum += item.auction_price;
                    }
                }
                // Retained items are listed regardless of dateReport and of any sale date.
                if (item.owned_by_mortgagee)
                {
                    string mortgageeName = string.Empty;

                    if (!item.IsEmpty_mortgagee_id())
                    {
                        mortgageeName = AmountQueries.LoadFirst(item.mortgagee_id, null).name;
                    }

                    var leavingInfo = new СведенияОбОставлении()
                    {
                        ОбъектОставленЗаЗалоговымКредитором = item.owned_by_mortgagee,
                        Основание = item.IsEmpty_owned_by_reason() ? string.Empty : item.owned_by_reason,
                        НаименованиеКредитора = mortgageeName,
                        Цена = item.IsEmpty_owned_by_price() || item.owned_by_price == 0 ? string.Empty : GetFormattedNumber(item.owned_by_price, useThousandsInReport)
                    };
                    saleData.Проданные_объекты_КМ.Add(
                        new СведенияОПродажеОбъектаКМ
                        {
                            ДатаПродажи = string.Empty,
                            РеквизитыДоговора = string.Empty,
                            Наименование = item.IsEmpty_item_name() ? string.Empty : item.item_name,
                            Сумма = string.Empty,
                            СведенияОбОставлении = leavingInfo
                        }
                    );
                    totalBalanceSum += item.owned_by_price;
                }
            }

            foreach (var debit in debtorsDebtDS.Debtors)
            {
                if (!debit.IsCategoryNull())
                {
                    // Same JSON sale data as in CollectForKP, but below the date is read with
                    // DateTime.Parse, which throws on text it cannot parse instead of falling back
                    // to a default.
                    DebtSaleData debtSaleData = new JavaScriptSerializer().Deserialize<DebtSaleData>(debit.Category);
                    string soldSum = Regex.Replace(debtSaleData.SoldSum, @"\s+", "");
                    // A debt marked sold with no sale date is always listed; a
                    // dated one only if a report date is given and it is not later.
                    if (debtSaleData.IsSold && (string.IsNullOrEmpty(debtSaleData.SoldDate) ||
                        !string.IsNullOrEmpty(debtSaleData.SoldDate) && dateReport.HasValue && DateTime.Parse(debtSaleData.SoldDate) <= dateReport))
                    {
                        saleData.Проданные_объекты_КМ.Add(new СведенияОПродажеОбъектаКМ
                        {
                            Наименование = debit.Code,
                            ДатаПродажи = debtSaleData.SoldDate,
                            РеквизитыДоговора = debtSaleData.SoldDocNum,
                            Сумма = GetFormattedNumber(GetDoubleFromString(soldSum), useThousandsInReport),
                            СведенияОбОставлении = new СведенияОбОставлении
                            {

                            }
                        });
                        totalBalanceSum += GetDoubleFromString(soldSum);
                    }
                }
            }

            // Each personal property item carries its attributes as a JSON object in ItemInfo,
            // read here into a dictionary of dynamic values keyed by attribute name.
            foreach (var item in personalPropertyItems)
            {
                Dictionary<string, dynamic> itemInfo = (Dictionary<string, dynamic>)new JavaScriptSerializer().DeserializeObject(item.ItemInfo);

                bool itemIsSold = false;

                // Receivables in the debtor-debt group report a sale through a status code; all
                // other groups use the object_is_sale flag.
                if (item.GroupId == GroupIds.DebtorsDebtGroupId)
                {
                    if (itemInfo.ContainsKey("accounts_receivable_status"))
                    {
                        // Any exception while reading the status leaves the item treated as not
                        // sold.
                        try
                        {
                            if (itemInfo["accounts_receivable_status"].ToString() == _DEBITOR_STATUS_SOLD)
                            {
                                itemIsSold = true;
                            }
                        }
                        catch { }
                    }
                }
                else if (itemInfo.ContainsKey("object_is_sale"))
                {
                    // The dynamic JSON value is converted to bool at run time, so a non-boolean
                    // value would throw here.
                    itemIsSold = itemInfo["object_is_sale"];
                }

                bool isOutKM = false;
                // Objects marked as outside the estate are never listed as sold, though they can
                // still be listed as retained below.
                if (itemInfo.ContainsKey("object_not_in_KM"))
                {
                    isOutKM = itemInfo["object_not_in_KM"];
                }
                if (itemIsSold && !isOutKM) {
                    object saleDate = GetSaleDate(itemInfo);
                    // Same rule as for debts: an undated sale is always included, a dated one only
                    // when a report date is given and the sale date is not later; DateTime.Parse
                    // throws on a date it cannot read.
                    if (string.IsNullOrEmpty(saleDate.ToString()) ||
                        !string.IsNullOrEmpty(saleDate.ToString()) && dateReport.HasValue && DateTime.Parse(saleDate.ToString()) <= dateReport)
                    {
                        // The contract number and sale value are read by key without a presence
                        // check, so a sold item must carry object_sale_number_dogovor and
                        // object_sale_value.
                        saleData.Проданные_объекты_КМ.Add(
                            new СведенияОПродажеОбъектаКМ
                            {
                                ДатаПродажи = GetSaleDate(itemInfo).ToString(),
                                Наименование = GetReportInventoryString(itemInfo),
                                РеквизитыДоговора = itemInfo["object_sale_number_dogovor"].ToString(),
                                Сумма = GetFormattedNumber(GetDoubleFromString(itemInfo["object_sale_value"].ToString()), useThousandsInReport),
                                СведенияОбОставлении = new СведенияОбОставлении
                                {

                                }
                            }
                        );
                        totalBalanceSum += GetDoubleFromString(itemInfo["object_sale_value"].ToString());
                    }
                }

                bool itemOwnedByMortgagee = false;
                if (itemInfo.ContainsKey("owned_by_mortgagee"))
                {
                    itemOwnedByMortgagee = itemInfo["owned_by_mortgagee"];
                }
                // Retention is checked independently of the sale status, so one item can produce
                // both a sold row and a retained row.
                if (itemOwnedByMortgagee)
                {
                    // The creditor comes from a nested mortgagee object whose name key is
                    // required, as are owned_by_reason and owned_by_price on the item.
                    Dictionary<string, dynamic> mortgagee = (Dictionary<string, dynamic>)itemInfo["mortgagee"];

                    // An empty owned_by_price string gives an empty Цена; any other text is
                    // parsed, and text that cannot be parsed is shown as zero.
                    var leavingInfo = new СведенияОбОставлении()
                    {
                        ОбъектОставленЗаЗалоговымКредитором = itemOwnedByMortgagee,
                        Основание = itemInfo["owned_by_reason"].ToString(),
                        НаименованиеКредитора = mortgagee["name"].ToString(),
                        Цена = itemInfo["owned_by_price"].ToString() != "" ? GetFormattedNumber(GetDoubleFromString(itemInfo["owned_by_price"].ToString()), useThousandsInReport) : string.Empty
                    };

                    saleData.Проданные_объекты_КМ.Add(
                        new СведенияОПродажеОбъектаКМ
                        {
                            ДатаПродажи = GetSaleDate(itemInfo).ToString(),
                            Наименование = GetReportInventoryString(itemInfo),
                            РеквизитыДоговора = itemInfo["object_sale_number_dogovor"].ToString(),
                            Сумма = string.Empty,
                            СведенияОбОставлении = leavingInfo
                        }
                    );
                    // An empty or unparseable price adds 0 to the total.
                    totalBalanceSum += GetDoubleFromString(itemInfo["owned_by_price"].ToString());
                }
            }

            saleData.Итоговая_сумма_продажи = GetFormattedNumber(totalBalanceSum, useThousandsInReport);
            // LINQ OrderBy is stable, so the second OrderBy sorts by sale date while keeping name
            // order within the same date; undated or unparseable dates map to DateTime.MinValue
            // and come first.
            saleData.Проданные_объекты_КМ = saleData.Проданные_объекты_КМ.OrderBy(item => item.Наименование).OrderBy(item => GetStringToDate(item.ДатаПродажи)).ToList();
            return saleData;
        }

        /// <summary>
        /// Value of accounts_receivable_status that marks a receivable as sold; it is compared as
        /// text after ToString.
        /// </summary>
        private const string _DEBITOR_STATUS_SOLD = "3";

        /// <summary>
        /// Перевод из строки в число
        /// </summary>
        private static double GetDoubleFromString(string cost)
        {
            // Comma decimal separators are turned into dots so the invariant culture reads them,
            // e.g. "1500,75" becomes 1500.75.
            cost = cost.Replace(",", ".");
            double value;
            // A failed parse leaves value at 0, so empty or bad text counts as zero instead of
            // throwing.
            double.TryParse(cost, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, out value);
            return value;
        }

        /// <summary>
        /// Получить отформатированное значение
        /// </summary>
        /// <param name="value">Изначальное значение</param>
        /// <param name="useThousandsInReport">Признак, указывающий, следует ли в отчёте указывать суммы в тысячах рублей</param>
        private static string GetFormattedNumber(double value, bool useThousandsInReport)
        {
            var roundedValue = string.Empty;
            if (useThousandsInReport)
            {
                // Thousands mode divides by 1000 and keeps three decimals, e.g. 1234567 gives
                // "1234.567"; otherwise two decimals give "1234567.00"; the decimal separator
                // follows the current culture.
                roundedValue = (value / 1000).ToString("F3");
            }
            else
            {
                roundedValue = value.ToString("F2");
            }
            return roundedValue;
        }

        /// <summary>
        /// Конвертировать строку в дату
        /// </summary>
        /// <param name="text">Строка</param>
        private static DateTime GetStringToDate(string text)
        {
            DateTime date;
            // Empty or unparseable text becomes DateTime.MinValue, which callers use both in date
            // filters and as the lowest sort key.
            if (!DateTime.TryParse(text,out date))
            {
                return DateTime.MinValue;
            }
            return date;
        }

        /// <summary>
        /// Получить дату продажи
        /// </summary>
        private static object GetSaleDate(Dictionary<string, dynamic> valuePair)
        {
            // Items store the contract sale date under one of two keys; the first is tried and a
            // missing key falls through to the second, which throws if it is absent too.
            try
            {
                return valuePair["object_sale_data_dogovor"];
            }
            catch
            {
                return valuePair["object_sale_date_dogovor"];
            }
        }

        /// <summary>
        /// Получить формулировку для отчёта
        /// </summary>
        /// <param name="valuePair">Значение</param>
        private static string GetReportInventoryString(Dictionary<string, dynamic> valuePair)
        {
            string formatText = string.Empty;
            //Обратная совместимость
            if (valuePair.ContainsKey("report_string") && !String.IsNullOrEmpty(valuePair["report_string"].ToString()))
            {
                formatText = valuePair["report_string"].ToString();
            }
            else if (valuePair.ContainsKey("name"))
            {
                formatText = valuePair["name"].ToString();
            }
            return formatText;
        }
    }
}
