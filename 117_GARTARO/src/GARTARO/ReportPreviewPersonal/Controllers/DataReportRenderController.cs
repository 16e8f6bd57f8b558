/*
 * Builds the data object for each section of the manager's report from a
 * ManagerReportPreviewDataBuffer. Each static method calls a collector or builder and wraps its
 * result in an anonymous object, with property names matching the report's elements. Many sections
 * create an empty Сведения_о_процедуре and fill only the branch (Процедура_РИ, Процедура_УД or
 * Процедура_РД) chosen by the buffer's IsRI, IsUD and IsRD flags. These flags are tested in that
 * order, so at most one branch is set. If no tested flag is true, the container is returned empty.
 * Конец joins two section objects with ObjectMerger.MergeObjects, which converts them into
 * ExpandoObject trees and merges those trees key by key.
 */
using GARTARO.ReportPreviewPersonal.Models;
using GARTARO.ReportPreviewPersonal.Report;
using GARTARO.ReportPreviewPersonal.Report.DataCollect;
using GARTARO.ReportPreviewPersonal.Report.Helpers;
using GARTARO.ReportPreviewPersonal.Report.Models;
using App.Claims;
using App.Exchange;
using App.Payments;
using App.Reports;
using App.Reports.Income;
using Complaints;
using System;

namespace GARTARO.ReportPreviewPersonal.Controllers
{
    /// <summary>
    /// Контроллер, отвечающий за формиирование данных для XML отчета
    /// </summary>
    public class DataReportRenderController
    {
        /// <summary>
        /// Формирование_реестра
        /// </summary>
        /// <param name="dataBuffer">данные для формирования</param>
        /// <param name="dateReport">дата, на которую формируется отчет АУ</param>
        /// <returns>XML data</returns>
        public static object Формирование_реестра(ManagerReportPreviewDataBuffer dataBuffer, DateTime? dateReport = null)
        {
            // dateReport is passed on unchanged and may be null here.
            var регПроцедура = new { Формирование_реестра = RegistryInfoData.Collect(dataBuffer, dateReport) };
            return регПроцедура;
        }

        /// <summary>
        /// Реестродержатель
        /// </summary>
        /// <param name="dataBuffer">данные для формирования</param>
        /// <param name="dateReport">дата, на которую формируется отчет АУ</param>
        /// <returns>XML data</returns>
        public static object Реестродержатель(ManagerReportPreviewDataBuffer dataBuffer, DateTime? dateReport = null)
        {
            // dateReport is accepted for a uniform signature but is not used, because
            // RegistryHolderData.Collect takes only the buffer.
            var реестродержатель = new { Реестродержатель = RegistryHolderData.Collect(dataBuffer) };
            return реестродержатель;
        }

        /// <summary>
        /// Информация_о_мерах
        /// </summary>
        /// <param name="dataBuffer">данные для формирования</param>
        /// <param name="dateReport">дата, на которую формируется отчет АУ</param>
        /// <returns>XML data</returns>
        public static object Информация_о_мерах(ManagerReportPreviewDataBuffer dataBuffer, DateTime? dateReport = null)
        {
            var информацияОМерах = new { Информация_о_мерах = MeasureData.Collect(dataBuffer, dateReport) };
            return информацияОМерах;
        }

        /// <summary>
        /// Сведения_о_дебиторке
        /// </summary>
        /// <param name="dataBuffer">данные для формирования</param>
        /// <param name="dateReport">дата, на которую формируется отчет АУ</param>
        /// <returns>XML data</returns>
        public static object Сведения_о_дебиторке(ManagerReportPreviewDataBuffer dataBuffer, DateTime? dateReport = null)
        {
            // Only RI and UD procedures get a debtor-debt branch. For any other procedure kind the
            // returned container has no branch set.
            var сведенияОПроцедуре = new { Сведения_о_процедуре = new Сведения_о_процедуре() };
            // RI is tested before UD, so a buffer with both flags true fills only Процедура_РИ.
            if (dataBuffer.IsRI)
                сведенияОПроцедуре.Сведения_о_процедуре.Процедура_РИ = new ПроцедураРИ
                {
                    Сведения_о_дебиторке = DebtorDebtData.Collect(dataBuffer),
                };
            else if (dataBuffer.IsUD)
                сведенияОПроцедуре.Сведения_о_процедуре.Процедура_УД = new ПроцедураУД
                {
                    Сведения_о_дебиторке = DebtorDebtData.Collect(dataBuffer),
                };

            return сведенияОПроцедуре;
        }

        /// <summary>
        /// Сведения_о_продаже_имущества
        /// </summary>
        /// <param name="dataBuffer">данные для формирования</param>
        /// <param name="dateReport">дата, на которую формируется отчет АУ</param>
        /// <returns>XML data</returns>
        public static object Сведения_о_продаже_имущества(ManagerReportPreviewDataBuffer dataBuffer, DateTime? dateReport = null)
        {
            // ЕдИзм sits beside the procedure container and is derived from IsPhysical. Sale data
            // is filled only for RI and UD.
            var сведенияОПроцедуре = new { ЕдИзм = GenerationParametersReportHelper.GetCostUnits(dataBuffer.IsPhysical), Сведения_о_процедуре = new Сведения_о_процедуре() };
            if (dataBuffer.IsRI)
                сведенияОПроцедуре.Сведения_о_процедуре.Процедура_РИ = new ПроцедураРИ
                {
                    Сведения_о_продаже_имущества = BankruptcyEstateSalesData.Collect(dataBuffer, dateReport),
                };
            else if (dataBuffer.IsUD)
                сведенияОПроцедуре.Сведения_о_процедуре.Процедура_УД = new ПроцедураУД
                {
                    Сведения_о_продаже_имущества = BankruptcyEstateSalesData.Collect(dataBuffer, dateReport),
                };

            return сведенияОПроцедуре;
        }

        /// <summary>
        /// Оценка_имущества
        /// </summary>
        /// <param name="dataBuffer">данные для формирования</param>
        /// <param name="dateReport">дата, на которую формируется отчет АУ</param>
        /// <returns>XML data</returns>
        public static object Оценка_имущества(ManagerReportPreviewDataBuffer dataBuffer, DateTime? dateReport = null)
        {
            // A null estimate_data column becomes an empty string, so the element is still present
            // but empty. All three procedure kinds are handled.
            var сведенияОПроцедуре = new { Сведения_о_процедуре = new Сведения_о_процедуре() };
            if (dataBuffer.IsRI)
                сведенияОПроцедуре.Сведения_о_процедуре.Процедура_РИ = new ПроцедураРИ
                {
                    Оценка_имущества = dataBuffer.ManagerProcedureRow.Isestimate_dataNull() ? string.Empty : dataBuffer.ManagerProcedureRow.estimate_data,
                };
            else if (dataBuffer.IsUD)
                сведенияОПроцедуре.Сведения_о_процедуре.Процедура_УД = new ПроцедураУД
                {
                    Оценка_имущества = dataBuffer.ManagerProcedureRow.Isestimate_dataNull() ? string.Empty : dataBuffer.ManagerProcedureRow.estimate_data,
                };
            else if (dataBuffer.IsRD)
                сведенияОПроцедуре.Сведения_о_процедуре.Процедура_РД = new ПроцедураРД
                {
                    Оценка_имущества = dataBuffer.ManagerProcedureRow.Isestimate_dataNull() ? string.Empty : dataBuffer.ManagerProcedureRow.estimate_data,
                };

            return сведенияОПроцедуре;
        }

        /// <summary>
        /// Инвентаризация_имущества
        /// </summary>
        /// <param name="dataBuffer">данные для формирования</param>
        /// <param name="dateReport">дата, на которую формируется отчет АУ</param>
        /// <returns>XML data</returns>
        public static object Инвентаризация_имущества(ManagerReportPreviewDataBuffer dataBuffer, DateTime? dateReport = null)
        {
            // Same pattern as Оценка_имущества, using inventory_data; a null column gives an empty
            // string.
            var сведенияОПроцедуре = new { Сведения_о_процедуре = new Сведения_о_процедуре() };
            if (dataBuffer.IsRI)
                сведенияОПроцедуре.Сведения_о_процедуре.Процедура_РИ = new ПроцедураРИ
                {
                    Инвентаризация_имущества = dataBuffer.ManagerProcedureRow.Isinventory_dataNull() ? string.Empty : dataBuffer.ManagerProcedureRow.inventory_data,
                };
            else if (dataBuffer.IsUD)
                сведенияОПроцедуре.Сведения_о_процедуре.Процедура_УД = new ПроцедураУД
                {
                    Инвентаризация_имущества = dataBuffer.ManagerProcedureRow.Isinventory_dataNull() ? string.Empty : dataBuffer.ManagerProcedureRow.inventory_data,
                };
            else if (dataBuffer.IsRD)
                сведенияОПроцедуре.Сведения_о_процедуре.Процедура_РД = new ПроцедураРД
                {
                    Инвентаризация_имущества = dataBuffer.ManagerProcedureRow.Isinventory_dataNull() ? string.Empty : dataBuffer.ManagerProcedureRow.inventory_data,
                };

            return сведенияОПроцедуре;
        }

        /// <summary>
        /// Имущество_Гражданина
        /// </summary>
        /// <param name="dataBuffer">данные для формирования</param>
        /// <param name="dateReport">дата, на которую формируется отчет АУ</param>
        /// <returns>XML data</returns>
        public static object Имущество_Гражданина(ManagerReportPreviewDataBuffer dataBuffer, DateTime? dateReport = null)
        {
            // The debtor is collected once, before branching, and goes to the top level whatever
            // the procedure kind.
            var должник = DebtorData.Collect(dataBuffer, dateReport);
            var сведенияОПроцедуре = new { ЕдИзм = GenerationParametersReportHelper.GetCostUnits(dataBuffer.IsPhysical), Должник = должник,
                                           Сведения_о_процедуре = new Сведения_о_процедуре() };
            // RI and UD get both Конкурсная_Масса and Имущество_Гражданина. RD gets only
            // Имущество_Гражданина.
            if (dataBuffer.IsRI)
                сведенияОПроцедуре.Сведения_о_процедуре.Процедура_РИ = new ПроцедураРИ
                {
                    Конкурсная_Масса = AssetReportBuilder.BuildReport(dataBuffer),
                    Имущество_Гражданина = PersonalPropertyData.Collect(dataBuffer),
                };
            else if (dataBuffer.IsUD)
                сведенияОПроцедуре.Сведения_о_процедуре.Процедура_УД = new ПроцедураУД
                {
                    Конкурсная_Масса = AssetReportBuilder.BuildReport(dataBuffer),
                    Имущество_Гражданина = PersonalPropertyData.Collect(dataBuffer),
                };
            else if (dataBuffer.IsRD)
                сведенияОПроцедуре.Сведения_о_процедуре.Процедура_РД = new ПроцедураРД
                {
                    Имущество_Гражданина = PersonalPropertyData.Collect(dataBuffer),
                };

            return сведенияОПроцедуре;
        }

        /// <summary>
        /// Должник
        /// </summary>
        /// <param name="dataBuffer">данные для формирования</param>
        /// <param name="dateReport">дата, на которую формируется отчет АУ</param>
        /// <returns>XML data</returns>
        public static object Должник(ManagerReportPreviewDataBuffer dataBuffer, DateTime? dateReport = null)
        {
            var debtor = DebtorData.Collect(dataBuffer, dateReport);
            // Должник_АУ is copied from is_iomanager. Only a UD procedure gets the
            // Снят_с_регистрации flag. Конец reuses this object as the base of its merge.
            var сведенияОПроцедуре = new { Должник_АУ = dataBuffer.ManagerProcedureRow.is_iomanager, Должник = debtor,
                                           Сведения_о_процедуре = new Сведения_о_процедуре() };
            if (dataBuffer.IsUD)
                сведенияОПроцедуре.Сведения_о_процедуре.Процедура_УД = new ПроцедураУД
                {
                    Снят_с_регистрации = dataBuffer.DebtorRow.deregistred
                };

            return сведенияОПроцедуре;
        }

        public static object Жалобы_На_Действия_АУ(ManagerReportPreviewDataBuffer dataBuffer, DateTime? dateReport = null)
        {
            // Only the procedure row is passed to the appeal collector, not the whole buffer.
            var appeal = new { Жалоба = AppealData.Collect(dataBuffer.ManagerProcedureRow, dateReport) };
            return appeal;
        }

        public static object Привлеченные_специалисты(ManagerReportPreviewDataBuffer dataBuffer, DateTime? dateReport = null)
        {
            var team = new { Информация_о_привлеченных_специалистах = ManagerTeamData.Collect(dataBuffer, dateReport) };
            return team;
        }

        public static object Арбитражный_управляющий(ManagerReportPreviewDataBuffer dataBuffer, DateTime? dateReport = null)
        {
            // Дата is formatted from the nullable dateReport by GetDateString. This object is also
            // merged into the result of Конец.
            var manager = new
            {
                Дата = dateReport.GetDateString(),
                Управляющий = ManagerData.Collect(dataBuffer)
            };
            return manager;
        }

        public static object Судебное_дело(ManagerReportPreviewDataBuffer dataBuffer, DateTime? dateReport = null)
        {
            // dateReport.Value throws InvalidOperationException when no date is given, so callers
            // must pass a date even though the parameter defaults to null.
            return new
            {
                advancedVU = OBVEVO.Common.Settings.Instance.AdvancedVU,
                organization = dataBuffer.ManagerProcedureRow.p_name,
                Судебное_дело = CourtCaseData.Collect(dataBuffer, dateReport.Value)
            };
        }

        public static object Сведения_о_требованиях_кредиторов(ManagerReportPreviewDataBuffer dataBuffer, DateTime? dateReport = null)
        {
            // Requires a non-null dateReport, because .Value throws otherwise.
            var claim = new
            {
                СведенияОРеестреТребованийКредиторов = ClaimHistoryEntry.BuildReportFromBuffer(dataBuffer, dateReport.Value)
            };
            return claim;
        }

        public static object Сведения_о_текущих_требованиях(ManagerReportPreviewDataBuffer dataBuffer, DateTime? dateReport = null)
        {
            // Also requires a non-null dateReport for .Value.
            var claim = new
            {
                СведенияОТекущихТребованияхКредиторов = CurrentClaimsDataRD_RI.Collect(dataBuffer, dateReport.Value)
            };
            return claim;
        }

        /// <summary>
        /// Has no dateReport parameter, unlike the other sections. The financial analysis is taken
        /// from the buffer alone, for all three procedure kinds.
        /// </summary>
        public static object Финанализ(ManagerReportPreviewDataBuffer dataBuffer)
        {
            var сведенияОПроцедуре = new { Сведения_о_процедуре = new Сведения_о_процедуре() };
            if (dataBuffer.IsRI)
                сведенияОПроцедуре.Сведения_о_процедуре.Процедура_РИ = new ПроцедураРИ
                {
                    Финанализ = FinancialAnalysisReportBuilder.GetFinancialAnalysisFromBuffer(dataBuffer),
                };
            else if (dataBuffer.IsUD)
                сведенияОПроцедуре.Сведения_о_процедуре.Процедура_УД = new ПроцедураУД
                {
                    Финанализ = FinancialAnalysisReportBuilder.GetFinancialAnalysisFromBuffer(dataBuffer),
                };
            else if (dataBuffer.IsRD)
                сведенияОПроцедуре.Сведения_о_процедуре.Процедура_РД = new ПроцедураРД
                {
                    Финанализ = FinancialAnalysisReportBuilder.GetFinancialAnalysisFromBuffer(dataBuffer),
                };

            return сведенияОПроцедуре;
        }

        public static object Работники(ManagerReportPreviewDataBuffer dataBuffer, DateTime? dateReport = null)
        {
            // Workers are reported for RI, UD and RD.
            var сведенияОПроцедуре = new { Сведения_о_процедуре = new Сведения_о_процедуре() };
            if (dataBuffer.IsRI)
                сведенияОПроцедуре.Сведения_о_процедуре.Процедура_РИ = new ПроцедураРИ
                {
                    Работники = WorkerListBuilder.BuildWorkersFromBuffer(dataBuffer, dateReport),
                };
            else if (dataBuffer.IsUD)
                сведенияОПроцедуре.Сведения_о_процедуре.Процедура_УД = new ПроцедураУД
                {
                    Работники = WorkerListBuilder.BuildWorkersFromBuffer(dataBuffer, dateReport),
                };
            else if (dataBuffer.IsRD)
                сведенияОПроцедуре.Сведения_о_процедуре.Процедура_РД = new ПроцедураРД
                {
                    Работники = WorkerListBuilder.BuildWorkersFromBuffer(dataBuffer, dateReport),
                };

            return сведенияОПроцедуре;
        }

        public static object Поступления_на_основной_счет(ManagerReportPreviewDataBuffer dataBuffer, DateTime? dateReport = null)
        {
            // Main-account incomes are filled only for RI and UD. ЕдИзм is added at the top level.
            var сведенияОПроцедуре = new { ЕдИзм = GenerationParametersReportHelper.GetCostUnits(dataBuffer.IsPhysical), Сведения_о_процедуре = new Сведения_о_процедуре() };
            if (dataBuffer.IsRI)
                сведенияОПроцедуре.Сведения_о_процедуре.Процедура_РИ = new ПроцедураРИ
                {
                    Поступления_на_основной_счет = IncomeReportBuilder.BuildIncomesFromBuffer(dataBuffer, dateReport),
                };
            else if (dataBuffer.IsUD)
                сведенияОПроцедуре.Сведения_о_процедуре.Процедура_УД = new ПроцедураУД
                {
                    Поступления_на_основной_счет = IncomeReportBuilder.BuildIncomesFromBuffer(dataBuffer, dateReport),
                };

            return сведенияОПроцедуре;
        }

        public static object Поступления_наличных_средств(ManagerReportPreviewDataBuffer dataBuffer, DateTime? dateReport = null)
        {
            // Cash incomes are filled only for RI and UD.
            var сведенияОПроцедуре = new { ЕдИзм = GenerationParametersReportHelper.GetCostUnits(dataBuffer.IsPhysical), Сведения_о_процедуре = new Сведения_о_процедуре() };
            if (dataBuffer.IsRI)
                сведенияОПроцедуре.Сведения_о_процедуре.Процедура_РИ = new ПроцедураРИ
                {
                    Поступления_наличных_средств = IncomeCollector.GetIncomesFromBuffer(dataBuffer, dateReport),
                };
            else if (dataBuffer.IsUD)
                сведенияОПроцедуре.Сведения_о_процедуре.Процедура_УД = new ПроцедураУД
                {
                    Поступления_наличных_средств = IncomeCollector.GetIncomesFromBuffer(dataBuffer, dateReport),
                };

            return сведенияОПроцедуре;
        }

        public static object Расходы_на_процедуру(ManagerReportPreviewDataBuffer dataBuffer, DateTime? dateReport = null)
        {
            // Expenses sit at the top level beside ЕдИзм, with no procedure container and no
            // branching by procedure kind.
            var сведенияОПроцедуре = new { ЕдИзм = GenerationParametersReportHelper.GetCostUnits(dataBuffer.IsPhysical),
                                           РасходыНаПроцедуру = ProcedureExpenseBuilder.BuildBufferExpenses(dataBuffer, dateReport) };
            return сведенияОПроцедуре;
        }

        public static object Отчет_по_мероприятиям(ManagerReportPreviewDataBuffer dataBuffer, DateTime? dateReport = null)
        {
            // A null dateReport is replaced by DateTime.Now, the local current time, so the result
            // depends on when the method is called.
            var report = new
            {
                Отчет_по_мероприятию = ReportBuilder.LoadReports(dataBuffer, dateReport ?? DateTime.Now)
            };
            return report;
        }

        public static object Собрания(ManagerReportPreviewDataBuffer dataBuffer, DateTime? dateReport = null)
        {
            // Meetings are placed under a Latin-named property, GeneralMeetings.
            var сomittee = new { GeneralMeetings = MeetingReportBuilder.CreateReportFromBuffer(dataBuffer, dateReport) };
            return сomittee;
        }

        public static object Корреспонденция(ManagerReportPreviewDataBuffer dataBuffer, DateTime? dateReport = null)
        {
            // A missing date falls back to DateTime.Now.
            var correspondence = new
            {
                Корреспонденция = CorrespondenceReportBuilder.BuildFromBuffer(dataBuffer, dateReport ?? DateTime.Now)
            };
            return correspondence;
        }

        public static object Иная_информация(ManagerReportPreviewDataBuffer dataBuffer, DateTime? dateReport = null)
        {
            // A null description column becomes an empty string.
            var info = new
            {
                Иная_информация_арбитражного_управляющего = dataBuffer.ManagerProcedureRow.IsdescriptionNull() ? string.Empty : dataBuffer.ManagerProcedureRow.description
            };
            return info;
        }

        public static object Приложения_к_отчету(ManagerReportPreviewDataBuffer dataBuffer, DateTime? dateReport = null)
        {
            // Attached documents use DateTime.Now when no date is given.
            var documents = new { Приложенные_документы = AttachedDocumentProvider.GetAttachedDocumentsFromBuffer(dataBuffer, dateReport ?? DateTime.Now) };
            return documents;
        }

        public static object Выплаты_должнику(ManagerReportPreviewDataBuffer dataBuffer, DateTime? dateReport = null)
        {
            // Payouts and dependents are filled together, and only for RI and UD.
            var сведенияОПроцедуре = new { ЕдИзм = GenerationParametersReportHelper.GetCostUnits(dataBuffer.IsPhysical), Сведения_о_процедуре = new Сведения_о_процедуре() };
            if (dataBuffer.IsRI)
                сведенияОПроцедуре.Сведения_о_процедуре.Процедура_РИ = new ПроцедураРИ
                {
                    Выплаты_должнику = PayoutReport.GetPayoutsFromBuffer(dataBuffer, dateReport),
                    Иждивенцы = DependentsReportBuilder.GetDependentsFromBuffer(dataBuffer, dateReport),
                };
            else if (dataBuffer.IsUD)
                сведенияОПроцедуре.Сведения_о_процедуре.Процедура_УД = new ПроцедураУД
                {
                    Выплаты_должнику = PayoutReport.GetPayoutsFromBuffer(dataBuffer, dateReport),
                    Иждивенцы = DependentsReportBuilder.GetDependentsFromBuffer(dataBuffer, dateReport),
                };

            return сведенияОПроцедуре;
        }

        public static object Конец(ManagerReportPreviewDataBuffer dataBuffer, DateTime? dateReport = null)
        {
            // Result of Должник is converted first, then Дата and Управляющий are merged in. Their
            // top-level keys don't overlap, so nothing is overwritten there. The result is an
            // ExpandoObject, not an anonymous object, and members that the conversion turns to
            // null, such as arrays of non-System types, are lost.
            return Должник(dataBuffer, dateReport).MergeObjects(Арбитражный_управляющий(dataBuffer, dateReport));
        }

        public static object План_реструктуризации(ManagerReportPreviewDataBuffer dataBuffer, DateTime? dateReport = null)
        {
            var сведенияОПроцедуре = new { Сведения_о_процедуре = new Сведения_о_процедуре() };
            // Fills Процедура_РД unconditionally, without checking the buffer's procedure flags.
            сведенияОПроцедуре.Сведения_о_процедуре.Процедура_РД = new ПроцедураРД
            {
                План_реструктуризации = RestructuringPlanMapper.CreatePlanFromBuffer(dataBuffer, dateReport ?? DateTime.Now),
            };

            return сведенияОПроцедуре;
        }
    }
}

namespace App.Claims
{
    using System;

    /// <summary>
    /// Extension helpers that turn objects into ExpandoObject trees and merge them. It is declared
    /// in App.Claims, which the controller file imports, so MergeObjects resolves there as an
    /// extension method.
    /// </summary>
    internal static class ObjectMerger
    {
        /// <summary>
        /// Converts xmlData into the result tree, then merges each non-null later argument into it
        /// in order, so later arguments win on conflicting keys. If xmlData is already an
        /// ExpandoObject, that same instance is returned and modified in place.
        /// </summary>
        public static object MergeObjects(this object xmlData, params object[] newXmlData)
        {
            var visited = new System.Collections.Generic.HashSet<object>();
            var result = xmlData.ToExpandoObject(visited);

            foreach (var xmlDataElement in newXmlData)
            {
                if (xmlDataElement != null)
                {
                    // Each argument's conversion starts with an empty visited set, so objects seen
                    // while converting earlier arguments are not treated as cycles.
                    visited.Clear();
                    var converted = xmlDataElement.ToExpandoObject(visited);
                    DeepMerge(result, converted);
                }
            }

            return result;
        }

        /// <summary>
        /// For each source key, recurses when both sides hold dictionaries and otherwise stores the
        /// source value, including null. Example: target {A:{x:1,y:2}} merged with source
        /// {A:{y:3},B:5} gives {A:{x:1,y:3},B:5}.
        /// </summary>
        private static void DeepMerge(System.Collections.Generic.IDictionary<string, object> target,
            System.Collections.Generic.IDictionary<string, object> source)
        {
            foreach (var pair in source)
            {
                if (target.ContainsKey(pair.Key))
                {
                    // Both sides must be dictionaries to recurse. If the source holds a scalar or
                    // null where the target has a subtree, the whole subtree is replaced.
                    if (target[pair.Key] is System.Collections.Generic.IDictionary<string, object> targetDict &&
                        pair.Value is System.Collections.Generic.IDictionary<string, object> sourceDict)
                    {
                        DeepMerge(targetDict, sourceDict);
                    }
                    else
                    {
                        target[pair.Key] = pair.Value;
                    }
                }
                else
                {
                    target[pair.Key] = pair.Value;
                }
            }
        }

        /// <summary>
        /// Converts an object into an ExpandoObject by reading its properties, or its entries when
        /// it is a string-keyed dictionary. Nested non-simple values are converted the same way.
        /// visited holds only the objects on the current recursion path.
        /// </summary>
        private static System.Dynamic.ExpandoObject ToExpandoObject(this object obj, System.Collections.Generic.HashSet<object> visited)
        {
            if (obj == null)
                return null;

            // An existing ExpandoObject is returned itself, not copied, so merging into the result
            // can change the caller's object.
            if (obj is System.Dynamic.ExpandoObject expando)
                return expando;

            // Reaching an object already on the current path means a cycle. That member becomes
            // null instead of recursing forever.
            if (visited.Contains(obj))
                return null;

            var type = obj.GetType();
            // Simple types and collections are not converted to expandos and come back as null, so
            // list-valued members are dropped from the merged result. A string-keyed dictionary is
            // enumerable too, but goes on to the dictionary branch below.
            if (IsSimpleType(type) || (typeof(System.Collections.IEnumerable).IsAssignableFrom(type) && !(obj is System.Collections.Generic.IDictionary<string, object>)))
                return null;

            // The object is added before its members are visited, so any reference back to it from
            // a member is caught by the check above.
            visited.Add(obj);

            var result = new System.Dynamic.ExpandoObject();
            var dict = (System.Collections.Generic.IDictionary<string, object>)result;

            // Dictionary entries are tested by their runtime type. Null and simple values are
            // copied as they are, and others are converted recursively.
            if (obj is System.Collections.Generic.IDictionary<string, object> existingDict)
            {
                foreach (var kvp in existingDict)
                {
                    // A nested value that converts to null, such as an array of a non-System type,
                    // is stored as null under its key.
                    dict[kvp.Key] = kvp.Value == null || IsSimpleType(kvp.Value.GetType()) ? kvp.Value : kvp.Value.ToExpandoObject(visited);
                }
            }
            else
            {
                // TypeDescriptor.GetProperties lists the public properties, which covers the
                // anonymous objects built by the controller.
                foreach (System.ComponentModel.PropertyDescriptor prop in System.ComponentModel.TypeDescriptor.GetProperties(obj))
                {
                    try
                    {
                        var value = prop.GetValue(obj);
                        // The declared PropertyType is tested here, not the runtime type. A member
                        // declared as List<T> lives in a System namespace, so it counts as simple
                        // and is stored unchanged rather than being dropped.
                        if (value == null || IsSimpleType(prop.PropertyType))
                        {
                            dict[prop.Name] = value;
                        }
                        else
                        {
                            dict[prop.Name] = value.ToExpandoObject(visited);
                        }
                    }
                    catch
                    {
                        // A getter that throws leaves that member null, so the rest of the object
                        // is still converted.
                        dict[prop.Name] = null; // Обработка исключений
                    }
                }
            }

            // Removed on the way out, so the same object reached through two sibling members is
            // converted twice and not mistaken for a cycle.
            visited.Remove(obj);
            return result;
        }

        /// <summary>
        /// Treats as leaf values anything that must not be expanded into an ExpandoObject. These
        /// are: null types, value types (numbers, bool, DateTime, enums), string, and any type
        /// whose namespace begins with System or Microsoft. Example: decimal and List&lt;string&gt;
        /// are simple, while a class in GARTARO.ReportPreviewPersonal.Models is not.
        /// </summary>
        private static bool IsSimpleType(Type type)
        {
            if (type == null)
                return true;

            if (type.IsValueType ||
                type == typeof(string) ||
                type == typeof(DateTime))
            {
                return true;
            }

            // Types in the global namespace have a null Namespace. It is turned into an empty
            // string, so they are not treated as simple.
            var ns = type.Namespace ?? "";
            if (ns.StartsWith("System") || ns.StartsWith("Microsoft"))
            {
                return true;
            }

            return false;
        }
    }
}
