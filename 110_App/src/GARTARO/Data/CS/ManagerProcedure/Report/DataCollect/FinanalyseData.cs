/*
 * Gathers the financial-analysis part of a manager procedure report from one procedure row. Both
 * Collect and CollectRD load the analysis results through РезультатыФинанализа, keyed by
 * IdentifierValue4. Collect adds the details converted from FinancialAnalysisService. CollectRD
 * instead fills the activity-analysis date, the inventory text and the balance sum from separate
 * lookups. Its private helpers turn missing data into empty strings rather than nulls, so the
 * report gets text in each field they fill.
 */
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using App.Data4;
using AppointmentSync;
using Persistence;
using OBVEVO.Domain.FA;
using ManagerProcedureRow = CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow;

namespace GARTARO.Data.CS.ManagerProcedure.Report.DataCollect
{
    internal class FinanalyseData
    {
        public static Финанализ Collect(ManagerProcedureRow manProcRow)
        {
            var data = new Финанализ
            {
                СведенияФА = GetAnalizInfo(manProcRow),
                Результаты = РезультатыФинанализа.Загрузить_для_отчёта(manProcRow.IdentifierValue4)
            };
            return data;
        }

        public static ФинанализРД CollectRD(ManagerProcedureRow manProcRow)
        {
            // Unlike Collect, this variant reads its text fields straight from the procedure row
            // and lookups, not from the converted analysis model. The inventory text is
            // TextValue13, used only when Column30 is not null; otherwise it is an empty string.
            var data = new ФинанализРД
            {
                 Анализ_деятельности = GetAnalizDate(manProcRow),
                 Инвентаризация_имущества = !manProcRow.IsColumn30Null() ? manProcRow.TextValue13 : string.Empty,
                 Балансовая_стоимость_имущества = GetBalanceSum(manProcRow),
                 Результаты = РезультатыФинанализа.Загрузить_для_отчёта(manProcRow.IdentifierValue4)
            };
         return data;
        }

        /// <summary>
        /// Picks the lookup number by the debtor's ownership type: 21 for a legal entity or an
        /// enterprise, and 13 for any other type. Only the first contact-person row is used, and
        /// then only the first report item. The action date is formatted as day.month.year with
        /// dots. Any missing row or null date yields an empty string.
        /// </summary>
        private static string GetAnalizDate(ManagerProcedureRow manProcRow)
        {
            var dept = RecordHelper.FindAssetType(manProcRow.DebtorId, null);
            var goodDebt = dept == RecordHelper.OwnershipType2.LegalEntity || dept == RecordHelper.OwnershipType2.Enterprise;
            var presenceFADateInCINRow = goodDebt ? ProcessRepository.GetByIdAndNumber(manProcRow.DebtorId, 21) : ProcessRepository.GetByIdAndNumber(manProcRow.DebtorId, 13);
            if (presenceFADateInCINRow.ContactPersons.Count > 0)
            {
                var valueFADateCINRow = presenceFADateInCINRow.ContactPersons[0];
                var presenceFAInfoInCIF = ActionRepository.FindAction(manProcRow.IdentifierValue4, valueFADateCINRow.Id, null);
                if (presenceFAInfoInCIF.ReportItems.Count > 0)
                {
                    var valueFAInfoCIFRow = presenceFAInfoInCIF.ReportItems[0];
                    if (!valueFAInfoCIFRow.IsActionDateNull())
                        return valueFAInfoCIFRow.ActionDate.ToString("dd.MM.yyyy");
                }
            }
            return string.Empty;
        }
        
        /// <summary>
        /// Citizens get no balance value. Otherwise the Amount of the first record loaded for the
        /// procedure is returned via ToString, which follows the current culture. A zero amount and
        /// an empty record set both give an empty string, so zero and missing look the same in the
        /// report.
        /// </summary>
        private static string GetBalanceSum(ManagerProcedureRow manProcRow)
        {
            if (RecordHelper.FindAssetType(manProcRow.DebtorId, null) == RecordHelper.OwnershipType2.Citizen) return string.Empty;
            var rows = TableRepository.LoadRecordsByProvider(manProcRow.IdentifierValue4);
            if (rows.Records.Count > 0)
            {
                return rows.Records[0].Amount != 0 ? rows.Records[0].Amount.ToString() : string.Empty;
            }
            return string.Empty;
        }

        private static СведенияОФинансовомАнализе GetAnalizInfo(ManagerProcedureRow manProcRow)
        {
            return ConvertToReportAUInfoFA(FinancialAnalysisService.CreateFromRecord(manProcRow));
        }

        /// <summary>
        /// Copies the analysis model field by field into the report type. A null model gives an
        /// object with every field left at its default. A null FinancialAnalysis, AnalysisСompleted
        /// or IdentifyingSignsFictitiousBankruptcy part leaves only its own date and info pair
        /// null, and the other fields still copy.
        /// </summary>
        public static СведенияОФинансовомАнализе ConvertToReportAUInfoFA(InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel infoFA)
        {
            var statementAUInfoFA = new СведенияОФинансовомАнализе();
            if (infoFA != null)
            {
                statementAUInfoFA.Дата_финансового_анализа = infoFA.FinancialAnalysis?.Date;
                statementAUInfoFA.Результаты_финансового_анализа = infoFA.FinancialAnalysis?.Info;
                statementAUInfoFA.Дата_анализа_документов = infoFA.AnalysisСompleted?.Date;
                statementAUInfoFA.Результаты_анализа_документов = infoFA.AnalysisСompleted?.Info;
                statementAUInfoFA.Инвентаризация_имущества = infoFA.InventoryProperty;
                statementAUInfoFA.Балансовая_стоимость_имущества = infoFA.BookValueProperty;
                statementAUInfoFA.Рыночная_стоимость_имущества = infoFA.MarketValueProperty;
                statementAUInfoFA.Оценка_имущества = infoFA.PropertyValuation;
                statementAUInfoFA.Дата_проверки = infoFA.IdentifyingSignsFictitiousBankruptcy?.Date;
                statementAUInfoFA.Результаты_проверки = infoFA.IdentifyingSignsFictitiousBankruptcy?.Info;
            }
            return statementAUInfoFA;
        }
    }
}
