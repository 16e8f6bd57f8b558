/*
 * Builds the arbitration manager's report object (Информация_для_отчета_АУ) for a procedure. It
 * does so by calling many collector and builder classes, each of which fills one section of the
 * report. There are two entry paths: one works from a ManagerProcedure row loaded from the
 * database, and the other works from a preloaded ManagerReportPreviewDataBuffer. Both fill the
 * common sections first and then attach a procedure-specific block for one of three procedure
 * kinds. The Guid overload loads the row and passes it to the row overload. The remaining public
 * static members are thin wrappers that expose single collectors, so callers can rebuild one
 * section of the report without building the whole report.
 */
using GARTARO.ReportPreviewPersonal.Models;
using GARTARO.ReportPreviewPersonal.Report.DataCollect;
using GARTARO.ReportPreviewPersonal.Report.Helpers;
using GARTARO.ReportPreviewPersonal.Report.Models;
using App.Claims;
using App.Exchange;
using App.Payments;
using App.Reports;
using App.Reports.Income;
using Complaints;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Domain.FA;
using OBVEVO.Domain.ManagerReportPreview.RestructuringPlan;
using System;
using OBVEVO.Domain;
using System.Collections.Generic;
using System.Linq;

namespace GARTARO.ReportPreviewPersonal.Report
{
    /// <summary>
    /// Подготовщик данных для отчета АУ из нового XML
    /// </summary>
    public class ManagerReportData
    {
        /// <summary>
        /// Runs func between StartSubprocess and EndSubprocess on the shared ProcessTimeHelper
        /// instance and returns func's result unchanged. Timing is the only side effect it adds, so
        /// wrapping a collector call does not change the value written into the report.
        /// </summary>
        private static T WithProcessTimeStatistics<T>(Func<T> func, OBVEVO.Domain.ProcessTimeHelper.ProcessType processType)
        {
            // The id returned here is what ties the later EndSubprocess call to this particular
            // measurement, so both calls must use the same variable.
            var subprocessId = OBVEVO.SharpUtils.Statistic.ProcessTimeHelper.Instance.StartSubprocess(processType);
            var result = func();
            OBVEVO.SharpUtils.Statistic.ProcessTimeHelper.Instance.EndSubprocess(subprocessId);

            return result;
        }

        /// <summary>
        /// Метод подготовки данных для отчета АУ из нового XML для физ лица
        /// </summary>
        /// <param name="manProcRow">Данные из табл. ManagerProcedure</param>
        /// <param name="newDateReport">Дата окончания периода</param>
        public static Информация_для_отчета_АУ PreparePersonal(
            ManagerProcedureDS.ManagerProcedureRow manProcRow,
            DateTime newDateReport)
        {
            // A missing row gives a null report instead of an exception; the Guid overload relies
            // on the same contract when no row is found.
            if (manProcRow == null)
            {
                return null;
            }
            // The debtor row is read once here and reused later: by MeetingReportBuilder and by
            // the УД branch for the deregistration flag. Because this line and the next three sit
            // before the try block, errors raised here reach the caller without the wrapping
            // exception.
            DeptorDS.DeptorRow debtor = DeptorBO.GetById(manProcRow.deptor_id).Deptor[0];
            // One physical-person flag drives both isThousand, which is passed to the claims and
            // sales collectors, and the cost-unit label written to Суммы_указаны_в. As a result,
            // the amounts and their unit label always come from the same decision.
            bool physical = DBCommon.ProcedureForPhysical(manProcRow.procedure_id);
            bool isThousand = GenerationParametersReportHelper.IsThousand(physical);
            // The procedure name is used twice: it is written into Тип_процедуры and it selects
            // the procedure-specific branch in the switch below.
            string proceduretype = manProcRow.p_name;

            try
            {
                // The initializer calls the collectors in the order they are written, each with
                // the same row and period end date. Four of them are wrapped in timing calls.
                // Сведения_о_процедуре starts as an empty object so that the switch below only has
                // to set one of its sub-blocks. A null description becomes an empty string.
                Информация_для_отчета_АУ report = new Информация_для_отчета_АУ
                {
                    Схема = OBVEVO.Common.Settings.Instance.PRODUCT_VERSION_FULL,
                    Дата_отчета = XMLModelDateHelper.GetDateString(newDateReport),
                    Арбитражный_управляющий = ManagerData.Collect(manProcRow),
                    Должник = WithProcessTimeStatistics(() => DebtorData.Collect(manProcRow, newDateReport), OBVEVO.Domain.ProcessTimeHelper.ProcessType.DebtorDataCollection),
                    Судебное_дело = CourtCaseData.Collect(manProcRow, newDateReport),
                    Привлеченные_специалисты = ManagerTeamData.Collect(manProcRow.manproc_id, newDateReport),
                    Жалобы_На_Действия_АУ = AppealData.Collect(manProcRow, newDateReport),
                    Информация_о_мерах = WithProcessTimeStatistics(() => MeasureData.Collect(manProcRow, newDateReport), OBVEVO.Domain.ProcessTimeHelper.ProcessType.MeasureDataCollection),
                    Реестродержатель = RegistryHolderData.Collect(manProcRow),
                    Собрания = MeetingReportBuilder.CreateReport(manProcRow, debtor, newDateReport),
                    Иная_информация = !manProcRow.IsdescriptionNull() ? manProcRow.description : string.Empty,
                    Формирование_реестра = WithProcessTimeStatistics(() => RegistryInfoData.Collect(manProcRow, newDateReport), OBVEVO.Domain.ProcessTimeHelper.ProcessType.RegistryInfoDataCollection),
                    Отчет_по_мероприятиям = ReportBuilder.LoadReports(manProcRow.manproc_id, newDateReport),
                    Расходы_на_процедуру = ProcedureExpenseBuilder.BuildProcedureExpenses(manProcRow, newDateReport),
                    Суммы_указаны_в = GenerationParametersReportHelper.GetCostUnits(physical),
                    Расширенная_форма = OBVEVO.Common.Settings.Instance.AdvancedVU,
                    Тип_процедуры = proceduretype,
                    Сведения_о_процедуре = new Сведения_о_процедуре(),
                    Сведения_о_текущих_требованиях = WithProcessTimeStatistics(() => CurrentClaimsDataRD_RI.Collect(manProcRow, isThousand, newDateReport), OBVEVO.Domain.ProcessTimeHelper.ProcessType.CurrentClaimsDataCollection),
                    Корреспонденция = CorrespondenceReportBuilder.BuildFromProcedure(manProcRow, newDateReport),
                    Приложения_к_отчету = AttachedDocumentProvider.GetAttachedDocuments(manProcRow, newDateReport),
                    Исполняющий_обязанности = manProcRow.is_iomanager
                };

                // The match is on exact string values. A procedure name that matches none of the
                // three cases leaves Сведения_о_требованиях_кредиторов unassigned here and leaves
                // Сведения_о_процедуре with no sub-block, yet the report is still returned.
                switch (proceduretype)
                {
                    case "Реструктуризация долгов":
                        // Creditor claims are built with the same timed call in all three
                        // branches, using isThousand from the physical-person flag computed before
                        // the try block.
                        report.Сведения_о_требованиях_кредиторов = WithProcessTimeStatistics(() => ClaimHistoryEntry.BuildReportFromProcedure(manProcRow, isThousand, newDateReport), OBVEVO.Domain.ProcessTimeHelper.ProcessType.CreditorClaimsDataCollection);

                        // РД
                        var proceduresRD = new ПроцедураРД
                        {
                            Финанализ = FinancialAnalysisReportBuilder.GetFinancialAnalysis(manProcRow),
                            План_реструктуризации = RestructuringPlanMapper.CreatePlan(manProcRow, newDateReport),
                            Имущество_Гражданина = PersonalPropertyData.Collect(manProcRow),
                            Работники = WorkerListBuilder.BuildWorkers(manProcRow, newDateReport),
                            Инвентаризация_имущества = !manProcRow.Isinventory_dataNull() ? manProcRow.inventory_data : "",
                            Оценка_имущества = !manProcRow.Isestimate_dataNull() ? manProcRow.estimate_data : ""
                        };

                        // For this kind of procedure only the РД sub-block is set; the РИ and УД
                        // sub-blocks are not touched.
                        report.Сведения_о_процедуре.Процедура_РД = proceduresRD;
                        break;

                    // The РИ block adds payouts to the debtor, dependents, incomes to the main
                    // account and in cash, debtor debts, the bankruptcy estate, property sales and
                    // excluded estate objects. Both Работники and Имущество_Гражданина are
                    // collected here just as in the РД block.
                    case "Реализация имущества":
                        report.Сведения_о_требованиях_кредиторов = WithProcessTimeStatistics(() => ClaimHistoryEntry.BuildReportFromProcedure(manProcRow, isThousand, newDateReport), OBVEVO.Domain.ProcessTimeHelper.ProcessType.CreditorClaimsDataCollection);

                        // РИ
                        var proceduresRI = new ПроцедураРИ
                        {
                            Финанализ = FinancialAnalysisReportBuilder.GetFinancialAnalysis(manProcRow),
                            Выплаты_должнику = PayoutReport.GetPayoutsByProcId(manProcRow.manproc_id, newDateReport),
                            Иждивенцы = DependentsReportBuilder.GetDependents(manProcRow, newDateReport),
                            Поступления_на_основной_счет = IncomeReportBuilder.BuildIncomes(manProcRow.manproc_id, newDateReport),
                            Поступления_наличных_средств = IncomeCollector.GetIncomes(manProcRow.manproc_id, newDateReport),
                            Сведения_о_субсидиарке = SubsidiaryDataCollect(),
                            Инвентаризация_имущества = !manProcRow.Isinventory_dataNull() ? manProcRow.inventory_data : "",
                            Оценка_имущества = !manProcRow.Isestimate_dataNull() ? manProcRow.estimate_data : "",
                            Работники = WorkerListBuilder.BuildWorkers(manProcRow, newDateReport),
                            Сведения_о_дебиторке = DebtorDebtData.Collect(manProcRow),
                            Конкурсная_Масса = AssetReportBuilder.BuildFromProcedure(manProcRow),
                            Сведения_о_продаже_имущества = BankruptcyEstateSalesData.Collect(manProcRow, isThousand, newDateReport),
                            Имущество_Гражданина = PersonalPropertyData.Collect(manProcRow),
                            Исключенные_объекты_из_км = ExcludedItemsReportBuilder.GetExcludedObjects(manProcRow)
                        };

                        // Only the РИ sub-block is set for this procedure kind.
                        report.Сведения_о_процедуре.Процедура_РИ = proceduresRI;
                        break;

                    // The УД block uses the same sources as РИ and adds Снят_с_регистрации, which
                    // is taken from the debtor row loaded before the try block.
                    case "Умерший должник":
                        report.Сведения_о_требованиях_кредиторов = WithProcessTimeStatistics(() => ClaimHistoryEntry.BuildReportFromProcedure(manProcRow, isThousand, newDateReport), OBVEVO.Domain.ProcessTimeHelper.ProcessType.CreditorClaimsDataCollection);

                        // УД
                        var proceduresUD = new ПроцедураУД
                        {
                            Финанализ = FinancialAnalysisReportBuilder.GetFinancialAnalysis(manProcRow),
                            Выплаты_должнику = PayoutReport.GetPayoutsByProcId(manProcRow.manproc_id, newDateReport),
                            Иждивенцы = DependentsReportBuilder.GetDependents(manProcRow, newDateReport),
                            Поступления_на_основной_счет = IncomeReportBuilder.BuildIncomes(manProcRow.manproc_id, newDateReport),
                            Поступления_наличных_средств = IncomeCollector.GetIncomes(manProcRow.manproc_id, newDateReport),
                            Сведения_о_субсидиарке = SubsidiaryDataCollect(),
                            Инвентаризация_имущества = !manProcRow.Isinventory_dataNull() ? manProcRow.inventory_data : "",
                            Оценка_имущества = !manProcRow.Isestimate_dataNull() ? manProcRow.estimate_data : "",
                            Работники = WorkerListBuilder.BuildWorkers(manProcRow, newDateReport),
                            Сведения_о_дебиторке = DebtorDebtData.Collect(manProcRow),
                            Конкурсная_Масса = AssetReportBuilder.BuildFromProcedure(manProcRow),
                            Сведения_о_продаже_имущества = BankruptcyEstateSalesData.Collect(manProcRow, isThousand, newDateReport),
                            Имущество_Гражданина = PersonalPropertyData.Collect(manProcRow),
                            Снят_с_регистрации = debtor.deregistred,
                            Исключенные_объекты_из_км = ExcludedItemsReportBuilder.GetExcludedObjects(manProcRow)
                        };

                        // Only the УД sub-block is set for this procedure kind.
                        report.Сведения_о_процедуре.Процедура_УД = proceduresUD;
                        break;
                }

                // At this point the report holds the common sections plus at most one
                // procedure-specific sub-block.
                return report;
            }
            catch (Exception ex)
            {
                // Any failure inside the try block is rethrown as a plain Exception with a fixed
                // message, and the original is kept as InnerException. Callers therefore have to
                // inspect InnerException to find the specific error type.
                throw new Exception("Ошибка при подготовке данных для отчета АУ", ex);
            }
        }

        /// <summary>
        /// Подготовка XML для отчета АУ для физических лиц
        /// </summary>
        /// <param name="dataBuffer">Буффер для данных предпросмотра отчёта АУ</param>
        /// <param name="newDateReport">Дата окончания периода</param>
        public static Информация_для_отчета_АУ PreparePersonalNew(
            ManagerReportPreviewDataBuffer dataBuffer,
            DateTime newDateReport)
        {
            // This is the buffer-based counterpart of PreparePersonal: every collector takes the
            // ManagerReportPreviewDataBuffer instead of the row. No timing wrappers are used, and
            // isThousand is not passed; the cost-unit label comes from dataBuffer.IsPhysical.
            try
            {
                // Description, procedure name and acting-manager flag are read from
                // dataBuffer.ManagerProcedureRow, and meetings, expenses, correspondence and
                // attachments use their FromBuffer variants. Жалобы_На_Действия_АУ is the
                // exception: it is still collected from the row with AppealData.Collect.
                var report = new Информация_для_отчета_АУ
                {
                    Схема = OBVEVO.Common.Settings.Instance.PRODUCT_VERSION_FULL,
                    Дата_отчета = XMLModelDateHelper.GetDateString(newDateReport),
                    Арбитражный_управляющий = ManagerData.Collect(dataBuffer),
                    Должник = DebtorData.Collect(dataBuffer, newDateReport),
                    Судебное_дело = CourtCaseData.Collect(dataBuffer, newDateReport),
                    Привлеченные_специалисты = ManagerTeamData.Collect(dataBuffer, newDateReport),
                    Жалобы_На_Действия_АУ = AppealData.Collect(dataBuffer.ManagerProcedureRow, newDateReport),
                    Информация_о_мерах = MeasureData.Collect(dataBuffer, newDateReport),
                    Реестродержатель = RegistryHolderData.Collect(dataBuffer),
                    Собрания = MeetingReportBuilder.CreateReportFromBuffer(dataBuffer, newDateReport),
                    Иная_информация = dataBuffer.ManagerProcedureRow.IsdescriptionNull() ? string.Empty : dataBuffer.ManagerProcedureRow.description,
                    Формирование_реестра = RegistryInfoData.Collect(dataBuffer, newDateReport),
                    Отчет_по_мероприятиям = ReportBuilder.LoadReports(dataBuffer, newDateReport),
                    Расходы_на_процедуру = ProcedureExpenseBuilder.BuildBufferExpenses(dataBuffer, newDateReport),
                    Суммы_указаны_в = GenerationParametersReportHelper.GetCostUnits(dataBuffer.IsPhysical),
                    Расширенная_форма = OBVEVO.Common.Settings.Instance.AdvancedVU,
                    Тип_процедуры = dataBuffer.ManagerProcedureRow.p_name,
                    Сведения_о_процедуре = new Сведения_о_процедуре(),
                    Сведения_о_текущих_требованиях = CurrentClaimsDataRD_RI.Collect(dataBuffer, newDateReport),
                    Корреспонденция = CorrespondenceReportBuilder.BuildFromBuffer(dataBuffer, newDateReport),
                    Приложения_к_отчету = AttachedDocumentProvider.GetAttachedDocumentsFromBuffer(dataBuffer, newDateReport),
                    Исполняющий_обязанности = dataBuffer.ManagerProcedureRow.is_iomanager
                };

                // The branch is chosen by the buffer's IsRD, IsRI and IsUD flags instead of the
                // procedure name, and they are tested in that order. If more than one flag is
                // true, the first true one wins; if none is true, no procedure sub-block and no
                // creditor claims are set.
                if (dataBuffer.IsRD)
                {
                    // Creditor claims come from the buffer here, with no separate thousands flag.
                    report.Сведения_о_требованиях_кредиторов = ClaimHistoryEntry.BuildReportFromBuffer(dataBuffer, newDateReport);

                    // The РД block is filled from the buffer. Null inventory or estimate text
                    // becomes string.Empty.
                    var proceduresRD = new ПроцедураРД
                    {
                        Финанализ = FinancialAnalysisReportBuilder.GetFinancialAnalysisFromBuffer(dataBuffer),
                        План_реструктуризации = RestructuringPlanMapper.CreatePlanFromBuffer(dataBuffer, newDateReport),
                        Имущество_Гражданина = PersonalPropertyData.Collect(dataBuffer),
                        Работники = WorkerListBuilder.BuildWorkersFromBuffer(dataBuffer, newDateReport),
                        Инвентаризация_имущества = dataBuffer.ManagerProcedureRow.Isinventory_dataNull() ? string.Empty : dataBuffer.ManagerProcedureRow.inventory_data,
                        Оценка_имущества = dataBuffer.ManagerProcedureRow.Isestimate_dataNull() ? string.Empty : dataBuffer.ManagerProcedureRow.estimate_data
                    };

                    // Only the РД sub-block is set when IsRD is true.
                    report.Сведения_о_процедуре.Процедура_РД = proceduresRD;
                }
                else if (dataBuffer.IsRI)
                {
                    // The same creditor-claims call is used as in the РД branch.
                    report.Сведения_о_требованиях_кредиторов = ClaimHistoryEntry.BuildReportFromBuffer(dataBuffer, newDateReport);

                    // The buffer-based РИ block sets no Исключенные_объекты_из_км, and the
                    // subsidiary data is the fixed value from SubsidiaryDataCollect.
                    var proceduresRI = new ПроцедураРИ
                    {
                        Финанализ = FinancialAnalysisReportBuilder.GetFinancialAnalysisFromBuffer(dataBuffer),
                        Выплаты_должнику = PayoutReport.GetPayoutsFromBuffer(dataBuffer, newDateReport),
                        Иждивенцы = DependentsReportBuilder.GetDependentsFromBuffer(dataBuffer, newDateReport),
                        Поступления_на_основной_счет = IncomeReportBuilder.BuildIncomesFromBuffer(dataBuffer, newDateReport),
                        Поступления_наличных_средств = IncomeCollector.GetIncomesFromBuffer(dataBuffer, newDateReport),
                        Сведения_о_субсидиарке = SubsidiaryDataCollect(),
                        Инвентаризация_имущества = dataBuffer.ManagerProcedureRow.Isinventory_dataNull() ? string.Empty : dataBuffer.ManagerProcedureRow.inventory_data,
                        Оценка_имущества = dataBuffer.ManagerProcedureRow.Isestimate_dataNull() ? string.Empty : dataBuffer.ManagerProcedureRow.estimate_data,
                        Работники = WorkerListBuilder.BuildWorkersFromBuffer(dataBuffer, newDateReport),
                        Сведения_о_дебиторке = DebtorDebtData.Collect(dataBuffer),
                        Конкурсная_Масса = AssetReportBuilder.BuildReport(dataBuffer),
                        Сведения_о_продаже_имущества = BankruptcyEstateSalesData.Collect(dataBuffer, newDateReport),
                        Имущество_Гражданина = PersonalPropertyData.Collect(dataBuffer)
                    };

                    // Only the РИ sub-block is set when IsRI is true and IsRD is false.
                    report.Сведения_о_процедуре.Процедура_РИ = proceduresRI;
                }
                else if (dataBuffer.IsUD)
                {
                    // The same creditor-claims call is used as in the other two buffer branches.
                    report.Сведения_о_требованиях_кредиторов = ClaimHistoryEntry.BuildReportFromBuffer(dataBuffer, newDateReport);

                    // The УД block mirrors the buffer-based РИ block and adds the deregistration
                    // flag, which is read from dataBuffer.DebtorRow instead of a separate database
                    // lookup.
                    var proceduresUD = new ПроцедураУД
                    {
                        Финанализ = FinancialAnalysisReportBuilder.GetFinancialAnalysisFromBuffer(dataBuffer),
                        Выплаты_должнику = PayoutReport.GetPayoutsFromBuffer(dataBuffer, newDateReport),
                        Иждивенцы = DependentsReportBuilder.GetDependentsFromBuffer(dataBuffer, newDateReport),
                        Поступления_на_основной_счет = IncomeReportBuilder.BuildIncomesFromBuffer(dataBuffer, newDateReport),
                        Поступления_наличных_средств = IncomeCollector.GetIncomesFromBuffer(dataBuffer, newDateReport),
                        Сведения_о_субсидиарке = SubsidiaryDataCollect(),
                        Инвентаризация_имущества = dataBuffer.ManagerProcedureRow.Isinventory_dataNull() ? string.Empty : dataBuffer.ManagerProcedureRow.inventory_data,
                        Оценка_имущества = dataBuffer.ManagerProcedureRow.Isestimate_dataNull() ? string.Empty : dataBuffer.ManagerProcedureRow.estimate_data,
                        Работники = WorkerListBuilder.BuildWorkersFromBuffer(dataBuffer, newDateReport),
                        Сведения_о_дебиторке = DebtorDebtData.Collect(dataBuffer),
                        Конкурсная_Масса = AssetReportBuilder.BuildReport(dataBuffer),
                        Сведения_о_продаже_имущества = BankruptcyEstateSalesData.Collect(dataBuffer, newDateReport),
                        Имущество_Гражданина = PersonalPropertyData.Collect(dataBuffer),
                        Снят_с_регистрации = dataBuffer.DebtorRow.deregistred
                    };

                    // Only the УД sub-block is set when only IsUD is true.
                    report.Сведения_о_процедуре.Процедура_УД = proceduresUD;
                }

                // The buffer path returns the report even when none of the three flags matched.
                return report;
            }
            catch (Exception ex)
            {
                // Failures are wrapped the same way as in PreparePersonal, with the same message
                // and the original exception kept as the inner one.
                throw new Exception("Ошибка при подготовке данных для отчета АУ", ex);
            }
        }

        /// <summary>
        /// Метод подготовки данных для отчета АУ из нового XML для физ лица
        /// Получает данные из БД
        /// </summary>
        /// <param name="manProcId">manproc_id записи из ManagerProcedure</param>
        public static Информация_для_отчета_АУ PreparePersonal(
            Guid manProcId,
            DateTime newDateReport)
        {
            // The procedure is looked up by its manproc_id, and the result is a dataset that may
            // contain no ManagerProcedure rows.
            ManagerProcedureDS manProcTable = ManagerProcedureBO.GetByManProcId(manProcId);

            // An unknown id returns null instead of throwing, which matches the null-row contract
            // of the row overload.
            if (manProcTable.ManagerProcedure.Count == 0)
            {
                return null;
            }

            // Only the first row is used; any further rows returned for the same id are ignored.
            return PreparePersonal(manProcTable.ManagerProcedure[0], newDateReport);
        }

        /// <summary>
        /// Подготовка сведений о должнике из БД для физ лица
        /// </summary>
        /// <param name="manProcRow">Данные из табл. ManagerProcedure</param>
        public static Должник DebtorDataCollect(
            ManagerProcedureDS.ManagerProcedureRow manProcRow,
            DateTime? dateReport = null)
        {
            // This is a direct passthrough to DebtorData.Collect. A null date is passed on as is,
            // so any defaulting happens inside DebtorData.
            return DebtorData.Collect(manProcRow, dateReport);
        }

        /// <summary>
        /// Each call returns a new object containing an empty Субсидиарка array and the sum string
        /// "0,00", written with a comma as the decimal separator. Changing one report's subsidiary
        /// section therefore does not affect another report.
        /// </summary>
        public static СведенияОСубсидиарке SubsidiaryDataCollect() =>
            new СведенияОСубсидиарке
            {
                Список_субсидиарок = new Субсидиарка[] { },
                Сумма_требований = "0,00"
            };

        /// <summary>
        /// Формирование данных об управляющем
        /// </summary>
        /// <param name="manProcRow">Данные из табл. ManagerProcedure</param>
        public static Управляющий ManagerDataCollect(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            // This is a direct passthrough to ManagerData.Collect with no date argument; the full
            // report builds the same section the same way.
            return ManagerData.Collect(manProcRow);
        }

        /// <summary>
        /// Формирование данных о плане реструктуризации
        /// </summary>
        /// <param name="manProcRow">Данные из табл. ManagerProcedure</param>
        public static ПланРеструктуризации RestructPlanCollect(ManagerProcedureDS.ManagerProcedureRow manProcRow, DateTime reportDate)
        {
            // This uses the same RestructuringPlanMapper.CreatePlan call as the РД branch of
            // PreparePersonal, so a plan rebuilt here matches the one in a full report for the
            // same row and date.
            return RestructuringPlanMapper.CreatePlan(manProcRow, reportDate);
        }

        /// <summary>
        /// Формирование данных о мерах
        /// </summary>
        /// <param name="manProcRow">Данные из табл. ManagerProcedure</param>
        public static Мера[] MeasureDataCollect(ManagerProcedureDS.ManagerProcedureRow manProcRow, DateTime? dateReport = null)
        {
            // This calls MeasureData.Collect without the timing wrapper that PreparePersonal puts
            // around it. The date is optional and is passed through unchanged.
            return MeasureData.Collect(manProcRow, dateReport);
        }

        /// <summary>
        /// Формирование данных о привлечённых специалистах
        /// </summary>
        public static Информация_о_привлеченных_специалистах ManagerTeamDataCollect(Guid manProcId, DateTime? dateReport = null)
        {
            // This takes the procedure id instead of the row, like the ManagerTeamData call in
            // PreparePersonal, and passes the optional date through.
            return ManagerTeamData.Collect(manProcId, dateReport);
        }

        /// <summary>
        /// Формирование данных о жалобах на действия АУ
        /// </summary>
        /// <param name="manProcRow">Данные из табл. ManagerProcedure</param>
        public static Жалоба[] AppealDataCollect(ManagerProcedureDS.ManagerProcedureRow manProcRow, DateTime? dateReport = null)
        {
            // This is a passthrough to AppealData.Collect, which is the same collector both full
            // builders use for the complaints section.
            return AppealData.Collect(manProcRow, dateReport);
        }

        /// <summary>
        /// Формирование данных о реестре и расходах
        /// </summary>
        /// <param name="manProcRow">Данные из табл. ManagerProcedure</param>
        public static ОбновлениеДанныхОФормированииРеестра RegistryInfoDataCollect(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            // The physical-person flag is recomputed from procedure_id, so the unit label here
            // follows the same rule as the one in the full report.
            var physical = DBCommon.ProcedureForPhysical(manProcRow.procedure_id);
            var isThousand = GenerationParametersReportHelper.IsThousand(physical);
            // The registry section is collected without a report date, unlike the two-argument
            // call in PreparePersonal. It is returned together with its cost-unit label so that
            // the amounts and their units travel as one object.
            return new ОбновлениеДанныхОФормированииРеестра
            {
                Формирование_реестра = RegistryInfoData.Collect(manProcRow),
                Суммы_указаны_в = GenerationParametersReportHelper.GetCostUnits(physical),
            };
        }

        /// <summary>
        /// Получение списка работников
        /// </summary>
        /// <param name="manProcRow">Данные из табл. ManagerProcedure</param>
        public static Работники WorkerDataCollect(ManagerProcedureDS.ManagerProcedureRow manProcRow, DateTime? dateReport = null)
        {
            // This uses the row-based WorkerListBuilder.BuildWorkers, the same call the row-based
            // РД, РИ and УД blocks use, with an optional date.
            return WorkerListBuilder.BuildWorkers(manProcRow, dateReport);
        }

        /// <summary>
        /// Получение списка банковских карт у должника
        /// </summary>
        /// <param name="debtorId">debtor_id</param>
        public static Карта[] DebtorBankCardsDataCollect(Guid debtorId, DateTime? dateReport = null)
        {
            // Bank cards are looked up by debtor id rather than by procedure row, and the optional
            // date is passed through.
            return DebtorData.GetBankCardsByDebtorId(debtorId, dateReport);
        }

        /// <summary>
        /// Формирование данных о банковских счетах должника
        /// </summary>
        /// <param name="manProcRow">Данные из табл. ManagerProcedure</param>
        public static Счет[] GetDebtorBankAccountsDataCollect(ManagerProcedureDS.ManagerProcedureRow manProcRow, DateTime? dateReport = null)
            => DebtorData.GetAccountsByProcedure(
                manProcRow,
                dateReport);

        /// <summary>
        /// This is a passthrough to the row-based court-case collector, with a required report
        /// date.
        /// </summary>
        public static СудебноеДело CourtCaseDataCollect(ManagerProcedureDS.ManagerProcedureRow manProcRow, DateTime dateReport)
            => CourtCaseData.Collect(manProcRow, dateReport);

        /// <summary>
        /// This is a passthrough to the row-based registry-holder collector, which takes no date.
        /// </summary>
        public static Реестродержатель RegistryHolderDataCollect(ManagerProcedureDS.ManagerProcedureRow manProcRow)
            => RegistryHolderData.Collect(manProcRow);

        /// <summary>
        /// This returns the same array that PreparePersonal puts into Приложения_к_отчету for the
        /// same row and date.
        /// </summary>
        public static ПриложенныйДокумент[] AttachedDocsCollect(ManagerProcedureDS.ManagerProcedureRow manProcRow, DateTime reportDate)
            => AttachedDocumentProvider.GetAttachedDocuments(manProcRow, reportDate);

        /// <summary>
        /// This overload works from the procedure id instead of the row, and it materializes the
        /// provider's sequence into a new List so that callers can add or remove entries.
        /// </summary>
        public static List<ПриложенныйДокумент> AttachedDocsCollect(Guid manProcId, DateTime reportDate)
                    => AttachedDocumentProvider.GetAttachedDocumentsById(manProcId, reportDate).ToList();

        /// <summary>
        /// Сформировать данные о финансовом анализе для физического лица
        /// </summary>
        /// <param name="infoFA">Данные о финанализе в формате InfoAboutFADebtorPhysicalModel</param>
        public static СведенияОФинансовомАнализе ConvertToReportAUInfoFA(InfoAboutFADebtorPhysicalModel infoFA)
        {
            // This converts an already prepared financial-analysis model into the report's
            // financial-analysis section by delegating the mapping to
            // FinancialAnalysisReportBuilder.
            return FinancialAnalysisReportBuilder.MapFinancialInfo(infoFA);
        }

        /// <summary>
        /// Сформировать данные о плане реструктуризации
        /// </summary>
        /// <param name="content">Данные плана реструктуризации</param>
        /// <returns>Данные ПланРеструктуризации</returns>
        public static ПланРеструктуризации ConvertToReportRestructuringPlan(RestructuringPlanContent content)
        {
            // This maps stored restructuring-plan content directly into the report's plan type,
            // without reading a procedure row or a date.
            return RestructuringPlanMapper.MapPlanContent(content);
        }

        /// <summary>
        /// This exposes the same unit-label rule that the builders use, so callers can label
        /// amounts consistently with the generated reports.
        /// </summary>
        public static string GetCostUnits(bool isPhysical) => GenerationParametersReportHelper.GetCostUnits(isPhysical);

    }
}
