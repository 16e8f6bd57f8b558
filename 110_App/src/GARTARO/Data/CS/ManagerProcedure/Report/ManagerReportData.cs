/*
 * Builds the object graph for the manager's report on one procedure, and offers single-section
 * helpers for other reports. Prepare loads the procedure and debtor rows, derives isPhysical and
 * sectionEnabled from the procedure type, and fills the common sections from collector classes. It
 * then fills the one procedure-specific section chosen by the procedure type name. Prepare sets
 * the static DateReport, and most helper wrappers read it, so they use the date of the last
 * Prepare call. The settings and parameter classes bind property names to JSON keys.
 */
using AmaCore;
using App.Data4;
using App.Mail.Tracking;
using CreditorRegistry;
using DataAccess;
using DataSync;
using Newtonsoft.Json;
using System;

using GARTARO.Data.CS.ManagerProcedure.Report.DataCollect;
using GARTARO.Data.CS.ManagerProcedure.Report.Models;

namespace GARTARO.Data.CS.ManagerProcedure.Report
{
    public class ManagerReportData
    {
        /// <summary>
        /// Shared by every caller and thread in the process. Prepare overwrites it, and the
        /// date-dependent wrappers below read it instead of taking a date parameter; before any
        /// Prepare call it holds default(DateTime).
        /// </summary>
        public static DateTime DateReport;

        // работа с настройками АУ и получением данных

        public static Информация_для_отчета_АУ Prepare(Guid manProcId, DateTime newDateReport)
        {
            // Set before the procedure is looked up, so a call for a missing procedure still
            // changes the date the wrappers use.
            DateReport = newDateReport;

            ManagerProcedureDataSet procData = ProcedureService.LoadByIdentifier(manProcId);

            // A missing procedure gives null rather than an exception.
            if (procData.ManagerProcedure.Rows.Count == 0)
            {
                return null;
            }

            // Only the first row is used.
            ManagerProcedureDataSet.ManagerProcedureRow procRow = procData.ManagerProcedure[0];

            // This load and the steps up to the try block run unguarded, so an empty debtor table
            // or a failing load surfaces as its own exception rather than the wrapped one below.
            DebtorTable.DebtorRow debtorRow = DebtorRepository.LoadDebtorDefault(procRow.DebtorId).Debtor[0];

            // isPhysical decides both sectionEnabled and the units title stored in
            // Суммы_указаны_в. sectionEnabled is then passed on to the claims, subsidiary and
            // sales collectors.
            bool isPhysical = RecordHelper.IsJointOwnershipInDb(procRow.ProcedureTypeId);

            bool sectionEnabled = SectionHelper.IsSectionEnabled(isPhysical);

            string procedureType = procRow.ProcedureTypeName;

            // The initializer runs each collector eagerly in the order written, and the first one
            // that throws stops the rest.
            try
            {
                var res = new Информация_для_отчета_АУ
                {
                    Схема = AppConfig.Instance().FullVersion,
                    Дата_отчета = DateFormatter.FormatDate(newDateReport),
                    Арбитражный_управляющий = ManagerData.Collect(procRow),
                    Должник = DebtorData.Collect(manProcId, procRow.DebtorId, procRow.ProcedureTypeId, newDateReport),
                    Судебное_дело = CourtCaseData.Collect(procRow, newDateReport),
                    Привлеченные_специалисты = ManagerTeamData.Collect(procRow.IdentifierValue4, newDateReport),
                    Жалобы_На_Действия_АУ = AppealData.Collect(procRow, newDateReport),
                    Информация_о_мерах = MeasureData.Collect(procRow, newDateReport),
                    Реестродержатель = RegistryHolderData.Collect(procRow),
                    Собрания = MeetingData.Collect(procRow, debtorRow, newDateReport),
                    Иная_информация = !procRow.IsColumn23Null() ? procRow.TextValue9 : String.Empty,
                    Формирование_реестра = RegistryInfoData.Collect(procRow),
                    Отчет_по_мероприятиям = ActionData.Collect(procRow.IdentifierValue4, newDateReport),
                    Расходы_на_процедуру = ProcedureExpenseData.Collect(procRow, newDateReport),
                    Суммы_указаны_в = SectionHelper.GetReportTitle(isPhysical),
                    Расширенная_форма = AppConfig.Instance().ShowBookmarks,
                    Тип_процедуры = procedureType,
                    Исполняющий_обязанности = procRow.IsActing,
                    Сведения_о_процедуре = new Сведения_о_процедуре(),
                    Сведения_о_требованиях_кредиторов = CreditorClaimsData.Collect(procRow, sectionEnabled, newDateReport),
                    Сведения_о_текущих_требованиях = CurrentClaimsData.Collect(procRow, sectionEnabled, newDateReport),
                    Корреспонденция = MailData.Collect(procRow, newDateReport),
                    Приложения_к_отчету = AttachedDocsData.Collect(procRow),
                };

                // The case labels are matched exactly and case-sensitively against the row's type
                // name. A name that matches no case leaves Сведения_о_процедуре with none of its
                // members set, and the report is still returned.
                switch (procedureType)
                {
                    case "Наблюдение":
                        res.Сведения_о_процедуре.Процедура_Н = new ПроцедураН
                        {
                            Финанализ = FinanalyseData.Collect(procRow),
                            Сведения_о_субсидиарке = SubsidiaryData.Collect(procRow, sectionEnabled)
                        };
                        break;
                    // This branch and the "Отсутствующий должник" branch build the same set of
                    // fields. They call MainBankAccountIncomeData, WorkerData and
                    // BankruptcyEstateSalesData without the report date. The "Реализация
                    // имущества" and "Умерший должник" branches pass newDateReport to those
                    // collectors.
                    case "Конкурсное производство":
                        res.Сведения_о_процедуре.Процедура_КП = new ПроцедураКП
                        {
                            Поступившие_денежные_средства = MainBankAccountIncomeData.Collect(manProcId),
                            Сведения_о_субсидиарке = SubsidiaryData.Collect(procRow, sectionEnabled),
                            Инвентаризация_имущества = !procRow.IsColumn30Null() ? procRow.TextValue13 : "",
                            // новое поле
                            Оценка_имущества = !procRow.IsColumn31Null() ? procRow.TextValue14 : "",
                            Работники = WorkerData.Collect(procRow),
                            Сведения_о_дебиторке = DebtorDebtData.Collect(procRow),
                            Конкурсная_Масса = BankruptcyEstateData.Collect(procRow),
                            Сведения_о_продаже_имущества = BankruptcyEstateSalesData.Collect(procRow, sectionEnabled),
                            Исключенные_объекты_из_км = ExceptionFromKM.Collect(procRow)
                        };
                        break;
                    // Only two parts are filled for this type: the financial analysis, through
                    // CollectRD rather than Collect, and the plan.
                    case "Реструктуризация долгов":
                        res.Сведения_о_процедуре.Процедура_РД = new ПроцедураРД
                        {
                            Финанализ = FinanalyseData.CollectRD(procRow),
                            // new table
                            План_реструктуризации = RestructPlanData.Collect(procRow),
                        };
                        break;
                    // Takes every field of the "Конкурсное производство" branch, plus payments,
                    // dependents and personal property, and uses the date-taking collector
                    // overloads.
                    case "Реализация имущества":
                        res.Сведения_о_процедуре.Процедура_РИ = new ПроцедураРИ
                        {
                            Выплаты_должнику = PaymentsToDebtorData.Collect(manProcId, newDateReport),
                            Иждивенцы = DebtorDependentsData.Collect(procRow),
                            Поступившие_денежные_средства = MainBankAccountIncomeData.Collect(manProcId, newDateReport),
                            Сведения_о_субсидиарке = SubsidiaryData.Collect(procRow, sectionEnabled),
                            Инвентаризация_имущества = !procRow.IsColumn30Null() ? procRow.TextValue13 : "",
                            // новое поле
                            Оценка_имущества = !procRow.IsColumn31Null() ? procRow.TextValue14 : "",
                            Работники = WorkerData.Collect(procRow, newDateReport),
                            Сведения_о_дебиторке = DebtorDebtData.Collect(procRow),
                            Конкурсная_Масса = BankruptcyEstateData.Collect(procRow),
                            Сведения_о_продаже_имущества = BankruptcyEstateSalesData.Collect(procRow, sectionEnabled, newDateReport),
                            Имущество_Гражданина = PersonalPropertyData.Collect(procRow),
                            Исключенные_объекты_из_км = ExceptionFromKM.Collect(procRow)
                        };
                        break;
                    // Предложение_ВУ comes from ProposalText, the same column that
                    // EntryDialogService.GetEntryJson compares with suggestion labels.
                    case "Внешнее управление":
                        res.Сведения_о_процедуре.Процедура_ВУ = new ПроцедураВУ
                        {
                            Сведения_о_дебиторке = DebtorDebtData.Collect(procRow),
                            Инвентаризация_имущества = !procRow.IsColumn30Null() ? procRow.TextValue13 : "",
                            Предложение_ВУ = !procRow.IsProposalTextNull() ? procRow.ProposalText : "",
                        };
                        break;
                    case "Отсутствующий должник":
                        res.Сведения_о_процедуре.Процедура_ОД = new ПроцедураОД
                        {
                            Поступившие_денежные_средства = MainBankAccountIncomeData.Collect(manProcId),
                            Сведения_о_субсидиарке = SubsidiaryData.Collect(procRow, sectionEnabled),
                            Инвентаризация_имущества = !procRow.IsColumn30Null() ? procRow.TextValue13 : "",
                            // новое поле
                            Оценка_имущества = !procRow.IsColumn31Null() ? procRow.TextValue14 : "",
                            Работники = WorkerData.Collect(procRow),
                            Сведения_о_дебиторке = DebtorDebtData.Collect(procRow),
                            Конкурсная_Масса = BankruptcyEstateData.Collect(procRow),
                            Сведения_о_продаже_имущества = BankruptcyEstateSalesData.Collect(procRow, sectionEnabled),
                            Исключенные_объекты_из_км = ExceptionFromKM.Collect(procRow)
                        };
                        break;
                    // Identical to the "Реализация имущества" branch except for
                    // Снят_с_регистрации, which is read from the debtor row loaded before the try
                    // block.
                    case "Умерший должник":
                        res.Сведения_о_процедуре.Процедура_УД = new ПроцедураУД
                        {
                            Выплаты_должнику = PaymentsToDebtorData.Collect(manProcId, newDateReport),
                            Иждивенцы = DebtorDependentsData.Collect(procRow),
                            Поступившие_денежные_средства = MainBankAccountIncomeData.Collect(manProcId, newDateReport),
                            Сведения_о_субсидиарке = SubsidiaryData.Collect(procRow, sectionEnabled),
                            Инвентаризация_имущества = !procRow.IsColumn30Null() ? procRow.TextValue13 : "",
                            // новое поле
                            Оценка_имущества = !procRow.IsColumn31Null() ? procRow.TextValue14 : "",
                            Работники = WorkerData.Collect(procRow, newDateReport),
                            Сведения_о_дебиторке = DebtorDebtData.Collect(procRow),
                            Конкурсная_Масса = BankruptcyEstateData.Collect(procRow),
                            Сведения_о_продаже_имущества = BankruptcyEstateSalesData.Collect(procRow, sectionEnabled, newDateReport),
                            Имущество_Гражданина = PersonalPropertyData.Collect(procRow),
                            Снят_с_регистрации = debtorRow.Deregistered,
                            Исключенные_объекты_из_км = ExceptionFromKM.Collect(procRow)
                        };
                        break;
                }

                return res;
            }
            catch (Exception e)
            {
                // Any exception from the collectors or the switch is rethrown as a plain Exception
                // that keeps the original as InnerException, so callers see a single message for
                // every failure inside the block.
                throw new Exception("Ошибка при подготовке данных для отчета АУ", e);
            }
        }
        // Используется в отчете трансформации
        public static Должник DebtorDataCollect(Guid manProcId, Guid debtorId, Guid procedureTypeId)
            => DebtorData.Collect(manProcId, debtorId, procedureTypeId);
        /// <summary>
        /// Repeats Prepare's loading and its isPhysical and sectionEnabled steps to build only the
        /// subsidiary section. It neither reads nor sets DateReport, and returns null when no
        /// procedure row exists.
        /// </summary>
        public static СведенияОСубсидиарке SubsidiaryDataCollect(Guid manProcId)
        {
            ManagerProcedureDataSet procData = ProcedureService.LoadByIdentifier(manProcId);

            if (procData.ManagerProcedure.Rows.Count == 0)
            {
                return null;
            }

            ManagerProcedureDataSet.ManagerProcedureRow procRow = procData.ManagerProcedure[0];

            bool isPhysical = RecordHelper.IsJointOwnershipInDb(procRow.ProcedureTypeId);

            bool sectionEnabled = SectionHelper.IsSectionEnabled(isPhysical);

            var se = SubsidiaryData.Collect(procRow, sectionEnabled);
            return se;
        }
        public static Управляющий ManagerDataCollect(ManagerProcedureDataSet.ManagerProcedureRow manProcRow)
            => ManagerData.Collect(manProcRow);
        public static ПланРеструктуризации RestructPlanCollect(ManagerProcedureDataSet.ManagerProcedureRow manProcRow)
            => RestructPlanData.Collect(manProcRow);
        /// <summary>
        /// This wrapper and the others that pass DateReport depend on Prepare having set the date
        /// first; otherwise they collect as of default(DateTime).
        /// </summary>
        public static Мера[] MeasureDataCollect(ManagerProcedureDataSet.ManagerProcedureRow manProcRow)
            => MeasureData.Collect(manProcRow, DateReport);
        public static Специалист[] ManagerTeamDataCollect(Guid manProcId)
            => ManagerTeamData.Collect(manProcId, DateReport);
        public static Жалоба[] AppealDataCollect(ManagerProcedureDataSet.ManagerProcedureRow manProcRow)
            => AppealData.Collect(manProcRow, DateReport);
        /// <summary>
        /// Returns the same pair of values that Prepare puts into Формирование_реестра and
        /// Суммы_указаны_в, with isPhysical recomputed from the row's procedure type.
        /// </summary>
        public static ОбновлениеДанныхОФормированииРеестра RegistryInfoDataCollect(ManagerProcedureDataSet.ManagerProcedureRow manProcRow)
        {
            bool isPhysical = RecordHelper.IsJointOwnershipInDb(manProcRow.ProcedureTypeId);
            bool sectionEnabled = SectionHelper.IsSectionEnabled(isPhysical);

            var registryInfo = new ОбновлениеДанныхОФормированииРеестра
            {
                Формирование_реестра = RegistryInfoData.Collect(manProcRow),
                Суммы_указаны_в = SectionHelper.GetReportTitle(isPhysical),
            };

            return registryInfo;
        }
        public static Работники WorkerDataCollect(ManagerProcedureDataSet.ManagerProcedureRow manProcRow)
            => WorkerData.Collect(manProcRow, DateReport);
        /// <summary>
        /// Both bank wrappers bind their data to DateReport, not to a date argument.
        /// </summary>
        public static Карта[] DebtorBankCardsDataCollect(Guid debtorId)
            => DebtorData.GetDebtorBankCards(debtorId, DateReport);
        public static Счет[] GetDebtorBankAccountsDataCollect(Guid manProcId, Guid debtorId)
            => DebtorData.GetDebtorBankAccounts(manProcId, debtorId, DateReport);
        public static СудебноеДело CourtCaseDataCollect(ManagerProcedureDataSet.ManagerProcedureRow manProcRow)
            => CourtCaseData.Collect(manProcRow, DateReport);
        public static Реестродержатель RegistryHolderDataCollect(ManagerProcedureDataSet.ManagerProcedureRow manProcRow)
            => RegistryHolderData.Collect(manProcRow);
        public static ПриложенныйДокумент[] AttachedDocsCollect(ManagerProcedureDataSet.ManagerProcedureRow manProcRow)
            => AttachedDocsData.Collect(manProcRow);

        public static СведенияОФинансовомАнализе ConvertToReportAUInfoFA(OBVEVO.Domain.FA.InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel infoFA)
            => FinanalyseData.ConvertToReportAUInfoFA(infoFA);

        /// <summary>
        /// Gives the same title that Prepare writes into Суммы_указаны_в for a given isPhysical.
        /// </summary>
        public static string GetCostUnits(bool isPhysical)
            => SectionHelper.GetReportTitle(isPhysical);
    }

    /// <summary>
    /// English property names are bound to Russian JSON keys through JsonProperty, so the keys, not
    /// the property names, decide what Json.NET reads and writes.
    /// </summary>
    public class ManagerReportSettings
    {
        // выбор процедуры (позиционируется справа сразу над списком документов)
        // на данный момент только 1 вариация для отображения документов - по процедуре
        [JsonProperty("Тип_процедуры")]
        public string ProcedureTypeName { get; set; }

        // дата составления отчета  
        [JsonProperty("Дата_печати_отчета")]
        public string PrintReportDate { get; set; }

        // включить расширенную форму для ВУ, ОД
        [JsonProperty("Расширенная_форма_ВУ_ОД")]
        public bool ExtendedForm { get; set; }

        // является ли должник ИП
        [JsonProperty("Должник_ИП")]
        public bool DebtorIndividual { get; set; }

        // Включить сведения в отчёт
        [JsonProperty("Параметры_иные_сведения")]
        public ЗначенияПараметровДляОтчетаАУ OtherDataSettings { get; set; }

        [JsonProperty("Типовая_форма_для_РД")]
        public bool TypicalManagerReportFormRD { get; set; }

        [JsonProperty("Типовая_форма_для_РИ")]
        public bool TypicalManagerReportFormRI { get; set; }

        [JsonProperty("Есть_объекты_конкурсной_массы")]
        public bool KMObjectsExists { get; set; }

        [JsonProperty("Отображать_требования_за_реестром")]
        public bool ShowQuotaClaims { get; set; }

        /// <summary>
        /// Kept as a raw string; nothing in this class parses it.
        /// </summary>
        [JsonProperty("Настройки_шрифта")]
        public string FontSettings { get; set; }
    }

    /// <summary>
    /// XmlSerializer writes each public property as a child element named after the property, in
    /// declaration order, under this root name and namespace. Renaming or reordering the properties
    /// changes the XML, while the order in which Prepare assigns them does not.
    /// </summary>
    [System.Serializable]
    [System.Xml.Serialization.XmlRoot("Оперативно_рабочая_информация_для_отчёта_АУ_по_процедуре", Namespace = "http://tempuri.org/report-scheme.xsd")]
    public class Информация_для_отчета_АУ
    {
        public string Схема { get; set; }
        public string Дата_отчета { get; set; }
        public string Тип_процедуры { get; set; }
        public bool Исполняющий_обязанности { get; set; }
        public Управляющий Арбитражный_управляющий { get; set; }
        public Должник Должник { get; set; }
        public СудебноеДело Судебное_дело { get; set; }
        public Специалист[] Привлеченные_специалисты { get; set; }
        public Жалоба[] Жалобы_На_Действия_АУ { get; set; }
        public Мера[] Информация_о_мерах { get; set; }
        public Реестродержатель Реестродержатель { get; set; }
        public Собрания Собрания { get; set; }
        public string Иная_информация { get; set; }
        public ФормированиеРеестра Формирование_реестра { get; set; }
        public СведенияОРеестреТребованийКредиторов Сведения_о_требованиях_кредиторов { get; set; }
        public СведенияОТекущихТребованияхКредиторов Сведения_о_текущих_требованиях { get; set; }
        public ОтчетПоМероприятию[] Отчет_по_мероприятиям { get; set; }
        public РасходыНаПроцедуру Расходы_на_процедуру { get; set; }
        /// <summary>
        /// After Prepare, at most one of its procedure-specific members is set, chosen by
        /// Тип_процедуры.
        /// </summary>
        public Сведения_о_процедуре Сведения_о_процедуре { get; set; }
        public bool Расширенная_форма { get; set; }
        public string Суммы_указаны_в { get; set; }
        public Корреспонденция Корреспонденция { get; set; }
        public ПриложенныйДокумент[] Приложения_к_отчету { get; set; }
    }

    /// <summary>
    /// The reverse of ManagerReportSettings: the properties carry Russian names, and JsonProperty
    /// maps them to English keys for Json.NET.
    /// </summary>
    public class Параметры_генерации_отчета_АУ
    {
        [JsonProperty("name")]
        public string Тип_процедуры { get; set; }
        [JsonProperty("reportPrintDate")]
        public string Дата_печати_отчета { get; set; }
        [JsonProperty("isExtraDataNeeded")]
        public bool Расширенная_форма { get; set; }
        [JsonProperty("isIndividual")]
        public bool Должник_ИП { get; set; }
        [JsonProperty("showDependentsSection")]
        public bool Показать_раздел_иждивенцы { get; set; }
        [JsonProperty("showLivingWageSection")]
        public bool Показать_раздел_выплаты_ПМ { get; set; }
    }
}
