/*
 * Builds the ManagerReportSettings for one procedure from three sources: the debtor record, the
 * global OBVEVO.Common.Settings.Instance, and counts of bankruptcy-estate data. It first fills the
 * shared fields. Then it picks the section-visibility object by matching the lower-cased procedure
 * name against six names. Each case copies visibility flags from settings and forces some sections
 * on. A name matching none of them leaves OtherDataSettings as ManagerReportSettings initializes
 * it.
 */
using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using static OBVEVO.Data.ManagerProcedureDS;
using GARTARO.Data.CS.ManagerProcedure.Report.Models.Settings;

namespace GARTARO.Data.CS.ManagerProcedure.Report.Helpers
{
    public static class ManagerReportSettingHelper
    {
        public static ManagerReportSettings GetManagerReportSettings(OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            // Precondition: the procedure has a debtor row; with none, indexing [0] throws.
            var debtor = DeptorBO.GetByManprocId(manProcRow.manproc_id, null).Deptor[0];

            // DebtorIndividual ends up true only for a physical debtor whose ogrn is present and
            // non-empty. A physical debtor without ogrn, or any non-physical debtor, gives false.
            bool isDebtorIndividual = DeptorBO.IsPhysical(debtor);
            bool isDebtorIndividualWithOGRN = false;

            if (isDebtorIndividual)
            {
                isDebtorIndividualWithOGRN = !debtor.IsogrnNull() && !string.IsNullOrEmpty(debtor.ogrn);
            }

            // PrintReportDate is today formatted by GetDateString as two-digit day, two-digit
            // month and year separated by dots; day 5 of month 3 gives "05.03." followed by the
            // year. FontSettings is stored as a JSON string, not an object.
            var settings = new ManagerReportSettings
            {
                ProcedureTypeName = ProcedureBO.GetProcedureName(manProcRow.procedure_id, null),
                PrintReportDate = XMLModelDateHelper.GetDateString(System.DateTime.Now),
                ExtendedForm = OBVEVO.Common.Settings.Instance.AdvancedVU,
                DebtorIndividual = isDebtorIndividualWithOGRN,
                TypicalManagerReportFormRD = OBVEVO.Common.Settings.Instance.ATypicalManagerReportFormRD,
                TypicalManagerReportFormRI = OBVEVO.Common.Settings.Instance.ATypicalManagerReportFormRI,
                FontSettings = JsonConvert.SerializeObject(OBVEVO.Common.Settings.Instance.ReportPreviewFont)                 
            };

            // Both counts are read whole. The flag is true if either count is positive: 0 objects
            // but 2 rows of claims still gives true.
            int kmObjectsCount = ItemListBO.GetKMItemListCount(manProcRow.manproc_id); // объекты КМ
            int proveedDebtNatureCount = DeptorDebtsBO.GetByManProcId(manProcRow.manproc_id, null, null).DeptorsDebt.Count; // подтвержденные требования
            settings.KMObjectsExists = kmObjectsCount > 0 || proveedDebtNatureCount > 0;
            // Quota-claims visibility comes directly from the ARegistryOff setting.
            settings.ShowQuotaClaims = OBVEVO.Common.Settings.Instance.ARegistryOff;

            // Matching uses the lower-cased name, so case differences in the stored name do not
            // matter. ToLower follows the current culture, and a null procedure name throws here.
            switch (settings.ProcedureTypeName.ToLower())
            {
                // Only this case and реструктуризация долгов carry an expense section. Only this
                // case carries the subsidiary section.
                case "наблюдение":
                    settings.OtherDataSettings = new Models.Settings.OtherDataN
                    {
                        ShowActionReportSection = OBVEVO.Common.Settings.Instance.ManReportNShowActionReportSection, // Отчет о своих действиях
                        ShowCompleteMeetingsSection = OBVEVO.Common.Settings.Instance.ManReportNShowCompleteMeetingsSection, // Решения собраний кредиторов
                        ShowCurrentClaimsSection = OBVEVO.Common.Settings.Instance.ManReportNShowCurrentClaimsSection, // Текущие требования кредиторов
                        ShowExpenseSection = OBVEVO.Common.Settings.Instance.ManReportNShowExpenseSection, // Информация о расходовании денежных средств
                        ShowOtherDataSection = OBVEVO.Common.Settings.Instance.ManReportNShowOtherDataSection, // Иные сведения
                        ShowSubsidiarySection = OBVEVO.Common.Settings.Instance.ManReportNShowSubsidiarySection, // Предполагаемые к привлечению по вознаграждению организации и лица
                        ShowMailsSection = OBVEVO.Common.Settings.Instance.ManReportNShowMailsSection // Корреспонденция
                    };
                    break;
                case "конкурсное производство":
                    settings.OtherDataSettings = new Models.Settings.OtherDataKP
                    {
                        ShowActionReportSection = OBVEVO.Common.Settings.Instance.ManReportKPShowActionReportSection, // Отчет о своих действиях
                        ShowCompleteMeetingsSection = OBVEVO.Common.Settings.Instance.ManReportKPShowCompleteMeetingsSection, // Сведения о собраниях
                        ShowCurrentClaimsSection = OBVEVO.Common.Settings.Instance.ManReportKPShowCurrentClaimsSection, // Текущие требования кредиторов
                        ShowExcludedFromKMSection = OBVEVO.Common.Settings.Instance.ManReportKPShowExceptionsFromKMSection, // Предложения об исключении из конкурсной массы
                        ShowOtherDataSection = OBVEVO.Common.Settings.Instance.ManReportKPShowOtherDataSection, // Иные сведения
                        ShowMailsSection = OBVEVO.Common.Settings.Instance.ManReportKPShowMailsSection // Корреспонденция
                    };
                    break;
                // These four flags read the same ManReportKP settings as конкурсное производство,
                // so changing those settings affects both report types. This case has no
                // correspondence or exclusion section.
                case "внешнее управление":
                    settings.OtherDataSettings = new Models.Settings.OtherDataVU
                    {
                        ShowActionReportSection = OBVEVO.Common.Settings.Instance.ManReportKPShowActionReportSection, // Отчет о своих действиях
                        ShowCompleteMeetingsSection = OBVEVO.Common.Settings.Instance.ManReportKPShowCompleteMeetingsSection, // Сведения о собраниях
                        ShowCurrentClaimsSection = OBVEVO.Common.Settings.Instance.ManReportKPShowCurrentClaimsSection, // Текущие требования кредиторов
                        ShowOtherDataSection = OBVEVO.Common.Settings.Instance.ManReportKPShowOtherDataSection, // Иные сведения
                    };
                    break;
                case "отсутствующий должник":
                    settings.OtherDataSettings = new Models.Settings.OtherDataOD
                    {
                        ShowActionReportSection = OBVEVO.Common.Settings.Instance.ManReportODShowActionReportSection, // Отчет о своих действиях
                        ShowCompleteMeetingsSection = OBVEVO.Common.Settings.Instance.ManReportODShowCompleteMeetingsSection, // Сведения о собраниях
                        ShowCurrentClaimsSection = OBVEVO.Common.Settings.Instance.ManReportODShowCurrentClaimsSection, // Текущие требования кредиторов
                        ShowExcludedFromKMSection = OBVEVO.Common.Settings.Instance.ManReportODShowExceptionsFromKMSection, // Предложения об исключении из конкурсной массы
                        ShowOtherDataSection = OBVEVO.Common.Settings.Instance.ManReportODShowOtherDataSection, // Иные сведения
                        ShowMailsSection = OBVEVO.Common.Settings.Instance.ManReportODShowMailsSection // Корреспонденция
                    };
                    break;
                case "реструктуризация долгов":
                    settings.OtherDataSettings = new Models.Settings.OtherDataRD
                    {
                        ShowActionReportSection = OBVEVO.Common.Settings.Instance.ManReportRDShowActionReportSection, // Отчет о своих действиях
                        ShowCompleteMeetingsSection = OBVEVO.Common.Settings.Instance.ManReportRDShowCompleteMeetingsSection, // Сведения о собраниях
                        ShowCurrentClaimsSection = true, // Текущие требования кредиторов
                        ShowExpenseSection = OBVEVO.Common.Settings.Instance.ManReportRDShowExpenseSection, // Информация о расходовании денежных средств
                        ShowOtherDataSection = OBVEVO.Common.Settings.Instance.ManReportRDShowOtherDataSection, // Иные сведения
                        ShowMailsSection = OBVEVO.Common.Settings.Instance.ManReportRDShowMailsSection // Корреспонденция
                    };
                    break;
                case "реализация имущества":
                    // For this type the current-claims and exclusion-from-estate sections are
                    // forced on; the living-wage section exists only here and in умерший должник.
                    settings.OtherDataSettings = new Models.Settings.OtherDataRI
                    {
                        ShowActionReportSection = OBVEVO.Common.Settings.Instance.ManReportRIShowActionReportSection, // Отчет о своих действиях
                        ShowCompleteMeetingsSection = OBVEVO.Common.Settings.Instance.ManReportRIShowCompleteMeetingsSection, // Решения собраний кредиторов
                        ShowCurrentClaimsSection = true, // Текущие требования кредиторов
                        ShowLivingWageSection = OBVEVO.Common.Settings.Instance.ManReportRIShowLivingWageSection, // Сведения о величине прожиточного минимума
                        ShowExcludedFromKMSection = true, // Предложения об исключении из конкурсной массы
                        ShowOtherDataSection = OBVEVO.Common.Settings.Instance.ManReportRIShowOtherDataSection, // Иные сведения
                        ShowMailsSection = OBVEVO.Common.Settings.Instance.ManReportRIShowMailsSection // Корреспонденция
                    };
                    break;
                case "умерший должник":
                    // Overrides the global ATypicalManagerReportFormRI value set above, so this
                    // type always uses that form.
                    settings.TypicalManagerReportFormRI = true;
                    // Uses the ManReportRI settings and the same forced sections as реализация
                    // имущества, but wraps them in OtherDataUD.
                    settings.OtherDataSettings = new Models.Settings.OtherDataUD
                    {
                        ShowActionReportSection = OBVEVO.Common.Settings.Instance.ManReportRIShowActionReportSection, // Отчет о своих действиях
                        ShowCompleteMeetingsSection = OBVEVO.Common.Settings.Instance.ManReportRIShowCompleteMeetingsSection, // Решения собраний кредиторов
                        ShowCurrentClaimsSection = true, // Текущие требования кредиторов
                        ShowLivingWageSection = OBVEVO.Common.Settings.Instance.ManReportRIShowLivingWageSection, // Сведения о величине прожиточного минимума
                        ShowExcludedFromKMSection = true, // Предложения об исключении из конкурсной массы
                        ShowOtherDataSection = OBVEVO.Common.Settings.Instance.ManReportRIShowOtherDataSection, // Иные сведения
                        ShowMailsSection = OBVEVO.Common.Settings.Instance.ManReportRIShowMailsSection // Корреспонденция
                    };
                    break;
            }

            // The returned settings have OtherDataSettings filled in only when one of the six
            // names matched.
            return settings;
        }
    }
}
