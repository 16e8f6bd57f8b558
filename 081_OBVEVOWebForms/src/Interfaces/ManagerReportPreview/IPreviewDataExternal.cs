/*
 * Defines a contract for assembling a report preview, with one parameterless method per report
 * section that returns that section's content as a string. No method takes arguments, so whatever
 * data a section needs must come from the implementing object's own state.
 */
namespace OBVEVO.WebForms.Interfaces.ManagerReportPreview
{

    public interface IPreviewDataExternal
    {
        string SectionDateReport();
        /// <summary>
        /// Most sections come as paired _RI and _RD members, but a few carry both suffixes in a
        /// single member instead of a pair.
        /// </summary>
        string SectionDebtorInfo_RI();
        string SectionProcedureInfo_RI();
        string SectionProcedureInfo_RD();
        string SectionManagerInfo_RI_RD();
        string SectionManagerTeam_RI();
        string SectionManagerTeam_RD();
        string SectionManagerAppeals_RI();
        string SectionManagerAppeals_RD();
        string SectionDebtorAccounts_RI();
        string SectionCreditorMeeting_RI();
        string SectionBankruptEstate_RI();
        string SectionBankruptEstate_RD();
        /// <summary>
        /// This member has no suffix, while its counterpart below ends in _RD.
        /// </summary>
        string SectionBankruptEstateInventory();
        string SectionBankruptEstateInventory_RD();
        string SectionBankruptEstateEstimate_RI();
        string SectionBankruptEstateEstimate_RD();
        string SectionBankruptEstateSales_RI();
        string SectionManagerMeasuresRI();
        string SectionManagerMeasuresRD();
        string SectionDebtorDebt_RI();
        string SectionCreditorRegistryOwner_RI_RD();
        string SectionCreditorRegistryPublications();
        string SectionCreditorRegistryPublications_RD();
        string SectionCreditorRegistryDataAboutTK_RI();
        string SectionCreditorRegistryDataAboutTK_RD();
        string SectionCreditorRegistryClaims_RI();
        string SectionCreditorRegistryClaims_RD();
        string SectionCurrentClaims_RI();
        string SectionCurrentClaims_RD();
        string SectionAnalyseInfo_RI();
        string SectionAnalyseInfo_RD();
        string SectionMarriageInfo();
        string SectionManagerDebtorWorkers();
        string SectionManagerWork();
        /// <summary>
        /// Unlike its neighbours, this member lacks the Section prefix, as does
        /// RestructuringPlan_RD.
        /// </summary>
        string MaritalStatusDebtor();
        string SectionDebtorBankCards();
        string SectionReceiptsToMainAccount();
        string SectionCashReceipts();
        string SectionExcludedLivingWages();
        string SectionProcedureExpense();
        string SectionActionReports();
        string SectionCreditorMeetingsSummary();
        string SectionMailList();
        string SectionProcedureOtherInfo();
        string SectionAttachedDocs();
        string SectionReportEnd();
        string RestructuringPlan_RD();
        /// <summary>
        /// This member is declared apart from SectionCreditorMeeting_RI; declaration order in an
        /// interface has no effect on callers or implementers.
        /// </summary>
        string SectionCreditorMeeting_RD();
    }

}
