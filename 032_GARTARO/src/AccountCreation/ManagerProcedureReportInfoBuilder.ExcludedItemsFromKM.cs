/*
 * Collects the items excluded for one manager procedure into a single report list, in two passes
 * keyed by the procedure's manproc_id. The first pass reads the item list from
 * ExcludedItemFromKMController.GetExcludedListFromKM. The second reads debtor-debt rows from
 * GetExcludedItemFromKM. A row enters the list only when its exclusion reason is present and not
 * empty. Item rows get a descriptive name: personal rows use their report string, vehicle groups
 * get year and quantity appended, and real-estate groups get fields read from a JSON column. Both
 * passes share one controller and one result list, so item entries always come before debt
 * entries.
 */
using System.Collections.Generic;
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using System.Web.Script.Serialization;
using GARTARO.Data.CS.Documents.Controller;
using OBVEVO.Data;


namespace AccountCreation
{
    class ExcludedItemsReport
    {
        /// <summary>
        /// One controller on the shared DB.g_Connection serves both queries. The returned object
        /// wraps the list in СписокОбъектов, which is empty when no row qualifies.
        /// </summary>
        public static ОбъектыИсключенныеИзКМ BuildExcludedItems(ManagerProcedureDS.ManagerProcedureRow mainRow)
        {
            var controller = new ExcludedItemFromKMController(DB.g_Connection);
            var items = controller.GetExcludedListFromKM(mainRow.manproc_id);
            var excluded_items = new List<ИсключенияИзКМ>();

            // все исключенные из кредиторской задолженности (списки, имущество, дебиторка)
            foreach (ItemListDS.ItemListRow row in items.ItemList)
            {
                // Taken together, the two tests admit only rows whose reason is non-null and not
                // "". Any other row is left out of the report.
                if (!row.Isreason_for_exclusionNull() && (row.Isreason_for_exclusionNull() || !string.IsNullOrEmpty(row.reason_for_exclusion)))
                {
                    //значимый материал
                    if (row.is_personal)
                    {
                        // Personal rows take the reason as is and get no group-specific details
                        // appended.
                        var excluded_items_row = new ИсключенияИзКМ
                        {
                            Наименование = row.report_string, // значимый материал - report_string
                            Исключение = row.reason_for_exclusion
                        };
                        excluded_items.Add(excluded_items_row);
                    }
                    else
                    {
                        //все остальное
                        var excluded_items_row = new ИсключенияИзКМ
                        {
                            Наименование = row.name
                        };


                        //ТС
                        if (row.group_id == DBCommon.GetGuid(DBCommon.SystemItemGroups.Вода_надводная)
                            || row.group_id == DBCommon.GetGuid(DBCommon.SystemItemGroups.Вода_подводная)
                            || row.group_id == DBCommon.GetGuid(DBCommon.SystemItemGroups.Самоходные_машины_и_прицепы_к_ним_Прочее)
                            || row.group_id == DBCommon.GetGuid(DBCommon.SystemItemGroups.Спецтехника)
                            || row.group_id == DBCommon.GetGuid(DBCommon.SystemItemGroups.Транспорт_легковой)
                            || row.group_id == DBCommon.GetGuid(DBCommon.SystemItemGroups.Транспорт_спец)
                            || row.group_id == DBCommon.GetGuid(DBCommon.SystemItemGroups.Транспорт_грузовой))
                        {
                            // Vehicle details are appended in a fixed order, year and then
                            // quantity, each only when its column is non-null. For example, name
                            // "Truck" with quantity 2 and a null year becomes "Truck, количество:
                            // 2".
                            if (!row.Ismade_yearNull())
                            {
                                excluded_items_row.Наименование += ", год выпуска: " + row.made_year.ToString();
                            }
                            if (!row.IsquantityNull())
                            {
                                excluded_items_row.Наименование += ", количество: " + row.quantity.ToString();
                            }

                        }
                        //НЕДВИЖИМОЕ
                        else if (row.group_id == DBCommon.GetGuid(DBCommon.SystemItemGroups.Земельный_участок)
                            || row.group_id == DBCommon.GetGuid(DBCommon.SystemItemGroups.Здание_сооружение)
                            || row.group_id == DBCommon.GetGuid(DBCommon.SystemItemGroups.Жилое)
                            || row.group_id == DBCommon.GetGuid(DBCommon.SystemItemGroups.Помещение))
                        {
                            // Real-estate details come only from the json column, deserialized
                            // into RealEstateInfo. Cadastral number, purpose, area and address are
                            // appended in that order, each only when set. Area is appended only
                            // when it is positive, so an area of zero is omitted. Rows in groups
                            // outside both lists keep their bare name.
                            if (!row.IsjsonNull())
                            {
                                var serializer = new JavaScriptSerializer();
                                var ri = serializer.Deserialize<OBVEVO.Domain.ItemInfo.RealEstateInfo>(row.json);
                                if (!string.IsNullOrEmpty(ri.KadastrNumber))
                                {
                                    excluded_items_row.Наименование += ", кадастровый номер: " + ri.KadastrNumber.ToString();
                                }
                                if (!string.IsNullOrEmpty(ri.Appointment))
                                {
                                    excluded_items_row.Наименование += ", назначение: " + ri.Appointment.ToString();
                                }
                                if (ri.SquareObject > 0)
                                {
                                    excluded_items_row.Наименование += ", площадь: " + ri.SquareObject.ToString();
                                }
                                if (!string.IsNullOrEmpty(ri.Address))
                                {
                                    excluded_items_row.Наименование += ", адрес: " + ri.Address.ToString();
                                }
                            }


                        }

                        // The reason is assigned only after the name is complete, so every branch
                        // above ends with the same two steps.
                        excluded_items_row.Исключение = row.reason_for_exclusion;
                        excluded_items.Add(excluded_items_row);
                    }
                }
            }

            // исключенная дебиторка
            var debtItems = controller.GetExcludedItemFromKM(mainRow.manproc_id);
            // Second pass: debt rows use the same reason filter as the item pass above.
            foreach (DeptorsDebtDS.DeptorsDebtRow row in debtItems.DeptorsDebt)
            {
                if (!row.Isreason_for_exclusionNull() && (row.Isreason_for_exclusionNull() || !string.IsNullOrEmpty(row.reason_for_exclusion)))
                {
                    var row_excluded_item = new ИсключенияИзКМ();
                    // The amount shown is what remains of Summ. A sold debt shows 0. Otherwise
                    // ExactSumm, sum_repaid_debtor and sum_debited are each subtracted when
                    // non-null. For example, Summ 1000, ExactSumm 200, repaid 100 and debited 50
                    // give 650. No unit divisor is applied, and ToString uses the current culture.
                    double tempSum = row.Summ;

                    if (row.item_sold)
                    {
                        tempSum = 0;
                    }
                    else
                    {
                        if (!row.IsExactSummNull())
                        {
                            tempSum -= row.ExactSumm;
                        }

                        if (!row.Issum_repaid_debtorNull())
                        {
                            tempSum -= row.sum_repaid_debtor;
                        }

                        if (!row.Issum_debitedNull())
                        {
                            tempSum -= row.sum_debited;
                        }

                    }

                    // The amount and the debtor name are joined into one sentence, which becomes
                    // the item's name.
                    row_excluded_item.Наименование = "Дебиторская задолженность в размере " + tempSum.ToString() + " руб., дебитор " + row.DebitorName;
                    row_excluded_item.Исключение = row.reason_for_exclusion;
                    excluded_items.Add(row_excluded_item);
                }
            }

            return new ОбъектыИсключенныеИзКМ
            {
                СписокОбъектов = excluded_items
            };
        }
    }
}
