/*
 * Builds the financial-analysis section of a report for one procedure from stored records. It
 * takes the creation date of the procedure's first financial-analysis row, the procedure's
 * inventory data and the balance value of its items, and leaves the other fields and the nested
 * results block empty.
 */
using System;
using log4net;
using OBVEVO.CaseBook.Xml;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Data.BO.FA;
using OBVEVO.DataExchange.Xml;

namespace OBVEVO.CaseBook.Report.Xml
{
    public class GetOtherForNnRD
    {
        #region  Финанализ	2.25 Ходатайствую
        //		основание	Финанализ
        public Финанализ GetFinAnalysisInfo(ManagerProcedureDS.ManagerProcedureRow procedureInfo)
        {
            var dataset = FinanalizBO.GetList(procedureInfo.manproc_id);
            if (dataset.Finanaliz.Count > 0)
            {
                // Only the first row is used; when several exist, the one chosen depends on the
                // order FinanalizBO returns them.
                var row = dataset.Finanaliz[0];
                var dateFinanalyze = row.date_created;
                var priceP = ItemListBO.GetBalancePrice(procedureInfo.manproc_id);

                var item = new Финанализ()
                {
                    Анализ_деятельности = XMLModelDateHelper.GetDateString(dateFinanalyze),
                    Анилиз_документов = null,
                    Инвентаризация_имущества = !procedureInfo.Isinventory_dataNull()
                        ? procedureInfo.inventory_data
                        : null,
                    Балансовая_стоимость_имущества = Convert.ToString(priceP),
                    Рыночная_стоимость_имущества = null,
                    Выявление_преднамеренного_фиктивного_банкротства = null,
                    Результаты = new РезультатыФинанализа()
                    {
                        Покрытие_расходов = null,
                        Восстановить_платежеспособность = null,
                        Ходатайствовать = new Ходатайствовать()
                        {
                            Введение_процедуры = null,
                            Источник_покрытия_расходов = null
                        }
                    }
                };

                return item;
            }
            // With no analysis rows an empty object is returned rather than null, so callers need
            // no null check.
            return new Финанализ();
        }

    }
    #endregion
}
