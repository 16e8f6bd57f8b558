/*
 * Builds the property-sale section of a personal bankruptcy report from three sources: inventory
 * item rows, sold debtor debts whose sale details are stored as JSON, and personal property items
 * whose attributes are a JSON dictionary. Each source is filtered by sale flags and, where a date
 * is present, by the report date. Each source yields sale rows plus separate rows for objects kept
 * by a pledge creditor. Sale amounts and kept prices accumulate into a nullable total, and paid
 * sales into a second total; both are formatted in units or thousands at the end. Rows are then
 * ordered by parsed sale date and, within a date, by name. One path reads from the database, the
 * other from a preloaded buffer.
 */
using GARTARO.Domain.DebtorDebt;
using GARTARO.NameDeclension.Core;
using GARTARO.PersonalProperty.Core;
using GARTARO.PersonalProperty.Core.Interfaces;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Domain.PersonalProperty;
using GARTARO.ReportPreviewPersonal.Models;
using GARTARO.ReportPreviewPersonal.Report.Models;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;
using System.Web.Script.Serialization;

namespace GARTARO.ReportPreviewPersonal.Report.DataCollect
{
    /// <summary>
    /// Stateless: every member is static and no fields are shared, so calls need no setup or order.
    /// </summary>
    public class BankruptcyEstateSalesData
    {
        /// <summary>
        /// Database entry point that returns null unless the procedure name matches one of the two
        /// checked values.
        /// </summary>
        public static ReportPreviewPersonal.Report.Models.СведенияОПродажеИмущества Collect(ManagerProcedureDS.ManagerProcedureRow manProcRow,
                                                                                    bool useThousandsInReport,
                                                                                    DateTime? dateReport = null)
        {
            string SpecType = manProcRow.p_name;
            // The item list and debts are loaded for every procedure, even when the name check
            // below then returns null; the personal property list is loaded only inside the
            // branch.
            var itemListDS = ItemListBO.GetList(manProcRow.manproc_id);
            var deptorsDebtDS = DeptorDebtsBO.GetByManProcId(manProcRow.manproc_id, null, null);

            if (SpecType == "Реализация имущества" || SpecType == "Умерший должник")
            {
                // The controller is built on the shared DB.g_Connection with an empty Guid and is
                // only used to read the property list for this procedure id.
                IPersonalPropertyController contr = new PersonalPropertyController(DB.g_Connection, default(Guid));
                //сведения о продаже предметов залога
                var personalPropList = contr.GetPersonalPropertyList(manProcRow.manproc_id);
                // Delegates to the private overload that does the filtering; the thousands flag
                // only chooses how totals and kept prices are formatted.
                return Collect(itemListDS, deptorsDebtDS, personalPropList, useThousandsInReport, dateReport);
            }
            // Any other procedure name yields null rather than an empty section, so callers must
            // handle null.
            return null;
        }

        /// <summary>
        /// Buffer entry point; the thousands flag is taken from the buffer instead of a parameter.
        /// </summary>
        public static ReportPreviewPersonal.Report.Models.СведенияОПродажеИмущества Collect(ManagerReportPreviewDataBuffer dataBuffer,
                                                                                            DateTime? dateReport = null)
        {
            return CollectFromBuffer(dataBuffer, dateReport);
        }

        /// <summary>
        /// Runs three passes in fixed order (item list, debts, personal property), appending to one
        /// list and two running totals. The list is re-sorted at the end, so append order only
        /// decides ties with equal date and name.
        /// </summary>
        private static ReportPreviewPersonal.Report.Models.СведенияОПродажеИмущества Collect(ItemListDS itemListDS,
                                                                            DeptorsDebtDS deptorsDebtDS,
                                                                            IList<PersonalPropertyItem> personalPropList,
                                                                            bool isThousand,
                                                                            DateTime? reportDate = null)
        {
            // Totals start as null, not zero, so a section with nothing to sum reports null
            // totals; Plus turns a total into a number on its first non-null amount.
            decimal? totalSaleSum = null;
            decimal? paidSaleSum = null;

            // The empty-string totals are placeholders that are always overwritten at the end, by
            // null when nothing was summed.
            ReportPreviewPersonal.Report.Models.СведенияОПродажеИмущества report = new ReportPreviewPersonal.Report.Models.СведенияОПродажеИмущества
            {
                Проданные_объекты_КМ = new List<СведенияОПродажеОбъектаКМ>(),
                Итоговая_сумма_продажи = string.Empty,
                Итоговая_сумма_оплаченной_продажи = string.Empty,
            };
            // Each item row can add up to two entries: a sale entry and, independently, a
            // kept-by-pledge-creditor entry.
            foreach (var itemListRow in itemListDS.ItemList)
            {
                //взять только заполненные данные
                if (!itemListRow.Isdate_soldNull() && reportDate.HasValue)
                {
                    // A sale entry needs a non-null sale date, a given report date, a sale day on
                    // or before it and the sold flag; with no report date no item-list sale is
                    // ever listed.
                    DateTime date_sold = itemListRow.date_sold;
                    //взять только заполненные данные
                    if (date_sold.Date <= reportDate.Value)
                        if (itemListRow.item_sold)
                        {
                            СведенияОПродажеОбъектаКМ seledet = new ReportPreviewPersonal.Report.Models.СведенияОПродажеОбъектаКМ();

                            date_sold = itemListRow.date_sold;
                                // ToShortDateString uses the current culture, and ParseSaleDate
                                // later reads this text back with the same culture to sort.
                                seledet.ДатаПродажи = date_sold.Date.ToShortDateString();
                                seledet.РеквизитыДоговора = itemListRow.sold_contract_number;
                                seledet.Наименование = itemListRow.name;
                                // The same price_sold value becomes the row amount and the amount
                                // added to the totals.
                                seledet.Сумма = (decimal)itemListRow.price_sold;
                                // An empty retention record marks the entry as a plain sale rather
                                // than a kept object.
                                seledet.СведенияОбОставлении = new СведенияОбОставлении();
                                seledet.СпособРеализации = itemListRow.method_implementation;
                                seledet.Оплачено = itemListRow.is_sale_paid;
                            report.Проданные_объекты_КМ.Add(seledet);

                            totalSaleSum = Plus(totalSaleSum, (decimal)itemListRow.price_sold);
                            // Only entries whose paid flag is exactly true count toward the paid
                            // total; false or no value skip it.
                            if (seledet.Оплачено == true)
                            {
                                paidSaleSum = Plus(paidSaleSum, (decimal)itemListRow.price_sold);
                            }
                        }
                }
                // Checked outside the date filter, so a kept object is listed whatever its sale
                // date and even without a report date.
                if (itemListRow.owned_by_mortgagee)
                {
                    string claimName = string.Empty;
                    // With no claim id the creditor name stays empty and no lookup is made.
                    if (!itemListRow.Isclaim_idNull())
                    {
                        // The creditor name comes from a per-row database lookup by claim id.
                        claimName = CreditorClaimBO.GetById(itemListRow.claim_id, null)._name;
                    }
                    // The price is left empty when missing or zero; otherwise the double Round
                    // overload formats it, e.g. 2500 gives "2.500" in thousands mode and "2500.00"
                    // otherwise, with the current culture's decimal separator.
                    СведенияОбОставлении pledgeInfo = new ReportPreviewPersonal.Report.Models.СведенияОбОставлении
                    {
                        ОбъектОставленЗаЗалоговымКредитором = itemListRow.owned_by_mortgagee,
                        Основание = itemListRow.Isowned_by_reasonNull() ? string.Empty : itemListRow.owned_by_reason,
                        НаименованиеКредитора = claimName,
                        Цена = itemListRow.Isowned_by_priceNull() || itemListRow.owned_by_price == 0 ? string.Empty : Round((double)itemListRow.owned_by_price, isThousand),
                    };

                    // Kept entries from the item list have no date, contract or amount, so their
                    // date parses to DateTime.MinValue and they sort ahead of dated rows.
                    report.Проданные_объекты_КМ.Add(new ReportPreviewPersonal.Report.Models.СведенияОПродажеОбъектаКМ
                    {
                        ДатаПродажи = string.Empty,
                        РеквизитыДоговора = string.Empty,
                        Наименование = itemListRow.IsnameNull() ? string.Empty : itemListRow.name,
                        Сумма = null,
                        СведенияОбОставлении = pledgeInfo,
                    });
                    // The kept price enters the overall total but never the paid total; a zero
                    // price still adds 0, turning a null total into 0 while the row shows an empty
                    // price.
                    totalSaleSum = Plus(totalSaleSum, itemListRow.Isowned_by_priceNull() ? (decimal?)null : (decimal)itemListRow.owned_by_price);
                }
            }

            // Only debts whose debt_sale JSON is present are considered; the JSON maps onto
            // DebtSaleData properties by name.
            foreach (var deptorsDebtRow in deptorsDebtDS.DeptorsDebt)
            {
                if (!deptorsDebtRow.Isdebt_saleNull())
                {
                    var serializer = new JavaScriptSerializer();
                    DebtSaleData dSale = serializer.Deserialize<DebtSaleData>(deptorsDebtRow.debt_sale);
                    // Whitespace is stripped before parsing, e.g. "1 500,50" becomes "1500,50",
                    // which Nullable reads as 1500.50.
                    string SoldSum = Regex.Replace(dSale.SoldSum, @"\s+", "");
                    // A sold debt with no date is always included; a dated one is included only
                    // when reportDate is given and the date is on or before it. DateTime.Parse
                    // uses the current culture and throws on text it cannot read, which aborts the
                    // whole section.
                    if (dSale.IsSold && (string.IsNullOrEmpty(dSale.SoldDate) || (!string.IsNullOrEmpty(dSale.SoldDate) && reportDate.HasValue && DateTime.Parse(dSale.SoldDate) <= reportDate.Value)))
                    {
                        // The sale date is the stored JSON text as is, so its display format is
                        // whatever was saved; the debtor's name serves as the object name.
                        СведенияОПродажеОбъектаКМ seledet = new ReportPreviewPersonal.Report.Models.СведенияОПродажеОбъектаКМ
                        {
                            Наименование = deptorsDebtRow.DebitorName,
                            ДатаПродажи = dSale.SoldDate,
                            РеквизитыДоговора = dSale.SoldDocNum,
                            Сумма = Nullable(SoldSum),
                            СведенияОбОставлении = new СведенияОбОставлении(),
                            СпособРеализации = deptorsDebtRow.method_implementation,
                            Оплачено = deptorsDebtRow.is_sale_paid
                        };
                        report.Проданные_объекты_КМ.Add(seledet);
                        // The same parsed amount feeds the row, the total and, when paid, the paid
                        // total.
                        totalSaleSum = Plus(totalSaleSum, Nullable(SoldSum));
                        if (seledet.Оплачено == true)
                        {
                            paidSaleSum = Plus(paidSaleSum, Nullable(SoldSum));
                        }
                    }
                }
            }
            // Each property item may add a sale entry and, independently, a kept entry, both
            // driven by keys in its ItemInfo JSON.
            foreach (PersonalPropertyItem p in personalPropList)
            {
                var serializer = new JavaScriptSerializer();
                // DeserializeObject turns a JSON object into a Dictionary<string, object>; JSON
                // that is not an object makes this cast throw.
                Dictionary<string, Object> values = (Dictionary<string, Object>)serializer.DeserializeObject(p.ItemInfo);

                bool prodan = false;
                // Receivables decide whether they are sold by their status value, other groups by
                // the object_is_sale flag; a missing key leaves the item unsold.
                if (p.GroupId == PersonalPropertyGroupsHelper.ACCOUNTS_RECEIVABLE_GROUP)
                {
                    if (values.ContainsKey("accounts_receivable_status"))
                    {
                        // Any exception while reading the status, such as a null value, is
                        // swallowed and leaves the item unsold.
                        try
                        {
                            // The status is compared as text, so a JSON number 3 and the string
                            // "3" both match.
                            if (values["accounts_receivable_status"].ToString() == "3")
                            {
                                prodan = true;
                            }
                        }
                        catch (Exception) { }
                    }
                }
                else if (values.ContainsKey("object_is_sale"))
                {
                    // The value must be a JSON boolean; any other type throws InvalidCastException
                    // out of the whole section.
                    prodan = (bool)values["object_is_sale"];
                }

                bool notInKm = false;
                // Items with object_not_in_KM set are never listed as sold, but the flag has no
                // effect on the kept entry below.
                if (values.ContainsKey("object_not_in_KM"))
                {
                    notInKm = (bool)values["object_not_in_KM"];
                }



                if (prodan && !notInKm)
                {
                    // The contract date comes from PropertyValue, so one of its two date keys must
                    // exist for a sold item.
                    string dataSale = PropertyValue(values).ToString();
                    // Same rule as for debts: an empty date is always included, a set date only
                    // when it parses in the current culture and is on or before the report date.
                    if (string.IsNullOrEmpty(dataSale) || (!string.IsNullOrEmpty(dataSale) && reportDate.HasValue && DateTime.Parse(dataSale) <= reportDate.Value))
                    {
                        // object_sale_number_dogovor and object_sale_value are read by indexer, so
                        // both keys must exist for a listed sale.
                        СведенияОПродажеОбъектаКМ seledet = new ReportPreviewPersonal.Report.Models.СведенияОПродажеОбъектаКМ
                        {
                            ДатаПродажи = PropertyValue(values).ToString(),
                            Наименование = ConvertAffairCustomName(values),
                            РеквизитыДоговора = values["object_sale_number_dogovor"].ToString(),
                            Сумма = Nullable(values["object_sale_value"].ToString()),
                            СведенияОбОставлении = new СведенияОбОставлении(),
                            СпособРеализации = p.MethodImplementation,
                            Оплачено = p.IsSalePaid
                        };
                        report.Проданные_объекты_КМ.Add(seledet);
                        // An empty sale value gives null and leaves the totals unchanged; text
                        // that does not parse counts as 0.
                        totalSaleSum = Plus(totalSaleSum, Nullable(values["object_sale_value"].ToString()));
                        if (seledet.Оплачено == true)
                        {
                            paidSaleSum = Plus(paidSaleSum, Nullable(values["object_sale_value"].ToString()));
                        }
                    }
                }

                // Kept-object handling runs whether or not the item was sold or falls in the date
                // range.
                bool owned_by_mortgagee = false;
                if (values.ContainsKey("owned_by_mortgagee"))
                {
                    owned_by_mortgagee = (bool)values["owned_by_mortgagee"];
                }

                if (owned_by_mortgagee)
                {
                    // The mortgagee entry must be a nested JSON object that holds "name".
                    var mortgagee = (Dictionary<string, Object>)values["mortgagee"];
                    // The price is empty when owned_by_price is the empty string; otherwise it
                    // goes through the decimal Round overload.
                    СведенияОбОставлении pledgeInfo = new ReportPreviewPersonal.Report.Models.СведенияОбОставлении
                    {
                        ОбъектОставленЗаЗалоговымКредитором = owned_by_mortgagee,
                        Основание = values["owned_by_reason"].ToString(),
                        НаименованиеКредитора = mortgagee["name"].ToString(),
                        Цена = values["owned_by_price"].ToString() != "" ? Round(Nullable(values["owned_by_price"].ToString()), isThousand) : string.Empty
                    };

                    // Unlike kept entries from the item list, these carry the contract date and
                    // number from the JSON, so they sort by that date.
                    report.Проданные_объекты_КМ.Add(new ReportPreviewPersonal.Report.Models.СведенияОПродажеОбъектаКМ
                    {
                        ДатаПродажи = PropertyValue(values).ToString(),
                        Наименование = ConvertAffairCustomName(values),
                        РеквизитыДоговора = values["object_sale_number_dogovor"].ToString(),
                        Сумма = null,
                        СведенияОбОставлении = pledgeInfo,
                    });
                    // An empty price adds nothing; the kept price again counts only toward the
                    // overall total.
                    totalSaleSum = Plus(totalSaleSum, Nullable(values["owned_by_price"].ToString()));
                }

            }

            // Totals are formatted last, so isThousand affects only presentation, never the sums:
            // 1500 and 2500 sum to 4000 and print as "4.000" or "4000.00".
            report.Итоговая_сумма_продажи = Round(totalSaleSum, isThousand);
            report.Итоговая_сумма_оплаченной_продажи = Round(paidSaleSum, isThousand);
            // OrderBy is stable, so the second sort by date keeps the name order among equal
            // dates. Rows end up ordered by date, then by name, with empty or unreadable dates
            // first as DateTime.MinValue.
            report.Проданные_объекты_КМ = report.Проданные_объекты_КМ.OrderBy(x => x.Наименование).OrderBy(x => ParseSaleDate(x.ДатаПродажи)).ToList();
            return report;
        }

        /// <summary>
        /// Treats null as no amount: Plus(null, 5) is 5, Plus(3, null) is 3 and Plus(null, null)
        /// stays null, so a total is null only while every addend was null.
        /// </summary>
        private static decimal? Plus(decimal? один, decimal? два)
        {
            if (!два.HasValue) return один;
            if (!один.HasValue) один = 0M;
            decimal? итог = один + два;
            один = итог;
            return итог;
        }

        /// <summary>
        /// Follows the private Collect step for step, but reads all three sources from the buffer
        /// and resolves creditor names through it, so no database calls are made here.
        /// </summary>
        private static ReportPreviewPersonal.Report.Models.СведенияОПродажеИмущества CollectFromBuffer(ManagerReportPreviewDataBuffer dataBuffer, DateTime? reportDate = null)
        {
            decimal? totalSaleSum = null;
            decimal? paidSaleSum = null;

            // Both the totals and the item-list kept prices follow the buffer's thousands flag.
            var isThousand = dataBuffer.IsThousand;

            ReportPreviewPersonal.Report.Models.СведенияОПродажеИмущества report = new ReportPreviewPersonal.Report.Models.СведенияОПродажеИмущества
            {
                Проданные_объекты_КМ = new List<СведенияОПродажеОбъектаКМ>(),
                Итоговая_сумма_продажи = string.Empty,
                Итоговая_сумма_оплаченной_продажи = string.Empty
            };

            // Same two-entry rule per item row as the database path, including the requirement of
            // a report date for sales.
            foreach (var itemListRow in dataBuffer.ItemListDS.ItemList)
            {
                //взять только заполненные данные
                if (!itemListRow.Isdate_soldNull() && reportDate.HasValue)
                {
                    DateTime date_sold = itemListRow.date_sold;
                    //взять только заполненные данные
                    if (date_sold.Date <= reportDate.Value)
                        if (itemListRow.item_sold)
                        {
                            СведенияОПродажеОбъектаКМ seledet = new ReportPreviewPersonal.Report.Models.СведенияОПродажеОбъектаКМ();

                            date_sold = itemListRow.date_sold;
                            seledet.ДатаПродажи = date_sold.Date.ToShortDateString();
                            seledet.РеквизитыДоговора = itemListRow.sold_contract_number;
                            seledet.Наименование = itemListRow.name;
                            seledet.Сумма = (decimal)itemListRow.price_sold;
                            seledet.СведенияОбОставлении = new СведенияОбОставлении();
                            seledet.СпособРеализации = itemListRow.method_implementation;
                            seledet.Оплачено = itemListRow.is_sale_paid;
                            report.Проданные_объекты_КМ.Add(seledet);

                            totalSaleSum = Plus(totalSaleSum, (decimal)itemListRow.price_sold);
                            if (seledet.Оплачено == true)
                            {
                                paidSaleSum = Plus(paidSaleSum, (decimal)itemListRow.price_sold);
                            }
                        }
                }
                if (itemListRow.owned_by_mortgagee)
                {
                    string info = string.Empty;
                    if (!itemListRow.Isclaim_idNull())
                    {
                        // The creditor name is looked up in the buffer's claim registry instead of
                        // the database.
                        info = dataBuffer.CreditroRegistryDsGetClaimById(itemListRow.claim_id)._name;
                    }
                    СведенияОбОставлении pledgeInfo = new ReportPreviewPersonal.Report.Models.СведенияОбОставлении
                    {
                        ОбъектОставленЗаЗалоговымКредитором = itemListRow.owned_by_mortgagee,
                        Основание = itemListRow.Isowned_by_reasonNull() ? string.Empty : itemListRow.owned_by_reason,
                        НаименованиеКредитора = info,
                        Цена = itemListRow.Isowned_by_priceNull() || itemListRow.owned_by_price == 0 ? string.Empty : Round((double)itemListRow.owned_by_price, isThousand),
                    };

                    report.Проданные_объекты_КМ.Add(new ReportPreviewPersonal.Report.Models.СведенияОПродажеОбъектаКМ
                    {
                        ДатаПродажи = string.Empty,
                        РеквизитыДоговора = string.Empty,
                        Наименование = itemListRow.IsnameNull() ? string.Empty : itemListRow.name,
                        Сумма = null,
                        СведенияОбОставлении = pledgeInfo,
                    });
                    totalSaleSum = Plus(totalSaleSum, itemListRow.Isowned_by_priceNull() ? (decimal?)null : (decimal)itemListRow.owned_by_price);
                }
            }

            // Debts come from the buffer's data set and are filtered exactly as in the database
            // path.
            foreach (var deptorsDebtRow in dataBuffer.DebtorsDebtDS.DeptorsDebt)
            {
                if (!deptorsDebtRow.Isdebt_saleNull())
                {
                    var serializer = new JavaScriptSerializer();
                    DebtSaleData dSale = serializer.Deserialize<DebtSaleData>(deptorsDebtRow.debt_sale);
                    string SoldSum = Regex.Replace(dSale.SoldSum, @"\s+", "");
                    // Undated debts always pass; dated ones need a report date they do not exceed,
                    // parsed in the current culture.
                    if (dSale.IsSold && (string.IsNullOrEmpty(dSale.SoldDate) || (!string.IsNullOrEmpty(dSale.SoldDate) && reportDate.HasValue && DateTime.Parse(dSale.SoldDate) <= reportDate.Value)))
                    {
                        СведенияОПродажеОбъектаКМ seledet = new ReportPreviewPersonal.Report.Models.СведенияОПродажеОбъектаКМ
                        {
                            Наименование = deptorsDebtRow.DebitorName,
                            ДатаПродажи = dSale.SoldDate,
                            РеквизитыДоговора = dSale.SoldDocNum,
                            Сумма = Nullable(SoldSum),
                            СведенияОбОставлении = new СведенияОбОставлении(),
                            СпособРеализации = deptorsDebtRow.method_implementation,
                            Оплачено = deptorsDebtRow.is_sale_paid
                        };
                        report.Проданные_объекты_КМ.Add(seledet);
                        totalSaleSum = Plus(totalSaleSum, Nullable(SoldSum));
                        if (seledet.Оплачено == true)
                        {
                            paidSaleSum = Plus(paidSaleSum, Nullable(SoldSum));
                        }
                    }
                }
            }

            // Personal property comes from the buffer's preloaded list and is handled key for key
            // as in the database path.
            foreach (PersonalPropertyItem p in dataBuffer.PersonalPropertyItems)
            {
                var serializer = new JavaScriptSerializer();
                Dictionary<string, Object> values = (Dictionary<string, Object>)serializer.DeserializeObject(p.ItemInfo);

                bool prodan = false;
                if (p.GroupId == PersonalPropertyGroupsHelper.ACCOUNTS_RECEIVABLE_GROUP)
                {
                    if (values.ContainsKey("accounts_receivable_status"))
                    {
                        try
                        {
                            if (values["accounts_receivable_status"].ToString() == "3")
                            {
                                prodan = true;
                            }
                        }
                        catch (Exception) { }
                    }
                }
                else if (values.ContainsKey("object_is_sale"))
                {
                    prodan = (bool)values["object_is_sale"];
                }

                bool notInKm = false;
                if (values.ContainsKey("object_not_in_KM"))
                {
                    notInKm = (bool)values["object_not_in_KM"];
                }

                if (prodan && !notInKm)
                {
                    string dataSale = PropertyValue(values).ToString();
                    if (string.IsNullOrEmpty(dataSale) || (!string.IsNullOrEmpty(dataSale) && reportDate.HasValue && DateTime.Parse(dataSale) <= reportDate.Value))
                    {
                        СведенияОПродажеОбъектаКМ seledet = new ReportPreviewPersonal.Report.Models.СведенияОПродажеОбъектаКМ
                        {
                            ДатаПродажи = PropertyValue(values).ToString(),
                            Наименование = ConvertAffairCustomName(values),
                            РеквизитыДоговора = values["object_sale_number_dogovor"].ToString(),
                            Сумма = Nullable(values["object_sale_value"].ToString()),
                            СведенияОбОставлении = new СведенияОбОставлении(),
                            СпособРеализации = p.MethodImplementation,
                            Оплачено = p.IsSalePaid
                        };
                        report.Проданные_объекты_КМ.Add(seledet);
                        totalSaleSum = Plus(totalSaleSum, Nullable(values["object_sale_value"].ToString()));
                        if (seledet.Оплачено == true)
                        {
                            paidSaleSum = Plus(paidSaleSum, Nullable(values["object_sale_value"].ToString()));
                        }
                    }
                }
                bool owned_by_mortgagee = false;
                if (values.ContainsKey("owned_by_mortgagee"))
                {
                    owned_by_mortgagee = (bool)values["owned_by_mortgagee"];
                }

                if (owned_by_mortgagee)
                {
                    var mortgagee = (Dictionary<string, Object>)values["mortgagee"];
                    СведенияОбОставлении pledgeInfo = new ReportPreviewPersonal.Report.Models.СведенияОбОставлении
                    {
                        ОбъектОставленЗаЗалоговымКредитором = owned_by_mortgagee,
                        Основание = values["owned_by_reason"].ToString(),
                        НаименованиеКредитора = mortgagee["name"].ToString(),
                        Цена = values["owned_by_price"].ToString() != "" ? Round(Nullable(values["owned_by_price"].ToString()), isThousand) : string.Empty
                    };

                    report.Проданные_объекты_КМ.Add(new ReportPreviewPersonal.Report.Models.СведенияОПродажеОбъектаКМ
                    {
                        ДатаПродажи = PropertyValue(values).ToString(),
                        Наименование = ConvertAffairCustomName(values),
                        РеквизитыДоговора = values["object_sale_number_dogovor"].ToString(),
                        Сумма = null,
                        СведенияОбОставлении = pledgeInfo,
                    });

                    totalSaleSum = Plus(totalSaleSum, Nullable(values["owned_by_price"].ToString()));
                }

            }

            report.Итоговая_сумма_продажи = Round(totalSaleSum, isThousand);
            report.Итоговая_сумма_оплаченной_продажи = Round(paidSaleSum, isThousand);
            // Same two-stage stable sort as the database path: by date, then by name.
            report.Проданные_объекты_КМ = report.Проданные_объекты_КМ.OrderBy(x=>x.Наименование).OrderBy(x=>ParseSaleDate(x.ДатаПродажи)).ToList();

            return report;
        }

        /// <summary>
        /// преобразование значения ячейки в число
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        private static decimal? Nullable(string value)
        {
            // Null or empty text means no amount, which Plus skips and the decimal Round renders
            // as null.
            if (String.IsNullOrEmpty(value))
            {
                return null;
            }
            // Commas become dots so both "12,5" and "12.5" parse under the invariant culture as
            // 12.5.
            value = value.Replace(",", ".");
            // NumberStyles.Any also accepts signs, currency symbols and surrounding spaces.
            var d =  decimal.TryParse(value, NumberStyles.Any, CultureInfo.InvariantCulture, out var ch);
            // When parsing fails, TryParse sets ch to 0, so unreadable text yields 0.
            return ch;
        }

        /// <summary>
        /// Formats a non-null price for the item-list kept entries.
        /// </summary>
        private static string Round(double val, bool isThousand)
        {
            string s = String.Empty;
            if (isThousand)
            {
                // Thousands mode divides by 1000 and keeps three decimals, e.g. 2500 gives
                // "2.500"; the separator follows the current culture.
                s = (val / 1000).ToString("F3");
            }
            else
            {
                s = val.ToString("F2");
            }
            return s;
        }

        /// <summary>
        /// Nullable counterpart used for totals and JSON kept prices; null in gives null out, so an
        /// empty total reaches the report as null.
        /// </summary>
        private static string Round(decimal? val, bool isThousand)
        {
            int thousand = 1000;
            if (!val.HasValue) return null;
            string s = String.Empty;
            if (isThousand)
            {
                // Decimal division keeps full precision before rounding to three places, e.g.
                // 1234.56 becomes 1.23456 and prints as "1.235".
                s = (val / thousand)
                    .Value
                    .ToString("F3");
            }
            else
            {
                // Unit mode keeps two decimals, e.g. 4000 prints as "4000.00".
                s = val
                    .Value
                    .ToString("F2");
            }
            return s;
        }

        /// <summary>
        /// Used only as a sort key: empty or unreadable dates become DateTime.MinValue and sort
        /// first; parsing uses the current culture, matching ToShortDateString.
        /// </summary>
        private static DateTime ParseSaleDate(string value)
        {
            DateTime dateTime;
            if (!DateTime.TryParse(value, out dateTime))
                return DateTime.MinValue;

            return dateTime;
        }

        private static object PropertyValue(Dictionary<string, object> values)
        {
            try
            {
                // Returns the contract date under object_sale_data_dogovor when that key exists.
                return values["object_sale_data_dogovor"];
            }
            catch
            {
                // On any exception from the first lookup, falls back to object_sale_date_dogovor;
                // if neither key exists, this lookup throws out of the method.
                return values["object_sale_date_dogovor"];

            }
        }

        // будем выводить в качестве имени то, что было в отчёте оценщика - некую "кастомную строку"
        // но если эта кастомная строка пуста - выводим чистое имя
        private static string ConvertAffairCustomName(Dictionary<string, object> values)
        {
            var result = string.Empty;
            // The report string is chosen only when its key exists and its text is non-empty; an
            // empty one falls through to name.
            if (values.ContainsKey("report_string")
                    && !string.IsNullOrEmpty(values["report_string"].ToString())
            )
            {
                result = values["report_string"].ToString();
            }
            else if (values.ContainsKey("name"))
            {
                // Used for both sale and kept entries; with neither key the result is the empty
                // string.
                result = values["name"].ToString();
            }
            return result;
        }
    }
}
