/*
 * Builds the ManagerReportSettings for one procedure row from the procedure's debtor, two object
 * counts and the application's AppConfig flags. The debtor and both counts are looked up by
 * procedure.IdentifierValue4. The common fields are filled first. Then the lowercased procedure
 * type name picks one procedure-specific options object, and each of its fields is copied from a
 * configuration flag. AppConfig.k() is called again for every property read rather than once.
 */
using GARTARO.Data.CS.ManagerProcedure.Report;
using AmaCore;
using App.Resources;
using App.Views2;
using CreditorRegistry;
using DataAccess;
using DataSync;
using Newtonsoft.Json;
using System;

namespace App.Mail.Tracking
{
    public static class ManagerReportSettingsBuilder
    {
        public static ManagerReportSettings BuildManagerReportSettings(ManagerProcedureDataSet.ManagerProcedureRow procedure)
        {
            // Only the first returned debtor row is used.
            DebtorTable.DebtorRow debtor = DebtorRepository.LoadDebtorRecord(procedure.IdentifierValue4, null).A[0];
            bool isIndividual = DebtorRepository.IsIndividualDebtor(debtor);
            // Stays false for any debtor that IsIndividualDebtor rejects, so the extra checks
            // below matter only for individuals.
            bool debtorIndividual = false;
            if (isIndividual)
            {
                // True only when debtor.at() is false and debtor.D holds text.
                debtorIndividual = !debtor.at() && !string.IsNullOrEmpty(debtor.D);
            }

            // PrintReportDate always gets text, because DateTime.Now is never null. FontSettings
            // stores the preview font model as a JSON string, not as an object.
            var settings = new ManagerReportSettings() 
            {
                ProcedureTypeName = RecordQueries.GetNameById(procedure.a, null),
                PrintReportDate = DateFormatter.FormatDate(DateTime.Now),
                ExtendedForm = AppConfig.k().ShowBookmarks,
                DebtorIndividual = debtorIndividual,
                TypicalManagerReportFormRD = AppConfig.k().ShowDemoBanner,
                TypicalManagerReportFormRI = AppConfig.k().ShowTrialBanner,
                FontSettings = JsonConvert.SerializeObject(AppConfig.k().PreviewFontModel)
            };
            int ownerObjectsCount = RecordRepository2.CountByOwner(procedure.IdentifierValue4);
            int directoryObjectsCount = OrderDataAccess.FetchByIdOnConnection(procedure.IdentifierValue4, null, null).A.ac;

            // True when either source has objects. For example, counts of 0 and 3 give true, and
            // only 0 and 0 give false.
            settings.KMObjectsExists = ownerObjectsCount > 0 || directoryObjectsCount > 0;
            settings.ShowQuotaClaims = AppConfig.k().ShowOutline;

            // The match is exact after lowercasing, so a table string that contains capitals can
            // never match. If no branch matches, OtherDataSettings keeps whatever value the
            // initializer left.
            string procedureType = settings.ProcedureTypeName.ToLower();
            if (procedureType == StringTable.LocalText581())
            {
                settings.OtherDataSettings = new ExpenseOptions
                {
                    ReportOnMeasures = AppConfig.k().ShowLayers,
                    MeetingsHeld = AppConfig.k().ShowAttachments,
                    CurrentRequirements = AppConfig.k().ShowAnnotations,
                    ExpenseProcedure = AppConfig.k().ShowFormFields,
                    OtherInfo = AppConfig.k().ShowHistory,
                    SubsidiaryClaims = AppConfig.k().ShowNotes,
                    IncomingOutgoingJournal = AppConfig.k().ShowTooltips
                };
            }
            else if (procedureType == StringTable.LocalText583())
            {
                // Liquidation and short liquidation read the same four flags for their shared
                // fields. The short variant has no ExcludedFromKm or journal field.
                settings.OtherDataSettings = new LiquidationOptions
                {
                    ReportOnMeasures = AppConfig.k().ShowRecentList,
                    MeetingsHeld = AppConfig.k().ShowFavorites,
                    CurrentRequirements = AppConfig.k().ShowStatusIcons,
                    ExcludedFromKm = AppConfig.k().ShowSummary,
                    OtherInfo = AppConfig.k().ShowFilters,
                    IncomingOutgoingJournal = AppConfig.k().ShowGroupings
                };
            }
            else if (procedureType == StringTable.LocalText587())
            {
                settings.OtherDataSettings = new ShortLiquidationOptions
                {
                    ReportOnMeasures = AppConfig.k().ShowRecentList,
                    MeetingsHeld = AppConfig.k().ShowFavorites,
                    CurrentRequirements = AppConfig.k().ShowStatusIcons,
                    OtherInfo = AppConfig.k().ShowFilters
                };
            }
            else if (procedureType == StringTable.LocalText585())
            {
                settings.OtherDataSettings = new ReviewOptions
                {
                    ReportOnMeasures = AppConfig.k().UseDarkTheme,
                    MeetingsHeld = AppConfig.k().UseCompactLayout,
                    CurrentRequirements = AppConfig.k().ShowHeaderRow,
                    ExcludedFromKm = AppConfig.k().ShowColumnHeaders,
                    OtherInfo = AppConfig.k().ShowFooterRow,
                    IncomingOutgoingJournal = AppConfig.k().job
                };
            }
            else if (procedureType == StringTable.LocalText577())
            {
                // CurrentRequirements is always true here, whatever the configuration says.
                settings.OtherDataSettings = new RdOptions
                {
                    ReportOnMeasures = AppConfig.k().ShowHelpPanel,
                    MeetingsHeld = AppConfig.k().ShowNavigator,
                    CurrentRequirements = true,
                    ExpenseProcedure = AppConfig.k().ShowAuditPanel,
                    OtherInfo = AppConfig.k().ShowLogPanel,
                    IncomingOutgoingJournal = AppConfig.k().ShowPropertyGrid
                };
            }
            else if (procedureType == StringTable.LocalText579())
            {
                // This branch and the next fill their options from the same Allow* flags, with
                // CurrentRequirements and ExcludedFromKm always true.
                settings.OtherDataSettings = new RecoveryReportOptions
                {
                    ReportOnMeasures = AppConfig.k().AllowPrint,
                    MeetingsHeld = AppConfig.k().AllowCopy,
                    CurrentRequirements = true,
                    LivingWagePayments = AppConfig.k().AllowExport,
                    ExcludedFromKm = true,
                    OtherInfo = AppConfig.k().AllowDelete,
                    IncomingOutgoingJournal = AppConfig.k().AllowPaste
                };
            }
            else if (procedureType == StringTable.aoG())
            {
                // Overrides the ShowTrialBanner value copied in the initializer, so this procedure
                // type always gets the RI form.
                settings.TypicalManagerReportFormRI = true;
                settings.OtherDataSettings = new RecoveryOptions
                {
                    ReportOnMeasures = AppConfig.k().AllowPrint,
                    MeetingsHeld = AppConfig.k().AllowCopy,
                    CurrentRequirements = true,
                    LivingWagePayments = AppConfig.k().AllowExport,
                    ExcludedFromKm = true,
                    OtherInfo = AppConfig.k().AllowDelete,
                    IncomingOutgoingJournal = AppConfig.k().AllowPaste
                };
            }

            return settings;
        }
    }
}
