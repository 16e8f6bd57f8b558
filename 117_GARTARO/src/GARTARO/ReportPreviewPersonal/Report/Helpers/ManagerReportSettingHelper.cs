/*
 * Builds the ManagerReportSettings for one procedure row from the debtor's data, values in the
 * global Settings singleton, counts of related records, and section flags chosen by procedure
 * type. The lower-cased procedure name selects one of three OtherData shapes, each filled from its
 * own group of settings; any other name leaves OtherDataSettings unset. The result is a fresh
 * object on every call.
 */
using System;
using GARTARO.ReportPreviewPersonal.Report.Models.Settings;
using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;

namespace GARTARO.ReportPreviewPersonal.Report.Helpers
{
    public static class ManagerReportSettingHelper
    {
        public static ManagerReportSettings GetManagerReportSettings(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            // Indexing [0] assumes the procedure has at least one debtor row.
            var deptor = DeptorBO.GetByManprocId(manProcRow.manproc_id).Deptor[0];
            var isPhysical = DeptorBO.IsPhysical(deptor);
            var debtorIndividual = false;

            // Only a physical debtor with a non-null, non-empty ogrn counts as an individual; for
            // any other debtor the flag stays false.
            if (isPhysical)
            {
                debtorIndividual = !deptor.IsogrnNull() && !string.IsNullOrEmpty(deptor.ogrn);
            }
            // PrintReportDate is today as two-digit day, two-digit month and four-digit year
            // joined by dots; for example, day 5 of month 3 starts "05.03.". FontSettings carries
            // the font setting as a JSON string rather than an object.
            var settings = new ManagerReportSettings
            {
                ProcedureTypeName = ProcedureBO.GetProcedureName(manProcRow.procedure_id),
                PrintReportDate = XMLModelDateHelper.GetDateString(DateTime.Now),
                ExtendedForm = OBVEVO.Common.Settings.Instance.AdvancedVU,
                DebtorIndividual = debtorIndividual,
                TypicalManagerReportFormRD = OBVEVO.Common.Settings.Instance.ATypicalManagerReportFormRD,
                TypicalManagerReportFormRI = OBVEVO.Common.Settings.Instance.ATypicalManagerReportFormRI,
                ShowProcedureContinueHistory = OBVEVO.Common.Settings.Instance.AShowProcedureContinueHistory,
                DashesInTablesReportAuIfEmpty = OBVEVO.Common.Settings.Instance.DashesInTablesReportAuIfEmpty,
                FontSettings = JsonConvert.SerializeObject(OBVEVO.Common.Settings.Instance.ReportPreviewFont)
            };
            
            // The flag is true if either count is positive; for example, 0 KM items and 2 debts
            // still give true.
            var crmPKM = ItemListBO.GetKMItemListCount(manProcRow.manproc_id);
            var crmDebts = DeptorDebtsBO.GetByManProcId(manProcRow.manproc_id).DeptorsDebt.Count;
            settings.KMObjectsExists = crmPKM > 0 || crmDebts > 0;

            //Не отображать формы требований в реестр
            settings.ShowQuotaClaims = OBVEVO.Common.Settings.Instance.ARegistryOff;
            
            // ToLower uses the current culture, and the cases must match the whole lower-cased
            // name: debt restructuring, property sale, or deceased debtor. A null name would throw
            // here.
            switch (settings.ProcedureTypeName.ToLower())
            {
                case "реструктуризация долгов":
                    // The restructuring shape has six flags and no duration, bank-card, receipt,
                    // living-wage or cost flags, which the other two shapes carry.
                    settings.OtherDataSettings = new OtherDataRD()
                    {
                        ShowMaritalStatusDebtor = OBVEVO.Common.Settings.Instance.ManReportRDShowMaritalStatusDebtor,
                        ShowExpenseSection = OBVEVO.Common.Settings.Instance.ManReportRDShowExpenseSection,
                        ShowActionReportSection = OBVEVO.Common.Settings.Instance.ManReportRDShowActionReportSection,
                        ShowCompleteMeetingsSection = OBVEVO.Common.Settings.Instance.ManReportRDShowCompleteMeetingsSection,
                        ShowMailsSection = OBVEVO.Common.Settings.Instance.ManReportRDShowMailsSection,
                        ShowOtherDataSection = OBVEVO.Common.Settings.Instance.ManReportRDShowOtherDataSection,
                    };
                    break;
                case "реализация имущества":
                    // The property-sale and deceased-debtor shapes set the same eleven flags, each
                    // read from its own RI- or UD-prefixed settings.
                    settings.OtherDataSettings = new OtherDataRI()
                    {
                        ShowProcedureDuration = OBVEVO.Common.Settings.Instance.ManReportRIShowProcedureDuration,
                        ShowMaritalStatusDebtor = OBVEVO.Common.Settings.Instance.ManReportRIShowMaritalStatusDebtor,
                        ShowDebtorBankCards = OBVEVO.Common.Settings.Instance.ManReportRIShowDebtorBankCards,
                        ShowReceiptsToMainAccount = OBVEVO.Common.Settings.Instance.ManReportRIShowReceiptsToMainAccount,
                        ShowCashReceipts = OBVEVO.Common.Settings.Instance.ManReportRIShowCashReceipts,
                        ShowLivingWageSection = OBVEVO.Common.Settings.Instance.ManReportRIShowLivingWageSection,
                        ShowCostsOfProcedure = OBVEVO.Common.Settings.Instance.ManReportRIShowCostsOfProcedure,
                        ShowActionReportSection = OBVEVO.Common.Settings.Instance.ManReportRIShowActionReportSection,
                        ShowCompleteMeetingsSection = OBVEVO.Common.Settings.Instance.ManReportRIShowCompleteMeetingsSection,
                        ShowMailsSection = OBVEVO.Common.Settings.Instance.ManReportRIShowMailsSection,
                        ShowOtherDataSection = OBVEVO.Common.Settings.Instance.ManReportRIShowOtherDataSection
                    };
                    break;
                case "умерший должник":
                    settings.OtherDataSettings = new OtherDataUD()
                    {
                        ShowProcedureDuration = OBVEVO.Common.Settings.Instance.ManReportUDShowProcedureDuration,
                        ShowMaritalStatusDebtor = OBVEVO.Common.Settings.Instance.ManReportUDShowMaritalStatusDebtor,
                        ShowDebtorBankCards = OBVEVO.Common.Settings.Instance.ManReportUDShowDebtorBankCards,
                        ShowReceiptsToMainAccount = OBVEVO.Common.Settings.Instance.ManReportUDShowReceiptsToMainAccount,
                        ShowCashReceipts = OBVEVO.Common.Settings.Instance.ManReportUDShowCashReceipts,
                        ShowLivingWageSection = OBVEVO.Common.Settings.Instance.ManReportUDShowLivingWageSection,
                        ShowCostsOfProcedure = OBVEVO.Common.Settings.Instance.ManReportUDShowCostsOfProcedure,
                        ShowActionReportSection = OBVEVO.Common.Settings.Instance.ManReportUDShowActionReportSection,
                        ShowCompleteMeetingsSection = OBVEVO.Common.Settings.Instance.ManReportUDShowCompleteMeetingsSection,
                        ShowMailsSection = OBVEVO.Common.Settings.Instance.ManReportUDShowMailsSection,
                        ShowOtherDataSection = OBVEVO.Common.Settings.Instance.ManReportUDShowOtherDataSection
                    };
                    break;
            }

            return settings;
        }
    }
}
