/*
 * Fills the financial-analysis block of the XML report for one procedure. GetFinAnalysisInfo takes
 * the start date of the first analysis-type row, the balance sum from BalanceHelper and the
 * property inventory value from the procedure, and sets the other fields to null. With no analysis
 * rows it returns an empty Финанализ.
 */
using System;
using OBVEVO.CaseBook.Report.Xml;
using OBVEVO.CaseBook.FinancialActivity;
using OBVEVO.CaseBook.Xml;
using OBVEVO.Data;
using OBVEVO.CashBook.Report.Xml;
using OBVEVO.Data.DebtorDebt;
using OBVEVO.IntegrationBank;
using Newtonsoft.Json;
using OBVEVO.Domain.DebtorDebt;
using System.Xml;
using System.Web.Script.Serialization;
using OBVEVO.Data.Procedures;
using Excel = Microsoft.Office.Interop.Excel;
using OBVEVO.FinancialAnalysis;
using OBVEVO.Data.Specialists;

namespace OBVEVO.CaseBook.Report.Xml
{
    /// <summary>
    /// Класс для формирования выгрузки в XML формат для Анализ финансового состояния должника (ФНС)
    /// </summary>
    public class GetOtherForNnRD
    {
        public Финанализ GetFinAnalysisInfo(VProcedureInfo procedureInfo)
        {
            FAAnalysisServiceTypesDT dt = GARTARO.Data.FinancialAnalysis.FAAnalysisServiceTypeTableAdapter.GetFAAnalysisTypes(procedureInfo.MAN_PROC_ID);
            if (dt.Rows.Count > 0)
            {
                // Only the first row's start date is used, in the order the adapter returns the
                // rows.
                DateTime? finAnalysisDate = dt[0].START_DATE;

                // Convert.ToString formats this double with the current culture, so the decimal
                // separator depends on the thread's culture.
                double balance = BalanceHelper.GetBalanceSumm(procedureInfo.MAN_PROC_ID);

                return new Финанализ
                {
                    Анализ_деятельности = XMLModelDateHelper.GetDateString(finAnalysisDate),
                    Анилиз_документов = null,
                    Инвентаризация_имущества = procedureInfo.IsPROPERTY_INVENTORYNull() ? null : procedureInfo.PROPERTY_INVENTORY,
                    Балансовая_стоимость_имущества = Convert.ToString(balance),
                    Рыночная_стоимость_имущества = null,
                    Выявление_преднамеренного_фиктивного_банкротства = null,
                    Результаты = new РезультатыФинанализа
                    {
                        Покрытие_расходов = null,
                        Восстановить_платежеспособность = null,
                        Ходатайствовать = new Ходатайствовать
                        {
                            Введение_процедуры = null,
                            Источник_покрытия_расходов = null
                        }
                    }
                };
            }
            // Callers get a non-null object even when no analysis exists, with every field at its
            // default.
            return new Финанализ();
        }
    }
}
