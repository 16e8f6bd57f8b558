/*
 * Builds the Финанализ section of the report from two parts. СведенияФА is mapped from the
 * InfoAboutFADebtorPhysicalModel that InfoAboutFADebtorPhysicalController returns for the
 * procedure row. Результаты is loaded by РезультатыФинанализа.Загрузить_для_отчёта. The direct
 * path loads the results by manproc_id, while the buffer path passes the buffer's FaResults.
 * MapFinancialInfo is public and turns a model, null or not, into a constructed
 * СведенияОФинансовомАнализе.
 */
using GARTARO.Data.CS.FA.Controllers;
using GARTARO.ReportPreviewPersonal.Models;
using GARTARO.ReportPreviewPersonal.Report.Models;
using OBVEVO.Data;
using OBVEVO.Domain.FA;

namespace App.Reports
{
    class FinancialAnalysisReportBuilder
    {

        public static Финанализ GetFinancialAnalysis(ManagerProcedureDS.ManagerProcedureRow managerProcedureRow)
        {
            return new Финанализ()
            {
                СведенияФА = Загрузить_сведения_о_фин_анализе(managerProcedureRow),
                Результаты = GARTARO.ReportPreviewPersonal.Report.Models.РезультатыФинанализа.Загрузить_для_отчёта(managerProcedureRow.manproc_id)
            };
        }

        /// <summary>
        /// Only the results come from the buffer. The СведенияФА part still goes through the
        /// controller, using the buffered ManagerProcedureRow.
        /// </summary>
        public static Финанализ GetFinancialAnalysisFromBuffer(ManagerReportPreviewDataBuffer _reportBuffer)
        {
            return new Финанализ()
            {
                СведенияФА = Загрузить_сведения_о_фин_анализе(_reportBuffer.ManagerProcedureRow),
                Результаты = GARTARO.ReportPreviewPersonal.Report.Models.РезультатыФинанализа.Загрузить_для_отчёта(_reportBuffer.FaResults)
            };
        }

        private static СведенияОФинансовомАнализе Загрузить_сведения_о_фин_анализе(ManagerProcedureDS.ManagerProcedureRow managerProcedureRow)
        {
            // Whatever the controller returns is passed straight to MapFinancialInfo, which
            // accepts null.
            return MapFinancialInfo(InfoAboutFADebtorPhysicalController.GetInfoByManProcOrDefault(managerProcedureRow));
        }

        public static СведенияОФинансовомАнализе MapFinancialInfo(InfoAboutFADebtorPhysicalModel infoAboutFADebtorPhysicalModel)
        {
            СведенияОФинансовомАнализе сведения_о_фин_Анализе = new СведенияОФинансовомАнализе();
            // With a null model the result is an empty СведенияОФинансовомАнализе, with every
            // property left at its default.
            if (infoAboutFADebtorPhysicalModel != null)
            {
                // Each analysis block is built as a СведенияОФинансовомАнализеИнфо even when its
                // source is null. In that case Проведено falls back to false, while Дата and
                // Дополнительная_информация stay null.
                сведения_о_фин_Анализе.Анализа_финансового_состояния = new СведенияОФинансовомАнализеИнфо
                {
                    Проведено = infoAboutFADebtorPhysicalModel.ResultFA?.IsSelected ?? false,
                    Дата = infoAboutFADebtorPhysicalModel.ResultFA?.Date,
                    Дополнительная_информация = infoAboutFADebtorPhysicalModel.ResultFA?.Info
                };
                // InfoAboutRestoringDebtor feeds two fields, its TypeText and its Info, and a
                // missing source leaves both null. InfoSufficiencyCoverPayingRemunerationAU feeds
                // the next two fields the same way.
                сведения_о_фин_Анализе.Сведения_о_возможности_восстановления_платежеспособности_должника = infoAboutFADebtorPhysicalModel.InfoAboutRestoringDebtor?.TypeText;
                сведения_о_фин_Анализе.Сведения_о_платежеспособности_должника = infoAboutFADebtorPhysicalModel.InfoAboutRestoringDebtor?.Info;
                сведения_о_фин_Анализе.Сведения_о_достаточности_имущества_для_выплат_финансовому_управляющему = infoAboutFADebtorPhysicalModel.InfoSufficiencyCoverPayingRemunerationAU?.TypeText;
                сведения_о_фин_Анализе.Сведения_о_вознагражении_финансовому_управляющему = infoAboutFADebtorPhysicalModel.InfoSufficiencyCoverPayingRemunerationAU?.Info;
                сведения_о_фин_Анализе.Выявление_признаков_преднамеренного_банкротства = new СведенияОФинансовомАнализеИнфо
                {
                    Проведено = infoAboutFADebtorPhysicalModel.IdentifyingSignsDeliberateBankruptcy?.IsSelected ?? false,
                    Дата = infoAboutFADebtorPhysicalModel.IdentifyingSignsDeliberateBankruptcy?.Date,
                    Дополнительная_информация = infoAboutFADebtorPhysicalModel.IdentifyingSignsDeliberateBankruptcy?.Info
                };
                сведения_о_фин_Анализе.Выявление_признаков_фиктивного_банкротства = new СведенияОФинансовомАнализеИнфо
                {
                    Проведено = infoAboutFADebtorPhysicalModel.IdentifyingSignsFictitiousBankruptcy?.IsSelected ?? false,
                    Дата = infoAboutFADebtorPhysicalModel.IdentifyingSignsFictitiousBankruptcy?.Date,
                    Дополнительная_информация = infoAboutFADebtorPhysicalModel.IdentifyingSignsFictitiousBankruptcy?.Info
                };
            }
            return сведения_о_фин_Анализе;
        }

    }
}
