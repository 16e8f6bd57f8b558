/*
 * Assembles financial-analysis report models for one procedure. BuildFinancialAnalysis combines a
 * summary, fetched through InfoAboutTheFAConditionController and mapped by
 * MapFinancialAnalysisInfo, with the loaded analysis results. BuildFinancialAnalysisDetail fills
 * its fields from other sources: the completion date of one procedure action, the procedure row's
 * inventory text and a balance figure from the latest financial data. Missing data shows up as
 * empty strings or null fields.
 */
using OBVEVO.Common;
using GARTARO.Data.CS.FA.Controllers;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Data.BO.FA;
using static OBVEVO.Data.ManagerProcedureDS;
using System;
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using OBVEVO.Domain;
using GARTARO.Common;

namespace DataAccess
{
    internal class FinancialAnalysisReportBuilder
    {
        /// <summary>
        /// Построить модель.
        /// </summary>
        public static Финанализ BuildFinancialAnalysis(ManagerProcedureRow row)
        {
            return new Финанализ()
            {
                СведенияФА = BuildInfoAboutFA(row),
                Результаты = РезультатыФинанализа.Загрузить_для_отчёта(row.manproc_id),
            };
        }
        /// <summary>
        /// Построить модель для отчета Финанализ регионального дела о банкротстве
        /// </summary>
        public static ФинанализРД BuildFinancialAnalysisDetail(ManagerProcedureRow row)
        {
            // Анализ_деятельности receives a completion date rather than text. Inventory data
            // falls back to an empty string when the column is null.
            return new ФинанализРД()
            {
                Анализ_деятельности = AnalyticDeatilityString(row),
                Инвентаризация_имущества = !row.Isinventory_dataNull() ? row.inventory_data : string.Empty,
                Балансовая_стоимость_имущества = GetBalanceCost(row),
                Результаты = РезультатыФинанализа.Загрузить_для_отчёта(row.manproc_id),
            };
        }
        /// <summary>
        /// Аналитика деятельности должника для отчета Финанализ регионального дела о банкротстве
        /// </summary>
        private static string AnalyticDeatilityString(ManagerProcedureRow row)
        {
            OBVEVO.Data.DBCommon.ManagerProcedureType typeProcedure = DBCommon.GetProcedureType(row.procedure_id);
            // The action to check depends on the procedure type: priority 21 for both observation
            // types, 13 for every other type.
            int priorityAction = (typeProcedure == OBVEVO.Data.DBCommon.ManagerProcedureType.Observation
                || typeProcedure == OBVEVO.Data.DBCommon.ManagerProcedureType.ObservationNew) ? 21 : 13;

            ActionDS ds = ActionBO.GetByProcedureIdAndPriority(row.procedure_id, priorityAction);
            // Only the first action and its first status row are considered. A missing action, a
            // missing status or a status without done_date all give an empty string.
            if (ds.Action.Count > 0)
            {
                ActionDS.ActionRow actRow = ds.Action[0];
                ActionStatusDS dsAction = ActionStatusBO.GetByID(row.manproc_id, actRow.action_id);
                if (dsAction.ActionStatus.Count > 0)
                {
                    ActionStatusDS.ActionStatusRow actstRow = dsAction.ActionStatus[0];
                    // The done date is formatted explicitly as dd.MM.yyyy.
                    if (!actstRow.Isdone_dateNull())
                        return actstRow.done_date.ToString("dd.MM.yyyy");
                }
            }
            return string.Empty;
        }
        /// <summary>
        /// Получить балансовую стоимость имущества должника из формы Финанализ
        /// </summary>
        private static string GetBalanceCost(ManagerProcedureRow procRow)
        {
            // Debt restructuring procedures report no balance value at all.
            if (DBCommon.GetProcedureType(procRow.procedure_id) == OBVEVO.Data.DBCommon.ManagerProcedureType.DebtRestructuring)
            {
                return string.Empty;
            }

            FInanalizDataNbDS financialDS = FinanalizDataBO.GetLast(procRow.manproc_id);
            if (financialDS.FinanalizDataNb.Count > 0)
            {
                // b1600 from the most recent record is used. Zero is treated like missing data and
                // yields an empty string; other values are printed with default ToString
                // formatting.
                if (financialDS.FinanalizDataNb[0].b1600 != 0)
                    return financialDS.FinanalizDataNb[0].b1600.ToString();
                return string.Empty;
            }
            return string.Empty;
        }
        /// <summary>
        /// Построить модель "Сведения о финансовом анализе"
        /// </summary>
        private static СведенияОФинансовомАнализе BuildInfoAboutFA(ManagerProcedureRow row)
        {
            // Fetches the stored summary for the procedure and maps it into the report model.
            return MapFinancialAnalysisInfo(InfoAboutTheFAConditionController.GetInfoByManProcOrDefault(row));
        }

        public static СведенияОФинансовомАнализе MapFinancialAnalysisInfo(OBVEVO.Domain.FA.InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel model)
        {
            var dataModel = new СведенияОФинансовомАнализе();
            // A null model yields a model with every field left at its default. The
            // null-conditional reads leave a date and its result null when that sub-block is
            // absent.
            if (model != null)
            {
                dataModel.Дата_финансового_анализа = model.FinancialAnalysis?.Date;
                dataModel.Результаты_финансового_анализа = model.FinancialAnalysis?.Info;
                dataModel.Дата_анализа_документов = model.AnalysisСompleted?.Date;
                dataModel.Результаты_анализа_документов = model.AnalysisСompleted?.Info;
                dataModel.Инвентаризация_имущества = model.InventoryProperty;
                dataModel.Балансовая_стоимость_имущества = model.BookValueProperty;
                dataModel.Рыночная_стоимость_имущества = model.MarketValueProperty;
                dataModel.Оценка_имущества = model.PropertyValuation;
                dataModel.Дата_проверки = model.IdentifyingSignsFictitiousBankruptcy?.Date;
                dataModel.Результаты_проверки = model.IdentifyingSignsFictitiousBankruptcy?.Info;
            }
            return dataModel;
        }
    }
}
