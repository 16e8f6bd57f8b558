/*
 * Assembles the list of items excluded from КМ for one procedure. It draws on two sources keyed by
 * manproc_id, both from ExcludedItemFromKMController: the item list and the DeptorsDebt rows. Only
 * rows with a non-empty reason_for_exclusion are reported. Item rows get a description built from
 * report_string for personal items, or from name plus group-specific details for two sets of
 * system item groups. Debt rows get a remaining amount computed from several sums. Item entries
 * come first, then debt entries, all in one ОбъектыИсключенныеИзКМ.
 */
using GARTARO.Data.CS.Documents.Controller;
using GARTARO.ReportPreviewPersonal.Report.Models;
using GARTARO.ReportPreviewPersonal.Models;
using OBVEVO.Data;
using OBVEVO.Domain.ItemInfo;
using System.Collections.Generic;

namespace App.Reports
{
    internal class ExcludedItemsReportBuilder
    {

        public static ОбъектыИсключенныеИзКМ GetExcludedObjects(ManagerProcedureDS.ManagerProcedureRow managerProcedureRow)
        {
            ExcludedItemFromKMController excludedItemFromKMController = new ExcludedItemFromKMController(DB.g_Connection);
            ItemListDS excludedItemFromKM = excludedItemFromKMController.GetExcludedListFromKM(managerProcedureRow.manproc_id);

            List<ИсключенияИзКМ> исключияИзКМ = new List<ИсключенияИзКМ>();
            foreach (var excludedItemFromKMRow in excludedItemFromKM.ItemList)
            {
                // Taken together, the condition admits a row only when reason_for_exclusion is
                // neither DB null nor an empty string.
                if (!excludedItemFromKMRow.Isreason_for_exclusionNull() && (excludedItemFromKMRow.Isreason_for_exclusionNull()
                    || !string.IsNullOrEmpty(excludedItemFromKMRow.reason_for_exclusion)))
                {
                    // Personal items use the prepared report_string as it is, with no
                    // group-specific details appended.
                    if (excludedItemFromKMRow.is_personal)
                    {
                        исключияИзКМ.Add(new ИсключенияИзКМ
                        {
                            Наименование = excludedItemFromKMRow.report_string,
                            Исключение = excludedItemFromKMRow.reason_for_exclusion
                        });
                    }
                    else
                    {
                        var info = new ИсключенияИзКМ()
                        {
                            Наименование = excludedItemFromKMRow.name,
                        };
                        // For this set of groups the name is extended with made_year and quantity
                        // when each is not null. For example, name "X", made_year 2010 and
                        // quantity 1 give "X, год выпуска: 2010, количество: 1".
                        if (excludedItemFromKMRow.group_id == DBCommon.GetGuid(DBCommon.SystemItemGroups.Вода_надводная) ||
                            excludedItemFromKMRow.group_id == DBCommon.GetGuid(DBCommon.SystemItemGroups.Вода_подводная) ||
                            excludedItemFromKMRow.group_id == DBCommon.GetGuid(DBCommon.SystemItemGroups.Самоходные_машины_и_прицепы_к_ним_Прочее) ||
                            excludedItemFromKMRow.group_id == DBCommon.GetGuid(DBCommon.SystemItemGroups.Спецтехника) ||
                            excludedItemFromKMRow.group_id == DBCommon.GetGuid(DBCommon.SystemItemGroups.Транспорт_легковой) ||
                            excludedItemFromKMRow.group_id == DBCommon.GetGuid(DBCommon.SystemItemGroups.Транспорт_спец) ||
                            excludedItemFromKMRow.group_id == DBCommon.GetGuid(DBCommon.SystemItemGroups.Транспорт_грузовой))
                        {
                            if (!excludedItemFromKMRow.Ismade_yearNull())
                            {
                                info.Наименование += ", год выпуска: " + excludedItemFromKMRow.made_year.ToString();
                            }
                            if (!excludedItemFromKMRow.IsquantityNull())
                            {
                                info.Наименование += ", количество: " + excludedItemFromKMRow.quantity.ToString();
                            }
                        }
                        else if (excludedItemFromKMRow.group_id == DBCommon.GetGuid(DBCommon.SystemItemGroups.Здание_сооружение) ||
                            excludedItemFromKMRow.group_id == DBCommon.GetGuid(DBCommon.SystemItemGroups.Земельный_участок) ||
                            excludedItemFromKMRow.group_id == DBCommon.GetGuid(DBCommon.SystemItemGroups.Жилое) ||
                            excludedItemFromKMRow.group_id == DBCommon.GetGuid(DBCommon.SystemItemGroups.Помещение))
                        {
                            if (!excludedItemFromKMRow.IsjsonNull())
                            {
                                System.Web.Script.Serialization.JavaScriptSerializer ser = new System.Web.Script.Serialization.JavaScriptSerializer();
                                RealEstateInfo json = ser.Deserialize<RealEstateInfo>(excludedItemFromKMRow.json);
                                // Each field is appended only when present, in this order:
                                // KadastrNumber, Appointment, SquareObject, Address. Strings must
                                // be non-empty and SquareObject must be above zero.
                                if (!string.IsNullOrEmpty(json.KadastrNumber))
                                {
                                    info.Наименование += ", кадастровый номер: " + json.KadastrNumber.ToString();
                                }
                                if (!string.IsNullOrEmpty(json.Appointment))
                                {
                                    info.Наименование += ", назначение: " + json.Appointment.ToString();
                                }
                                if (json.SquareObject > 0)
                                {
                                    info.Наименование += ", площадь: " + json.SquareObject.ToString();
                                }
                                if (!string.IsNullOrEmpty(json.Address))
                                {
                                    info.Наименование += ", адрес: " + json.Address.ToString();
                                }
                            }
                        }

                        // Items outside both group sets reach this point with just their name, and
                        // every non-personal item gets its reason here.
                        info.Исключение = excludedItemFromKMRow.reason_for_exclusion;
                        исключияИзКМ.Add(info);
                    }
                }
            }


            // A second query for the same procedure supplies the DeptorsDebt rows, which use the
            // same reason filter as the items.
            var excludedItemFromKMDS = excludedItemFromKMController.GetExcludedItemFromKM(managerProcedureRow.manproc_id);
            foreach (var excludedItemFromKMDS_DeptorsDebtRow in excludedItemFromKMDS.DeptorsDebt)
            {
                if (!excludedItemFromKMDS_DeptorsDebtRow.Isreason_for_exclusionNull() && (excludedItemFromKMDS_DeptorsDebtRow.Isreason_for_exclusionNull()
                    || !string.IsNullOrEmpty(excludedItemFromKMDS_DeptorsDebtRow.reason_for_exclusion)))
                {
                    var info = new ИсключенияИзКМ();
                    // The amount is Summ less ExactSumm, sum_repaid_debtor and sum_debited, each
                    // subtracted only when not null; a sold item reports 0. Example: Summ 1000,
                    // ExactSumm 200, sum_repaid_debtor 300 and a null sum_debited give 500.
                    double sum = excludedItemFromKMDS_DeptorsDebtRow.Summ;
                    if (excludedItemFromKMDS_DeptorsDebtRow.item_sold)
                        sum = 0;
                    else
                    {
                        if (!excludedItemFromKMDS_DeptorsDebtRow.IsExactSummNull())
                            sum -= excludedItemFromKMDS_DeptorsDebtRow.ExactSumm;
                        if (!excludedItemFromKMDS_DeptorsDebtRow.Issum_repaid_debtorNull())
                            sum -= excludedItemFromKMDS_DeptorsDebtRow.sum_repaid_debtor;
                        if (!excludedItemFromKMDS_DeptorsDebtRow.Issum_debitedNull())
                            sum -= excludedItemFromKMDS_DeptorsDebtRow.sum_debited;
                    }

                    // The double is concatenated with default formatting, so its decimal separator
                    // follows the current culture.
                    info.Наименование = "" +
                        "Дебиторская задолженность в размере " + sum + " руб." +
                        ", дебитор " + excludedItemFromKMDS_DeptorsDebtRow.DebitorName;
                    info.Исключение = excludedItemFromKMDS_DeptorsDebtRow.reason_for_exclusion;
                    исключияИзКМ.Add(info);
                }
            }
            // When no row qualifies, the list is empty rather than null.
            return new ОбъектыИсключенныеИзКМ()
            {
                СписокОбъектов = исключияИзКМ
            };
        }

    }
}
