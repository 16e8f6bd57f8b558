/*
 * Assembles the data model for the manager's report from a procedure's stored rows. Prepare loads
 * the procedure row by id and fills each common section through its own builder call. It then adds
 * one procedure-specific subsection, chosen by an exact match on the procedure name. The other
 * static methods each rebuild a single section on demand with the same builders, and several of
 * them read the static DateReport field, so they use the date from the latest Prepare call.
 * ManagerReportSettings is a separate settings object mapped to JSON.
 */
using GARTARO.Data.CS.ManagerProcedure.Report.Helpers;
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using GARTARO.Data.CS.ManagerProcedure.Report.Models.Settings;
using AccountActions;
using AccountCreation;
using App.Contacts;
using App.DataExchange;
using App.DebtorContacts;
using App.Procedures;
using App.Reporting.Meetings;
using BankStatementImport;
using BuildingData;
using DataAccess;
using DebtorAccounts;
using DebtorAccountsData;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Domain.FA;
using System;

namespace GARTARO.Data.CS.ManagerProcedure.Report
{
    /// <summary> Подготовка данных для отчета АУ </summary>
    public class ManagerReportData
    {
        /// <summary> Заполнить модель для формирования отчета АУ </summary>
        /// <param name="manProcId"> ID процедуры </param>
        /// <param name="newDateReport"> Дата отчета </param>
        /// <returns> Модель </returns>
        public static Информация_для_отчета_АУ Prepare(Guid manProcId, DateTime newDateReport)
        {
            // Stored before any lookup so the single-section collectors below use this date
            // afterwards; it is set even when the procedure is not found and null is returned.
            DateReport = newDateReport;
            ManagerProcedureDS managerProcedureDS = ManagerProcedureBO.GetByManProcId(manProcId);
            // An unknown procedure id gives an empty table, so the caller gets null rather than an
            // exception.
            if (managerProcedureDS.ManagerProcedure.Count == 0)
                return null;
            // Only the first row is read, since the lookup is by a single procedure id.
            ManagerProcedureDS.ManagerProcedureRow mpr = managerProcedureDS.ManagerProcedure[0];
            // The debtor row is used only by the meetings builder and by the УД branch. Indexing
            // [0] throws when no debtor row exists, and that exception, like any from the lookups
            // before the try block, reaches the caller without the wrapping done in the catch
            // below.
            DeptorDS.DeptorRow deptorRow = DeptorBO.GetById(mpr.deptor_id).Deptor[0];
            // isPhysical selects the unit label for amounts, while the derived physSubs flag is
            // what the claims, subsidiary and sale builders receive.
            bool isPhysical = DBCommon.ProcedureForPhysical(mpr.procedure_id);
            bool physSubs = UnitFormatter.IsThousandUnit(isPhysical);
            string procedureName = mpr.p_name;
            try
            {
                // Each section comes from its own builder, called in initializer order.
                // Сведения_о_процедуре starts as an empty object that the switch below fills for
                // the known procedure names. A null description becomes an empty string rather
                // than null.
                var result = new Информация_для_отчета_АУ
                {
                    Схема = OBVEVO.Common.Settings.Instance.PRODUCT_VERSION_FULL,
                    Дата_отчета = XMLModelDateHelper.GetDateString(newDateReport),
                    Арбитражный_управляющий = ManagerInfoBuilder.BuildManagerInfo(mpr),
                    Должник = DebtorReportBuilder.BuildDebtor(manProcId, mpr.deptor_id, mpr.procedure_id, newDateReport),
                    Судебное_дело = CourtCaseReportBuilder.BuildCourtCase(mpr, newDateReport),
                    Привлеченные_специалисты = ProcedureTeamReportBuilder.GetSpecialists(mpr.manproc_id, newDateReport),
                    Жалобы_На_Действия_АУ = AppealData.Collect(mpr, newDateReport),
                    Информация_о_мерах = ProcedureMeasureReportBuilder.GetMeasures(mpr, newDateReport),
                    Реестродержатель = RegistryHolderBuilder.BuildRegistryHolder(mpr),
                    Собрания = MeetingReportBuilder.BuildMeetings(mpr, deptorRow, newDateReport),
                    Иная_информация = (!mpr.IsdescriptionNull()) ? mpr.description : string.Empty,
                    Формирование_реестра = RegistryReportBuilder.BuildRegistryReport(mpr),
                    Отчет_по_мероприятиям = MeasureReportData.Collect(mpr.manproc_id, newDateReport),
                    Расходы_на_процедуру = ProcedureExpenseReport.BuildExpenseReport(mpr, newDateReport),
                    Суммы_указаны_в = UnitFormatter.GetUnitLabel(isPhysical),
                    Расширенная_форма = OBVEVO.Common.Settings.Instance.AdvancedVU,
                    Тип_процедуры = procedureName,
                    Исполняющий_обязанности = mpr.is_iomanager,
                    Сведения_о_процедуре = new Сведения_о_процедуре(),
                    Сведения_о_требованиях_кредиторов = DataCollect.CreditorClaimsData.Collect(mpr, physSubs, newDateReport),
                    Сведения_о_текущих_требованиях  = DataCollect.CurrentClaimsData.Collect(mpr, physSubs, newDateReport),
                    Корреспонденция = CorrespondenceReportBuilder.BuildCorrespondence(mpr, newDateReport),
                    Приложения_к_отчету = AttachedDocsData.Collect(mpr),
                };

                // The comparison is an exact, case-sensitive string match on the stored name. Any
                // other name leaves Сведения_о_процедуре with no subsection set, and the report is
                // still returned.
                switch (procedureName)
                {
                    case "Наблюдение":
                        // For Наблюдение only the financial analysis and the subsidiary section
                        // are added.
                        result.Сведения_о_процедуре.Процедура_Н = new ПроцедураН
                        {
                            Финанализ = FinancialAnalysisReportBuilder.BuildFinancialAnalysis(mpr),
                            Сведения_о_субсидиарке = SubsidiaryReportBuilder.BuildSubsidiaryReport(mpr, physSubs)
                        };
                        break;

                    case "Конкурсное производство":
                        // For КП, receipts, workers and sales are built with a null date, whereas
                        // the РИ and УД branches pass newDateReport to the same builders. Null
                        // inventory and estimate texts become empty strings.
                        result.Сведения_о_процедуре.Процедура_КП = new ПроцедураКП
                        {
                            Поступившие_денежные_средства = ReceiptsBuilder.GetReceipts(manProcId, null),
                            Сведения_о_субсидиарке = SubsidiaryReportBuilder.BuildSubsidiaryReport(mpr, physSubs),
                            Инвентаризация_имущества = mpr.Isinventory_dataNull() ? string.Empty : mpr.inventory_data,
                            Оценка_имущества = mpr.Isestimate_dataNull() ? string.Empty : mpr.estimate_data,
                            Работники = WorkerReportBuilder.BuildWorkersReport(mpr, null),
                            Сведения_о_дебиторке = DebtReportBuilder.BuildDebtorReport(mpr),
                            Конкурсная_Масса = KMData.Collect(mpr),
                            Сведения_о_продаже_имущества = SaleReportBuilder.BuildSaleReport(mpr, physSubs, null),
                            Исключенные_объекты_из_км = ExcludedItemsReport.BuildExcludedItems(mpr),
                        };
                        break;

                    case "Реструктуризация долгов":
                        // РД uses BuildFinancialAnalysisDetail, not the BuildFinancialAnalysis
                        // call used for Наблюдение, together with the restructuring plan.
                        result.Сведения_о_процедуре.Процедура_РД = new ПроцедураРД
                        {
                            Финанализ = FinancialAnalysisReportBuilder.BuildFinancialAnalysisDetail(mpr),
                            План_реструктуризации = RestructuringPlanBuilder.BuildRestructuringPlan(mpr)
                        };
                        break;

                    case "Реализация имущества":
                        // РИ has everything КП has, plus payouts to the debtor, dependents and
                        // personal property, and it passes newDateReport to the receipts, workers
                        // and sales builders.
                        result.Сведения_о_процедуре.Процедура_РИ = new ПроцедураРИ
                        {
                            Выплаты_должнику = LivingWagePayouts.BuildPayouts(manProcId, newDateReport),
                            Иждивенцы = DependentsReport.GetDependents(mpr),
                            Поступившие_денежные_средства = ReceiptsBuilder.GetReceipts(manProcId, newDateReport),
                            Сведения_о_субсидиарке = SubsidiaryReportBuilder.BuildSubsidiaryReport(mpr, physSubs),
                            Инвентаризация_имущества = mpr.Isinventory_dataNull() ? string.Empty : mpr.inventory_data,
                            Оценка_имущества = mpr.Isestimate_dataNull() ? string.Empty : mpr.estimate_data,
                            Работники = WorkerReportBuilder.BuildWorkersReport(mpr, newDateReport),
                            Сведения_о_дебиторке = DebtReportBuilder.BuildDebtorReport(mpr),
                            Конкурсная_Масса = KMData.Collect(mpr),
                            Сведения_о_продаже_имущества = SaleReportBuilder.BuildSaleReport(mpr, physSubs, newDateReport),
                            Имущество_Гражданина = DataCollect.PersonalPropertyData.Collect(mpr),
                            Исключенные_объекты_из_км = ExcludedItemsReport.BuildExcludedItems(mpr),
                        };
                        break;

                    case "Внешнее управление":
                        // ВУ gets only receivables, the inventory text and the suggestion text
                        // stored on the procedure row, with each null text mapped to an empty
                        // string.
                        result.Сведения_о_процедуре.Процедура_ВУ = new ПроцедураВУ
                        {
                            Сведения_о_дебиторке = DebtReportBuilder.BuildDebtorReport(mpr),
                            Инвентаризация_имущества = mpr.Isinventory_dataNull() ? string.Empty : mpr.inventory_data,
                            Предложение_ВУ = mpr.Issuggestion_reportNull() ? string.Empty : mpr.suggestion_report,
                        };
                        break;

                    case "Отсутствующий должник":
                        // ОД builds the same subsections as КП, with the same null dates.
                        result.Сведения_о_процедуре.Процедура_ОД = new ПроцедураОД
                        {
                            Поступившие_денежные_средства = ReceiptsBuilder.GetReceipts(manProcId, null),
                            Сведения_о_субсидиарке = SubsidiaryReportBuilder.BuildSubsidiaryReport(mpr, physSubs),
                            Инвентаризация_имущества = mpr.Isinventory_dataNull() ? string.Empty : mpr.inventory_data,
                            Оценка_имущества = mpr.Isestimate_dataNull() ? string.Empty : mpr.estimate_data,
                            Работники = WorkerReportBuilder.BuildWorkersReport(mpr, null),
                            Сведения_о_дебиторке = DebtReportBuilder.BuildDebtorReport(mpr),
                            Конкурсная_Масса = KMData.Collect(mpr),
                            Сведения_о_продаже_имущества = SaleReportBuilder.BuildSaleReport(mpr, physSubs, null),
                            Исключенные_объекты_из_км = ExcludedItemsReport.BuildExcludedItems(mpr),
                        };
                        break;

                    case "Умерший должник":
                        // УД has the full РИ set plus the deregistration flag, read from the
                        // debtor row that was loaded before the try block.
                        result.Сведения_о_процедуре.Процедура_УД = new ПроцедураУД
                        {
                            Выплаты_должнику = LivingWagePayouts.BuildPayouts(manProcId, newDateReport),
                            Иждивенцы = DependentsReport.GetDependents(mpr),
                            Поступившие_денежные_средства = ReceiptsBuilder.GetReceipts(manProcId, newDateReport),
                            Сведения_о_субсидиарке = SubsidiaryReportBuilder.BuildSubsidiaryReport(mpr, physSubs),
                            Инвентаризация_имущества = mpr.Isinventory_dataNull() ? string.Empty : mpr.inventory_data,
                            Оценка_имущества = mpr.Isestimate_dataNull() ? string.Empty : mpr.estimate_data,
                            Работники = WorkerReportBuilder.BuildWorkersReport(mpr, newDateReport),
                            Сведения_о_дебиторке = DebtReportBuilder.BuildDebtorReport(mpr),
                            Конкурсная_Масса = KMData.Collect(mpr),
                            Сведения_о_продаже_имущества = SaleReportBuilder.BuildSaleReport(mpr, physSubs, newDateReport),
                            Имущество_Гражданина = DataCollect.PersonalPropertyData.Collect(mpr),
                            Снят_с_регистрации = deptorRow.deregistred,
                            Исключенные_объекты_из_км = ExcludedItemsReport.BuildExcludedItems(mpr)
                        };
                        break;
                }

                return result;
            }
            catch (Exception ex)
            {
                // A failure in any builder is rethrown as a plain Exception with a fixed message
                // and the original as InnerException, so callers must look at the inner exception
                // to find the cause.
                throw new Exception("Ошибка при подготовке данных для отчета АУ", ex);
            }
        }

        public static Должник DebtorDataCollect(Guid manProcId, Guid debtorId, Guid procedureTypeId)
        {
            // Builds the debtor section with a null date, where Prepare passes newDateReport to
            // the same builder.
            return DebtorReportBuilder.BuildDebtor(manProcId, debtorId, procedureTypeId, null);
        }

        public static СведенияОСубсидиарке SubsidiaryDataCollect(Guid manProcId)
        {
            // Repeats the start of Prepare: it loads the row and returns null for an unknown id,
            // then derives physSubs the same way before building only the subsidiary section.
            ManagerProcedureDS managerProcedureDS = ManagerProcedureBO.GetByManProcId(manProcId);
            if (managerProcedureDS.ManagerProcedure.Count == 0)
                return null;
            ManagerProcedureDS.ManagerProcedureRow mpr = managerProcedureDS.ManagerProcedure[0];
            bool isPhysical = DBCommon.ProcedureForPhysical(mpr.procedure_id);
            bool physSubs = UnitFormatter.IsThousandUnit(isPhysical);
            return SubsidiaryReportBuilder.BuildSubsidiaryReport(mpr, physSubs);
        }

        /// <summary>
        /// Pure delegation, with no date involved and no use of DateReport.
        /// </summary>
        public static Управляющий ManagerDataCollect(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            return ManagerInfoBuilder.BuildManagerInfo(manProcRow);
        }

        public static ПланРеструктуризации RestructPlanCollect(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            return RestructuringPlanBuilder.BuildRestructuringPlan(manProcRow);
        }

        public static Мера[] MeasureDataCollect(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            // This method and the specialist, appeal, worker, bank card, account and court case
            // collectors below pass the static DateReport. Their result therefore depends on the
            // last Prepare call; before any call, the field holds DateTime's default value.
            return ProcedureMeasureReportBuilder.GetMeasures(manProcRow, DateReport);
        }

        public static Специалист[] ManagerTeamDataCollect(Guid manProcId)
        {
            return ProcedureTeamReportBuilder.GetSpecialists(manProcId, DateReport);
        }

        public static Жалоба[] AppealDataCollect(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            return AppealData.Collect(manProcRow, DateReport);
        }

        public static ОбновлениеДанныхОФормированииРеестра RegistryInfoDataCollect(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            // The unit label here is derived from the procedure type exactly as in Prepare, so it
            // matches the Суммы_указаны_в value of a full report for the same procedure.
            bool isPhysical = DBCommon.ProcedureForPhysical(manProcRow.procedure_id);
            bool physSubs = UnitFormatter.IsThousandUnit(isPhysical);
            return new ОбновлениеДанныхОФормированииРеестра
            {
                Формирование_реестра = RegistryReportBuilder.BuildRegistryReport(manProcRow),
                Суммы_указаны_в = UnitFormatter.GetUnitLabel(isPhysical)
            };
        }

        public static Работники WorkerDataCollect(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            return WorkerReportBuilder.BuildWorkersReport(manProcRow, DateReport);
        }

        public static Карта[] DebtorBankCardsDataCollect(Guid debtorId)
        {
            return DebtorReportBuilder.BuildBankCards(debtorId, DateReport);
        }

        public static Счет[] GetDebtorBankAccountsDataCollect(Guid manProcId, Guid debtorId)
        {
            return DebtorReportBuilder.BuildAccounts(manProcId, debtorId, DateReport);
        }

        public static СудебноеДело CourtCaseDataCollect(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            return CourtCaseReportBuilder.BuildCourtCase(manProcRow, DateReport);
        }

        public static Реестродержатель RegistryHolderDataCollect(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            return RegistryHolderBuilder.BuildRegistryHolder(manProcRow);
        }

        public static ПриложенныйДокумент[] AttachedDocsCollect(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            return AttachedDocsData.Collect(manProcRow);
        }

        public static СведенияОФинансовомАнализе ConvertToReportAUInfoFA(InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel infoFA)
        {
            // Delegates the mapping of an already built analysis model to the report's financial
            // analysis section type.
            return FinancialAnalysisReportBuilder.MapFinancialAnalysisInfo(infoFA);
        }

        public static string GetCostUnits(bool isPhysical)
        {
            // Gives the same label as the Суммы_указаны_в field in Prepare, for callers that
            // already hold the isPhysical flag.
            return UnitFormatter.GetUnitLabel(isPhysical);
        }

        /// <summary>
        /// Written only by Prepare and read by the single-section collectors. Because it is static,
        /// one value is shared by every caller in the process.
        /// </summary>
        public static DateTime DateReport;
    }

    /// <summary>
    /// Properties serialize under the Russian keys given in their JsonProperty attributes, so
    /// renaming a C# property leaves the JSON unchanged, but editing an attribute string changes
    /// the JSON format.
    /// </summary>
    public class ManagerReportSettings
    {
        /// <summary> Тип процедуры </summary>
        [Newtonsoft.Json.JsonProperty("Тип_процедуры")]
        public string ProcedureTypeName { get; set; }

        /// <summary> Дата печати отчета </summary>
        [Newtonsoft.Json.JsonProperty("Дата_печати_отчета")]
        public string PrintReportDate { get; set; }

        /// <summary> Расширенная форма ВУ/ОД </summary>
        [Newtonsoft.Json.JsonProperty("Расширенная_форма_ВУ_ОД")]
        public bool ExtendedForm { get; set; }

        /// <summary> Должник ИП </summary>
        [Newtonsoft.Json.JsonProperty("Должник_ИП")]
        public bool DebtorIndividual { get; set; }

        /// <summary> Настройки параметров Иные сведения </summary>
        [Newtonsoft.Json.JsonProperty("Параметры_иные_сведения")]
        public IOtherData OtherDataSettings { get; set; }

        [Newtonsoft.Json.JsonProperty("Типовая_форма_для_РД")]
        public bool TypicalManagerReportFormRD { get; set; }

        [Newtonsoft.Json.JsonProperty("Типовая_форма_для_РИ")]
        public bool TypicalManagerReportFormRI { get; set; }

        [Newtonsoft.Json.JsonProperty("Есть_объекты_конкурсной_массы")]
        public bool KMObjectsExists { get; set; }

        [Newtonsoft.Json.JsonProperty("Отображать_требования_за_реестром")]
        public bool ShowQuotaClaims { get; set; }

        /// <summary>
        /// Kept as a raw string; this class does not parse or check it.
        /// </summary>
        [Newtonsoft.Json.JsonProperty("Настройки_шрифта")]
        public string FontSettings { get; set; }
    }
}
