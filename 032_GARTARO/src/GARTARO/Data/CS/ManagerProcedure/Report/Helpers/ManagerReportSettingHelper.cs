using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Data.ManagerProcedureDS;
using GARTARO.Data.CS.ManagerProcedure.Report.Models.Settings;

namespace GARTARO.Data.CS.ManagerProcedure.Report.Helpers
{
    public static class ManagerReportSettingHelper
    {
        public static ManagerReportSettings GetManagerReportSettings(OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            // This assumes a debtor row exists for the procedure; an empty table throws here, and
            // the exception is not caught.
            var debtor = DeptorBO.GetByManprocId(manProcRow.manproc_id, null).Deptor[0];

            bool isDebtorIndividual = DeptorBO.IsPhysical(debtor);
            // This stays false for legal entities, so DebtorIndividual marks only individuals that
            // also have an OGRN, not every natural person.
            bool isDebtorIndividualWithOGRN = false;

            if (isDebtorIndividual)
            {
                // The null check must come before reading ogrn, because a typed DataRow column
                // throws when it reads a DBNull value.
                isDebtorIndividualWithOGRN = !debtor.IsogrnNull() && !string.IsNullOrEmpty(debtor.ogrn);
            }

            var settings = new ManagerReportSettings
            {
                ProcedureTypeName = ProcedureBO.GetProcedureName(manProcRow.procedure_id, null),
                PrintReportDate = XMLModelDateHelper.GetDateString(System.DateTime.Now),
                ExtendedForm = Settings.Instance.AdvancedVU,
                DebtorIndividual = isDebtorIndividualWithOGRN,
                TypicalManagerReportFormRD = Settings.Instance.ATypicalManagerReportFormRD,
                TypicalManagerReportFormRI = Settings.Instance.ATypicalManagerReportFormRI,
                FontSettings = JsonConvert.SerializeObject(Settings.Instance.ReportPreviewFont)                 
            };

            int kmObjectsCount = ItemListBO.GetKMItemListCount(manProcRow.manproc_id); // объекты КМ
            int proveedDebtNatureCount = DeptorDebtsBO.GetByManProcId(manProcRow.manproc_id, null, null).DeptorsDebt.Count; // подтвержденные требования
            // The section is shown if there are estate objects or confirmed claims. Either count
            // alone is enough.
            settings.KMObjectsExists = kmObjectsCount > 0 || proveedDebtNatureCount > 0;
            settings.ShowQuotaClaims = Settings.Instance.ARegistryOff;

            // Names are matched in lower case. A procedure name that matches no case leaves
            // OtherDataSettings unset, so its section flags stay at their defaults.
            switch (settings.ProcedureTypeName.ToLower())
            {
                case "наблюдение":
                    settings.OtherDataSettings = new Models.Settings.OtherDataN
                    {
                        ShowActionReportSection = Settings.Instance.ManReportNShowActionReportSection, // Отчет о своих действиях
                        ShowCompleteMeetingsSection = Settings.Instance.ManReportNShowCompleteMeetingsSection, // Решения собраний кредиторов
                        ShowCurrentClaimsSection = Settings.Instance.ManReportNShowCurrentClaimsSection, // Текущие требования кредиторов
                        ShowExpenseSection = Settings.Instance.ManReportNShowExpenseSection, // Информация о расходовании денежных средств
                        ShowOtherDataSection = Settings.Instance.ManReportNShowOtherDataSection, // Иные сведения
                        ShowSubsidiarySection = Settings.Instance.ManReportNShowSubsidiarySection, // Предполагаемые к привлечению по вознаграждению организации и лица
                        ShowMailsSection = Settings.Instance.ManReportNShowMailsSection // Корреспонденция
                    };
                    break;
                case "конкурсное производство":
                    settings.OtherDataSettings = new Models.Settings.OtherDataKP
                    {
                        ShowActionReportSection = Settings.Instance.ManReportKPShowActionReportSection, // Отчет о своих действиях
                        ShowCompleteMeetingsSection = Settings.Instance.ManReportKPShowCompleteMeetingsSection, // Сведения о собраниях
                        ShowCurrentClaimsSection = Settings.Instance.ManReportKPShowCurrentClaimsSection, // Текущие требования кредиторов
                        ShowExcludedFromKMSection = Settings.Instance.ManReportKPShowExceptionsFromKMSection, // Предложения об исключении из конкурсной массы
                        ShowOtherDataSection = Settings.Instance.ManReportKPShowOtherDataSection, // Иные сведения
                        ShowMailsSection = Settings.Instance.ManReportKPShowMailsSection // Корреспонденция
                    };
                    break;
                // External management has no settings of its own and reuses the
                // competitive-proceedings (KP) flags, so changing those also affects this form.
                case "внешнее управление":
                    settings.OtherDataSettings = new Models.Settings.OtherDataVU
                    {
                        ShowActionReportSection = Settings.Instance.ManReportKPShowActionReportSection, // Отчет о своих действиях
                        ShowCompleteMeetingsSection = Settings.Instance.ManReportKPShowCompleteMeetingsSection, // Сведения о собраниях
                        ShowCurrentClaimsSection = Settings.Instance.ManReportKPShowCurrentClaimsSection, // Текущие требования кредиторов
                        ShowOtherDataSection = Settings.Instance.ManReportKPShowOtherDataSection, // Иные сведения
                    };
                    break;
                case "отсутствующий должник":
                    settings.OtherDataSettings = new Models.Settings.OtherDataOD
                    {
                        ShowActionReportSection = Settings.Instance.ManReportODShowActionReportSection, // Отчет о своих действиях
                        ShowCompleteMeetingsSection = Settings.Instance.ManReportODShowCompleteMeetingsSection, // Сведения о собраниях
                        ShowCurrentClaimsSection = Settings.Instance.ManReportODShowCurrentClaimsSection, // Текущие требования кредиторов
                        ShowExcludedFromKMSection = Settings.Instance.ManReportODShowExceptionsFromKMSection, // Предложения об исключении из конкурсной массы
                        ShowOtherDataSection = Settings.Instance.ManReportODShowOtherDataSection, // Иные сведения
                        ShowMailsSection = Settings.Instance.ManReportODShowMailsSection // Корреспонденция
                    };
                    break;
                case "реструктуризация долгов":
                    settings.OtherDataSettings = new Models.Settings.OtherDataRD
                    {
                        ShowActionReportSection = Settings.Instance.ManReportRDShowActionReportSection, // Отчет о своих действиях
                        ShowCompleteMeetingsSection = Settings.Instance.ManReportRDShowCompleteMeetingsSection, // Сведения о собраниях
                        ShowCurrentClaimsSection = true, // Текущие требования кредиторов
                        ShowExpenseSection = Settings.Instance.ManReportRDShowExpenseSection, // Информация о расходовании денежных средств
                        ShowOtherDataSection = Settings.Instance.ManReportRDShowOtherDataSection, // Иные сведения
                        ShowMailsSection = Settings.Instance.ManReportRDShowMailsSection // Корреспонденция
                    };
                    break;
                case "реализация имущества":
                    settings.OtherDataSettings = new Models.Settings.OtherDataRI
                    {
                        ShowActionReportSection = Settings.Instance.ManReportRIShowActionReportSection, // Отчет о своих действиях
                        ShowCompleteMeetingsSection = Settings.Instance.ManReportRIShowCompleteMeetingsSection, // Решения собраний кредиторов
                        ShowCurrentClaimsSection = true, // Текущие требования кредиторов
                        ShowLivingWageSection = Settings.Instance.ManReportRIShowLivingWageSection, // Сведения о величине прожиточного минимума
                        ShowExcludedFromKMSection = true, // Предложения об исключении из конкурсной массы
                        ShowOtherDataSection = Settings.Instance.ManReportRIShowOtherDataSection, // Иные сведения
                        ShowMailsSection = Settings.Instance.ManReportRIShowMailsSection // Корреспонденция
                    };
                    break;
                case "умерший должник":
                    // A deceased debtor always uses the typical RI form and takes all of its
                    // section flags from the RI settings, overriding the value copied earlier from
                    // settings.
                    settings.TypicalManagerReportFormRI = true;
                    settings.OtherDataSettings = new Models.Settings.OtherDataUD
                    {
                        ShowActionReportSection = Settings.Instance.ManReportRIShowActionReportSection, // Отчет о своих действиях
                        ShowCompleteMeetingsSection = Settings.Instance.ManReportRIShowCompleteMeetingsSection, // Решения собраний кредиторов
                        ShowCurrentClaimsSection = true, // Текущие требования кредиторов
                        ShowLivingWageSection = Settings.Instance.ManReportRIShowLivingWageSection, // Сведения о величине прожиточного минимума
                        ShowExcludedFromKMSection = true, // Предложения об исключении из конкурсной массы
                        ShowOtherDataSection = Settings.Instance.ManReportRIShowOtherDataSection, // Иные сведения
                        ShowMailsSection = Settings.Instance.ManReportRIShowMailsSection // Корреспонденция
                    };
                    break;
            }

            return settings;
        }
    }
}
