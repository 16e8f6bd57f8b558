/*
 * Builds the financial analysis section of a report preview from one manager procedure row. The
 * constructor looks up the procedure type once. That type picks the action priority used for the
 * activity analysis date, and it decides whether the balance value is left empty. The inventory
 * text is copied from the row, or is empty when it is null.
 */
using OBVEVO.CaseBook.Report.Xml;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Data.BO.FA;
using System;
using System.Linq;

namespace OBVEVO.CaseBook.DatamartExport.Xml.ReportPreviewService
{
    public class AnalyzePreviewService
    {
        private ManagerProcedureDS.ManagerProcedureRow managerProcedure;
        private DBCommon.ManagerProcedureType procedureType;
        public AnalyzePreviewService(ManagerProcedureDS.ManagerProcedureRow row)
        {
            managerProcedure = row;
            procedureType = DBCommon.GetProcedureType(managerProcedure.procedure_id);
        }

        public Финанализ GetAnalyze()
        {
            Финанализ result = new Финанализ
            {
                Анализ_деятельности = GetVozmozznostiProdolzeniyaDelat(),
                Инвентаризация_имущества = managerProcedure.Isinventory_dataNull()? string.Empty: managerProcedure.inventory_data,
                Балансовая_стоимость_имущества = GetStartSum()
            };
            return result;
        }

        private string GetStartSum()
        {
            // Debt restructuring procedures get no balance value at all.
            if (procedureType == DBCommon.ManagerProcedureType.DebtRestructuring)
                return string.Empty;

            string val = string.Empty;
            FInanalizDataNbDS data = FinanalizDataBO.GetLast(managerProcedure.manproc_id);
            // A zero b1600 in the latest data record counts as no data and gives an empty string.
            if (data.FinanalizDataNb.Count > 0 && data.FinanalizDataNb[0].b1600 != 0)
            {
                double d = data.FinanalizDataNb[0].b1600;

                var finData = FinanalizBO.GetById(data.FinanalizDataNb[0].finanaliz_id);
                if (finData.Finanaliz.Count > 0)
                {
                    var finrow = finData.Finanaliz[0];
                    // A unit containing "тыс" scales the value by 1000, so 1600.5 becomes 1600500,
                    // which is then formatted using the current culture.
                    if (!finrow.IsunitNull() && !string.IsNullOrEmpty(finrow.unit) && finrow.unit.Contains("тыс"))
                    {
                        d *= 1000;
                    }
                }
                val = d.ToString();
            }
            return val;
        }
        private string GetVozmozznostiProdolzeniyaDelat()
        {
            // Observation procedures look up priority 21 and all others 13, and only the first
            // action returned is checked.
            int priority = procedureType == DBCommon.ManagerProcedureType.Observation ||
                procedureType == DBCommon.ManagerProcedureType.ObservationNew ? 21 : 13;
            var actionData = ActionBO.GetByProcedureIdAndPriority(managerProcedure.procedure_id, priority);
            if (actionData.Action.Count > 0)
            {
                var action = actionData.Action[0];
                var actionStatusData = ActionStatusBO.GetByID(managerProcedure.manproc_id, action.action_id);
                if (actionStatusData.ActionStatus.Count > 0)
                {
                    var actionStatus = actionStatusData.ActionStatus[0];
                    // Gives the done date as dd.MM.yyyy; having no action, no status row or no
                    // done date leaves the result empty.
                    if (!actionStatus.Isdone_dateNull())
                    {
                        return actionStatus.done_date.ToString("dd.MM.yyyy");
                    }
                }
            }
            return string.Empty;
        }
    }
}
