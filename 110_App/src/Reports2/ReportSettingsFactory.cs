/*
 * Builds the ReportSettings for one procedure from its debtor record, counts of related records
 * and orders, and AppConfig flags copied onto settings properties. For three procedure types
 * recognised by name, it also attaches a type-specific option object. For any other type,
 * OtherInfoParameters is not assigned here.
 */
using AmaCore;
using App.Browser;
using App.Resources;
using BankCards;
using CreditorRegistry;
using DataAccess;
using DataSync;
using Newtonsoft.Json;
using System;

namespace Reports2
{
    public static class ReportSettingsFactory
    {
        public static ReportSettings Create(ManagerProcedureDataSet.ManagerProcedureRow procedure)
        {
            // Takes the first debtor row for the procedure's IdentifierValue4. If there is no row,
            // the indexer throws, and nothing here catches it.
            DebtorTable.DebtorRow debtor = DebtorRepository.LoadDebtorRecord(procedure.IdentifierValue4, null).Debtors[0];
            bool isIndividual = DebtorRepository.IsIndividualDebtor(debtor);
            bool isDebtorIp = false;
            // IsDebtorIp becomes true only for an individual debtor whose registration number is
            // neither null nor empty; for all other debtors it stays false.
            if (isIndividual)
            {
                isDebtorIp = !debtor.IsRegistrationNumberNull() && !string.IsNullOrEmpty(debtor.RegistrationNumber);
            }

            // The print date is the current date formatted through DateFormatter, and the font
            // model is stored as JSON text rather than as an object.
            var settings = new ReportSettings
            {
                ProcedureType = RecordQueries.GetNameById(procedure.ProcedureTypeId, null),
                PrintDate = DateFormatter.FormatDate(DateTime.Now),
                IsExtendedVuOdForm = AppConfig.GetInstance().ShowBookmarks,
                IsDebtorIp = isDebtorIp,
                IsTypicalFormForRd = AppConfig.GetInstance().ShowDemoBanner,
                IsTypicalFormForRi = AppConfig.GetInstance().ShowTrialBanner,
                ShowProcedureExtensionHistory = AppConfig.GetInstance().UseSignatureStamp,
                ShowDashesInTables = AppConfig.GetInstance().UseHeaderFooter,
                FontSettings = JsonConvert.SerializeObject(AppConfig.GetInstance().PreviewFontModel)
            };

            int ownerRecordCount = RecordRepository2.CountByOwner(procedure.IdentifierValue4);
            int orderCount = OrderDataAccess.FetchByIdOnConnection(procedure.IdentifierValue4, null, null).Orders.Count;
            // Assets are flagged when either count is positive. For example, 0 owner records and 2
            // orders give true, while 0 and 0 give false.
            settings.HasBankruptcyEstateAssets = ownerRecordCount > 0 || orderCount > 0;
            settings.ShowClaimsOutsideRegister = AppConfig.GetInstance().ShowOutline;

            // ToLower uses the current culture, and the result is compared exactly with
            // StringTable values. A branch can match only if its StringTable value is itself lower
            // case.
            string procedureType = settings.ProcedureType.ToLower();
            // The three branches are exclusive, and each fills a different options type from its
            // own set of AppConfig flags.
            if (procedureType == StringTable.LocalText577())
            {
                settings.OtherInfoParameters = new ReportDocOptions
                {
                    ShowFamilyStatus = AppConfig.GetInstance().ShowDebugPanel,
                    ProcedureExpenses = AppConfig.GetInstance().ShowAuditPanel,
                    ReportOnMeasures = AppConfig.GetInstance().ShowHelpPanel,
                    HeldMeetings = AppConfig.GetInstance().ShowNavigator,
                    IncomingOutgoingLog = AppConfig.GetInstance().ShowPropertyGrid,
                    OtherInfo = AppConfig.GetInstance().ShowLogPanel
                };
            }
            else if (procedureType == StringTable.LocalText579())
            {
                settings.OtherInfoParameters = new IncomeOptions
                {
                    ShowProcedureTerm = AppConfig.GetInstance().AllowMultiSelect,
                    ShowFamilyStatus = AppConfig.GetInstance().AllowDragDrop,
                    ShowBankCards = AppConfig.GetInstance().AllowInlineEdit,
                    ShowMainAccountReceipts = AppConfig.GetInstance().AllowUndo,
                    ShowCashReceipts = AppConfig.GetInstance().AllowRedo,
                    LivingWagePayments = AppConfig.GetInstance().AllowExport,
                    ShowProcedureExpenses = AppConfig.GetInstance().AllowImport,
                    ReportOnMeasures = AppConfig.GetInstance().AllowPrint,
                    HeldMeetings = AppConfig.GetInstance().AllowCopy,
                    IncomingOutgoingLog = AppConfig.GetInstance().AllowPaste,
                    OtherInfo = AppConfig.GetInstance().AllowDelete
                };
            }
            else if (procedureType == StringTable.ThirdProcedureTypeName())
            {
                settings.OtherInfoParameters = new EnforcementOptions
                {
                    ShowProcedureTerm = AppConfig.GetInstance().RequireSignature,
                    ShowFamilyStatus = AppConfig.GetInstance().RequireStamp,
                    ShowBankCards = AppConfig.GetInstance().RequireApproval,
                    ShowMainAccountReceipts = AppConfig.GetInstance().RequireReview,
                    ShowCashReceipts = AppConfig.GetInstance().RequireArchive,
                    LivingWagePayments = AppConfig.GetInstance().AllowRemoteSync,
                    ShowProcedureExpenses = AppConfig.GetInstance().AllowOfflineMode,
                    ReportOnMeasures = AppConfig.GetInstance().AllowAutoBackup,
                    HeldMeetings = AppConfig.GetInstance().AllowAutoUpdate,
                    IncomingOutgoingLog = AppConfig.GetInstance().AllowTelemetry,
                    OtherInfo = AppConfig.GetInstance().ShowLegacyPanel
                };
            }

            return settings;
        }
    }
}
