/*
 * Declares the calls of the report preview. The form, props and tab openers return strings, while
 * each Open...Section call returns void. PrintReport, EditReport and PrintReportInPDF produce the
 * report for the given recipients, with an optional mail-out number, and AddMailOut records
 * recipients. Getters supply view and registry content, status, header, sign, default recipients,
 * options, section settings and folders. The remaining calls send statistics, open instructions,
 * settings, the mass report and report files, and check support state.
 */
namespace OBVEVO.WebForms.Interfaces
{
    public interface IManagerReportPreviewExternal
    {
        string OpenManagerProps();

        string GetSearchOptions();

        string OpenContactForm();

        string OpenContactProps(string contact_id);

        string OpenManagerProcedurePropsMainTab();

        string OpenManagerProcedurePropsMainTabRestructuring();

        string OpenManagerProcedurePropsInventoryInfo();

        string OpenManagerProcedurePropsEstimateInfo();

        string OpenManagerProcedurePropsRegistryOwner();

        string OpenManagerProcedurePropsManagerTeamTab();

        string OpenManagerProcedurePropsAppealsTab();

        string OpenManagerProcedurePropsMeasureTab();

        string OpenManagerProcedurePropsRegistrySummary();

        string OpenSuggestionVUForm();

        string EditFAResults();

        string OperCreditorRegistryDataAboutTK();

        string OpenManagerProcedurePropsMemoTab();

        string OpenDebtorProps();

        string OpenDateReport();

        string OpenDebtorPropsAccountsTab();

        string OpenDebtorPropsPhysicalTab();

        string OpenDebtorBankCards();

        string OpenManagerReportAttachedDocsForm();

        string OpenInfoAboutTheAnalysisOfTheFinancialStatusOfDebtor();

        string OpenFormInfoAboutFADebtorPhysical();

        string OpenFormRestructuringPlanInfo();

        void OpenAccountingSummarySection();

        void OpenCreditorRegistrySection();

        void OpenBankruptEstateSection();

        void OpenBankruptEstatePersonalSection();

        void OpenCurrentClaimsSection();

        void OpenCreditorMeetingSection();

        void OpenDebtorDebtsSection();

        void OpenActionsSection();

        void OpenMailsSection();

        string OpenSubsidiaryForm();

        string OpenDebtorWorkersProps();

        /// <summary>
        /// A default for an optional parameter declared on an interface applies only when the call
        /// goes through the interface type; a call made through the implementing class uses that
        /// class's own default.
        /// </summary>
        string PrintReport(string reportDocument, bool showManagerSign, string generationType, bool openAfterGeneration, string mailOutNumber = null);

        /// <summary>
        /// mailOutNumber follows the same optional-default rule as in PrintReport.
        /// </summary>
        string EditReport(string reportRecipient, bool showManagerSign, string mailOutNumber = null);

        string PrintReportInPDF(string reportRecipient, bool showManagerSign, string filePath, bool isOpenFolderAfterSave, string mailOutNumber = null);

        /// <summary>
        /// Returns a bool, and like the print calls it can be called without mailOutNumber.
        /// </summary>
        bool AddMailOut(string reportRecipients, string mailOutNumber = null);

        string GetViewContent(string dateReportText = "");

        string GetCreditorRegistyContent();

        string GetCurrentRegistryContent();

        string GetReportStatus();

        string IsAMALite();

        /// <summary>
        /// Takes report JSON and returns a string, unlike IAlert.AlertYesNo, which takes a message
        /// and returns a bool.
        /// </summary>
        string AlertYesNo(string reportJson);

        string OpenAttachedDocsArbitrForm(string reportJson);

        string OpenReportSentCreditorsForm(string reportJson);

        string PrepareDocumentsForMyArbitr();

        string OpenDocSignForm();

        void OnClickSelectDocumentRecipient();

        string GetContentModel();

        string GetMailOutNumber();

        string GetHeaderInfo();

        string GetManagerSign();

        string GetDefaultSelectedRecipients();

        void AlertInfo(string message);

        string GetReportPreviewOptions();

        string GetSectionsSettings();

        void SaveSectionsSettingsInDB(string sectingsSettings);

        string GetFoldersForReportDocs();

        string GetKO(string debtor);

        void SendStatistic(string sectionName);

        void SendStatisticToDatamart(int statisticNumber);

        void OpenInstruction(string procedureType);

        string OpenReportSettings();

        void UpdateReportApproveDate(string stringReport);

        bool GetOpenMassReportVisibility();
        string GetPathForArbitr(string fileName);
        string OpenMassReportForm();

        void OpenReport(string reportJSON);

        void CatchReportAction( string reportActionJson );

        string GetSupportActive();

        string ShowShowInactiveSupportWarning();

        void OpenReportFolder(string manProcIdString, string fileName);
        string IsReportDocExist(string reportJson);
    }
}
